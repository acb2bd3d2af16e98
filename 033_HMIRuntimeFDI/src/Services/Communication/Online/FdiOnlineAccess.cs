/*
 * Groups online access: an always-online connection state plus an FdiDeviceCommunication over the
 * given transactions handler. Both are created once in the constructor. Asking for DeviceInfo
 * throws NotSupportedException.
 */
using System;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;

namespace HMI.Runtime.FDI.Services.Communication.Online
{
    internal class FdiOnlineAccess : IOnlineAccess
    {
        public IDeviceConnectionState ConnectionState { get; private set; }
        public IDeviceCommunication DeviceCommunication { get; private set; }

        public IDeviceInfo DeviceInfo
        {
            get { throw new NotSupportedException(); }
        }

        public FdiOnlineAccess(IFdiDeviceTransactionsHandler transactionsHandler)
        {
            ConnectionState = new FdiDeviceConnectionState();
            DeviceCommunication = new FdiDeviceCommunication(transactionsHandler);
        }
    }
}
