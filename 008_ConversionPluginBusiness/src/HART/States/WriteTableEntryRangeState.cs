/*
 * Writes one chunk of table entries per online write and chains itself until the range is
 * exhausted, then hands over to the refresh state. The constructor takes the contract's
 * writing-entry slots for the current range position; Act fills the header arguments and copies
 * the matching model entries from the payload table into those slots. The MovingRange object is
 * shared across the chained states and advanced in place, and a failed write ends the machine in
 * Failure.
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
    class WriteTableEntryRangeState : State
    {
        private ConversionPlugin.Contract.HART.IHartTable contractTable;
        private MovingRange entryRange;
        private IList<ConversionPlugin.Contract.HART.ITableEntry> contractRangeEntries;

        public WriteTableEntryRangeState(IArgumentGroups arguments, IDeviceAccess deviceAccess, IStateMachine parentStateMachine,
            MovingRange entryRange) : base(arguments, deviceAccess, parentStateMachine)
        {
            this.contractTable = (this.Arguments as Arguments).Contract.Table;
            this.entryRange = entryRange;
            // Slots are fixed at construction, so the range must already point at the chunk to
            // write; if fewer slots exist past StartIndex, Take yields fewer and only those are
            // written.
            this.contractRangeEntries = this.contractTable.WritingEntries.Skip(this.entryRange.StartIndex).Take(this.entryRange.GetCount()).ToList();
        }

        public override void Act()
        {
            var table = (this.ParentStateMachine.Payload as TablePayload)?.Table;

            List<IArgument> arguments = new List<IArgument>();

            this.contractTable.DeviceVariableCode.Value = 0.ToString();
            arguments.Add(this.contractTable.DeviceVariableCode);

            this.contractTable.WriteEntries.SensorUnitInfo.Value = table.Units.SensorValue;
            arguments.Add(this.contractTable.WriteEntries.SensorUnitInfo);

            this.contractTable.WriteEntries.OutputInfoUnit.Value = table.Units.OutputValue;
            arguments.Add(this.contractTable.WriteEntries.OutputInfoUnit);

            // EntryCountInfo is the chunk size, not the table total: a chunk of 4 slots writes
            // "4".
            this.contractTable.WriteEntries.EntryCountInfo.Value = this.contractRangeEntries.Count > 0
                ? this.contractRangeEntries.Count.ToString()
                : this.contractTable.WritingEntryCount_ZeroValue.ToString();           // If there are no entries, we must write a zero.
            arguments.Add(this.contractTable.WriteEntries.EntryCountInfo);

            // Slot k of the chunk receives model entry StartIndex + k; for StartIndex 8 and three
            // slots, model entries 8, 9 and 10 are written, so the table needs at least that many
            // entries.
            int i = this.entryRange.StartIndex;
            foreach (var contractEntry in this.contractRangeEntries)
            {
                var modelEntry = table.Entries[i];

                    contractEntry.SensorValue.Value = modelEntry.SensorValue.ToString();
                    arguments.Add(contractEntry.SensorValue);

                    contractEntry.OutputValue.Value = modelEntry.OutputValue.ToString();
                    arguments.Add(contractEntry.OutputValue);

                i++;
            }

            Logger.Debug(String.Format("{0}.{1}():\n[\n{2}\n]", typeof(WriteTableEntryRangeState).Name, "Act",
                arguments.ToArray().ToDebugString()));
            this.WriteOnline(arguments.ToArray());
        }

        protected override void OnOnlineWriteFailed()
        {
            Logger.Debug(String.Format("{0}.{1}()", typeof(WriteTableEntryRangeState).Name, "OnOnlineWriteFailed"));

            base.OnOnlineWriteFailed();

            // Write failed, return to start state.
            this.ParentStateMachine.Status = StateMachineStatus.Failure;
            this.ParentStateMachine.CurrentState = new StartState(this.Arguments, this.DeviceAccess, this.ParentStateMachine, null);
        }

        protected override void OnOnlineWriteSucceeded()
        {
            Logger.Debug(String.Format("{0}.{1}()", typeof(WriteTableEntryRangeState).Name, "OnOnlineWriteSucceeded"));

            base.OnOnlineWriteSucceeded();

            IState nextState = this.GetNextState();

            this.ParentStateMachine.Status = StateMachineStatus.Success;
            this.ParentStateMachine.CurrentState = nextState;
        }

        private IState GetNextState()
        {
            IState nextState = null;

            // The same MovingRange instance is advanced and passed on, so each chained state sees
            // the position left by the previous one; when it cannot move, the last chunk is done
            // and the refresh follows.
            if (this.entryRange.CanMoveNext())                       // Write next entry.
            {
                // MoveNext must run before the next state is built, because that constructor
                // slices the slots from the range's StartIndex at creation.
                this.entryRange.MoveNext();
                nextState = new WriteTableEntryRangeState(this.Arguments, this.DeviceAccess, this.ParentStateMachine, this.entryRange);
            }
            else                                                // Write refresh.
                nextState = new WriteTableRefreshState(this.Arguments, this.DeviceAccess, this.ParentStateMachine);

            return nextState;
        }
    }
}
