/*
 * Serves offline data-model access by handing reads and writes to the shared transactions handler,
 * after rejecting null inputs. Writes carry no completion callback, and the external-update event
 * keeps no subscribers.
 */
using System.Collections.Generic;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Runtime.FDI.Services.Communication.Online;
using HMI.Runtime.Utils.Services.Communication;

namespace HMI.Runtime.FDI.Services.Communication.Offline
{
    internal class FdiOfflineAccess : IOfflineAccess
    {
        private readonly IFdiDeviceTransactionsHandler _transactionsHandler;

        public FdiOfflineAccess(IFdiDeviceTransactionsHandler transactionsHandler)
        {
            _transactionsHandler = transactionsHandler;
        }

        public void WriteDataToDataModel(IEnumerable<IArgument> updatedArguments)
        {
            CommunicationArgsChecker.ThrowIfNull(updatedArguments, "Input arguments cannot be null");
            // Passes false as the final flag, where the online write passes true. It also passes
            // no callback, so the write's outcome is not reported back to the caller.
            _transactionsHandler.CreateWriteTransaction(updatedArguments, null, false);
        }

        public void ReadDataFromDataModel(IEnumerable<IArgument> argumentsToRead, ReadRequestCompleted operationCompletedCallback)
        {
            CommunicationArgsChecker.ThrowIfNull(argumentsToRead, "Input arguments cannot be null");
            CommunicationArgsChecker.ThrowIfNull(operationCompletedCallback, "Read request completed callback cannot be null");
            // Reads with a maxAge of 0 and the same false flag as the offline write.
            _transactionsHandler.CreateReadTransaction(argumentsToRead, operationCompletedCallback, 0, false);
        }

        public event System.EventHandler<DataModelUpdatedEventArgs> DataModelUpdatedFromExternalSource
        {
            // Handlers are discarded, so subscribers are never called.
            add { }
            remove { }
        }
    }
}
