/*
 * Monitors arguments through the FDI native subscription mechanism. ContinueTransaction creates a
 * subscription on a background task, registers MonitoredDataChanged as its notification handler,
 * and then adds one monitored item per argument. Incoming notifications for this subscription id
 * are turned into ArgumentResults by using each client handle as an argument index.
 * FinishTransaction deletes the subscription on a background task.
 */
using System.Collections.Generic;
using Fdi;
using Fdi.DeviceAccess;
using HMI.Core.Infrastructure.DeviceAccess;

namespace HMI.Runtime.FDI.Services.Communication.Online
{
    internal class FdiDeviceSubscriptionDataChanged : FdiDeviceSubscriptionBase
    {
        private SubscriptionId _fdiSubscriptionId;

        public FdiDeviceSubscriptionDataChanged(
            System.Collections.Generic.IEnumerable<HMI.Core.Infrastructure.Interfaces.IArgument> monitoredArguments, 
            Fdi.DeviceAccess.IDeviceAccess fdiDeviceAccess, 
            SubscriptionDataChanged monitoredDataChangedCallback,
            uint fastestUpdateRate, int maxAge)
          : base(monitoredArguments, fdiDeviceAccess, monitoredDataChangedCallback, fastestUpdateRate, maxAge)
        {
        }

        protected override void ContinueTransaction()
        {
            System.Threading.Tasks.Task.Run(() =>
            {
                try
                {
                    // Creating the subscription and registering its items are two separate round
                    // trips, and the second needs the id returned by the first.
                    _fdiSubscriptionId = FdiDeviceAccess.DeviceModel.EndCreateSubscription(
                        FdiDeviceAccess.DeviceModel.BeginCreateSubscription(_fastestUpdateRate, MonitoredDataChanged));
                }
                catch (System.Exception e)
                {
                    // A failed creation leaves the id null, so no items are registered; the error
                    // is only logged.
                    _fdiSubscriptionId = null;
                    Core.Logger.Error($"{e.Message}{System.Environment.NewLine}{e.StackTrace}");
                }

                if (_fdiSubscriptionId != null)
                {
                    FdiDeviceAccess.DeviceModel.EndSubscribe(
                        FdiDeviceAccess.DeviceModel.BeginSubscribe(_fdiSubscriptionId, CreateMonitorSpecifiers()));
                }
            });
        }

        protected override void FinishTransaction()
        {
            System.Threading.Tasks.Task.Run(() =>
            {
                try
                {
                    // Uses whatever id is stored at that moment, which is null if creation failed;
                    // any exception from the deletion is discarded.
                    FdiDeviceAccess.DeviceModel.EndDeleteSubscription(
                        FdiDeviceAccess.DeviceModel.BeginDeleteSubscription(_fdiSubscriptionId));
                }
                catch (System.Exception) {
                }
            });
        }

        private void MonitoredDataChanged(SubscriptionId subscriptionId, FdiList<ChangeNotificationData> values)
        {
            IList<ArgumentResult> readResults = new List<ArgumentResult>();
            var hasError = false;
            // Notifications that belong to any other subscription id are ignored.
            if (_fdiSubscriptionId.Equals(subscriptionId))
            {
                foreach (var value in values)
                {
                    if (FdiDataConverter.StatusCodeOk(value.StatusCode))
                    {
                        ArgumentResult readResult = new ArgumentResult(
                            TransactionArguments[(int)value.ClientHandle].Identifier.CommunicationId,
                            new Core.Infrastructure.DeviceAccess.DataValue(value.Value.Value),
                            true,
                            TransactionArguments[(int)value.ClientHandle].Identifier.Label,
                            null);
                        readResults.Add(readResult);
                    }
                    else
                    {
                        // One item with a bad status holds back the callback for the whole
                        // notification batch.
                        hasError = true;
                        ArgumentResult readResult = new ArgumentResult(
                            TransactionArguments[(int)value.ClientHandle].Identifier.CommunicationId,
                            null,
                            false,
                            value.InnerErrorInfo?.ErrorText?.Text,
                            null);
                    }
                }

                if (!hasError)
                {
                    // Id comes from the base transaction, so the receiver can tell which
                    // subscription produced the values.
                    MonitoredDataChangedCallback?.Invoke(readResults, Id);
                }
            }
        }
    }
}
