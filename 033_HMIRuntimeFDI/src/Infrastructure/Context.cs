/*
 * Bundles what an HMI plugin runs with: its arguments, environment, device access, text table,
 * host type and communication bus. All of these are fixed by the constructor and can be changed
 * afterwards only inside this assembly. HmiContract and Navigation start null and can be set
 * publicly after construction.
 */
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;

namespace HMI.Runtime.FDI.Infrastructure
{
    public class Context : IContext
    {
        public Context(IArgument[] arguments, IEnvironment environment, IDeviceAccess deviceAccess, ITextTable textTable, HostType hostType, BusType deviceCommBus)
        {
            this.Arguments = arguments;
            this.Environment = environment;
            this.DeviceAccess = deviceAccess;
            this.TextTable = textTable;
            this.RunningHost = hostType;
            this.CommunicationBus = deviceCommBus;
        }

        public IArgument[] Arguments { get; internal set; }

        public IHmiContract HmiContract { get; set; }

        public IEnvironment Environment { get; internal set; }

        public ITextTable TextTable { get; internal set; }

        public IDeviceAccess DeviceAccess { get; internal set; }

        public INavigation Navigation { get; set; }

        public HostType RunningHost { get; internal set; }

        public BusType CommunicationBus { get; internal set; }
    }
}
