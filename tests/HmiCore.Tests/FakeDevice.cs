/*
 * Stands in for a device connection in tests. Reads look up each argument's CommunicationId in
 * Values, writes store into Values, and both report Answer through the caller's callback. Reply
 * decides when that callback runs: it is queued while Hold is set until Release drains the queue,
 * run on a thread-pool task when only Async is set, and otherwise run synchronously before the
 * request returns. OfflineAccess, OnlineAccess, ConnectionState and DeviceCommunication all return
 * this one object, while unused operations throw NotSupportedException.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;

namespace HmiCore.Tests
{
    /// <summary>
    /// Test double of a device: it holds values by CommunicationId and answers reads and writes
    /// with Answer, at once, (Async) from another thread or, while Hold is set, when Release is
    /// called.
    /// </summary>
    internal class FakeDevice : IDeviceAccess, IOnlineAccess, IOfflineAccess, IDeviceConnectionState, IDeviceCommunication
    {
        public Dictionary<string, string> Values = new Dictionary<string, string>();
        /// <summary>
        /// Status passed to every read and write callback. It is read when the callback runs, so a
        /// held reply reports the Answer in force at Release time. Any value other than Success
        /// also keeps WriteAsync from storing values.
        /// </summary>
        public RequestStatus Answer = RequestStatus.Success;
        public bool Async;
        /// <summary>
        /// Hold wins over Async: a reply is queued even when Async is also set.
        /// </summary>
        public bool Hold;
        private readonly Queue<Action> held = new Queue<Action>();

        /// <summary>
        /// Changing this raises no event and does not affect how ReadAsync and WriteAsync answer,
        /// so tests that go offline also set Answer to Failure.
        /// </summary>
        public bool Online { get; set; } = true;

        public IOfflineAccess OfflineAccess => this;
        public IOnlineAccess OnlineAccess => this;
        public IDeviceInfo DeviceInfo => null;
        public IDeviceConnectionState ConnectionState => this;
        public IDeviceCommunication DeviceCommunication => this;

        /// <summary>
        /// Adding and removing handlers does nothing, so these events are never raised.
        /// </summary>
        public event EventHandler<DeviceConnectionStateChangedEventArgs> DeviceConnectionStateChaged { add { } remove { } }
        public event EventHandler<DataModelUpdatedEventArgs> DataModelUpdatedFromExternalSource { add { } remove { } }
        public event EventHandler<PluginEventArgs> StagedTransactionsChanged { add { } remove { } }
        public event EventHandler<PluginEventArgs> CommunicationStarted { add { } remove { } }
        public event EventHandler<PluginEventArgs> CommunicationEnded { add { } remove { } }

        /// <summary>
        /// Results are built at call time, before Reply, so a value changed while the reply is held
        /// is not seen. An id with no entry gives a null DataValue and a false success flag: with
        /// Values holding level = "3" and ids level and missing, the results are ("3", true) and
        /// (null, false). maxAge and pluginId are ignored.
        /// </summary>
        public void ReadAsync(IEnumerable<IArgument> argumentsToRead, ReadRequestCompleted operationCompletedCallback, int maxAge, string pluginId = null)
        {
            var results = argumentsToRead.Select(a => new ArgumentResult(a.CommunicationId,
                new DataValue(this.Values.TryGetValue(a.CommunicationId, out string v) ? v : null), v != null, a.Label)).ToList();
            this.Reply(() => operationCompletedCallback(results, this.Answer));
        }

        /// <summary>
        /// Values are stored at call time, before the reply is sent, and only when Answer is
        /// Success. The callback always gets an empty result array.
        /// </summary>
        public void WriteAsync(IEnumerable<IArgument> argumentsToWrite, WriteRequestCompleted operationCompletedCallback, string pluginId = null)
        {
            if (this.Answer == RequestStatus.Success)
            {
                foreach (IArgument argument in argumentsToWrite)
                {
                    this.Values[argument.CommunicationId] = argument.Value;
                }
            }

            this.Reply(() => operationCompletedCallback(new ArgumentResult[0], this.Answer));
        }

        /// <summary>
        /// Runs queued replies on the calling thread in request order. Count is checked on each
        /// pass, so a reply that makes a new request while Hold is still set is run in the same
        /// call.
        /// </summary>
        public void Release()
        {
            while (this.held.Count > 0)
            {
                this.held.Dequeue()();
            }
        }

        private void Reply(Action answer)
        {
            if (this.Hold)
            {
                this.held.Enqueue(answer);
            }
            else if (this.Async)
            {
                Task.Run(answer);
            }
            else
            {
                answer();
            }
        }

        public void WriteDataToDataModel(IEnumerable<IArgument> updatedArguments) => throw new NotSupportedException();
        public void ReadDataFromDataModel(IEnumerable<IArgument> argumentsToRead, ReadRequestCompleted operationCompletedCallback) => throw new NotSupportedException();
        public void StageWrite(IEnumerable<IArgument> argumentsToWrite, WriteRequestCompleted operationCompletedCallback, string pluginId, StagingOptions stagingOptions) => throw new NotSupportedException();
        public void CommitStagedTransactions(string pluginId) => throw new NotSupportedException();
        public void DiscardTransactions(string pluginId, bool allowNotifications = true) => throw new NotSupportedException();
        public int GetStagedTransactionsCount(string pluginId) => throw new NotSupportedException();
        public int GetPendingTransactionsCount(string pluginId) => throw new NotSupportedException();
        public Guid CreateSubscription(IEnumerable<IArgument> monitoredArguments, SubscriptionDataChanged subscriptionCallback, int fastestUpdateRate, bool notifyOnDataChange = true) => throw new NotSupportedException();
        public void CancelSubscription(Guid subscriptionId) => throw new NotSupportedException();
        public void OnDeviceDisconnected() => throw new NotSupportedException();
    }
}
