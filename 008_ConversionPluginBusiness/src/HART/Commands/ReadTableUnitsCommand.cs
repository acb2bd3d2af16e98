/*
 * Reads the table's sensor and output units, starting at ReadTableUnitsState with the given units
 * object carried in the payload, and returns the payload's units through the caller's callback.
 */
using ConversionPlugin.Contract.HART;
using ConversionPlugin.Business.HART.States;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;

namespace ConversionPlugin.Business.HART.Commands
{
    internal class ReadTableUnitsCommand : BaseCommand
    {
        ReadTableUnitsCompleted readTableUnitsCompleted;
        /// <summary>
        /// Only forwarded to ReadTableUnitsState; its meaning is settled there.
        /// </summary>
        bool readCachedArguments;
        TableUnitsPayload payload = new TableUnitsPayload();

        public ReadTableUnitsCommand(IHartHmiContract contract, IDeviceAccess deviceAccess, ITableUnits units, ReadTableUnitsCompleted readTableUnitsCompleted,
            bool readCachedArguments)
            : base(contract, deviceAccess)
        {
            this.payload.Units = units;
            this.readTableUnitsCompleted = readTableUnitsCompleted;
            this.readCachedArguments = readCachedArguments;
        }

        public override IPayload GetPayload()
        {
            return this.payload;
        }

        public override IState GetStartState()
        {
            return new ReadTableUnitsState(this.arguments, this.deviceAccess, this.stateMachine, this.readCachedArguments);
        }

        protected override void OnExecutionFailed()
        {
            // Failure reports null units rather than the object passed in.
            this.readTableUnitsCompleted(false, null);
        }

        protected override void OnExecutionSucceeded(IPayload payload)
        {
            // Requires the returned payload to be a TableUnitsPayload; any other type makes the as
            // cast null and the Units access throw.
            this.readTableUnitsCompleted(true, (payload as TableUnitsPayload).Units);
        }
    }
}
