namespace Conversion.Contract.LevelDevice.FF
{
    /// <summary>
    ///     Contains all needed info to Renew command operation.
    /// </summary>
    public class RenewTypeInfo
    {
        #region Properties

        /// <summary>
        ///     Contains key to get message to display
        /// </summary>
        public string ResourceKey { get; set; }

        /// <summary>
        ///     Contains command value to send.
        /// </summary>
        public string CommandValue { get; set; }

        #endregion
    }
}
