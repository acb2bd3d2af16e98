/*
 * Polls a fixed set of device arguments on a timer and reports the results to a callback. Each
 * tick queues one read transaction on the shared transactions handler, unless the previous poll is
 * still running. When no input baseline was given, the read callback reports everything. Otherwise
 * it reports only items whose value differs from the last known value. The baseline is updated as
 * changes are found, so each change is reported once.
 */
using System;
using System.Collections.Generic;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces;
using System.Timers;

namespace HMI.Runtime.FDT1.Services.Communication.Online
{
    [Serializable]
    internal class DtmDeviceSubscription
    {
        private readonly IDtmDeviceTransactionsHandler _transactionsHandler;
        private readonly IList<DtmTransactionArgument> _transactionArguments;
        /// <summary>
        /// Null means every poll is reported. Otherwise it holds a private copy of the caller's
        /// arguments, and its Value fields track the last value reported.
        /// </summary>
        private readonly IList<IArgument> _inputArguments;
        private uint _fastestUpdateRate;
        private System.Timers.Timer monitorTimer;
        /// <summary>
        /// Set by timer ticks and cleared by the read completion, which can run on different
        /// threads.
        /// </summary>
        private volatile bool _isRequestInProgress;

        public Guid Id { get; protected set; }

        public SubscriptionDataChanged MonitoredDataChangedCallback { get; private set; }

        /// <summary>
        /// transactionArguments is held by reference and reused for every poll. inputArguments is
        /// copied into new ValueArgument objects, so later changes to the caller's objects do not
        /// affect the comparison.
        /// </summary>
        public DtmDeviceSubscription(IDtmDeviceTransactionsHandler transactionHandler, 
            IList<DtmTransactionArgument> transactionArguments, IEnumerable<IArgument> inputArguments,
            SubscriptionDataChanged monitoredDataChangedCallback, uint fastestUpdateRate)
        {
            Id = Guid.NewGuid();
            _transactionsHandler = transactionHandler;
            _transactionArguments = transactionArguments;
            
            if (inputArguments != null)
            {
                _inputArguments = new List<IArgument>();
                foreach (var argument in inputArguments)
                {
                    _inputArguments.Add(new ValueArgument(argument.Id, argument.CommunicationId, argument.Value));
                }                
            }

            MonitoredDataChangedCallback = monitoredDataChangedCallback;
            _fastestUpdateRate = fastestUpdateRate;
            _isRequestInProgress = false;

            // AutoReset keeps the timer firing at every interval until Unsubscribe is called.
            monitorTimer = new Timer(fastestUpdateRate);
            monitorTimer.AutoReset = true;
            monitorTimer.Elapsed += RequestDataFromDevice;
        }

        public void Subscribe()
        {
            monitorTimer.Start();
        }

        public void Unsubscribe()
        {
            monitorTimer.Stop();
        }

        private void RequestDataFromDevice(object sender, ElapsedEventArgs e)
        {
            // A tick that arrives while a request is still in progress is dropped, not queued.
            if (!_isRequestInProgress)
            {
                _isRequestInProgress = true;
                // The same argument list is reused for every poll, so the results of the
                // previous read are cleared first.
                foreach (var transactionArgument in _transactionArguments)
                {
                    transactionArgument.Result = null;
                }
                // The read callback clears _isRequestInProgress, which lets the next tick queue
                // another read.
                _transactionsHandler.CreateReadTransaction(_transactionArguments, MonitoredArgsReadComplete);
            }
        }

        /// <summary>
        /// A failed request reports nothing and only releases the next poll. Results come from
        /// DtmDeviceReadTransaction, with one entry per argument in order.
        /// </summary>
        private void MonitoredArgsReadComplete(IEnumerable<ArgumentResult> readResults, RequestStatus requestStatus)
        {
            if (requestStatus == RequestStatus.Success)
            {
                IList<ArgumentResult> dataToPropagate;
                
                if (_inputArguments == null)
                {
                    dataToPropagate = new List<ArgumentResult>(readResults);
                }
                else
                {
                    //propagate different values
                    dataToPropagate = new List<ArgumentResult>();

                    // Pairs results with baseline entries by position and stops at the end of the
                    // shorter sequence.
                    var readResultsEnumerator = readResults.GetEnumerator();
                    var inputArgumentsEnumerator = _inputArguments.GetEnumerator();
                    while (inputArgumentsEnumerator.MoveNext() && readResultsEnumerator.MoveNext())
                    {
                        // An invalid result is skipped and leaves the baseline unchanged, so that
                        // item is compared again on the next poll.
                        if (readResultsEnumerator.Current.IsValid)
                        {
                            var inputValue = inputArgumentsEnumerator.Current.Value;
                            var readValue = readResultsEnumerator.Current.Data.Value.ToString();

                            // string.Equals(object) is true only when the stored value is a string
                            // with the same text. After the first reported change the baseline
                            // holds the read text, so later polls compare text with text.
                            if (!readValue.Equals(inputValue))
                            {
                                inputArgumentsEnumerator.Current.Value = readValue;
                                dataToPropagate.Add(readResultsEnumerator.Current);
                            }
                        }
                    }
                }

                // The callback runs only when there is something to report. The flag is cleared
                // even if the callback throws.
                if (dataToPropagate.Count != 0)
                {
                    try
                    {
                        MonitoredDataChangedCallback(dataToPropagate, Id);
                    }
                    finally
                    {
                        _isRequestInProgress = false;
                    }
                }
            }

            _isRequestInProgress = false;
        }
    }
}
