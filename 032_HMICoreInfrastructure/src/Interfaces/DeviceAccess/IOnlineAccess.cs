namespace HMI.Core.Infrastructure.Interfaces.DeviceAccess
{
    /// <summary>
    /// Represnts the online access handler.
    /// </summary>
    public interface IOnlineAccess
    {
        /// <summary>
        /// Gets the device information.
        /// </summary>
        IDeviceInfo DeviceInfo { get; }

        /// <summary>
        /// Gets the connection state.
        /// </summary>
        IDeviceConnectionState ConnectionState { get; }

        /// <summary>
        /// Gets the device communication.
        /// </summary>
        IDeviceCommunication DeviceCommunication { get; }
    }
}
