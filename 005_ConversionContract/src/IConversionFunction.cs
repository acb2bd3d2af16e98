namespace Conversion.Contract
{
    /// <summary>
    ///     Conversion function.
    /// </summary>
    public interface IConversionFunction
    {
        /// <summary>
        ///     Unit. Defines class of measurement.
        /// </summary>
        Components.Contract.IMeasurementUnitClass UnitClass { get; set; }

        /// <summary>
        ///     Conversion function.
        /// </summary>
        IConversionInfo ConversionInfo { get; set; }
    }
}
