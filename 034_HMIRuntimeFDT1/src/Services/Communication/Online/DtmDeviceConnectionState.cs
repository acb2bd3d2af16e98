/*
 * Holds a device's online flag and notifies subscribers when it changes. Setting Online to a new
 * value stores it and raises DeviceConnectionStateChaged once, with each handler run through its
 * own SafeCall.Execute call. Setting the same value again raises nothing.
 */
using System;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Runtime.Utils;

namespace HMI.Runtime.FDT1.Services.Communication.Online
{
    [Serializable]
    public class DtmDeviceConnectionState : MarshalByRefObject, IDeviceConnectionState
    {
        private bool online;
        /// <summary>
        /// Overridden by DtmDeviceConnectionStateProxy, which reads the flag from a wrapped state
        /// and ignores sets.
        /// </summary>
        public virtual bool Online
        {
            get { return online; }
            set
            {
                if (online == value) return;
                
                online = value;

                OnDeviceConnectionStateChaged(new DeviceConnectionStateChangedEventArgs() { Online = online });
            }
        }

        public event EventHandler<DeviceConnectionStateChangedEventArgs> DeviceConnectionStateChaged;

        /// <summary>
        /// Protected so a subclass can raise the event for changes it learns about elsewhere. Every
        /// handler receives the same args object.
        /// </summary>
        protected void OnDeviceConnectionStateChaged(DeviceConnectionStateChangedEventArgs args)
        {
            if (DeviceConnectionStateChaged == null) return;

            foreach (var @delegate in DeviceConnectionStateChaged.GetInvocationList())
            {
                var handler = (EventHandler<DeviceConnectionStateChangedEventArgs>)@delegate;
                SafeCall.Execute(() => handler(this, args), "OnDeviceConnectionStateChaged", "Failed to fire!");
            }
        }

        /// <summary>
        /// A null lease keeps the remoted object alive for as long as remote callers hold it.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            return null;
        }
    }
}
