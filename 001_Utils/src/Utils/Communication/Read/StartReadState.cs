/*
 * Entry state of a read cycle. It marks the machine Active and replaces itself with a ReadState
 * built from the same arguments, device access and machine. Every ReadState outcome shown
 * (offline, failed or succeeded) installs a new StartReadState, so each following read starts here
 * again.
 */
using HMI.Core;
using HMI.Core.Components.Business.StateMachine;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;

namespace Utils.Communication.Read
{
    internal class StartReadState : State
    {
        public StartReadState (IServiceArguments arguments, IDeviceAccess deviceAccess, IStateMachine parentStateMachine)
            : base (arguments, deviceAccess, parentStateMachine)
        {
            // This runs on every construction, including the one at the end of each read, and
            // needs a non-null DeviceAccess.
            Logger.Info("StartReadState DeviceAccess online: " + DeviceAccess.OnlineAccess.ConnectionState.Online);
        }
        /// <summary>
        /// Marks the machine Active and hands over to ReadState, which does the actual device access.
        /// </summary>
        public override void Act ()
        {
            Logger.Info ("StartReadState -> Act");
            ParentStateMachine.Status = StateMachineStatus.Active;
            ParentStateMachine.CurrentState = new ReadState (Arguments as IServiceArguments, DeviceAccess, ParentStateMachine);
        }
    }
}
