/*
 * Is the first step of table writes and deletes: one online write sets the table header, then the
 * state machine moves on. Act fills the contract's table arguments in a fixed order from the
 * constructor's entry count and active flag and the payload table's units. A failed write ends the
 * machine in Failure at a fresh StartState; a successful one chooses the entry range writes when
 * there are entries, otherwise the refresh.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using HMI.Core;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Core.Components.Business.StateMachine;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure;

namespace ConversionPlugin.Business.HART.States
{
    class WriteTableEntryCountState : State
    {
        private ConversionPlugin.Contract.HART.IHartTable contractTable;
        private int entryCount;
        private bool isActive;

        public WriteTableEntryCountState(IArgumentGroups arguments, IDeviceAccess deviceAccess, IStateMachine parentStateMachine, int entryCount, bool isActive)
            : base(arguments, deviceAccess, parentStateMachine)
        {
            // Arguments must be the plugin's Arguments type; the contract table found here is the
            // one the later write states also take from the same Arguments, so they set values on
            // the same argument objects.
            var contract = (this.Arguments as Arguments).Contract;
            this.contractTable = contract.Table;
            this.entryCount = entryCount;
            this.isActive = isActive;
        }

        public override void Act()
        {
            List<IArgument> arguments = new List<IArgument>();

            // The payload must be a TablePayload, as supplied by WriteTableCommand and
            // DeleteTableCommand.
            var table = (this.ParentStateMachine.Payload as TablePayload).Table;

            this.contractTable.DeviceVariableCode.Value = 0.ToString();
            arguments.Add(this.contractTable.DeviceVariableCode);

            this.contractTable.IsActive.Value = this.isActive ? "1" : "0";
            arguments.Add(this.contractTable.IsActive);

            // For example an entryCount of 3 writes "3", while 0 or any negative count writes
            // WritingEntryCount_ZeroValue instead.
            this.contractTable.WritingEntryCount.Value = this.entryCount > 0
                ? this.entryCount.ToString()
                : this.contractTable.WritingEntryCount_ZeroValue.ToString();         // If there are no entries, we must write a zero.
            arguments.Add(this.contractTable.WritingEntryCount);

            this.contractTable.SensorUnit.Value = table.Units.SensorValue;
            arguments.Add(this.contractTable.SensorUnit);

            this.contractTable.OutputUnit.Value = table.Units.OutputValue;
            arguments.Add(this.contractTable.OutputUnit);

            Logger.Debug(String.Format("{0}.{1}():\n[\n{2}\n]", typeof(WriteTableEntryCountState).Name, "Act",
                arguments.ToArray().ToDebugString()));
            this.WriteOnline(arguments.ToArray());
        }

        protected override void OnOnlineWriteFailed()
        {
            Logger.Debug(String.Format("{0}.{1}()", typeof(WriteTableEntryCountState).Name, "OnOnlineWriteFailed"));

            base.OnOnlineWriteFailed();

            // Write failed, return to start state.
            this.ParentStateMachine.Status = StateMachineStatus.Failure;
            this.ParentStateMachine.CurrentState = new StartState(this.Arguments, this.DeviceAccess, this.ParentStateMachine, null);
        }

        protected override void OnOnlineWriteSucceeded()
        {
            Logger.Debug(String.Format("{0}.{1}()", typeof(WriteTableEntryCountState).Name, "OnOnlineReadSucceeded"));

            base.OnOnlineWriteSucceeded();

            IState nextState = this.GetNextState(this.entryCount);

            // Status is set before CurrentState, the same order every state here uses when it
            // hands over.
            this.ParentStateMachine.Status = StateMachineStatus.Success;
            this.ParentStateMachine.CurrentState = nextState;
        }

        private IState GetNextState(int entryCount)
        {
            IState nextState = null;

            if (entryCount > 0)                     // Write entries.
            {
                // The range starts at index 0, bounded by the contract's MaxEntryCount, with an
                // Interval built from entryCount; WriteTableEntryRangeState then walks it chunk by
                // chunk.
                MovingRange entryRange = new MovingRange(0, this.contractTable.MaxEntryCount, new Interval(entryCount));
                nextState = new WriteTableEntryRangeState(this.Arguments, this.DeviceAccess, this.ParentStateMachine, entryRange);
            }
            else                                    // Write refresh.
                nextState = new WriteTableRefreshState(this.Arguments, this.DeviceAccess, this.ParentStateMachine);

            return nextState;
        }
    }
}
