/*
 * Runs device transactions strictly one at a time. Reads and writes are wrapped in transaction
 * objects and queued in arrival order. The next transaction starts only when the active one
 * reports completion. The handler is the observer of every transaction it creates, so
 * TransactionCompleted clears the active slot and pulls the next queued item.
 */
using System;
using System.Collections.Generic;
using HMI.Core;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Runtime.Utils;

namespace HMI.Runtime.FDT1.Services.Communication.Online
{
    [Serializable]
    internal class DtmDeviceTransactionsHandler : IDtmDeviceTransactionsHandler, IDtmDeviceTransactionStatusObserver
    {
        private readonly IDtmCommunicationWrapper _deviceCommunication;
        private readonly Queue<DtmDeviceTransaction> pendingDeviceTransactions = new Queue<DtmDeviceTransaction>();
        /// <summary>
        /// Null while idle. It is set under the queue lock when a transaction is dequeued and
        /// cleared in TransactionCompleted.
        /// </summary>
        private DtmDeviceTransaction activeDeviceTransaction;
  
        internal DtmDeviceTransactionsHandler(IDtmCommunicationWrapper communication)
        {
            _deviceCommunication = communication;
        }

        /// <summary>
        /// Enqueuing and starting are separate steps. PerformTransaction either starts this
        /// transaction or leaves it waiting behind the active one.
        /// </summary>
        public void CreateReadTransaction(IList<DtmTransactionArgument> transactionArguments, ReadRequestCompleted readOperationCompletedCallback)
        {
            Logger.Info(string.Format("{0} : {1}", "DtmDeviceTransactionsHandler", "CreateReadTransaction"));
            lock (pendingDeviceTransactions)
                pendingDeviceTransactions.Enqueue(new DtmDeviceReadTransaction(transactionArguments, _deviceCommunication, readOperationCompletedCallback, this));
            PerformTransaction();
        }

        /// <summary>
        /// Same path as reads, with a write transaction in the queue.
        /// </summary>
        public void CreateWriteTransaction(IList<DtmTransactionArgument> transactionArguments, WriteRequestCompleted operationCompletedCallback)
        {
            Logger.Info(string.Format("{0} : {1}", "DtmDeviceTransactionsHandler", "CreateWriteTransaction"));
            lock (pendingDeviceTransactions)
                pendingDeviceTransactions.Enqueue(new DtmDeviceWriteTransaction(transactionArguments, _deviceCommunication, operationCompletedCallback, this));
            PerformTransaction();
        }

        /// <summary>
        /// Starts the next transaction only when none is active. The queue and the active field
        /// are guarded by a lock on the queue, since timer threads and device callbacks reach this method.
        /// </summary>
        private void PerformTransaction()
        {
            DtmDeviceTransaction nextTransaction;
            lock (pendingDeviceTransactions)
            {
                if ((activeDeviceTransaction != null) || (pendingDeviceTransactions.Count == 0))
                    return;
                activeDeviceTransaction = pendingDeviceTransactions.Dequeue();
                nextTransaction = activeDeviceTransaction;
            }
            // Called outside the lock. A transaction that fails at once finishes inside this call
            // and reaches PerformTransaction again through TransactionCompleted, which starts the
            // next one.
            nextTransaction.StartTransaction();
        }

        /// <summary>
        /// The success flag is ignored. A failed transaction releases the queue just like a
        /// successful one, and the failure reaches the caller through the transaction's own
        /// callback.
        /// </summary>
        public void TransactionCompleted(bool success)
        {
            Logger.Info(string.Format("{0} : {1}", "DtmDeviceTransactionsHandler", "TransactionCompleted"));
            lock (pendingDeviceTransactions)
                activeDeviceTransaction = null;
            PerformTransaction();
        }
    }
}
