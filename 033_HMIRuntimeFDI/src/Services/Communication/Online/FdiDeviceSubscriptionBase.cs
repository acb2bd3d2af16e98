/*
 * Base for the two kinds of subscription. Both always use online access, and both map Subscribe
 * and Unsubscribe onto the transaction start and finish, leaving the subclass to decide what those
 * steps do. CreateMonitorSpecifiers gives each argument a single value specifier whose client
 * handle is the argument's index, so incoming notifications can be mapped back to an argument
 * through TransactionArguments.
 */
using System.Collections.Generic;
using Fdi.DeviceAccess;
using Fdi;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Runtime.FDI.Services.Communication.Online
{
    internal abstract class FdiDeviceSubscriptionBase : FdiDeviceTransaction, IFdiDeviceSubscription
    {
        protected uint _fastestUpdateRate;
        protected uint _maxAge;

        protected abstract override void ContinueTransaction();

        protected abstract override void FinishTransaction();

        protected SubscriptionDataChanged MonitoredDataChangedCallback { get; private set; }

        public FdiDeviceSubscriptionBase(IEnumerable<IArgument> monitoredArguments, 
            Fdi.DeviceAccess.IDeviceAccess fdiDeviceAccess, 
            SubscriptionDataChanged monitoredDataChangedCallback,
            uint fastestUpdateRate, int maxAge)
          : base(monitoredArguments, fdiDeviceAccess, true)
        {
            MonitoredDataChangedCallback = monitoredDataChangedCallback;
            _fastestUpdateRate = fastestUpdateRate;
            // Negative ages are clamped to 0 before the unsigned cast.
            _maxAge = (uint)(maxAge > 0 ? maxAge : 0);
        }

        public void Subscribe()
        {
            StartTransaction();
        }

        public void Unsubscribe()
        {
            // Calls the subclass's finish directly; Unsubscribe does not go through the base start
            // and continue sequence.
            FinishTransaction();
        }

        protected FdiList<MonitoredItemSpecifier> CreateMonitorSpecifiers()
        {
            FdiList<MonitoredItemSpecifier> monitoredItemSpecifiers = new FdiList<MonitoredItemSpecifier>();
            for (int i = 0; i < TransactionArguments.Count; i++)
            {
                NodeSpecifier nodeSpecifier = new NodeSpecifier(ParameterSetPrefix + TransactionArguments[i].Identifier.CommunicationId, UseOnline);
                monitoredItemSpecifiers.Add(new MonitoredItemSpecifier(
                    nodeSpecifier, 
                    Fdi.DeviceAccess.AttributeType.Value, 
                    (uint)i, 
                    _fastestUpdateRate));
                TransactionArguments[i].NumberOfSpecificers = 1;
            }
            return monitoredItemSpecifiers;
        }


    }
}
