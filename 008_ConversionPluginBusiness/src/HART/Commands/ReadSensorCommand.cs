/*
 * Reads the current sensor value and unit, starting the state machine at ReadSensorState and
 * reporting through the caller's callback.
 */
using ConversionPlugin.Contract.HART;
using ConversionPlugin.Business.HART.States;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;

namespace ConversionPlugin.Business.HART.Commands
{
    internal class ReadSensorCommand : BaseCommand
    {
        ReadSensorCompleted readSensorCompleted;
        SensorPayload payload = new SensorPayload();

        public ReadSensorCommand(IHartHmiContract contract, IDeviceAccess deviceAccess, ReadSensorCompleted readSensorCompleted) : 
            base(contract, deviceAccess)
        {
            this.readSensorCompleted = readSensorCompleted;
        }

        public override IPayload GetPayload()
        {
            return this.payload;
        }

        public override IState GetStartState()
        {
            return new ReadSensorState(this.arguments, this.deviceAccess, this.stateMachine);
        }

        protected override void OnExecutionFailed()
        {
            // On failure the callback still gets two strings, both empty, never null.
            readSensorCompleted(false, string.Empty, string.Empty);
        }

        protected override void OnExecutionSucceeded(IPayload payload)
        {
            // Values come from this command's own payload field, which is the same object
            // GetPayload handed to the state machine, not from the payload argument.
            readSensorCompleted(true, this.payload.SensorValue, this.payload.SensorUnit);
        }
    }
}
