namespace Conversion.Contract.LevelDevice
{
    /// <summary>
    ///     Level conversion command
    /// </summary>
    public class LevelConversionInfo : IConversionInfo
    {
        #region Properties

        /// <summary>
        ///     Level conversion command name
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        ///     Level conversion command value
        /// </summary>
        public string Value { get; set; }

        #endregion
    }
}
