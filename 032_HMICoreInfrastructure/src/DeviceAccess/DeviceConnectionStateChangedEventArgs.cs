namespace HMI.Core.Infrastructure.DeviceAccess
{
    using System;

    /// <summary>
    /// Represents the connection status change arguments.
    /// </summary>
    [Serializable]
    public class DeviceConnectionStateChangedEventArgs : EventArgs
    {
        /// <summary>
        /// Gets or sets a value indicating whether the device is connected.
        /// </summary>
        public bool Online { get; set; }
    }
}
