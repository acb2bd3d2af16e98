/*
 * Implements device access on top of a DTM communication wrapper. Reads and writes are validated,
 * turned into DtmTransactionArgument lists and queued with a single transactions handler, which
 * runs them one after another. Subscriptions are polling objects kept in a list and found by Guid,
 * and each one queues repeated reads on that same handler. Staging is not supported: StageWrite
 * writes immediately, and the staging and counting members do nothing or return zero. The three
 * declared events are not raised in this class.
 */
using System;
using System.Collections.Generic;
using HMI.Core;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure;
using HMI.Runtime.Utils.Services.Communication;

namespace HMI.Runtime.FDT1.Services.Communication.Online
{
    [Serializable]
    public class DtmDeviceCommunication : IDeviceCommunication
    {
        /// <summary>
        /// One handler per instance, so reads, writes and subscription polls made through this
        /// object share one queue and run in turn.
        /// </summary>
        private readonly IDtmDeviceTransactionsHandler _transactionsHandler;
        private readonly IList<DtmDeviceSubscription> _activeDeviceSubscriptions = new List<DtmDeviceSubscription>(); 

        public event EventHandler<PluginEventArgs> CommunicationStarted;
        public event EventHandler<PluginEventArgs> CommunicationEnded;
        public event EventHandler<PluginEventArgs> StagedTransactionsChanged;

        public DtmDeviceCommunication(IDtmCommunicationWrapper communicationWrapper)
        {
            _transactionsHandler = new DtmDeviceTransactionsHandler(communicationWrapper);
        }

        /// <summary>
        /// A null callback throws. Invalid arguments are reported through the callback as a null
        /// result list with Failure, and nothing is queued. maxAge and pluginId are not used.
        /// </summary>
        public void ReadAsync(IEnumerable<IArgument> argumentsToRead, ReadRequestCompleted operationCompletedCallback, int maxAge, string pluginId = null)
        {
            CommunicationArgsChecker.ThrowIfNull(operationCompletedCallback, "Read request completed callback cannot be null");

            if (!CommunicationArgsChecker.ValidateArguments(argumentsToRead))
            {
                if (operationCompletedCallback != null)
                {
                    operationCompletedCallback(null, RequestStatus.Failure);
                }
                return;
            }

            _transactionsHandler.CreateReadTransaction(CreateTransactionArguments(argumentsToRead), operationCompletedCallback);
        }

        /// <summary>
        /// Unlike ReadAsync, there is no null check on the callback here. For invalid arguments the
        /// callback is called only if it is present.
        /// </summary>
        public void WriteAsync(IEnumerable<IArgument> argumentsToWrite, WriteRequestCompleted operationCompletedCallback, string pluginId = null)
        {
            if (!CommunicationArgsChecker.ValidateArguments(argumentsToWrite))
            {
                if (operationCompletedCallback != null)
                {
                    operationCompletedCallback(null, RequestStatus.Failure);
                }
                return;
            }
            _transactionsHandler.CreateWriteTransaction(CreateTransactionArguments(argumentsToWrite), operationCompletedCallback);
        }

        /// <summary>
        /// Returns the new subscription's Id, which CancelSubscription needs. fastestUpdateRate
        /// becomes the timer interval in milliseconds after a cast to uint.
        /// </summary>
        public Guid CreateSubscription(IEnumerable<IArgument> inputArguments, SubscriptionDataChanged subscriptionCallback, int fastestUpdateRate, bool notifyOnDataChange)
        {
            CommunicationArgsChecker.ThrowIfNull(inputArguments, "Input arguments cannot be null");
            CommunicationArgsChecker.ThrowIfNull(subscriptionCallback, "Subscription completed callback cannot be null");

            // With notifyOnDataChange set, the subscription gets the input arguments as a baseline
            // and reports only changed values. Without it, every successful poll reports all
            // results. For example, inputs A="1" and B="2" with a poll reading A=1 and B=3 report
            // only B.
            var activeMonitoredDeviceSubscription = new DtmDeviceSubscription(_transactionsHandler, 
                CreateTransactionArguments(inputArguments), 
                notifyOnDataChange ? inputArguments : null,
                subscriptionCallback, (uint) fastestUpdateRate);

            _activeDeviceSubscriptions.Add(activeMonitoredDeviceSubscription);
            // Polling starts here, and the first read is queued when the timer first elapses, one
            // interval later.
            activeMonitoredDeviceSubscription.Subscribe();
            return activeMonitoredDeviceSubscription.Id;
        }

        /// <summary>
        /// Stops the timer and removes the first subscription with this Id. Returning right after
        /// the removal keeps the running enumeration from continuing over the changed list. An
        /// unknown Id is ignored.
        /// </summary>
        public void CancelSubscription(Guid subscriptionId)
        {
            foreach (var monitoredSubscription in _activeDeviceSubscriptions)
            {
                if (!monitoredSubscription.Id.Equals(subscriptionId)) continue;

                monitoredSubscription.Unsubscribe();
                _activeDeviceSubscriptions.Remove(monitoredSubscription);
                return;
            }
        }

        /// <summary>
        /// Wraps each argument in input order. DtmDeviceSubscription relies on this order when it
        /// pairs read results with its inputs by position.
        /// </summary>
        internal static IList<DtmTransactionArgument> CreateTransactionArguments(IEnumerable<IArgument> inputArguments)
        {
            IList<DtmTransactionArgument> transactionArguments = new List<DtmTransactionArgument>();
            foreach (var inputArgument in inputArguments)
            {
                transactionArguments.Add(new DtmTransactionArgument(inputArgument));
            }
            return transactionArguments;
        }

        /// <summary>
        /// Does nothing, so running subscriptions keep their timers.
        /// </summary>
        public void StopPlugin(string pluginName = null)
        {
        }

        /// <summary>
        /// stagingOptions is ignored, and the write is sent at once through WriteAsync.
        /// </summary>
        public void StageWrite(IEnumerable<IArgument> argumentsToWrite, WriteRequestCompleted operationCompletedCallback,
                               string pluginId, StagingOptions stagingOptions)
        {
            WriteAsync(argumentsToWrite, operationCompletedCallback, pluginId);
        }

        /// <summary>
        /// No staging queue exists, so these members do nothing or return zero.
        /// </summary>
        public void CommitStagedTransactions(string pluginId) { }
        public int GetStagedTransactionsCount(string pluginId) { return 0; }
        public int GetPendingTransactionsCount(string pluginId) { return 0; }
        public void DiscardTransactions(string pluginId, bool allowNotifications = true) { }
        public void OnDeviceDisconnected() { }
    }
}
