/*
 * Tests the level-device conversion code against a hand-filled contract and a fake device access.
 * The contract supplies units as HART unit codes, sensor values as a flat input/output list, two
 * conversion functions and one renew command. LevelFFConversionTable and LevelFFConversionHelper
 * are checked for the units, entries and commands they derive from it. The view models are checked
 * for translated names and a refresh on a language change. A ConversionDeviceBaseBusiness subclass
 * is checked for the read and write outcomes and busy state it reports through the fake device.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Components.Contract;
using Conversion.Business;
using Conversion.Business.DeviceCommunication;
using Conversion.Business.Interfaces;
using Conversion.Business.LevelDevice.FF;
using Conversion.Contract;
using Conversion.Contract.LevelDevice;
using Conversion.Contract.LevelDevice.FF;
using Conversion.ViewModel;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;
using MeasurementUnits;
using Xunit;

namespace HmiCore.Tests
{
    public class ConversionTests
    {
        /// <summary>
        /// Test double of a level device's contract, filled with HART units.
        /// </summary>
        private class LevelContract : ILevelFFConversionHmiContract
        {
            /// <summary>
            /// Units come from the HART unit service, so codes such as "49" and "41" below are
            /// looked up there.
            /// </summary>
            private static IUnitService Units => UnitServiceFactory.GetUnitService(BusType.HART);

            /// <summary>
            /// A size of "2" makes the table take two entries from the sensor list.
            /// </summary>
            public IArgument ConversionTableSize { get; set; } = new ValueArgument("1", "size", "2");
            public IArgument IsConversionTableValid { get; set; } = new ValueArgument("2", "valid", "1");
            public IArgument[] SensorList { get; set; }
            public IMeasurementUnitClass InputUnitClass => Units.GetUnitClass("Length");
            public IMeasurementUnitClass OutputUnitClass => Units.GetUnitClass("Volume");
            public IEnumerable<IConversionFunction> ConversionFunctions { get; set; }
            public string DeviceName => "Level";
            public int DeviceType => 0;
            public BusType BusType => BusType.FoundationFieldbus;
            public IHmiContractResourceResolver ResourceResolver => null;
            public IArgument LengthUnit { get; set; } = new ValueArgument("3", "lu", "49");
            public IArgument MassUnit { get; set; }
            public IArgument VolumeUnit { get; set; } = new ValueArgument("4", "vu", "41");
            public IArgument VolumeFlowUnit { get; set; }
            /// <summary>
            /// Type "22" matches the value of the Fn_Volume function, which is the one the table
            /// picks.
            /// </summary>
            public IArgument ConversionTableType { get; set; } = new ValueArgument("5", "type", "22");
            public IEnumerable<IMeasurementUnit> LengthsUnits => Units.GetUnitClass("Length").Units;
            public IEnumerable<IMeasurementUnit> MassUnits => Units.GetUnitClass("Mass").Units;
            public IEnumerable<IMeasurementUnit> VolumeUnits => Units.GetUnitClass("Volume").Units;
            public IEnumerable<IMeasurementUnit> VolumeFlowUnits => Units.GetUnitClass("VolumeFlow").Units;
            public IEnumerable<IArgument> DeviceUnits { get; set; } = new[] { new ValueArgument("6", "du", "41") };
            public IArgument RenewConversionTable => null;
            /// <summary>
            /// Only the volume conversion has a renew command, with command value "7".
            /// </summary>
            public IDictionary<LevelFFConversionType, RenewTypeInfo> AllPossibleRenewCommands { get; } =
                new Dictionary<LevelFFConversionType, RenewTypeInfo> { [LevelFFConversionType.Volume] = new RenewTypeInfo { CommandValue = "7" } };
        }

        /// <summary>
        /// Five sensor values read as input/output pairs. The expected table holds (1.5, 10) and
        /// (0, 20), with the non-numeric "x" as 0 and the fifth value "9" in no entry.
        /// </summary>
        private static LevelContract Contract() => new LevelContract
        {
            SensorList = new IArgument[] { new ValueArgument("a", "s0", "1.5"), new ValueArgument("b", "s1", "10"), new ValueArgument("c", "s2", "x"), new ValueArgument("d", "s3", "20"), new ValueArgument("e", "s4", "9") },
            ConversionFunctions = new[]
            {
                new LevelFFConversionFunction { ConversionInfo = new LevelConversionInfo { Name = "Fn_Level", Value = "21" }, UnitClass = UnitServiceFactory.GetUnitService(BusType.HART).GetUnitClass("Length") },
                new LevelFFConversionFunction { ConversionInfo = new LevelConversionInfo { Name = "Fn_Volume", Value = "22" }, UnitClass = UnitServiceFactory.GetUnitService(BusType.HART).GetUnitClass("Volume") },
            },
        };

        [Fact]
        public void LevelFFConversionTable_IsBuiltFromDeviceContract()
        {
            var table = new LevelFFConversionTable(Contract());

            // "mm" comes from LengthUnit code "49" and "L" from VolumeUnit code "41".
            Assert.Equal("mm", table.InputUnit.Name);
            Assert.Equal("L", table.OutputUnit.Name);
            Assert.Equal("Fn_Volume", table.Conversion.Name);
            // Entries are flattened as input, output, input, output to compare them with the
            // sensor list in one step.
            Assert.Equal(new double?[] { 1.5, 10, 0, 20 }, table.Entries.SelectMany(e => new[] { e.InputValue, e.OutputValue }));
            Assert.Equal(2, table.TableSize);
            Assert.True(table.IsValid);
        }

        [Fact]
        public void LevelFFConversionHelper_PicksOutputUnitAndRenewCommandByConversionType()
        {
            LevelContract contract = Contract();

            // The output unit follows the conversion's unit class: "22" is volume, so VolumeUnit
            // "41" gives L; "21" is length, so LengthUnit "49" gives mm; "0" matches no function
            // and gives null.
            Assert.Equal("L", LevelFFConversionHelper.GetDeviceOutputUnit(new ConversionInfo { Value = "22" }, contract).Name);
            Assert.Equal("mm", LevelFFConversionHelper.GetDeviceOutputUnit(new ConversionInfo { Value = "21" }, contract).Name);
            Assert.Null(LevelFFConversionHelper.GetDeviceOutputUnit(new ConversionInfo { Value = "0" }, contract));
            Assert.Equal("7", LevelFFConversionHelper.GetNewConversionTableCommand(new ConversionInfo { Value = "22" }, contract).CommandValue);
            // Value 23 has no entry in the renew command table, so the lookup gives null.
            Assert.Null(LevelFFConversionHelper.GetNewConversionTableCommand(23, contract.AllPossibleRenewCommands));
        }

        [Fact]
        public void UnitViewModels_ShowTranslatedNames_AndFollowLanguageChange()
        {
            // English is the current language; the German table translates only L and has no text
            // for Fn_Volume.
            var texts = TranslationTests.Table("eng",
                "<eng><_LANGUAGE><ID>Fn_Volume</ID><Name>Volume</Name></_LANGUAGE><_LANGUAGE><ID>L</ID><Name>litre</Name></_LANGUAGE></eng>",
                "<deu><_LANGUAGE><ID>L</ID><Name>Liter</Name></_LANGUAGE></deu>");
            var model = new ConversionFunctionModel(Contract().ConversionFunctions.Last(), texts);
            // Picks the litre unit by its HART code "41".
            MeasurementUnitModel litre = model.UnitClassModel.UnitsModel.Single(m => m.MeasurementUnit.Value == "41");
            var changed = new List<string>();
            litre.PropertyChanged += (s, e) => changed.Add(e.PropertyName);

            Assert.Equal("Volume", model.Name);
            Assert.Equal("litre", litre.Name);

            texts.CurrentLanguage = "deu";
            // After the switch, litre reads "Liter" while the function name stays "Volume". Only
            // the litre model raises PropertyChanged, once, for Name.
            model.LanguageChanged();

            Assert.Equal("Liter", litre.Name);
            Assert.Equal("Volume", model.Name);
            Assert.Equal(new[] { "Name" }, changed);
        }

        /// <summary>
        /// Test double of a conversion device: it only exposes the base's read and write.
        /// </summary>
        private class Device : ConversionDeviceBaseBusiness
        {
            /// <summary>
            /// The outcome of the last read or write, as the success and failure hooks record it.
            /// </summary>
            public string Outcome;

            public Device(IDeviceAccess deviceAccess) : base(deviceAccess, null) { }

            public override bool CanReadTable => true;
            public override bool CanWriteTable => true;
            public override bool CanDeleteTable => false;
            /// <summary>
            /// The read sends a "size" argument with "0"; the fake answers with its own stored
            /// value, which OnNotifySuccess then reports.
            /// </summary>
            public override void ReadTable(ReadCompleted readCompleted) => this.Read(new IArgument[] { new ValueArgument("1", "size", "0") }, eOperationType.ReadTable);
            /// <summary>
            /// The write sends the table size as text, which the fake stores under "size".
            /// </summary>
            public override void WriteTable(IConversionTable table, WriteCompleted writeCompleted) => this.Write(new IArgument[] { new ValueArgument("1", "size", table.TableSize.ToString()) }, eOperationType.WriteTable);
            public override void DeleteTable(DeleteCompleted delCompleted) { }
            public override void AddAdditionalPoint(double point) { }

            protected override void OnNotifySuccess(IPayload payload)
            {
                // A read payload carries ReadArguments and a write payload WriteArguments; the ??
                // picks whichever is set, and its first value goes into the outcome.
                var arguments = (ComunicationArguments)((DeviceComunicationPayload)payload).ArgumentGroup;
                this.Outcome = "done " + (arguments.ReadArguments ?? arguments.WriteArguments)[0].Value;
            }

            protected override void OnNotifyFailure() => this.Outcome = "failed";
        }

        [Fact]
        public void ConversionDevice_ReportsReadAndWriteOutcome_AndIsBusyUntilThen()
        {
            var fake = new FakeDevice();
            fake.Values["size"] = "4";
            var device = new Device(fake);

            device.ReadTable(null);
            // The outcome is checked right after ReadTable returns, so the test relies on the fake
            // answering synchronously.
            Assert.Equal("done 4", device.Outcome);
            Assert.False(device.IsBusy);

            device.WriteTable(new ConversionTable { TableSize = 6 }, null);
            Assert.Equal("done 6", device.Outcome);
            Assert.Equal("6", fake.Values["size"]);

            // A failed answer and, below, an offline device both end in the failure hook, and the
            // device is no longer busy afterwards.
            fake.Answer = RequestStatus.Failure;
            device.WriteTable(new ConversionTable { TableSize = 8 }, null);
            Assert.Equal("failed", device.Outcome);

            fake.Online = false;
            device.ReadTable(null);
            Assert.Equal("failed", device.Outcome);
            Assert.False(device.IsBusy);
        }
    }
}
