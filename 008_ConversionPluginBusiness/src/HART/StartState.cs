/*
 * Entry state of a run. When it acts, it marks the machine Active, moves to the next state given
 * at construction and reports progress 0. The states here create it with a null next state to
 * close a run.
 */
namespace ConversionPlugin.Business.HART
{
   using HMI.Core.Components.Business.StateMachine;
   using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
   using HMI.Core.Infrastructure.Interfaces.StateMachine;

   internal class StartState : State
   {
      private IState nextState;

      public StartState(IArgumentGroups arguments, IDeviceAccess deviceAccess, IStateMachine parentStateMachine, IState nextState)
          : base(arguments, deviceAccess, parentStateMachine)
      {
         this.nextState = nextState;
      }

      public override void Act()
      {
         this.ParentStateMachine.Status = StateMachineStatus.Active;
         this.ParentStateMachine.CurrentState = this.nextState;
         this.ParentStateMachine.OnProgressChanged(0);
      }
   }
}
