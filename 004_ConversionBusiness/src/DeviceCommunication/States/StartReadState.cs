using HMI.Core.Components.Business.StateMachine;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;

namespace Conversion.Business.DeviceCommunication.States
{
	/// <summary>
	/// State to start the reading the arguments
	/// </summary>
	public class StartReadState : State
	{
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="arguments">Argument group to be read</param>
		/// <param name="deviceAccess">Instance of the device access</param>
		/// <param name="parentStateMachine">The state machine to change state on sucess/failure</param>
		public StartReadState(IArgumentGroups arguments, IDeviceAccess deviceAccess, IStateMachine parentStateMachine) : base(arguments, deviceAccess, parentStateMachine)
		{
			// constructor
		}

		public override void Act()
		{
			// Marks the machine Running before the actual read state takes over.
			ParentStateMachine.Status = StateMachineStatus.Active;
			ParentStateMachine.CurrentState = new ReadState(Arguments, DeviceAccess, ParentStateMachine);
		}		
	}
}
