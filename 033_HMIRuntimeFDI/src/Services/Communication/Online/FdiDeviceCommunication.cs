using System;
using System.Collections.Generic;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Runtime.Utils.Services.Communication;
using Fdi;

namespace HMI.Runtime.FDI.Services.Communication.Online
{
    /// <summary>
    /// Online implementation of IDeviceCommunication. Reads, writes, browses and subscriptions are
    /// all handed to the transactions handler. Staging is not supported.
    /// </summary>
    public class FdiDeviceCommunication : IDeviceCommunication
    {
        private readonly IFdiDeviceTransactionsHandler _transactionsHandler;

        /// <summary>
        /// Constructor for FDI communication
        /// </summary>
        /// <param name="transactionsHandler">FDI device transactions handler. It handles all communication transaction operations</param>
        public FdiDeviceCommunication(IFdiDeviceTransactionsHandler transactionsHandler)
        {
            _transactionsHandler = transactionsHandler;
        }

        /// <summary>
        /// Method that executes a read request (the read is performed asynchronously)
        /// This method will be called when using the communication read buffer
        /// </summary>
        /// <param name="argumentsToRead">The input arguments - to be read from FDI model</param>
        /// <param name="operationCompletedCallback">End operation callback</param>
        /// <param name="maxAge">The age value which will be more tolerant to read operations.
        /// If the value in the device is older than this number, then a read is performed, otherwise the value is stored and is valid.
        /// This parameter takes two special values (-2 and 0).</param>
        /// <param name="pluginId">Plugin identifier</param>
        /// <remarks>Note: the read buffer controls access to this method, so the operationCompletedCallback is always called after the read operation succeeds are fails</remarks>
        public void ReadAsync(IEnumerable<IArgument> argumentsToRead, ReadRequestCompleted operationCompletedCallback, int maxAge, string pluginId = null)
        {
            // -1 is replaced by a 250 ms tolerance before the value is passed on. Other values,
            // including the special -2 and 0, pass through unchanged.
            if (maxAge == -1)
            {
                maxAge = 250;
            }

            Core.Logger.Debug(string.Format("{0}.{1}(): maxAge={2}", typeof(FdiDeviceCommunication).Name, "ReadAsync", maxAge));
            CommunicationArgsChecker.ThrowIfNull(argumentsToRead, "Input arguments cannot be null");
            CommunicationArgsChecker.ThrowIfNull(operationCompletedCallback, "Read request completed callback cannot be null");

            // The last argument selects online elements for the read.
            _transactionsHandler.CreateReadTransaction(argumentsToRead, operationCompletedCallback, maxAge, true);
        }

        /// <summary>
        /// Method that executes a browse request asynchronously
        /// </summary>
        /// <param name="operationCompletedCallback">End operation callback</param>
        /// <param name="browseAll">Flag to browse all nodes</param>
        public void BrowseAsync(BrowseRequestCompleted operationCompletedCallback, bool browseAll)
        {
            CommunicationArgsChecker.ThrowIfNull(operationCompletedCallback, "Browse request completed callback cannot be null");
            _transactionsHandler.CreateBrowseTransaction(operationCompletedCallback, browseAll);
        }

        /// <summary>
        /// Method that executes write operations asynchronously
        /// </summary>
        /// <param name="argumentsToWrite">The arguments that need to be written</param>
        /// <param name="pluginId">Name of plugin executing the transaction</param>
        /// <param name="operationCompletedCallback">End operation callback</param>
        public void WriteAsync(IEnumerable<IArgument> argumentsToWrite, WriteRequestCompleted operationCompletedCallback, string pluginId = null)
        {
            // The callback is not checked here. A null callback is allowed, because the write
            // transaction invokes it only when it is present.
            CommunicationArgsChecker.ThrowIfNull(argumentsToWrite, "Input arguments cannot be null");
            // The last argument selects online elements for the write.
            _transactionsHandler.CreateWriteTransaction(argumentsToWrite, operationCompletedCallback, true);
        }

        /// <summary>
        /// Method that creates a device subscription
        /// </summary>
        /// <param name="inputArguments">The input arguments</param>
        /// <param name="subscriptionCallback">Subscription completed callback</param>
        /// <param name="fastestUpdateRate">The fastest value the host should recieve updates with</param>
        /// <param name="notifyOnDataChange">Indicates if there may be other recurrent notifications or just a one time notification</param>
        /// <returns>An unique identifier created by the protocol</returns>
        public Guid CreateSubscription(IEnumerable<IArgument> inputArguments, SubscriptionDataChanged subscriptionCallback, int fastestUpdateRate, bool notifyOnDataChange)
        {
            CommunicationArgsChecker.ThrowIfNull(inputArguments, "Input arguments cannot be null");
            CommunicationArgsChecker.ThrowIfNull(subscriptionCallback, "Subscription completed callback cannot be null");

            // The rate is cast to uint, so it should not be negative.
            return _transactionsHandler.CreateSubscription(inputArguments, subscriptionCallback, (uint)fastestUpdateRate, notifyOnDataChange);
        }

        /// <summary>
        /// Cancel subscription with the provided ID
        /// </summary>
        /// <param name="subscriptionId">Subscription ID</param>
        public void CancelSubscription(Guid subscriptionId)
        {
            _transactionsHandler.CancelSubscription(subscriptionId);
        }

        /// <summary>
        /// Notification method which signals the termination of work for the plugin having the pluginName label
        /// </summary>
        /// <param name="pluginName">Name of plugin stopped working</param>
        public void StopPlugin(string pluginName = null)
        {
        }

        /// <summary>
        /// Stages a new request to be sent to the device
        /// </summary>
        /// <param name="argumentsToWrite">Arguments to be written</param>
        /// <param name="operationCompletedCallback">Callback once the transaction is processed by the device</param>
        /// <param name="pluginId">Plugin initiating the write</param>
        /// <param name="stagingOptions">Staging option</param>
        public void StageWrite(IEnumerable<IArgument> argumentsToWrite, WriteRequestCompleted operationCompletedCallback, string pluginId, StagingOptions stagingOptions)
        {
            // Staging is not available over this connection. All staging members throw
            // NotSupportedException.
            throw new NotSupportedException();
        }

        /// <summary>
        /// Commit staged transactions to the device
        /// </summary>
        /// <param name="pluginId">Plugin commiting the staged transactions</param>
        public void CommitStagedTransactions(string pluginId)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Return the number of staged transactions
        /// </summary>
        /// <param name="pluginId">Plugin ID</param>
        /// <returns>Number of staged transactions</returns>
        public int GetStagedTransactionsCount(string pluginId)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Return the number of non-processed transactions.
        /// </summary>
        /// <returns>Number of transactions that have not been processed by the device</returns>
        public int GetPendingTransactionsCount(string pluginId)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Discard all staged transactions for a particular plug-in
        /// </summary>
        /// <param name="pluginId">Plugin to have its staged transactions discarded</param>
        /// <param name="allowNotifications">Specifies whether discarding is performed with or without notifications</param>
        public void DiscardTransactions(string pluginId, bool allowNotifications = true)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Disconnection needs no handling here, because this connection state always reports
        /// online.
        /// </summary>
        public void OnDeviceDisconnected()
        {
        }

        /// <summary>
        /// Notification which signals all plugins that communication has started
        /// </summary>
        public event EventHandler<PluginEventArgs> CommunicationStarted;

        /// <summary>
        /// Notification which signals all plugins that communication has ended
        /// </summary>
        public event EventHandler<PluginEventArgs> CommunicationEnded;

        /// <summary>
        /// Notification which signals the plug-in that number of staged transactions has changed
        /// </summary>
        public event EventHandler<PluginEventArgs> StagedTransactionsChanged;
    }
}
