/*
 * Sends the table units to the device in one online write and then finishes. Act sets the variable
 * code to 0 and the sensor and output units from the payload's TableUnitsPayload; either outcome
 * sets the machine's status and returns it to a StartState with no sub-state, so no further state
 * follows.
 */
using System.Collections.Generic;
using System.Linq;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Core.Components.Business.StateMachine;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;

namespace ConversionPlugin.Business.HART.States
{
    class WriteTableUnitsState : State
    {
        private ConversionPlugin.Contract.HART.IHartTable contractTable;

        public WriteTableUnitsState(IArgumentGroups arguments, IDeviceAccess deviceAccess, IStateMachine parentStateMachine)
            : base(arguments, deviceAccess, parentStateMachine)
        {
            var contract = (this.Arguments as Arguments).Contract;
            this.contractTable = contract.Table;
        }

        public override void Act()
        {
            List<IArgument> arguments = new List<IArgument>();

            // The payload must be a TableUnitsPayload, as WriteTableUnitsCommand supplies; another
            // type makes the as cast null and the Units access throws.
            var units = (this.ParentStateMachine.Payload as TableUnitsPayload).Units;

            this.contractTable.DeviceVariableCode.Value = 0.ToString();
            arguments.Add(this.contractTable.DeviceVariableCode);

            // Unlike the entry-count state, no active flag or entry count is sent here, only the
            // code and the two units.
            this.contractTable.SensorUnit.Value = units.SensorValue;
            arguments.Add(this.contractTable.SensorUnit);

            this.contractTable.OutputUnit.Value = units.OutputValue;
            arguments.Add(this.contractTable.OutputUnit);

            this.WriteOnline(arguments.ToArray());
        }

        protected override void OnOnlineWriteFailed()
        {
            base.OnOnlineWriteFailed();

            // Write failed, return to start state.
            this.ParentStateMachine.Status = StateMachineStatus.Failure;
            this.ParentStateMachine.CurrentState = new StartState(this.Arguments, this.DeviceAccess, this.ParentStateMachine, null);
        }

        protected override void OnOnlineWriteSucceeded()
        {
            base.OnOnlineWriteSucceeded();

            this.ParentStateMachine.Status = StateMachineStatus.Success;
            this.ParentStateMachine.CurrentState = new StartState(this.Arguments, this.DeviceAccess, this.ParentStateMachine, null);
        }
    }
}
