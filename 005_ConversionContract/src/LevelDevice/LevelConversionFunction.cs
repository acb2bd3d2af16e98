using Components.Contract;

namespace Conversion.Contract.LevelDevice
{
    /// <summary>
    ///     Level conversion function.
    /// </summary>
    public class LevelConversionFunction : IConversionFunction
    {
        #region Properties

        /// <summary>
        ///     Unit. Defines class of measurement.
        /// </summary>
        public IMeasurementUnitClass UnitClass { get; set; }

        /// <summary>
        ///     Level handler
        /// </summary>
        public IConversionInfo ConversionInfo { get; set; }

        #endregion
    }
}
