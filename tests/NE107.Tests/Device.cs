using System.Collections.Generic;
using System.IO;
using System.Linq;
using Common.Translation;
using HmiCore.Tests;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;
using HMI.Runtime.Utils;

namespace NE107.Tests
{
    /// <summary>
    /// An NE107 device as a plug-in sees it: the host context with the flat argument list of its
    /// function, the information sets of categories, groups, events and units, and the device.
    /// Categories: 0 Info, 1 Maintenance, 2 Out of spec, 3 Check, 4 Failure (mask bit = id).
    /// Groups: 3 Sensor (Failure), 5 Electronics (Maintenance, fixed). Events: group 3 has
    /// Sensor break (extended bit 1 of parameter 1) and Sensor drift (bit 2); group 5 has Memory.
    /// </summary>
    internal class Device : IContext, IHmiContractContext
    {
        public readonly FakeDevice Access = new FakeDevice();
        public readonly FakeEnvironment Env = new FakeEnvironment();

        /// <param name="count">The value of the count argument (FF: extended parameters, HART: status bytes).</param>
        /// <param name="status">The communication ids of the bus's status and mapping words.</param>
        public Device(BusType bus, int count, params string[] status)
        {
            this.CommunicationBus = bus;
            Set("NE107_CAT", new[] { "Info", "Maintenance", "Out of spec", "Check", "Failure" }.Select((name, id) => Entry(
                "ID", id, "Name", name, "Description", name + " text", "Icon", name + ".png", "MaskBit", id)));
            Set("NE107_GRP", Entry("ID", 3, "Name", "Sensor", "Description", "", "CategoryMask", 16, "MappingFixed", 0),
                Entry("ID", 5, "Name", "Electronics", "Description", "", "CategoryMask", 2, "MappingFixed", 1));
            Set("NE107_EVT", Entry("Group", 3, "Name", "Sensor break", "Description", "Broken", "Measures", "Replace", "ExtendedParameterIndex", 1, "ExtendedBitIndex", 1),
                Entry("Group", 3, "Name", "Sensor drift", "Description", "", "Measures", "", "ExtendedParameterIndex", 1, "ExtendedBitIndex", 2),
                Entry("Group", 5, "Name", "Memory", "Description", "", "Measures", "", "ExtendedParameterIndex", 0, "ExtendedBitIndex", 0));
            Set("UNITS_T", Entry("Value", 32, "Name", "$DEGC", "Factor", "", "Offset", ""));

            var arguments = new List<IArgument> { Arg("", "NE107_CAT"), Arg("", "NE107_GRP"), Arg("", "NE107_EVT"), Arg("", "1"), Arg("", "0"), Arg("", count.ToString()) };
            arguments.AddRange(status.Select(id => Arg(id, "0")));
            arguments.AddRange(new[] { Arg("PV", "0"), Arg("PV_UNIT", "32"), Arg("", "UNITS_T"), Arg("SV", "0"), Arg("SV_UNIT", "32"), Arg("", "UNITS_T") });
            this.Arguments = arguments.ToArray();
            this.Arguments[6 + status.Length].Label = "PV";
            this.Arguments[9 + status.Length].Label = "SV";
        }

        public static Device FFDevice() => new Device(BusType.FoundationFieldbus, 1,
            "MAINT_ACTIVE", "OFFSPEC_ACTIVE", "CHECK_ACTIVE", "FAIL_ACTIVE", "MAINT_MAP", "OFFSPEC_MAP", "CHECK_MAP", "FAIL_MAP", "EXT_ACTIVE", "EXT_MAP");

        public IArgument[] Arguments { get; }
        public IHmiContract HmiContract { get; set; }
        public IEnvironment Environment => this.Env;
        public IDeviceAccess DeviceAccess => this.Access;
        public ITextTable TextTable { get; } = new TextTable("eng", new Stream[0]);
        public HostType RunningHost => HostType.FDT1;
        public BusType CommunicationBus { get; }
        public INavigation Navigation { get; set; }

        /// <summary>
        /// The contract that the host finds in the contract assembly named by the function arguments.
        /// </summary>
        public T Contract<T>() where T : class
        {
            this.HmiContract = new HmiContractProvider().GetContract(typeof(T), this, "NE107");
            return this.HmiContract as T;
        }

        private void Set(string name, params Dictionary<string, string>[] entries) => Set(name, (IEnumerable<Dictionary<string, string>>)entries);

        private void Set(string name, IEnumerable<Dictionary<string, string>> entries)
        {
            this.Env.InformationSets[name] = entries.Select((entry, i) => new { entry, i })
                .ToDictionary(x => x.i.ToString(), x => (IDictionary<string, string>)x.entry);
        }

        private static Dictionary<string, string> Entry(params object[] pairs)
        {
            var entry = new Dictionary<string, string>();
            for (int i = 0; i < pairs.Length; i += 2)
            {
                entry[(string)pairs[i]] = pairs[i + 1].ToString();
            }

            return entry;
        }

        private static IArgument Arg(string communicationId, string value) => new ValueArgument(communicationId, communicationId, value);
    }

    /// <summary>
    /// A component attached to a state machine, as the status view models are.
    /// </summary>
    internal class Listener : IDataProcessor
    {
        public IPayload Payload;
        public int Failures;

        public IStateMachine StateMachine => null;

        public bool NotifySuccess(IPayload payload)
        {
            this.Payload = payload;
            return true;
        }

        public bool NotifyFailure()
        {
            this.Failures++;
            return true;
        }
    }
}
