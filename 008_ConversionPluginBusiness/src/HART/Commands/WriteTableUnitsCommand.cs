/*
 * Writes only the table units to the device through a single WriteTableUnitsState, which returns
 * to the start state on either outcome; the caller's callback gets just a success flag.
 */
using ConversionPlugin.Contract.HART;
using ConversionPlugin.Business.HART.States;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;

namespace ConversionPlugin.Business.HART.Commands
{
    internal class WriteTableUnitsCommand : BaseCommand
    {
        WriteTableUnitsCompleted writeTableUnitsCompleted;
        TableUnitsPayload payload = new TableUnitsPayload();

        public WriteTableUnitsCommand(IHartHmiContract contract, IDeviceAccess deviceAccess, ITableUnits units,
            WriteTableUnitsCompleted writeTableUnitsCompleted)
            : base(contract, deviceAccess)
        {
            // WriteTableUnitsState reads these units back from the payload when it acts, so this
            // object is what gets sent.
            this.payload.Units = units;
            this.writeTableUnitsCompleted = writeTableUnitsCompleted;
        }

        public override IPayload GetPayload()
        {
            return this.payload;
        }

        public override IState GetStartState()
        {
            // No entry count, active flag or refresh step is involved, unlike WriteTableCommand.
            return new WriteTableUnitsState(this.arguments, this.deviceAccess, this.stateMachine);
        }

        protected override void OnExecutionFailed()
        {
            this.writeTableUnitsCompleted(false);
        }

        protected override void OnExecutionSucceeded(IPayload payload)
        {
            this.writeTableUnitsCompleted(true);
        }
    }
}
