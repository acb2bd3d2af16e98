/*
 * Batches a write of several arguments into one DTM group request and turns the outcome into the
 * callback the caller passed. ExecuteTransaction and OnTransactionFinished override the steps of
 * the base DtmDeviceTransaction, which also holds the argument list, the communication wrapper and
 * the status observer.
 */
using System;
using System.Collections.Generic;
using HMI.Core.Infrastructure.DeviceAccess;

namespace HMI.Runtime.FDT1.Services.Communication.Online
{
    [Serializable]
    internal class DtmDeviceWriteTransaction : DtmDeviceTransaction
    {
        public WriteRequestCompleted OperationCompletedCallback { get; private set; }

        public DtmDeviceWriteTransaction(IList<DtmTransactionArgument> transactionArguments, IDtmCommunicationWrapper dtmCommunication,
            WriteRequestCompleted operationCompletedCallback, IDtmDeviceTransactionStatusObserver statusObserver) : base(transactionArguments, dtmCommunication, statusObserver)
        {
            OperationCompletedCallback = operationCompletedCallback;
        }

        /// <summary>
        /// Writes every argument in one group request, each with the value it had when the
        /// transaction was made.
        /// </summary>
        public override bool ExecuteTransaction()
        {
            // The two arrays are parallel: index i of itemsToWrite and of values belong to the
            // same argument, in the list's order.
            var itemsToWrite = new string[transactionArguments.Count];
            var values = new string[transactionArguments.Count];
            var index = 0;
            foreach (var transactionArgument in transactionArguments)
            {
                itemsToWrite[index] = transactionArgument.Identifier.CommunicationId;
                // Convert.ToString turns a null value into an empty string, so an argument without
                // data is written as an empty string.
                values[index++] = Convert.ToString(transactionArgument.Identifier.Data.Value);
            }
            return dtmCommunication.WriteItems(itemsToWrite, values);
        }

        /// <summary>
        /// A null callback reports nothing; a failed write reports every argument as not written.
        /// </summary>
        protected override void OnTransactionFinished(bool completedSuccessfully)
        {
            if (OperationCompletedCallback == null)
            {
                return;
            }
            IList<ArgumentResult> resultArguments = new List<ArgumentResult>();
            foreach (var transactionArgument in transactionArguments)
            {
                // On success each argument's stored Result is passed on as it is; on failure every
                // argument gets a new result with no data, marked not valid, carrying the error
                // text.
                resultArguments.Add(completedSuccessfully ? transactionArgument.Result
                    : new ArgumentResult(transactionArgument.Identifier.CommunicationId, null, false, "Device communication error"));
            }

            // The overall status matches the per-argument results: Success with the stored
            // results, Failure with the error results.
            OperationCompletedCallback(resultArguments,
                completedSuccessfully ? RequestStatus.Success : RequestStatus.Failure);
        }
    }
}
