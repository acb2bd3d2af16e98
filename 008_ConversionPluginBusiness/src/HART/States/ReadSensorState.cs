/*
 * Reads the current sensor value and unit from the device with the contract's maxAge. On success
 * it stores both as strings in the machine's SensorPayload. Either outcome sets the machine status
 * and ends in a StartState with no next state.
 */
namespace ConversionPlugin.Business.HART.States
{
   using System.Collections.Generic;
   using HMI.Core.Components.Business.StateMachine;
   using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
   using HMI.Core.Infrastructure.Interfaces;
   using HMI.Core.Infrastructure.Interfaces.StateMachine;
   using Contract.HART;

   /// <summary>
   /// It derives from State directly rather than ReadState, so it always reads online and has no
   /// cached path.
   /// </summary>
   internal class ReadSensorState : State
   {
      private IHartHmiContract contract;

      public ReadSensorState(IArgumentGroups arguments, IDeviceAccess deviceAccess, IStateMachine parentStateMachine)
          : base(arguments, deviceAccess, parentStateMachine)
      {
         this.contract = (this.Arguments as Arguments).Contract;
      }

      public override void Act()
      {
         var incomingArgs = new List<IArgument>();

         incomingArgs.Add(this.contract.CurrentSensorValue);
         incomingArgs.Add(this.contract.CurrentSensorUnit);

         this.ReadOnline(incomingArgs.ToArray(), this.contract.MaxAge);
      }

      protected override void OnOnlineReadFailed()
      {
         base.OnOnlineReadFailed();
         this.ParentStateMachine.Status = StateMachineStatus.Failure;
         this.ParentStateMachine.CurrentState = new StartState(this.Arguments, this.DeviceAccess, this.ParentStateMachine, null);
      }

      protected override void OnOnlineReadSucceeded()
      {
         base.OnOnlineReadSucceeded();

         // The payload must be a SensorPayload, or the as-cast gives null and the next line
         // throws.
         var payload = this.ParentStateMachine.Payload as SensorPayload;
         payload.SensorValue = this.contract.CurrentSensorValue.Value;
         payload.SensorUnit = this.contract.CurrentSensorUnit.Value;

         this.ParentStateMachine.Status = StateMachineStatus.Success;
         this.ParentStateMachine.CurrentState = new StartState(this.Arguments, this.DeviceAccess, this.ParentStateMachine, null);
      }
   }
}
