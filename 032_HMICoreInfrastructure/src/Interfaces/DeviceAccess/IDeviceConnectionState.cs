namespace HMI.Core.Infrastructure.Interfaces.DeviceAccess
{
    using System;
    using HMI.Core.Infrastructure.DeviceAccess;

    /// <summary>
    /// Represents the device connection state interface.
    /// </summary>
    public interface IDeviceConnectionState
    {
        /// <summary>
        /// Gets a value indicating whether the device is online.
        /// </summary>
        bool Online { get; }

        /// <summary>
        /// Event for device connection state change.
        /// </summary>
        event EventHandler<DeviceConnectionStateChangedEventArgs> DeviceConnectionStateChaged;
    }
}
