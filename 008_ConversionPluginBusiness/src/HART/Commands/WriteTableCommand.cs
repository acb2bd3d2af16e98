/*
 * Writes a whole table to the device: entry count, active flag and units first, then the entries
 * in ranges, then a refresh. The table rides in the payload, where each write state reads units
 * and entry values back.
 */
using ConversionPlugin.Contract.HART;
using ConversionPlugin.Business.HART.States;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;

namespace ConversionPlugin.Business.HART.Commands
{
    internal class WriteTableCommand : BaseCommand
    {
        WriteTableCompleted writeTableCompleted;
        TablePayload payload = new TablePayload();

        public WriteTableCommand(IHartHmiContract contract, IDeviceAccess deviceAccess, ITable table, WriteTableCompleted writeTableCompleted)
            : base(contract, deviceAccess)
        {
            this.payload.Table = table;
            this.writeTableCompleted = writeTableCompleted;
        }

        public override IPayload GetPayload()
        {
            return this.payload;
        }

        public override IState GetStartState()
        {
            // The count is taken when Execute calls this, while entry values are read later by the
            // range states from the same table, so its entries should stay unchanged until the
            // callback fires.
            return new WriteTableEntryCountState(this.arguments, this.deviceAccess, this.stateMachine, this.payload.Table.Entries.Count, this.payload.Table.IsActive);
        }

        protected override void OnExecutionFailed()
        {
            this.writeTableCompleted(false);
        }

        protected override void OnExecutionSucceeded(IPayload payload)
        {
            this.writeTableCompleted(true);
        }
    }
}
