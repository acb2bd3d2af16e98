/*
 * Reads one chunk of table entries, given by a MovingRange, as sensor and output argument pairs
 * plus the device variable code, online or cached. On success each pair's strings are parsed into
 * a new TableEntry in the payload table. The range then either advances, and a new instance of
 * this state reads the next chunk with the same range object, or the run ends in a StartState with
 * no next state. A failed read sets Failure and ends the same way.
 */
namespace ConversionPlugin.Business.HART.States
{
   using System.Collections.Generic;
   using System.Linq;
   using HMI.Core;

   using HMI.Core.Components.Business.StateMachine;
   using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
   using HMI.Core.Infrastructure.Interfaces;
   using HMI.Core.Infrastructure.Interfaces.StateMachine;

   using Contract.HART;

   internal class ReadTableEntryRangeState : ReadState
   {
      private IHartTable contractTable;
      private int maxAge;
      private MovingRange entryRange;

      private IList<ITableEntry> contractRangeEntries;

      public ReadTableEntryRangeState(IArgumentGroups arguments, IDeviceAccess deviceAccess, IStateMachine parentStateMachine, MovingRange entryRange, bool readCachedArguments)
          : base(arguments, deviceAccess, parentStateMachine, readCachedArguments)
      {
         var hartHmiContract = (this.Arguments as Arguments).Contract;
         this.contractTable = hartHmiContract.Table;
         this.maxAge = hartHmiContract.MaxAge;
         this.entryRange = entryRange;

         // The entry arguments for this chunk are picked once, here, by Skip and Take over the
         // contract's reading entries. They are copied into a list so that Act and the success
         // handler work on the same items.
         this.contractRangeEntries = this.contractTable.ReadingEntries
         .Skip(this.entryRange.StartIndex)
         .Take(this.entryRange.GetCount())
         .ToList();
      }

      public override void Act()
      {
         Logger.Debug(string.Format("{0}.{1}()", typeof(ReadTableEntryRangeState).Name, "Act"));

         var table = (this.ParentStateMachine.Payload as TablePayload)?.Table;

         var incomingArgs = new List<IArgument>();
         // The variable code goes first, followed by one sensor and output pair per entry in the
         // chunk.
         incomingArgs.Add(this.contractTable.DeviceVariableCode);

         foreach (var entry in this.contractRangeEntries)
         {
            incomingArgs.Add(entry.SensorValue);
            incomingArgs.Add(entry.OutputValue);
         }

         this.Read(incomingArgs.ToArray(), this.maxAge);
      }

      protected override void OnOnlineReadFailed()
      {
         Logger.Debug(string.Format("{0}.{1}()", typeof(ReadTableEntryRangeState).Name, "OnOnlineReadFailed"));

         base.OnOnlineReadFailed();
         this.ParentStateMachine.Status = StateMachineStatus.Failure;
         this.ParentStateMachine.CurrentState = new StartState(this.Arguments, this.DeviceAccess, this.ParentStateMachine, null);
      }

      protected override void OnOnlineReadSucceeded()
      {
         Logger.Debug(string.Format("{0}.{1}()", typeof(ReadTableEntryRangeState).Name, "OnOnlineReadSucceeded"));

         var table = (this.ParentStateMachine.Payload as TablePayload).Table;
         // The list is emptied first, so after this handler it holds exactly the entries of this
         // chunk, in range order.
         table.Entries.Clear();

         foreach (var entry in this.contractRangeEntries)
         {
            var tableEntry = new TableEntry();

            double sensorValue = 0;
            // A value that fails to parse is stored as 0. Parsing uses the current culture's
            // number format.
            double.TryParse(entry.SensorValue.Value, out sensorValue);
            tableEntry.SensorValue = sensorValue;

            double outputValue = 0;
            double.TryParse(entry.OutputValue.Value, out outputValue);
            tableEntry.OutputValue = outputValue;

            table.Entries.Add(tableEntry);
         }

         var nextState = this.GetNextState();

         this.ParentStateMachine.Status = StateMachineStatus.Success;
         this.ParentStateMachine.CurrentState = nextState;
      }

      private IState GetNextState()
      {
         IState nextState = null;

         // MoveNext changes the shared range object that the next state's constructor reads, so it
         // must run before that state is built. With Max 10 and chunk 4, for example, after 0+4
         // the next state reads from 4.
         if (this.entryRange.CanMoveNext())
         {
            this.entryRange.MoveNext();
            nextState = new ReadTableEntryRangeState(this.Arguments, this.DeviceAccess, this.ParentStateMachine, this.entryRange, this.readCachedArguments);
         }
         else
         {
            nextState = new StartState(this.Arguments, this.DeviceAccess, this.ParentStateMachine, null);
         }

         return nextState;
      }
   }
}
