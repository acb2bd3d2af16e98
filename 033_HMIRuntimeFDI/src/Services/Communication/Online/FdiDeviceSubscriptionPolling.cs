/*
 * Imitates a subscription by polling the device. A timer fires every fastestUpdateRate
 * milliseconds and, unless a read is still running, asks the transaction handler for a read
 * transaction over the monitored arguments. Only successful reads are passed on to the
 * data-changed callback. The arguments are kept here rather than in the base, which is given null,
 * because each poll creates its own read transaction.
 */
using System.Collections.Generic;
using Fdi.DeviceAccess;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces;
using System.Timers;

namespace HMI.Runtime.FDI.Services.Communication.Online
{
    internal class FdiDeviceSubscriptionPolling : FdiDeviceSubscriptionBase
    {
        private readonly IFdiDeviceTransactionsHandler _transactionsHandler;
        private readonly IEnumerable<IArgument> _transactionArguments;

        private System.Timers.Timer monitorTimer;
        /// <summary>
        /// Timer events arrive on pool threads, so this flag is volatile; it stops a new read from
        /// starting while the previous one is still running.
        /// </summary>
        private volatile bool _isRequestInProgress;

        public FdiDeviceSubscriptionPolling(IFdiDeviceTransactionsHandler transactionHandler, 
            IEnumerable<IArgument> inputArguments,
            Fdi.DeviceAccess.IDeviceAccess fdiDeviceAccess, 
            SubscriptionDataChanged monitoredDataChangedCallback,
            uint fastestUpdateRate, int maxAge)
          : base(null, 
                fdiDeviceAccess, 
                monitoredDataChangedCallback,
                fastestUpdateRate, 
                maxAge)
        {
            _transactionsHandler = transactionHandler;
            _transactionArguments = inputArguments;

            _isRequestInProgress = false;

            // System.Timers.Timer rejects an interval of zero, so a fastestUpdateRate of 0 makes
            // this constructor throw.
            monitorTimer = new System.Timers.Timer(fastestUpdateRate); //its in ms
            monitorTimer.AutoReset = true;
            monitorTimer.Elapsed += RequestDataFromDevice;
        }

        protected override void ContinueTransaction()
        {
                monitorTimer.Start();
        }

        protected override void FinishTransaction()
        {
            monitorTimer.Stop();
        }

        private void RequestDataFromDevice(object sender, ElapsedEventArgs e)
        {
            // A tick that arrives during an outstanding read is skipped rather than queued.
            if (!_isRequestInProgress)
            {
                _isRequestInProgress = true;
                _transactionsHandler.CreateReadTransaction(
                    _transactionArguments,
                    MonitoredArgsReadComplete, 
                    (int)_maxAge,
                    true);
            }
        }

        private void MonitoredArgsReadComplete(IEnumerable<ArgumentResult> readResults, RequestStatus requestStatus)
        {
            try
            {
                // Failed polls are not reported; the subscriber simply gets no update for that
                // cycle.
                if (requestStatus == RequestStatus.Success)
                {
                    MonitoredDataChangedCallback?.Invoke(readResults, Id);
                }
            }
            finally
            {
                // The flag is cleared in finally, so the next tick can read again even if the
                // callback throws or the read failed.
                _isRequestInProgress = false;
            }
        }
    }
}
