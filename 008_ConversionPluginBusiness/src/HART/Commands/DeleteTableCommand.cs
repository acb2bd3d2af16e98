/*
 * Clears the device table by reusing the table write path with an entry count of zero. The given
 * table travels in the payload so the write states can read its units, and the caller's callback
 * receives only a success flag.
 */
using ConversionPlugin.Contract.HART;
using ConversionPlugin.Business.HART.States;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;

namespace ConversionPlugin.Business.HART.Commands
{
    internal class DeleteTableCommand : BaseCommand
    {
        DeleteTableCompleted deleteTableCompleted;
        TablePayload payload = new TablePayload();

        public DeleteTableCommand(IHartHmiContract contract, IDeviceAccess deviceAccess, ITable table, DeleteTableCompleted deleteTableCompleted)
            : base(contract, deviceAccess)
        {
            this.payload.Table = table;
            this.deleteTableCompleted = deleteTableCompleted;
        }

        public override IPayload GetPayload()
        {
            return this.payload;
        }

        public override IState GetStartState()
        {
            // With a count of 0 the entry-count state writes the contract's zero value and then
            // moves straight to the refresh state, skipping every range write.
            return new WriteTableEntryCountState(this.arguments, this.deviceAccess, this.stateMachine, 0, this.payload.Table.IsActive);
        }

        protected override void OnExecutionFailed()
        {
            this.deleteTableCompleted(false);
        }

        protected override void OnExecutionSucceeded(IPayload payload)
        {
            this.deleteTableCompleted(true);
        }
    }
}
