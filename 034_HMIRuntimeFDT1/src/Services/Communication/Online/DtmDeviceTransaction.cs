/*
 * Base for one queued request to the device. StartTransaction subscribes to the shared wrapper's
 * events and lets the subclass send the request. It then waits for item results, an error event or
 * a timeout. Each result event fills every argument that still lacks a result and has the same
 * communication id, and once all arguments have results the transaction succeeds.
 * FinishTransaction unsubscribes, disposes the timer, tells the observer so the next transaction
 * can start, and then lets the subclass report.
 */
using System;
using System.Collections.Generic;
using HMI.Core;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Runtime.Utils;
using System.Threading;

namespace HMI.Runtime.FDT1.Services.Communication.Online
{
    [Serializable]
    internal abstract class DtmDeviceTransaction
    {
        /// <summary>
        /// Guards the timer reference and the event unsubscription against the timer thread and the
        /// event threads.
        /// </summary>
        private object sync = new object();

        /// <summary>
        /// 60000 ms: if no response arrives within 60 s after the last one, the transaction fails.
        /// </summary>
        private const int expirationTimeOut = 60000;
        private readonly IDtmDeviceTransactionStatusObserver statusObserver;
        protected readonly IList<DtmTransactionArgument> transactionArguments;
        protected readonly IDtmCommunicationWrapper dtmCommunication;

        private Timer expirationTimer;

        protected DtmDeviceTransaction(IList<DtmTransactionArgument> transactionArguments, IDtmCommunicationWrapper dtmCommunication,
            IDtmDeviceTransactionStatusObserver statusObserver)
        {
            this.statusObserver = statusObserver;
            this.dtmCommunication = dtmCommunication;
            this.transactionArguments = transactionArguments;
        }

        public void StartTransaction()
        {
            // Handlers are attached before the request is sent, so a result raised during
            // ExecuteTransaction is not lost. All transactions share one wrapper, but the handler
            // runs them in turn.
            dtmCommunication.OperationError += OperationErrorEventHandler;
            dtmCommunication.ReadCompleted += ReadEventCompletedEventHandler;
            dtmCommunication.WriteOperationCompleted += WriteEventCompletedEventHandler;
            // Created disarmed before the request is sent, so a synchronous completion disposes it.
            expirationTimer = new Timer(OnTransactionExpired, this, Timeout.Infinite, Timeout.Infinite);
            // A false result, for example when no communication object is available, fails the
            // transaction at once.
            if (SafeCall.GetValue(() => ExecuteTransaction(), "StartTransaction", "Failed to execute!"))
            {
                // One-shot timer, armed only if still present; ResetTimer pushes it back by the full
                // timeout on each response, so the limit runs from the last reply, not the start.
                ResetTimer();
            }
            else
            {
                FinishTransaction(false);
            }
        }

        /// <summary>
        /// Reads the timer reference under the lock. If FinishTransaction has already disposed the
        /// timer, the field is null and nothing is re-armed.
        /// </summary>
        private void ResetTimer()
        {
            lock (sync)
            {
                var expTimer = expirationTimer;
                if (expTimer == null)
                    return;
                expTimer.Change(expirationTimeOut, Timeout.Infinite);
            }
        }

        /// <summary>
        /// Fails the transaction when no response arrived within the timeout.
        /// </summary>
        private void OnTransactionExpired(object state)
        {
            Logger.Info(string.Format("{0} : {1}", "DtmDeviceTransaction", "OnTransactionExpired"));
            FinishTransaction(false);
        }

        /// <summary>
        /// The observer is told before the subclass callback runs, so the handler may already start
        /// the next queued transaction while this one's results are being reported.
        /// </summary>
        private void FinishTransaction(bool completedSuccessfully)
        {
            Logger.Info(string.Format("{0} : {1} success {2}", "DtmDeviceTransaction", "FinishTransaction", completedSuccessfully));
            lock (sync)
            {

                //unregister for events
                dtmCommunication.OperationError -= OperationErrorEventHandler;
                dtmCommunication.ReadCompleted -= ReadEventCompletedEventHandler;
                dtmCommunication.WriteOperationCompleted -= WriteEventCompletedEventHandler;

                if (expirationTimer != null)
                {
                    expirationTimer.Dispose();
                    expirationTimer = null;
                }
            }
            
            if (statusObserver != null)
            {
                statusObserver.TransactionCompleted(completedSuccessfully);
            }

            OnTransactionFinished(completedSuccessfully);
        }

        public abstract bool ExecuteTransaction();

        /// <summary>
        /// Returns true once every argument has a result, and each response pushes the timeout
        /// back. For example, with arguments A, A and B, one result for A fills both A entries, so
        /// only the B result is still needed.
        /// </summary>
        private bool UpdateTransactionArgs(DtmArgumentResultEventArgs eventArgs)
        {
            ResetTimer();
            var isTransactionFinished = true;
            foreach (var transactionArg in transactionArguments)
            {
                // An argument that already holds a result keeps it, so a repeated response for the
                // same id does not overwrite the first one.
                if (transactionArg.Result == null && transactionArg.Identifier.CommunicationId.Equals(eventArgs.Result.CommunicationId))
                {
                    transactionArg.Result = eventArgs.Result;
                }

                if (transactionArg.Result == null)
                {
                    isTransactionFinished = false;
                }
            }
            return isTransactionFinished;
        }

        /// <summary>
        /// Any error from the wrapper fails the whole transaction, no matter which results have
        /// already arrived.
        /// </summary>
        private void OperationErrorEventHandler(object sender, EventArgs a_args)
        {
            Logger.Info(string.Format("{0} : {1}", "DtmDeviceTransaction", "OperationErrorEventHandler"));
            FinishTransaction(false);
        }

        /// <summary>
        /// Read and write completions are handled the same way. The kind of request matters only to
        /// the subclass.
        /// </summary>
        private void WriteEventCompletedEventHandler(object sender, DtmArgumentResultEventArgs a_args)
        {
            if (UpdateTransactionArgs(a_args))
            {
                FinishTransaction(true);
            }
        }

        private void ReadEventCompletedEventHandler(object sender, DtmArgumentResultEventArgs a_args)
        {
            if (UpdateTransactionArgs(a_args))
            {
                FinishTransaction(true);
            }
        }

        protected abstract void OnTransactionFinished(bool completedSuccessfully);
    }
}
