/*
 * Clears the whole device table in one online write: device variable code 0, start index 0 and a
 * count equal to the contract's maximum entry count. On failure the status becomes Failure and a
 * StartState with no next state follows. On success the status becomes Success and the machine
 * moves to the next state given at construction.
 */
namespace ConversionPlugin.Business.HART.States
{
   using System.Collections.Generic;
   using HMI.Core.Components.Business.StateMachine;
   using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
   using HMI.Core.Infrastructure.Interfaces;
   using HMI.Core.Infrastructure.Interfaces.StateMachine;

   using Contract.HART;

   internal class DeleteTableState : State
   {
      private IHartTable contractTable;
      private IState nextState;

      public DeleteTableState(IArgumentGroups arguments, IDeviceAccess deviceAccess, IStateMachine parentStateMachine, IState nextState)
          : base(arguments, deviceAccess, parentStateMachine)
      {
         this.contractTable = (this.Arguments as Arguments).Contract.Table;
         this.nextState = nextState;
      }

      public override void Act()
      {
         var table = (this.ParentStateMachine.Payload as TablePayload).Table;
         var incomingArgs = new List<IArgument>();

         // Each value is set on its contract argument before the argument is added, because the
         // arguments carry their values into WriteOnline.
         this.contractTable.DeleteEntries.DeviceVariableCode.Value = 0.ToString();
         incomingArgs.Add(this.contractTable.DeleteEntries.DeviceVariableCode);

         this.contractTable.DeleteEntries.StartIndex.Value = 0.ToString();
         incomingArgs.Add(this.contractTable.DeleteEntries.StartIndex);

         // With MaxEntryCount 30, for example, the request deletes a count of 30 from start 0,
         // which is the full table.
         this.contractTable.DeleteEntries.Count.Value = this.contractTable.MaxEntryCount.ToString();
         incomingArgs.Add(this.contractTable.DeleteEntries.Count);

         this.WriteOnline(incomingArgs.ToArray());
      }

      protected override void OnOnlineWriteFailed()
      {
         base.OnOnlineWriteFailed();
         this.ParentStateMachine.Status = StateMachineStatus.Failure;
         this.ParentStateMachine.CurrentState = new StartState(this.Arguments, this.DeviceAccess, this.ParentStateMachine, null);
      }

      protected override void OnOnlineWriteSucceeded()
      {
         // Base success handling runs before the status and the current state are changed.
         base.OnOnlineWriteSucceeded();
         this.ParentStateMachine.Status = StateMachineStatus.Success;
         this.ParentStateMachine.CurrentState = this.nextState;
      }
   }
}
