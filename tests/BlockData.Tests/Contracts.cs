/*
 * Contract and device doubles for the FF block-data tests: each argument created here is a
 * ValueArgument whose first two constructor values are the same string, and each contract reports
 * Foundation Fieldbus with no resource resolver. ConfigContract creates its config arguments on
 * first access and keeps them, so a test and the business under test share each instance; it also
 * serves as its own dependency-arguments object. OfflineDevice records the arguments of the last
 * write to its data model and refuses reads.
 */
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using BlockData.Contract.ConfigData.FF;
using BlockData.Contract.ConversionTable.FF;
using BlockData.Contract.HeaderData.FF;
using Components.Contract;
using Conversion.Contract.LevelDevice.FF;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using UnitHandling;

namespace BlockData.Tests
{
    /// <summary>
    /// Test doubles of the FF contracts that the host hands in: arguments whose CommunicationId is their Id.
    /// </summary>
    internal abstract class FFContract : IHmiContract
    {
        public BusType BusType => BusType.FoundationFieldbus;
        public IHmiContractResourceResolver ResourceResolver => null;
    }

    internal class ConfigContract : FFContract, IFFConfigDataArguments, IFFConfigDependencyArguments
    {
        /// <summary>
        /// Cache keyed by property name; without it each property read would yield a fresh
        /// argument, and values set by a test would never reach the business.
        /// </summary>
        private readonly Dictionary<string, IArgument> args = new Dictionary<string, IArgument>();
        /// <summary>
        /// Filled by tests and handed out as LengthUnitDependencyDataArguments, the arguments that
        /// follow a change of length unit.
        /// </summary>
        public List<IArgument> Dependent = new List<IArgument>();

        /// <summary>
        /// CallerMemberName fills in the calling property's name, so TankHeightArgument yields an
        /// argument named TankHeightArgument with starting value "1"; a second access returns the
        /// cached one.
        /// </summary>
        private IArgument Arg([CallerMemberName] string name = null)
        {
            if (!this.args.TryGetValue(name, out IArgument argument))
            {
                this.args[name] = argument = new ValueArgument(name, name, "1");
            }

            return argument;
        }

        public IArgument MassUnitArgument => Arg();
        public IArgument VolumeUnitArgument => Arg();
        public IArgument VolumeFlowUnitArgument => Arg();
        public IArgument LengthUnitClassUnitCodeArgument => Arg();
        public IArgument TankHeightArgument => Arg();
        public IArgument TankTypeArgument => Arg();
        public IArgument StillwellDiameterArgument => Arg();
        public IArgument StillwellHightArgument => Arg();
        public IArgument ReferenceOffsetArgument => Arg();
        public IArgument TankBottomOffsetArgument => Arg();
        public IArgument BlockingDistanceArgument => Arg();
        public IArgument AntennaTypeArgument => Arg();
        public IArgument AntennaExtensionArgument => Arg();
        public IArgument DistancePieceArgument => Arg();
        public IArgument MeasuringModeArgument => Arg();
        public IArgument ProductEpsilonRArgument => Arg();
        public IArgument GasPhaseEpsilonRArgument => Arg();
        public IArgument TrackingVelocityArgument => Arg();
        public IArgument TimeConstantArgument => Arg();
        public IArgument MultipleReflectionEnableArgument => Arg();
        public IArgument EmptySpectrumEnableArgument => Arg();
        public IArgument OverfillDetectionEnableArgument => Arg();
        public IArgument OverfillDetectionThresholdArgument => Arg();
        public IArgument MinimumPeakRequiredArgument => Arg();
        public IArgument MinimumPlausibilityWindowArgument => Arg();
        public IArgument CorrectionOffsetStandardArgument => Arg();
        public IArgument CorrectionFactorStandardArgument => Arg();
        public IArgument CorrectionOffsetExtArgument => Arg();
        public IArgument CorrectionFactorExtArgument => Arg();
        public IArgument CorrectionOffsetMidArgument => Arg();
        public IArgument CorrectionFactorMidArgument => Arg();
        public IArgument AmplitudeScalingFactorArgument => Arg();
        public IArgument CorrectionOffsetManualArgument => Arg();
        public IArgument CorrectionFactorManualArgument => Arg();
        public IArgument NumberOfSubBandsArgument => Arg();
        public IArgument NumberOfPointsInterpolationArgument => Arg();
        public IArgument HighPassFilterTypeArgument => Arg();

        /// <summary>
        /// Reflects over the IArgument-typed properties of IFFConfigDataArguments and calls each
        /// getter on this instance, which creates any argument not yet cached; the order is
        /// whatever GetProperties returns.
        /// </summary>
        public IArgument[] AllConfigDataArguments => typeof(IFFConfigDataArguments).GetProperties()
            .Where(p => p.PropertyType == typeof(IArgument)).Select(p => (IArgument)p.GetValue(this)).ToArray();

        public IArgument[] GetReadableArguments() => AllConfigDataArguments;
        /// <summary>
        /// Returns this, so dependency lookups see the same argument instances as the config
        /// properties.
        /// </summary>
        public IFFConfigDependencyArguments DependencyArguments => this;

        /// <summary>
        /// Two length units, m with code 1010 and mm with code 1013, the codes that
        /// LengthUnitClassUnitCode carries in the tests.
        /// </summary>
        public IEnumerable<IMeasurementUnit> LengthsUnits { get; } = new[] { new MeasurementUnit("m", "1010", 1, 0), new MeasurementUnit("mm", "1013", 0.001, 0) };
        /// <summary>
        /// Fixed at 1010, so a write that carries 1013 counts as a change from m to mm.
        /// </summary>
        public string PreviousLengthUnitCode => "1010";
        public IEnumerable<IArgument> LengthUnitDependencyDataArguments => Dependent;
    }

    internal class TableContract : FFContract, IFFConversionTableArguments
    {
        /// <summary>
        /// Only Volume (5) and Mass (6) have renew commands; any other type has none, which the
        /// Liniarization write test relies on.
        /// </summary>
        public IDictionary<LevelFFConversionType, RenewTypeInfo> AllPossibleRenewCommands { get; } = new Dictionary<LevelFFConversionType, RenewTypeInfo>
        {
            [LevelFFConversionType.Volume] = new RenewTypeInfo { CommandValue = "5" },
            [LevelFFConversionType.Mass] = new RenewTypeInfo { CommandValue = "6" },
        };

        public IArgument ConversionTableRenew { get; } = new ValueArgument("renew", "renew", "0");
        /// <summary>
        /// Four sensor arguments s0 to s3, each starting at "0", room for two sensor/output pairs.
        /// </summary>
        public IArgument[] ConversionTableSensors { get; } = Enumerable.Range(0, 4).Select(i => new ValueArgument("s" + i, "s" + i, "0")).ToArray<IArgument>();
        /// <summary>
        /// Renew argument first, then the sensors in index order.
        /// </summary>
        public IArgument[] GetReadableArguments() => new[] { ConversionTableRenew }.Concat(ConversionTableSensors).ToArray();
    }

    internal class HeaderContract : FFContract, IFFHeaderDataArguments
    {
        /// <summary>
        /// Both header arguments start with a null value.
        /// </summary>
        private readonly IArgument[] header = { new ValueArgument("tag", "tag", null), new ValueArgument("descriptor", "descriptor", null) };

        public IArgument[] GetReadableArguments() => header;
    }

    /// <summary>
    /// Test double of a device's data model, for offline work.
    /// </summary>
    internal class OfflineDevice : IDeviceAccess, IOfflineAccess
    {
        /// <summary>
        /// Null until the first write; each write replaces it with the arguments of that write.
        /// </summary>
        public List<IArgument> Written;

        public IOfflineAccess OfflineAccess => this;
        /// <summary>
        /// No online access, so this double serves offline work only.
        /// </summary>
        public IOnlineAccess OnlineAccess => null;
        /// <summary>
        /// Empty accessors: subscribing has no effect and the event is never raised.
        /// </summary>
        public event System.EventHandler<DataModelUpdatedEventArgs> DataModelUpdatedFromExternalSource { add { } remove { } }
        public void WriteDataToDataModel(IEnumerable<IArgument> updatedArguments) => Written = updatedArguments.ToList();
        /// <summary>
        /// Reading the data model throws NotSupportedException.
        /// </summary>
        public void ReadDataFromDataModel(IEnumerable<IArgument> argumentsToRead, ReadRequestCompleted operationCompletedCallback) => throw new System.NotSupportedException();
    }
}
