using System;
using MIDETRA.DTM.PrivateFunctions;

namespace HMI.Runtime.FDT1.Services.Communication.Online
{
    /// <summary>
    /// The DTM's device communication as the HMI transactions see it: group reads and writes whose
    /// answers come back as events, one per communication item.
    /// </summary>
    public interface IDtmCommunicationWrapper
    {
        bool ReadItems(string[] communicationItems);
        bool WriteItems(string[] communicationItems, string[] values);
        void AbortAll();
        void DetachCommunication();
        void TryLateInitilize(ICommunication communication);

        event EventHandler<DtmArgumentResultEventArgs> ReadCompleted;
        event EventHandler<DtmArgumentResultEventArgs> WriteOperationCompleted;
        event EventHandler<EventArgs> OperationError;
    }

    /// <summary>
    /// The device's answer for one communication item.
    /// </summary>
    [Serializable]
    public class DtmArgumentResultEventArgs : EventArgs
    {
        public DtmArgumentResultEventArgs(HMI.Core.Infrastructure.DeviceAccess.ArgumentResult result)
        {
            Result = result;
        }

        public HMI.Core.Infrastructure.DeviceAccess.ArgumentResult Result { get; private set; }
    }
}
