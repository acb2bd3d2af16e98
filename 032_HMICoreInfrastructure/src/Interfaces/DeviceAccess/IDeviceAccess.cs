namespace HMI.Core.Infrastructure.Interfaces.DeviceAccess
{
    /// <summary>
    /// Represents the DeviceAccess interface.
    /// </summary>
    public interface IDeviceAccess
    {
        /// <summary>
        /// Gets the offline access class.
        /// </summary>
        IOfflineAccess OfflineAccess { get; }

        /// <summary>
        /// Gets the online access class.
        /// </summary>
        IOnlineAccess OnlineAccess { get; }
    }
}
