/*
 * Declares how device reads, writes and browses are queued and how subscriptions are kept, with
 * every result reported back through a callback delegate.
 */
using System;
using System.Collections.Generic;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Runtime.FDI.Services.Communication.Online
{
    /// <summary>
    /// Queues the device transactions and keeps the subscriptions.
    /// </summary>
    public interface IFdiDeviceTransactionsHandler
    {
        void CreateReadTransaction(IEnumerable<IArgument> inputArguments, ReadRequestCompleted readOperationCompletedCallback, int maxAge, bool useOffline);

        void CreateWriteTransaction(IEnumerable<IArgument> inputArguments, WriteRequestCompleted writeOperationCompletedCallback, bool useOffline);

        void CreateBrowseTransaction(BrowseRequestCompleted browseOperationCompletedCallback, bool browseAll);

        /// <summary>
        /// The returned Guid identifies the subscription, and CancelSubscription takes it to end
        /// that subscription.
        /// </summary>
        Guid CreateSubscription(IEnumerable<IArgument> monitoredArguments, SubscriptionDataChanged monitoredDataChangedCallback, uint fastestUpdateRate, bool notifyOnDataChange);

        void CancelSubscription(Guid subscriptionId);
    }
}
