/*
 * First step of a table read. It fetches the variable code, the units, the valid and active flags
 * and the stored entry count, online or cached. It then fills the TablePayload's table with the
 * units, the flags and the contract's maximum entry count. The reported count picks the next
 * state: if there are entries, a ReadTableEntryRangeState reads them; if there are none, the run
 * ends in a StartState with no next state. A failed read sets Failure and ends the same way.
 */
namespace ConversionPlugin.Business.HART.States
{
   using System.Collections.Generic;
   using HMI.Core.Components.Business.StateMachine;
   using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
   using HMI.Core.Infrastructure.Interfaces;
   using HMI.Core.Infrastructure.Interfaces.StateMachine;
   using Contract.HART;

   internal class ReadTableEntryCountState : ReadState
   {
      private IHartTable contractTable;
      private int maxAge;

      public ReadTableEntryCountState(IArgumentGroups arguments, IDeviceAccess deviceAccess, IStateMachine parentStateMachine, bool readCachedArguments)
          : base(arguments, deviceAccess, parentStateMachine, readCachedArguments)
      {
         var hartHmiContract = (this.Arguments as Arguments).Contract;
         this.contractTable = hartHmiContract.Table;
         this.maxAge = hartHmiContract.MaxAge;
      }

      public override void Act()
      {
         var incomingArgs = new List<IArgument>();
         incomingArgs.Add(this.contractTable.DeviceVariableCode);
         incomingArgs.Add(this.contractTable.SensorUnit);
         incomingArgs.Add(this.contractTable.OutputUnit);
         incomingArgs.Add(this.contractTable.IsValid);
         incomingArgs.Add(this.contractTable.IsActive);
         incomingArgs.Add(this.contractTable.ReadingEntryCount);

         this.Read(incomingArgs.ToArray(), this.maxAge);
      }

      protected override void OnOnlineReadFailed()
      {
         base.OnOnlineReadFailed();
         this.ParentStateMachine.Status = StateMachineStatus.Failure;
         this.ParentStateMachine.CurrentState = new StartState(this.Arguments, this.DeviceAccess, this.ParentStateMachine, null);
      }

      protected override void OnOnlineReadSucceeded()
      {
         // The payload must be a TablePayload, or the as-cast gives null and this line throws.
         var table = (this.ParentStateMachine.Payload as TablePayload).Table;
         table.Units.SensorValue = this.contractTable.SensorUnit.Value;
         table.Units.OutputValue = this.contractTable.OutputUnit.Value;
         // A flag is true only for the exact string "1". The string "0", an empty string or any
         // other text gives false.
         table.IsValid = this.contractTable.IsValid.Value == "1";
         table.IsActive = this.contractTable.IsActive.Value == "1";

         table.MaxEntryCount = this.contractTable.MaxEntryCount;

         int entryCount = 0;
         // A count that does not parse, or that exceeds MaxEntryCount, is treated as 0. With
         // MaxEntryCount 32, both "40" and "abc" lead to reading no entries.
         int.TryParse(this.contractTable.ReadingEntryCount.Value, out entryCount);
         if (entryCount > table.MaxEntryCount)
         {
            entryCount = 0;
         }

         var nextState = this.GetNextState(entryCount);

         this.ParentStateMachine.Status = StateMachineStatus.Success;
         this.ParentStateMachine.CurrentState = nextState;
      }

      private IState GetNextState(int entryCount)
      {
         IState nextState = null;

         if (entryCount > 0)
         {
            // The chunk size is MaxEntryCount, and the count was capped at that value above. So
            // while MaxEntryCount is unchanged, this one range covers every entry: for example,
            // count 12 with maximum 32 gives the single chunk 0+12.
            var entryRange = new MovingRange(0, this.contractTable.MaxEntryCount, new Interval(entryCount));
            nextState = new ReadTableEntryRangeState(this.Arguments, this.DeviceAccess, this.ParentStateMachine, entryRange, this.readCachedArguments);
         }
         else
         {
            nextState = new StartState(this.Arguments, this.DeviceAccess, this.ParentStateMachine, null);
         }

         return nextState;
      }
   }
}
