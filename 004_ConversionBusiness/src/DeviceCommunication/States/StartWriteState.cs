using HMI.Core.Components.Business.StateMachine;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;

namespace Conversion.Business.DeviceCommunication.States
{
	/// <summary>
	/// State to start the writing of the arguments
	/// </summary>
	public class StartWriteState : State
	{
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="arguments">Argument group to be written</param>
		/// <param name="deviceAccess">Instance of the device access</param>
		/// <param name="parentStateMachine">The state machine to change state on sucess/failure</param>
		public StartWriteState(IArgumentGroups arguments, IDeviceAccess deviceAccess, IStateMachine parentStateMachine) : base(arguments, deviceAccess, parentStateMachine)
		{
			// constructor
		}

		public override void Act()
		{
			// Marks the machine Running before the actual write state takes over.
			ParentStateMachine.Status = StateMachineStatus.Active;
			ParentStateMachine.CurrentState = new WriteState(Arguments, DeviceAccess, ParentStateMachine);
		}		
	}
}
