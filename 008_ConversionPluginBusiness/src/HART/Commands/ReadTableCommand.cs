/*
 * Reads a table from the device, starting at ReadTableEntryCountState with the given table carried
 * in the payload, and returns the payload's table through the caller's callback.
 */
using ConversionPlugin.Contract.HART;
using ConversionPlugin.Business.HART.States;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;

namespace ConversionPlugin.Business.HART.Commands
{
    internal class ReadTableCommand : BaseCommand
    {
        ReadTableCompleted readTableCompleted;
        /// <summary>
        /// Passed unchanged to the first state; the command itself does nothing else with it.
        /// </summary>
        bool readCachedArguments;
        TablePayload payload = new TablePayload();

        public ReadTableCommand(IHartHmiContract contract, IDeviceAccess deviceAccess, ITable table, ReadTableCompleted readTableCompleted,
            bool readCachedArguments)
            : base(contract, deviceAccess)
        {
            this.payload.Table = table;
            this.readTableCompleted = readTableCompleted;
            this.readCachedArguments = readCachedArguments;
        }

        public override IPayload GetPayload()
        {
            return this.payload;
        }

        public override IState GetStartState()
        {
            return new ReadTableEntryCountState(this.arguments, this.deviceAccess, this.stateMachine, this.readCachedArguments);
        }

        protected override void OnExecutionFailed()
        {
            // Failure reports a null table, so callers must check the flag before using it.
            this.readTableCompleted(false, null);
        }

        protected override void OnExecutionSucceeded(IPayload payload)
        {
            // The payload argument is cast with as; anything other than a TablePayload gives null
            // and the Table access throws.
            this.readTableCompleted(true, (payload as TablePayload).Table);
        }
    }
}
