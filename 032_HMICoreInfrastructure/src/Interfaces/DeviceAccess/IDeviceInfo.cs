namespace HMI.Core.Infrastructure.Interfaces.DeviceAccess
{
    /// <summary>
    /// Represnts the device info interface.
    /// </summary>
    public interface IDeviceInfo
    {
        /// <summary>
        /// Gets current device name.
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Gets current device image.
        /// </summary>
        string Image { get; }
    }
}
