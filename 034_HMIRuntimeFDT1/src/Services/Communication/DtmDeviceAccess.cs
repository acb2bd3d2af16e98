/*
 * Bundles a device's online and offline access behind IDeviceAccess. Online access is built from
 * the communication wrapper and the connection state. Offline access is built from the data model
 * backend, which is then given the offline object as a listener.
 */
using System;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Runtime.FDT1.Services.Communication.Offline;
using HMI.Runtime.FDT1.Services.Communication.Offline.Gateway;
using HMI.Runtime.FDT1.Services.Communication.Online;

namespace HMI.Runtime.FDT1.Services.Communication
{
    [Serializable]
    public class DtmDeviceAccess : IDeviceAccess
    {
        private readonly DtmOfflineAccess _dtmOfflineAccess;
        private readonly DtmOnlineAccess _dtmOnlineAccess;

        public IOfflineAccess OfflineAccess
        {
            get { return _dtmOfflineAccess; }
        }

        public IOnlineAccess OnlineAccess
        {
            get { return _dtmOnlineAccess; }
        }

        public IDtmCommunicationWrapper DtmCommunicationWrapper
        {
            get;
            // The internal setters allow the wrapper and the backend to be replaced later. The
            // online and offline access objects keep whatever they received in the constructor.
            internal set;
        }

        public IDtmDataModelBackend DtmDataModelBackend
        {
            get;
            internal set;
        }

        public DtmDeviceAccess(IDtmCommunicationWrapper dtmCommunication, IDtmDataModelBackend dtmDataModelBackend, DtmDeviceConnectionState connectionState)
        {
            DtmCommunicationWrapper = dtmCommunication;
            DtmDataModelBackend = dtmDataModelBackend;

            _dtmOnlineAccess = new DtmOnlineAccess(dtmCommunication, connectionState);
            _dtmOfflineAccess = new DtmOfflineAccess(dtmDataModelBackend);
            // Registration happens only after the offline access has been fully constructed. The
            // backend must not be null, because AddListener is called on it directly.
            dtmDataModelBackend.AddListener(_dtmOfflineAccess);
        }
    }
}
