/*
 * Forwards requests to another IDtmCommunicationWrapper and raises that wrapper's three events
 * again as its own, so callers subscribe to this object instead of the inner one. Requests pass
 * straight through together with their return values. Events come back through the base Fire
 * methods, which call each local subscriber separately.
 */
using System;
using HMI.Core.Infrastructure.DeviceAccess;

namespace HMI.Runtime.FDT1.Services.Communication.Online
{
    [Serializable]
    public class DtmCommunicationWrapperProxy : DtmCommunicationWrapperBase
    {
        private readonly IDtmCommunicationWrapper _dtmCommunicationWrapper;
        /// <summary>
        /// The inner wrapper must not be null, because its events are subscribed here without a
        /// check. These subscriptions are not removed anywhere in this class.
        /// </summary>
        public DtmCommunicationWrapperProxy(IDtmCommunicationWrapper dtmCommunicationWrapper)
            :base()
        {
            _dtmCommunicationWrapper = dtmCommunicationWrapper;
            _dtmCommunicationWrapper.ReadCompleted += DtmCommunicationWrapperReadCompleted;
            _dtmCommunicationWrapper.WriteOperationCompleted += DtmCommunicationWrapperWriteOperationCompleted;
            _dtmCommunicationWrapper.OperationError += DtmCommunicationWrapperOperationError;
        }

        /// <summary>
        /// Passes the inner event's arguments on unchanged, but the sender becomes this proxy.
        /// </summary>
        public void DtmCommunicationWrapperReadCompleted(object sender, DtmArgumentResultEventArgs e)
        {
            FireReadCompletedEvent(e);
        }

        public void DtmCommunicationWrapperWriteOperationCompleted(object sender, DtmArgumentResultEventArgs e)
        {
            FireWriteOperationCompletedEvent(e);
        }

        public void DtmCommunicationWrapperOperationError(object sender, EventArgs e)
        {
            FireOperationErrorEvent();
        }

        public override bool ReadItems(string[] communicationItems)
        {
            return _dtmCommunicationWrapper.ReadItems(communicationItems);
        }

        public override bool WriteItems(string[] communicationItems, string[] values)
        {
            return _dtmCommunicationWrapper.WriteItems(communicationItems, values);
        }

        public override void AbortAll()
        {
            _dtmCommunicationWrapper.AbortAll();
        }

        /// <summary>
        /// Forwards the detach to the inner wrapper. This proxy's own handlers on the inner wrapper
        /// stay attached.
        /// </summary>
        public override void DetachCommunication()
        {
            if (_dtmCommunicationWrapper == null)
                return;

            _dtmCommunicationWrapper.DetachCommunication();
        }
    }
}
