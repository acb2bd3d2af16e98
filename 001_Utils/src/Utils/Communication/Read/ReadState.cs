using HMI.Core;
using HMI.Core.Components.Business.StateMachine;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;

namespace Utils.Communication.Read
{
    internal class ReadState : State
    {
        public ReadState (IServiceArguments arguments, IDeviceAccess deviceAccess, IStateMachine parentStateMachine)
            : base (arguments, deviceAccess, parentStateMachine)
        {
        }
        /// <summary>
        /// Going offline is reported as Offline without trying a read.
        /// </summary>
        public override void Act ()
        {
            Logger.Info ("ReadState -> Act");
            if (DeviceAccess.OnlineAccess.ConnectionState.Online)
            {
                var args = Arguments as IServiceArguments;
                // The -1 is passed straight to ReadOnline as its second argument.
                ReadOnline (args.GetReadableArguments (), -1);
            }
            else
            {
                ParentStateMachine.Status = StateMachineStatus.Offline;
                ParentStateMachine.CurrentState = new StartReadState (Arguments as IServiceArguments, DeviceAccess, ParentStateMachine);
            }
        }
        protected override void OnOnlineReadFailed ()
        {
            Logger.Error ("ReadState -> OnOnlineReadFailed");
            base.OnOnlineReadFailed ();
            // A failure while still online counts as Failure; an offline failure becomes Offline.
            ParentStateMachine.Status = DeviceAccess.OnlineAccess.ConnectionState.Online ? StateMachineStatus.Failure : StateMachineStatus.Offline;
            ParentStateMachine.CurrentState = new StartReadState (Arguments as IServiceArguments, DeviceAccess, ParentStateMachine);
        }
        protected override void OnOnlineReadSucceeded ()
        {
            Logger.Info ("ReadState -> OnOnlineReadSucceeded");
            base.OnOnlineReadSucceeded ();
            // Data is copied into the payload before the status turns to Success, so a
            // listener reading the data on success sees it updated.
            var payload = (ParentStateMachine.Payload as IPayloadUtils);
            payload.UpdateData (Arguments as IServiceArguments);
            ParentStateMachine.Status = StateMachineStatus.Success;
            // Every outcome returns to a new StartReadState so the machine is ready for the next
            // Read.
            ParentStateMachine.CurrentState = new StartReadState (Arguments as IServiceArguments, DeviceAccess, ParentStateMachine);
        }
    }
}
