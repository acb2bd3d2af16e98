/*
 * Ends a table write with an optional refresh request before returning the machine to a fresh
 * StartState. Act sends the contract's Refresh argument with value 0 as an online read using the
 * contract's MaxAge, but only when that argument exists and has a communication id; otherwise it
 * reports success at once. Both read outcomes call the base class's write handlers, not its read
 * handlers.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using HMI.Core;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Core.Components.Business.StateMachine;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using System.Threading;

namespace ConversionPlugin.Business.HART.States
{
    class WriteTableRefreshState : State
    {
        private ConversionPlugin.Contract.HART.IHartTable contractTable;
        private int maxAge;

        public WriteTableRefreshState(IArgumentGroups arguments, IDeviceAccess deviceAccess, IStateMachine parentStateMachine)
            : base(arguments, deviceAccess, parentStateMachine)
        {
            var contract = (this.Arguments as Arguments).Contract;
            this.contractTable = contract.Table;
            // Read once at construction; the same value is the age for the refresh read and the
            // delay after a successful read.
            this.maxAge = contract.MaxAge;
        }

        public override void Act()
        {
            Logger.Debug(String.Format("{0}.{1}()", typeof(WriteTableRefreshState).Name, "Act"));

            List<IArgument> arguments= new List<IArgument>();

            IArgument refreshArgument = this.contractTable.WriteEntries.Refresh;
            // A missing Refresh argument or one without a communication id leaves the list empty,
            // which takes the immediate-success branch below.
            if (refreshArgument != null)
            {
                if (!string.IsNullOrEmpty(refreshArgument.CommunicationId))
                {
                    refreshArgument.Value = 0.ToString();
                    arguments.Add(refreshArgument);
                }
            }

            if (arguments.Count > 0)
                this.ReadOnline(arguments.ToArray(), this.maxAge);
            else
            {
                Logger.Debug(String.Format("{0}.{1}(): nothing to do here, restart the cycle.", typeof(WriteTableRefreshState).Name, "Act"));
                // No read is issued on this branch, so this state sets Success and the StartState
                // itself.
                base.OnOnlineWriteSucceeded();
                this.ParentStateMachine.Status = StateMachineStatus.Success;
                this.ParentStateMachine.CurrentState = new StartState(this.Arguments, this.DeviceAccess, this.ParentStateMachine, null);
            }
        }

        protected override void OnOnlineReadFailed()        // Because read data from context is refresh.
        {
            Logger.Debug(String.Format("{0}.{1}()", typeof(WriteTableRefreshState).Name, "OnOnlineReadFailed"));

            // Calls the base write-failure handler instead of the read one, matching the write
            // states that precede it.
            base.OnOnlineWriteFailed();

            // Read failed, return to start state.
            this.ParentStateMachine.Status = StateMachineStatus.Failure;
            this.ParentStateMachine.CurrentState = new StartState(this.Arguments, this.DeviceAccess, this.ParentStateMachine, null);
        }

        protected override void OnOnlineReadSucceeded()     // Because read data from context is refresh.
        {
            // Blocks the calling thread for maxAge milliseconds before reporting success, giving
            // the device time to apply the refresh; a maxAge of -1 (the runtime's default age) does not wait.
            Thread.Sleep(Math.Max(this.maxAge, 0));

            Logger.Debug(String.Format("{0}.{1}()", typeof(WriteTableRefreshState).Name, "OnOnlineReadSucceeded"));

            base.OnOnlineWriteSucceeded();

            // Like every terminal path here, success ends at a StartState with no sub-state.
            this.ParentStateMachine.Status = StateMachineStatus.Success;
            this.ParentStateMachine.CurrentState = new StartState(this.Arguments, this.DeviceAccess, this.ParentStateMachine, null);
        }
    }
}
