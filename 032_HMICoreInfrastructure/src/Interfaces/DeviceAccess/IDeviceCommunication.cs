namespace HMI.Core.Infrastructure.Interfaces.DeviceAccess
{
    using System;
    using System.Collections.Generic;
    using HMI.Core.Infrastructure.DeviceAccess;

    /// <summary>
    /// Represents the device communication interface.
    /// </summary>
    public interface IDeviceCommunication
    {
        /// <summary>
        /// Read Command to read data from device and update the data to the HMI.
        /// </summary>
        /// <param name="argumentsToRead">Array of arguments to read.</param>
        /// <param name="operationCompletedCallback">Callback to call after completion.</param>
        /// <param name="maxAge">Maximum Age in ms.</param>
        /// <param name="pluginId">Plugin id.</param>
        void ReadAsync(IEnumerable<IArgument> argumentsToRead, ReadRequestCompleted operationCompletedCallback, int maxAge, string pluginId = null);

        /// <summary>
        /// Write Command to write data to device and read the written/stored data to the HMI.
        /// </summary>
        /// <param name="argumentsToWrite">Array of arguments to write.</param>
        /// <param name="operationCompletedCallback">Callback to call after completion.</param>
        /// <param name="pluginId">Plugin id.</param>
        void WriteAsync(IEnumerable<IArgument> argumentsToWrite, WriteRequestCompleted operationCompletedCallback, string pluginId = null);

        /// <summary>
        /// Stage Write Command to stage data to the device.
        /// </summary>
        /// <param name="argumentsToWrite">Array of arguments to write.</param>
        /// <param name="operationCompletedCallback">Callback to call after completion.</param>
        /// <param name="pluginId">Plugin id.</param>
        /// <param name="stagingOptions">Staging options.</param>
        void StageWrite(IEnumerable<IArgument> argumentsToWrite, WriteRequestCompleted operationCompletedCallback, string pluginId, StagingOptions stagingOptions);

        /// <summary>
        /// Commit the staged transactions to the device.
        /// </summary>
        /// <param name="pluginId">Plugin id.</param>
        void CommitStagedTransactions(string pluginId);

        /// <summary>
        /// Discard transactions.
        /// </summary>
        /// <param name="pluginId">Id of plugin whose transactions are to be discarded.</param>
        /// <param name="allowNotifications">Raise DataModelUpdate with a general reason.</param>
        void DiscardTransactions(string pluginId, bool allowNotifications = true);

        /// <summary>
        /// Gets Staged Transactions count of the plugin.
        /// </summary>
        /// <param name="pluginId">Plugin id.</param>
        /// <returns>Number of staged transactions.</returns>
        int GetStagedTransactionsCount(string pluginId);

        /// <summary>
        /// Gets read/write transactions count of the plugin.
        /// </summary>
        /// <param name="pluginId">Plugin id.</param>
        /// <returns>Number of read/write transactions.</returns>
        int GetPendingTransactionsCount(string pluginId);

        /// <summary>
        /// Event raised when Staged Transactions changed in terms of count.
        /// </summary>
        event EventHandler<PluginEventArgs> StagedTransactionsChanged;

        /// <summary>
        /// Event raised when Communication started.
        /// </summary>
        event EventHandler<PluginEventArgs> CommunicationStarted;

        /// <summary>
        /// Event raised when Communication ended.
        /// </summary>
        event EventHandler<PluginEventArgs> CommunicationEnded;

        /// <summary>
        /// Create subscriptions.
        /// </summary>
        /// <param name="monitoredArguments">List of monitored items.</param>
        /// <param name="subscriptionCallback">Argument result callback.</param>
        /// <param name="fastestUpdateRate">Fastest update rate.</param>
        /// <param name="notifyOnDataChange">Notify once data changed.</param>
        /// <returns>Subscription id.</returns>
        Guid CreateSubscription(IEnumerable<IArgument> monitoredArguments, SubscriptionDataChanged subscriptionCallback, int fastestUpdateRate, bool notifyOnDataChange = true);

        /// <summary>
        /// Cancels subscription.
        /// </summary>
        /// <param name="subscriptionId">Subscription id to cancel.</param>
        void CancelSubscription(Guid subscriptionId);

        /// <summary>
        /// Disconnects the device.
        /// </summary>
        void OnDeviceDisconnected();
    }
}
