/*
 * Declares the arguments of the FF level configuration that FFConfigDataBlock.FromContract reads:
 * it casts its contract to this interface and parses each single argument's Value as
 * invariant-culture text into the property of the same stem. The members fall into unit codes,
 * tank geometry and antenna and signal settings. The length-unit-dependent values, with the unit
 * they are expressed in, come separately through DependencyArguments.
 */
using HMI.Core.Infrastructure.Interfaces;
using Utils.Communication;

namespace BlockData.Contract.ConfigData.FF
{
    /// <summary>
    /// The FF level configuration as the HMI contract hands it in: one argument per value.
    /// </summary>
    public interface IFFConfigDataArguments : IServiceArguments, IHmiContract
    {
        /// <summary>
        /// FFConfigDataBlock parses these four unit codes as integers, so their values must be
        /// whole-number text.
        /// </summary>
        IArgument MassUnitArgument { get; }
        IArgument VolumeUnitArgument { get; }
        IArgument VolumeFlowUnitArgument { get; }
        IArgument LengthUnitClassUnitCodeArgument { get; }

        /// <summary>
        /// FFConfigDataBlock reads TankType as an integer and the other geometry values as doubles.
        /// </summary>
        IArgument TankHeightArgument { get; }
        IArgument TankTypeArgument { get; }
        IArgument StillwellDiameterArgument { get; }
        IArgument StillwellHightArgument { get; }
        IArgument ReferenceOffsetArgument { get; }
        IArgument TankBottomOffsetArgument { get; }
        IArgument BlockingDistanceArgument { get; }

        /// <summary>
        /// In this group FFConfigDataBlock reads the type, mode, enable, count and filter-type
        /// values as integers and all the others as doubles.
        /// </summary>
        IArgument AntennaTypeArgument { get; }
        IArgument AntennaExtensionArgument { get; }
        IArgument DistancePieceArgument { get; }
        IArgument MeasuringModeArgument { get; }
        IArgument ProductEpsilonRArgument { get; }
        IArgument GasPhaseEpsilonRArgument { get; }
        IArgument TrackingVelocityArgument { get; }
        IArgument TimeConstantArgument { get; }
        IArgument MultipleReflectionEnableArgument { get; }
        IArgument EmptySpectrumEnableArgument { get; }
        IArgument OverfillDetectionEnableArgument { get; }
        IArgument OverfillDetectionThresholdArgument { get; }
        IArgument MinimumPeakRequiredArgument { get; }
        IArgument MinimumPlausibilityWindowArgument { get; }
        IArgument CorrectionOffsetStandardArgument { get; }
        IArgument CorrectionFactorStandardArgument { get; }
        IArgument CorrectionOffsetExtArgument { get; }
        IArgument CorrectionFactorExtArgument { get; }
        IArgument CorrectionOffsetMidArgument { get; }
        IArgument CorrectionFactorMidArgument { get; }
        IArgument AmplitudeScalingFactorArgument { get; }
        IArgument CorrectionOffsetManualArgument { get; }
        IArgument CorrectionFactorManualArgument { get; }
        IArgument NumberOfSubBandsArgument { get; }
        IArgument NumberOfPointsInterpolationArgument { get; }
        IArgument HighPassFilterTypeArgument { get; }

        /// <summary>
        /// All the arguments above, as they are read and written together.
        /// </summary>
        IArgument[] AllConfigDataArguments { get; }

        /// <summary>
        /// FFConfigDataBlock.FromContract reads only the single arguments above, and neither this
        /// nor AllConfigDataArguments.
        /// </summary>
        IFFConfigDependencyArguments DependencyArguments { get; }
    }
}
