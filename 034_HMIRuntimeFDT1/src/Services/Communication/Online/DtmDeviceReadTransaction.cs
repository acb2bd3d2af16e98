/*
 * Read form of a device transaction. It sends the communication ids of all its arguments as one
 * group read. When the base class finishes the transaction, it hands a result list back through
 * the stored callback.
 */
using System;
using System.Collections.Generic;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;

namespace HMI.Runtime.FDT1.Services.Communication.Online
{
    [Serializable]
    internal class DtmDeviceReadTransaction : DtmDeviceTransaction
    {
        public ReadRequestCompleted OperationCompletedCallback { get; private set; }

        public DtmDeviceReadTransaction(IList<DtmTransactionArgument> transactionArguments, IDtmCommunicationWrapper dtmCommunication,
            ReadRequestCompleted operationCompletedCallback, IDtmDeviceTransactionStatusObserver statusObserver) : base(transactionArguments, dtmCommunication, statusObserver)
        {
            OperationCompletedCallback = operationCompletedCallback;
        }
        
        /// <summary>
        /// Builds the id array in list order, so arguments [A, B] produce the request
        /// [A.CommunicationId, B.CommunicationId]. The return value only says whether a
        /// communication object accepted the request.
        /// </summary>
        public override bool ExecuteTransaction()
        {
            var itemsToRead = new string[transactionArguments.Count];
            var index = 0;
            foreach (var transactionArgument in transactionArguments)
            {
                itemsToRead[index++] = transactionArgument.Identifier.CommunicationId;
            }
            return dtmCommunication.ReadItems(itemsToRead);
        }

        /// <summary>
        /// Produces exactly one result per argument, in argument order, whatever the outcome, so
        /// callers can pair results with inputs by position.
        /// </summary>
        protected override void OnTransactionFinished(bool completedSuccessfully)
        {
            IList<ArgumentResult> resultArguments = new List<ArgumentResult>();

            foreach (var transactionArgument in transactionArguments)
            {
                ArgumentResult resultArgument;
                if (completedSuccessfully)
                {
                    resultArgument = transactionArgument.Result;
                }
                else
                {
                    // On failure every argument gets a new invalid result, and any results
                    // collected so far are discarded.
                    resultArgument = new ArgumentResult(transactionArgument.Identifier.CommunicationId, null, false, "Device communication error");
                }
                resultArguments.Add(resultArgument);
            }

            // The callback is called without a null check, so the transaction must be created with
            // one. Success means only that every argument received a response. Each result's
            // IsValid still says whether that item was read correctly.
            OperationCompletedCallback(resultArguments, 
                completedSuccessfully ? RequestStatus.Success : RequestStatus.Failure);
        }
    }
}
