namespace HMI.Core.Infrastructure.DeviceAccess
{
    /// <summary>
    /// Enumeration to specify the update reason.
    /// </summary>
    public enum DataModelUpdateReason
    {
        /// <summary>
        /// Default.
        /// </summary>
        Default,

        /// <summary>
        /// Read Device.
        /// </summary>
        ReadDevice,

        /// <summary>
        /// Write Device.
        /// </summary>
        WriteDevice,

        /// <summary>
        /// Edit.
        /// </summary>
        Edit,

        /// <summary>
        /// Load File.
        /// </summary>
        LoadFile,

        /// <summary>
        /// Save File.
        /// </summary>
        SaveFile,

        /// <summary>
        /// Apply.
        /// </summary>
        ApplyData,

        /// <summary>
        /// General.
        /// </summary>
        General,

        /// <summary>
        /// Connection state changed.
        /// </summary>
        ConnectionStateChanged,

        /// <summary>
        /// Communication Setup.
        /// </summary>
        CommunicationSet
    }
}
