using HMI.Core.Components.Business.StateMachine;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;

namespace Conversion.Business.DeviceCommunication.States
{
	/// <summary>
	/// State to read various values at once
	/// </summary>
	public class ReadState : State
	{
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="arguments">Argument group to be read</param>
		/// <param name="deviceAccess">Instance of the device access</param>
		/// <param name="parentStateMachine">The state machine to change state on sucess/failure</param>
		public ReadState(IArgumentGroups arguments, IDeviceAccess deviceAccess, IStateMachine parentStateMachine) : base(arguments, deviceAccess, parentStateMachine)
		{
			// constructor
		}

		public override void Act()
		{
			var argument = Arguments as ComunicationArguments;
			// Throws when Arguments is not a ComunicationArguments.
			ReadOnline(argument.ReadArguments);
		}

		protected override void OnOnlineReadFailed()
		{
			base.OnOnlineReadFailed();

			var payLoad = ParentStateMachine.Payload as DeviceComunicationPayload;

			// If the device is still online this counts as a real failure; if it is offline the
			// machine is left Offline.
			ParentStateMachine.Status = DeviceAccess.OnlineAccess.ConnectionState.Online
				? StateMachineStatus.Failure
				: StateMachineStatus.Offline; 

			// Going back to StartReadState lets the same read run again.
			ParentStateMachine.CurrentState = new StartReadState(Arguments, DeviceAccess, ParentStateMachine);
		}

		protected override void OnOnlineReadSucceeded()
		{
			base.OnOnlineReadSucceeded();
			((DeviceComunicationPayload)ParentStateMachine.Payload).ArgumentGroup = Arguments;
			ParentStateMachine.Status = StateMachineStatus.Success;
			ParentStateMachine.CurrentState = new StartReadState(Arguments, DeviceAccess, ParentStateMachine);
		}
	}
}
