/*
 * Reports the device as always online. Handlers added to the connection-state event are discarded,
 * so no state change is ever announced.
 */
using System;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;

namespace HMI.Runtime.FDI.Services.Communication.Online
{
    internal class FdiDeviceConnectionState : IDeviceConnectionState
    {
        public event EventHandler<DeviceConnectionStateChangedEventArgs> DeviceConnectionStateChaged
        {
            add { }
            remove { }
        }

        public bool Online
        {
            get { return true; }
        }
    }
}
