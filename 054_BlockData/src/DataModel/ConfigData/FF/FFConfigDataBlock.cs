using System.Globalization;
using BlockData.Contract.ConfigData.FF;
using HMI.Core.Infrastructure.Interfaces;
using Utils.Communication;

namespace BlockData.DataModel.ConfigData.FF
{
    /// <summary>
    /// The values of the FF level configuration; argument values are invariant-culture text.
    /// </summary>
    public class FFConfigDataBlock : IDataBlock
    {
        public int MassUnitValue { get; set; }
        public int VolumeUnitValue { get; set; }
        public int VolumeFlowUnitValue { get; set; }
        public int LengthUnitClassUnitCode { get; set; }

        public double TankHeight { get; set; }
        public int TankType { get; set; }
        public double StillwellDiameter { get; set; }
        public double StillwellHight { get; set; }
        public double ReferenceOffset { get; set; }
        public double TankBottomOffset { get; set; }
        public double BlockingDistance { get; set; }

        public int AntennaType { get; set; }
        public double AntennaExtension { get; set; }
        public double DistancePiece { get; set; }
        public int MeasuringMode { get; set; }
        public double ProductEpsilonR { get; set; }
        public double GasPhaseEpsilonR { get; set; }
        public double TrackingVelocity { get; set; }
        public double TimeConstant { get; set; }
        public int MultipleReflectionEnable { get; set; }
        public int EmptySpectrumEnable { get; set; }
        public int OverfillDetectionEnable { get; set; }
        public double OverfillDetectionThreshold { get; set; }
        public double MinimumPeakRequired { get; set; }
        public double MinimumPlausibilityWindow { get; set; }
        public double CorrectionOffsetStandard { get; set; }
        public double CorrectionFactorStandard { get; set; }
        public double CorrectionOffsetExt { get; set; }
        public double CorrectionFactorExt { get; set; }
        public double CorrectionOffsetMid { get; set; }
        public double CorrectionFactorMid { get; set; }
        public double AmplitudeScalingFactor { get; set; }
        public double CorrectionOffsetManual { get; set; }
        public double CorrectionFactorManual { get; set; }
        public int NumberOfSubBands { get; set; }
        public int NumberOfPointsInterpolation { get; set; }
        public int HighPassFilterType { get; set; }

        /// <summary>
        /// Overwrites every property in one pass, and each assignment reads only its own argument,
        /// so their order does not matter. A value that fails to parse throws partway through: the
        /// properties before it are already updated and those after it keep their old values.
        /// </summary>
        public void FromContract(IServiceArguments contract)
        {
            var args = contract as IFFConfigDataArguments;

            // Unit codes must be whole-number text; "1010.0" throws a FormatException in
            // int.Parse.
            MassUnitValue = ToInt(args.MassUnitArgument);
            VolumeUnitValue = ToInt(args.VolumeUnitArgument);
            VolumeFlowUnitValue = ToInt(args.VolumeFlowUnitArgument);
            LengthUnitClassUnitCode = ToInt(args.LengthUnitClassUnitCodeArgument);

            // Geometry values use a dot as the decimal separator, so "12.5" gives 12.5. The
            // invariant culture treats a comma as a group separator, so "12,5" reads as 125.
            TankHeight = ToDouble(args.TankHeightArgument);
            TankType = ToInt(args.TankTypeArgument);
            StillwellDiameter = ToDouble(args.StillwellDiameterArgument);
            StillwellHight = ToDouble(args.StillwellHightArgument);
            ReferenceOffset = ToDouble(args.ReferenceOffsetArgument);
            TankBottomOffset = ToDouble(args.TankBottomOffsetArgument);
            BlockingDistance = ToDouble(args.BlockingDistanceArgument);

            // Types are mixed here to match the property types declared above: AntennaType,
            // MeasuringMode, the three Enable flags, the two counts and HighPassFilterType are
            // integers, and the rest are doubles.
            AntennaType = ToInt(args.AntennaTypeArgument);
            AntennaExtension = ToDouble(args.AntennaExtensionArgument);
            DistancePiece = ToDouble(args.DistancePieceArgument);
            MeasuringMode = ToInt(args.MeasuringModeArgument);
            ProductEpsilonR = ToDouble(args.ProductEpsilonRArgument);
            GasPhaseEpsilonR = ToDouble(args.GasPhaseEpsilonRArgument);
            TrackingVelocity = ToDouble(args.TrackingVelocityArgument);
            TimeConstant = ToDouble(args.TimeConstantArgument);
            MultipleReflectionEnable = ToInt(args.MultipleReflectionEnableArgument);
            EmptySpectrumEnable = ToInt(args.EmptySpectrumEnableArgument);
            OverfillDetectionEnable = ToInt(args.OverfillDetectionEnableArgument);
            OverfillDetectionThreshold = ToDouble(args.OverfillDetectionThresholdArgument);
            MinimumPeakRequired = ToDouble(args.MinimumPeakRequiredArgument);
            MinimumPlausibilityWindow = ToDouble(args.MinimumPlausibilityWindowArgument);
            CorrectionOffsetStandard = ToDouble(args.CorrectionOffsetStandardArgument);
            CorrectionFactorStandard = ToDouble(args.CorrectionFactorStandardArgument);
            CorrectionOffsetExt = ToDouble(args.CorrectionOffsetExtArgument);
            CorrectionFactorExt = ToDouble(args.CorrectionFactorExtArgument);
            CorrectionOffsetMid = ToDouble(args.CorrectionOffsetMidArgument);
            CorrectionFactorMid = ToDouble(args.CorrectionFactorMidArgument);
            AmplitudeScalingFactor = ToDouble(args.AmplitudeScalingFactorArgument);
            CorrectionOffsetManual = ToDouble(args.CorrectionOffsetManualArgument);
            CorrectionFactorManual = ToDouble(args.CorrectionFactorManualArgument);
            NumberOfSubBands = ToInt(args.NumberOfSubBandsArgument);
            NumberOfPointsInterpolation = ToInt(args.NumberOfPointsInterpolationArgument);
            HighPassFilterType = ToInt(args.HighPassFilterTypeArgument);
        }

        /// <summary>
        /// Parses the argument's text as a base-ten integer in the invariant culture. A null value
        /// throws ArgumentNullException, empty or fractional text throws FormatException, and text
        /// beyond the int range throws OverflowException.
        /// </summary>
        private static int ToInt(IArgument argument)
        {
            return int.Parse(argument.Value, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Parses the argument's text as a double in the invariant culture. An exponent such as
        /// "1e-3" is accepted, while null or non-numeric text throws.
        /// </summary>
        private static double ToDouble(IArgument argument)
        {
            return double.Parse(argument.Value, CultureInfo.InvariantCulture);
        }
    }
}
