/*
 * First and final state of the conversion table write: on entry it marks the machine Active and
 * hands over to the type write, and every later state returns here on success, failure or loss of
 * connection.
 */
using ConversionTable.Business.LevelDevice.FF;
using HMI.Core.Components.Business.StateMachine;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;

namespace ConversionTable.Business.LevelDevice.FF.Write
{
    internal class StartWriteConversionTableStateFF : State
    {

        public StartWriteConversionTableStateFF(IArgumentGroups arguments, IDeviceAccess deviceAccess, IStateMachine parentStateMachine) : base(arguments, deviceAccess, parentStateMachine)
        {
        }

        public override void Act()
        {
            HMI.Core.Logger.Info("StartWriteConversionTableStateFF -> Act");

            ParentStateMachine.Status = StateMachineStatus.Active;

            ParentStateMachine.CurrentState = new WriteConversionTableTypeStateFF(Arguments, DeviceAccess, ParentStateMachine);
        }
    }
}
