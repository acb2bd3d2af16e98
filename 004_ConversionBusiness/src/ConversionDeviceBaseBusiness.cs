/*
 * Base class for device access to conversion tables. Subclasses implement the table operations,
 * build argument arrays and call Read or Write. Each call marks the instance busy, wraps the
 * arguments and operation type in a payload and runs the one state machine from a start state. The
 * instance attaches itself to that machine as its data processor. NotifySuccess and NotifyFailure
 * clear IsBusy, then pass to the subclass hooks.
 */
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;
using Conversion.Business.DeviceCommunication;
using Conversion.Business.DeviceCommunication.States;
using Conversion.Business.Interfaces;

namespace Conversion.Business
{
	/// <summary>
	/// Conversion Device Communication
	/// </summary>
	public abstract class ConversionDeviceBaseBusiness : IConversionDeviceCommunication, IDataProcessor
	{
		#region IConversionBusiness

		public abstract bool CanReadTable { get; }
		public abstract bool CanWriteTable { get; }
		public abstract bool CanDeleteTable { get; }

		public abstract void ReadTable(ReadCompleted readCompleted);
		public abstract void WriteTable(IConversionTable table, WriteCompleted writeCompleted);
		public abstract void DeleteTable(DeleteCompleted delCompleted);
		public abstract void AddAdditionalPoint(double point);

		/// <summary>
		/// Runs after NotifySuccess clears IsBusy. The payload's OperationType tells which request
		/// finished, and after a successful read or write the states set its ArgumentGroup to the
		/// arguments they used.
		/// </summary>
		protected abstract void OnNotifySuccess(IPayload payload);
		protected abstract void OnNotifyFailure();

		#endregion

		/// <summary>
		/// Built in the constructor around StateMachine, so Read and Write always drive the same
		/// machine instance.
		/// </summary>
		public DeviceCommunicator DeviceComunication { get; private set; }
		public IDeviceAccess DeviceAccess { get; private set; }
		public IStateMachine StateMachine { get; private set; }

		#region IConversionBusiness

		public virtual bool IsDeviceOnline { get; set;}
		public virtual bool IsBusy { get; set; }

		#endregion

		#region IConversionBusiness

		/// <summary>
		/// Returns table available
		/// </summary>
		public virtual TableAvailable OnTableAvailable { get; set; }

		#endregion

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="deviceAccess"></param>
		public ConversionDeviceBaseBusiness(IDeviceAccess deviceAccess, IHmiContract contract)
		{
			DeviceAccess = deviceAccess;
			// Snapshot of the connection state at construction; this class does not re-read it
			// afterwards, and it changes only through its setter.
			IsDeviceOnline = deviceAccess.OnlineAccess.ConnectionState.Online;

			// Each Read or Write passes a new start state and payload to Initialize on this same
			// machine, followed by Attach and Run.
			StateMachine = new HMI.Core.Components.Business.StateMachine.StateMachine();
			DeviceComunication = new DeviceCommunicator(StateMachine);
		}

		/// <summary>
		/// Read option
		/// </summary>
		/// <param name="arg">array of arguments to read</param>
		protected void Read(IArgument[] arg, eOperationType op)
		{
			// Set before the machine runs; in this class only NotifySuccess and NotifyFailure set
			// it back to false.
			IsBusy = true;

			ComunicationArguments arguments = new ComunicationArguments() { ReadArguments = arg };
			DeviceComunicationPayload payLoad = new DeviceComunicationPayload()
			{
				OperationType = op,
				ArgumentGroup = arguments
			};

			// Only ReadArguments is filled and WriteArguments stays null, because ReadState reads
			// from ReadArguments alone.
			DeviceComunication?.Start(new StartReadState(arguments, DeviceAccess, StateMachine), payLoad, this);
		}

		/// <summary>
		/// Write option
		/// </summary>
		/// <param name="arg">array of arguments to write</param>
		protected void Write(IArgument[] arg, eOperationType op)
		{
			IsBusy = true;

			ComunicationArguments arguments = new ComunicationArguments() { WriteArguments = arg };
			DeviceComunicationPayload payLoad = new DeviceComunicationPayload()
			{
				OperationType = op,
				ArgumentGroup = arguments
			};

			// StartWriteState sets the status to Active and moves to WriteState, which writes
			// WriteArguments; afterwards the machine returns to StartWriteState with status
			// Success, Failure or Offline.
			DeviceComunication?.Start(new StartWriteState(arguments, DeviceAccess, StateMachine), payLoad, this);
		}

		#region IDataProcessor

		/// <summary>
		/// Notify that device was succesfully operated
		/// </summary>
		public bool NotifySuccess(IPayload payload)
		{
			IsBusy = false;
			OnNotifySuccess(payload);
			// Always reports true, whatever the subclass hook did.
			return true;
		}

		/// <summary>
		/// Notify that device failed operation
		/// </summary>
		public bool NotifyFailure()
		{
			IsBusy = false;
			OnNotifyFailure();
			return true;
		}


		#endregion
	}
}
