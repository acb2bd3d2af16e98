/*
 * Mirrors another IDeviceConnectionState. Online is read live from the wrapped object, and that
 * object's change events are raised again to this proxy's own subscribers.
 */
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Runtime.Utils;

namespace HMI.Runtime.FDT1.Services.Communication.Online
{
    public class DtmDeviceConnectionStateProxy  : DtmDeviceConnectionState
    {
        private IDeviceConnectionState connectionState;

        /// <summary>
        /// Each read goes through SafeCall.GetValue. The setter discards the value, so the state
        /// can change only on the wrapped object.
        /// </summary>
        public override bool Online
        {
            get { return SafeCall.GetValue(()=>connectionState.Online, "Online", "Cannot get Online property!"); }
            set {}
        }

        /// <summary>
        /// The wrapped state must not be null, because its event is subscribed at once. That
        /// subscription is not removed anywhere in this class.
        /// </summary>
        public DtmDeviceConnectionStateProxy(IDeviceConnectionState connectionState)
        {
            this.connectionState = connectionState;
            this.connectionState.DeviceConnectionStateChaged += OnConnectionStateChaged;
        }

        public void OnConnectionStateChaged(object sender, DeviceConnectionStateChangedEventArgs e)
        {
            OnDeviceConnectionStateChaged(e);
        }
    }
}
