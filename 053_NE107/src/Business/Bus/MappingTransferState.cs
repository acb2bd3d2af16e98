/*
 * A state of the NE107 state machine that moves the standard and the extended mapping arguments in
 * one transfer, as a write or a read fixed at construction. Act sets the parent machine Active and
 * starts the transfer. The base class then reports the result through the overrides below. Success
 * sets the parent's status to Success. Failure sets it to Failure while the device connection is
 * online, and to Offline otherwise.
 */
using System.Linq;
using HMI.Core.Components.Business.StateMachine;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;

namespace NE107.Business.Bus
{
    /// <summary>
    /// Reads or writes the mapping words and the enable words of the extended events.
    /// </summary>
    public class MappingTransferState : State
    {
        /// <summary>
        /// Fixed for the instance's lifetime, so reading and writing need separate instances.
        /// </summary>
        private readonly bool write;

        public MappingTransferState(IArgumentGroups arguments, IDeviceAccess deviceAccess, IStateMachine parentStateMachine, bool write) : base(arguments, deviceAccess, parentStateMachine)
        {
            this.write = write;
        }

        public override void Act()
        {
            NE107Args args = (NE107Args)this.Arguments;
            // The standard arguments come first, then the extended ones, and both go to the device
            // in a single call.
            IArgument[] mapping = args.MappingArguments.Concat(args.ExtendedMappingArguments).ToArray();
            this.ParentStateMachine.Status = StateMachineStatus.Active;
            if (this.write)
            {
                this.WriteOnline(mapping);
            }
            else
            {
                this.ReadOnline(mapping);
            }
        }

        protected override void OnOnlineReadSucceeded()
        {
            this.ParentStateMachine.Status = StateMachineStatus.Success;
        }

        protected override void OnOnlineWriteSucceeded()
        {
            this.ParentStateMachine.Status = StateMachineStatus.Success;
        }

        protected override void OnOnlineReadFailed()
        {
            this.OnFailed();
        }

        protected override void OnOnlineWriteFailed()
        {
            this.OnFailed();
        }

        private void OnFailed()
        {
            // A failure that happens while the connection is down is reported as Offline instead
            // of Failure.
            this.ParentStateMachine.Status = this.DeviceAccess.OnlineAccess.ConnectionState.Online ? StateMachineStatus.Failure : StateMachineStatus.Offline;
        }
    }
}
