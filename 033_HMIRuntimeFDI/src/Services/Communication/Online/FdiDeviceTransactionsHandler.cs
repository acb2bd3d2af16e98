/*
 * Runs read, write and browse transactions on one device access one at a time in arrival order.
 * Each Create call queues a transaction, and PerformTransaction starts the oldest queued one only
 * when none is active. When the active transaction raises TransactionFinished, the handler
 * detaches, clears the progress flag and the active slot, and starts the next one. Subscriptions
 * are handled separately: they are created, subscribed at once and kept in a list until cancelled
 * by Id.
 */
using System;
using System.Collections.Generic;

using Fdi.DeviceAccess;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Runtime.FDI.Services.Communication.Online
{
    internal class FdiDeviceTransactionsHandler : IFdiDeviceTransactionsHandler
    {
        #region Private members

        private readonly IDeviceAccess _deviceAccess;

        /// <summary>
        /// IsActive is set true before each transaction starts and false when it finishes.
        /// </summary>
        private ICommunicationProgress _communicationProgress;

        /// <summary>
        /// Null means idle; read and written under the lock on _pendingDeviceTransactions together
        /// with the queue.
        /// </summary>
        private FdiDeviceTransaction _activeDeviceTransaction;
        /// <summary>
        /// First-in, first-out: index 0 is the next transaction to start.
        /// </summary>
        private readonly IList<FdiDeviceTransaction> _pendingDeviceTransactions = new List<FdiDeviceTransaction>();

        /// <summary>
        /// Accessed without a lock.
        /// </summary>
        private readonly IList<IFdiDeviceSubscription> _activeSubscriptions = new List<IFdiDeviceSubscription>();

        #endregion
        
        #region Constructor

        public FdiDeviceTransactionsHandler(IDeviceAccess deviceAccess, ICommunicationProgress communicationProgress)
        {
            _deviceAccess = deviceAccess;

            _communicationProgress = communicationProgress;
        }

        #endregion

        #region Create Transactions

        /// <summary>
        /// Queues the transaction and then tries to start one; if another is active this call
        /// returns and the queued item waits.
        /// </summary>
        public void CreateReadTransaction(IEnumerable<IArgument> inputArguments, ReadRequestCompleted readOperationCompletedCallback, int maxAge, bool useOffline)
        {
            lock (_pendingDeviceTransactions)
                _pendingDeviceTransactions.Add(new FdiDeviceReadTransaction(inputArguments, _deviceAccess, readOperationCompletedCallback, maxAge, useOffline));
            
            PerformTransaction();
        }

        public void CreateWriteTransaction(IEnumerable<IArgument> inputArguments, WriteRequestCompleted writeOperationCompletedCallback, bool useOffline)
        {
            lock (_pendingDeviceTransactions)
                _pendingDeviceTransactions.Add(new FdiDeviceWriteTransaction(inputArguments, _deviceAccess, writeOperationCompletedCallback, useOffline));

            PerformTransaction();
        }

        public void CreateBrowseTransaction(BrowseRequestCompleted browseOperationCompletedCallback, bool browseAll)
        {
            lock (_pendingDeviceTransactions)
                _pendingDeviceTransactions.Add(new FdiDeviceBrowseTransaction(_deviceAccess, browseOperationCompletedCallback, browseAll));
       
            PerformTransaction();
        }

        #endregion

        #region Create/Cancel Subscriptions

        /// <summary>
        /// Returns Guid.Empty without creating anything when arguments or callback are null;
        /// notifyOnDataChange picks the data-changed kind, otherwise a polling subscription that
        /// also receives this handler.
        /// </summary>
        public Guid CreateSubscription(IEnumerable<IArgument> monitoredArguments, SubscriptionDataChanged monitoredDataChangedCallback, uint fastestUpdateRate, bool notifyOnDataChange)
        {
            if (monitoredArguments == null || monitoredDataChangedCallback == null) return Guid.Empty;

            IFdiDeviceSubscription subscription;

            if (notifyOnDataChange)
            {
                subscription = new FdiDeviceSubscriptionDataChanged(monitoredArguments, _deviceAccess, monitoredDataChangedCallback, fastestUpdateRate, 0);
            }
            else
            {
                subscription = new FdiDeviceSubscriptionPolling(this, monitoredArguments, _deviceAccess, monitoredDataChangedCallback, fastestUpdateRate, 0);
            }

            _activeSubscriptions.Add(subscription);

            subscription.Subscribe();

            return subscription.Id;
        }

        /// <summary>
        /// An unknown Id does nothing; returning right after Remove stops the loop before it
        /// enumerates the modified list.
        /// </summary>
        public void CancelSubscription(Guid subscriptionId)
        {
            foreach (IFdiDeviceSubscription subscription in _activeSubscriptions)
            {
                if (subscription.Id.Equals(subscriptionId))
                {
                    subscription.Unsubscribe();

                    _activeSubscriptions.Remove(subscription);

                    return;
                }
            }
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Example: with A active and B queued, a new C is only queued; when A finishes, B starts
        /// and C waits for B.
        /// </summary>
        private void PerformTransaction()
        {
            FdiDeviceTransaction nextTransaction;
            lock (_pendingDeviceTransactions)
            {
                // The check and the dequeue share one lock, so two concurrent callers cannot both
                // start a transaction.
                if (_activeDeviceTransaction != null || _pendingDeviceTransactions.Count == 0)
                    return;

                _activeDeviceTransaction = _pendingDeviceTransactions[0];

                _pendingDeviceTransactions.Remove(_activeDeviceTransaction);
                nextTransaction = _activeDeviceTransaction;
            }

            // The handler is attached and the transaction started outside the lock.
            nextTransaction.TransactionFinished += TransactionFinishedHandler;

            _communicationProgress.IsActive = true;

            nextTransaction.StartTransaction();
        }

        /// <summary>
        /// May run on a thread-pool thread; the chain of PerformTransaction calls continues until
        /// the queue is empty.
        /// </summary>
        private void TransactionFinishedHandler(object sender, EventArgs args)
        {
            // Detaches from the finished transaction before the slot is cleared, so a later raise
            // from it cannot trigger this handler again.
            _activeDeviceTransaction.TransactionFinished -= TransactionFinishedHandler;

            _communicationProgress.IsActive = false;

            lock (_pendingDeviceTransactions)
                _activeDeviceTransaction = null;

            PerformTransaction();
        }

        #endregion
    }
}
