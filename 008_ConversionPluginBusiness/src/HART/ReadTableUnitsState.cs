/*
 * Reads the table's device variable code and its sensor and output units, online or cached. On
 * success it copies the two unit values into the TableUnitsPayload on the parent state machine.
 * Success and failure both set the machine status and then hand over to a StartState with no next
 * state.
 */
namespace ConversionPlugin.Business.HART
{
   using System.Collections.Generic;
   using HMI.Core.Components.Business.StateMachine;
   using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
   using HMI.Core.Infrastructure.Interfaces;
   using HMI.Core.Infrastructure.Interfaces.StateMachine;
   using Contract.HART;

   internal class ReadTableUnitsState : ReadState
   {
      private IHartTable contractTable;
      private int maxAge;

      public ReadTableUnitsState(IArgumentGroups arguments, IDeviceAccess deviceAccess, IStateMachine parentStateMachine, bool readCachedArguments)
          : base(arguments, deviceAccess, parentStateMachine, readCachedArguments)
      {
         // The contract table and maxAge are captured once here and reused by Act.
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
         // The payload must be a TableUnitsPayload. Any other type makes the as-cast null, and
         // this line then throws.
         var units = (this.ParentStateMachine.Payload as TableUnitsPayload).Units;
         units.SensorValue = this.contractTable.SensorUnit.Value;
         units.OutputValue = this.contractTable.OutputUnit.Value;

         this.ParentStateMachine.Status = StateMachineStatus.Success;
         this.ParentStateMachine.CurrentState = new StartState(this.Arguments, this.DeviceAccess, this.ParentStateMachine, null);
      }
   }
}
