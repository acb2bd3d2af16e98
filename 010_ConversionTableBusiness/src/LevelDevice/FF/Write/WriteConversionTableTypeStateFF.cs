/*
 * First write step: selects the renew command matching the requested table type from the
 * arguments' list of possible commands and writes it as the ConversionTableRenew value. On success
 * it waits and passes to WriteConversionTableStateFF; on failure or when offline it returns to the
 * start state, so the sensor values are not written.
 */
using BlockData.Contract.ConversionTable.FF;
using BlockData.DataModel.ConversionTable.FF;
using Conversion.Business.LevelDevice.FF;
using Conversion.Contract.LevelDevice.FF;
using ConversionTable.Business.LevelDevice.FF;
using HMI.Core;
using HMI.Core.Components.Business.StateMachine;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using System;
using System.Threading;

namespace ConversionTable.Business.LevelDevice.FF.Write
{
    internal class WriteConversionTableTypeStateFF : State
    {
        public WriteConversionTableTypeStateFF(IArgumentGroups arguments, IDeviceAccess deviceAccess, IStateMachine parentStateMachine) : base(arguments, deviceAccess, parentStateMachine)
        {
        }

        private IArgument[] GetDataToWrite()
        {
            IFFConversionTableArguments args = Arguments as IFFConversionTableArguments;
            FFConversionTableBlock payloadData = LevelFFConversionTablePayload.TryParse(ParentStateMachine.Payload).DataBlock as FFConversionTableBlock;
            // A null result throws below, inside Act and before WriteOnline, so nothing is sent to
            // the device.
            RenewTypeInfo renewTypeInfo = LevelFFConversionHelper.GetNewConversionTableCommand(payloadData.ConversionTableTypeSelector, args.AllPossibleRenewCommands);
            if (renewTypeInfo != null)
            {
                args.ConversionTableRenew.Value = renewTypeInfo.CommandValue;
            }
            else
            {
                throw new Exception("Could not find RenewTypeInfo!!!");
            }

            // Only the renew argument is written in this step; the sensor values follow in the
            // next state.
            return new IArgument[] { args.ConversionTableRenew };
        }

        public override void Act()
        {
            HMI.Core.Logger.Info("WriteConversionTableTypeStateFF -> Act");

            if (DeviceAccess.OnlineAccess.ConnectionState.Online)
            {
                this.WriteOnline(GetDataToWrite());
            }
            else
            {
                // When offline, neither the type nor the sensors are written.
                ParentStateMachine.Status = StateMachineStatus.Offline;

                ParentStateMachine.CurrentState = new StartWriteConversionTableStateFF(Arguments, DeviceAccess, ParentStateMachine);
            }
        }

        protected override void OnOnlineWriteSucceeded()
        {
            base.OnOnlineWriteSucceeded();

            HMI.Core.Logger.Info("WriteConversionTableTypeStateFF -> OnOnlineWriteSucceeded");

            // writing to block needs some time in FF on oca side.
            // if we don't wait here, write command below will fail
            Thread.Sleep(2000);

            // The 2000 ms sleep blocks whichever thread delivered this callback. Success is set
            // here although the sensor write is still to come; the next state sets the final
            // status.
            ParentStateMachine.Status = StateMachineStatus.Success;

            ParentStateMachine.CurrentState = new WriteConversionTableStateFF(Arguments, DeviceAccess, ParentStateMachine);
        }

        protected override void OnOnlineWriteFailed()
        {
            base.OnOnlineWriteFailed();

            HMI.Core.Logger.Error("WriteConversionTableTypeStateFF -> OnOnlineWriteFailed");

            // Failure here skips the sensor write entirely.
            ParentStateMachine.Status = DeviceAccess.OnlineAccess.ConnectionState.Online ? StateMachineStatus.Failure : StateMachineStatus.Offline;

            ParentStateMachine.CurrentState = new StartWriteConversionTableStateFF(Arguments, DeviceAccess, ParentStateMachine);
        }
    }
}
