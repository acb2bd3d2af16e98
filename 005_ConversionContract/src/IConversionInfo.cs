namespace Conversion.Contract
{
    /// <summary>
    ///     Conversion command.
    /// </summary>
    public interface IConversionInfo
    {
        /// <summary>
        ///     Level conversion command name.
        /// </summary>
        string Name { get; }

        /// <summary>
        ///     Unit conversion function command.
        /// </summary>
        string Value { get; }
    }
}
