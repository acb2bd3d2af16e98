using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;

namespace Conversion.Business.DeviceCommunication
{
	/// <summary>
	/// State Machine Initialization class
	/// </summary>
	public class DeviceCommunicator
	{
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="stateMachine">State machine instance</param>
		public DeviceCommunicator(IStateMachine stateMachine)
		{
			StateMachine = stateMachine;
		}

		/// <summary>
		/// State machine instance
		/// </summary>
		public IStateMachine StateMachine { get; protected set; }

		/// <summary>
		/// Initialize the state machine with the current root state, the payload (if any) 
		/// and the current measuring panel (for UI update)
		/// </summary>
		/// <param name="state">First state</param>
		/// <param name="payLoad">Start in payload (if any)</param>
		/// <param name="view">IDataProcessor to receive the UI updates</param>
		public void Start(IState state, IPayload payLoad, IDataProcessor view)
		{
			// Initialize must run before Attach and Run so the listener and the first state apply
			// to this operation.
			StateMachine.Initialize(state, payLoad);
			StateMachine.Attach(view);
			StateMachine.Run();
		}
	}
}
