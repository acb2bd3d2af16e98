/*
 * Builds the FDI-backed device access. A progress reporter is created from the frame and passed to
 * a single transaction handler. That handler is then shared by the offline and online access
 * objects, so both route their requests through it. The constructor order matters: the progress
 * reporter must exist before the handler, and the handler before the two access objects.
 */
using Fdi.Frame;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Runtime.FDI.Services.Communication.Offline;
using HMI.Runtime.FDI.Services.Communication.Online;

namespace HMI.Runtime.FDI.Services.Communication
{
    public class FdiDeviceAccess : IDeviceAccess
    {
        private readonly IFdiDeviceTransactionsHandler _transactionsHandler;

        private ICommunicationProgress communicationProgress;

        public IOfflineAccess OfflineAccess { get; private set; }
        public IOnlineAccess OnlineAccess { get; private set; }

        public FdiDeviceAccess(Fdi.DeviceAccess.IDeviceAccess deviceAccess, IFrame frame)
        {
            communicationProgress = new CommunicationProgress(frame);
            // The handler is the only link between the two access objects and the FDI device
            // access, so offline and online requests queue through the same instance.
            _transactionsHandler = new FdiDeviceTransactionsHandler(deviceAccess, communicationProgress);
            OfflineAccess = new FdiOfflineAccess(_transactionsHandler);
            OnlineAccess = new FdiOnlineAccess(_transactionsHandler);
        }

    }
}
