using System;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;

namespace HMI.Runtime.FDT1.Services.Communication.Online
{
    /// <summary>
    /// The device through the DTM's communication: its connection state and the read/write
    /// service. The DTM tells nothing about the device itself, so there is no device info.
    /// </summary>
    [Serializable]
    public class DtmOnlineAccess : IOnlineAccess
    {
        public DtmOnlineAccess(IDtmCommunicationWrapper dtmCommunication, DtmDeviceConnectionState connectionState)
        {
            ConnectionState = connectionState;
            DeviceCommunication = new DtmDeviceCommunication(dtmCommunication);
        }

        public IDeviceInfo DeviceInfo
        {
            get { return null; }
        }

        public IDeviceConnectionState ConnectionState { get; private set; }

        public IDeviceCommunication DeviceCommunication { get; private set; }
    }
}
