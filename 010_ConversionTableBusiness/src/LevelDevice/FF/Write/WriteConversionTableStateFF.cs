/*
 * Second write step: writes each sensor's measured and linearized distances into consecutive
 * conversion table arguments while the device is online, then returns the machine to the start
 * state with Success, Failure or Offline status.
 */
using BlockData.Contract.ConversionTable.FF;
using BlockData.DataModel.ConversionTable.FF;
using ConversionTable.Business.LevelDevice.FF;
using HMI.Core;
using HMI.Core.Components.Business.StateMachine;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using System.Globalization;

namespace ConversionTable.Business.LevelDevice.FF.Write
{
    internal class WriteConversionTableStateFF : State
    {
        public WriteConversionTableStateFF(IArgumentGroups arguments, IDeviceAccess deviceAccess, IStateMachine parentStateMachine) : base(arguments, deviceAccess, parentStateMachine)
        {
        }

        /// <summary>
        /// Updates the arguments.
        /// </summary>
        private IArgument[] GetDataToWrite()
        {
            IFFConversionTableArguments args = Arguments as IFFConversionTableArguments;
            FFConversionTableBlock payloadData = LevelFFConversionTablePayload.TryParse(ParentStateMachine.Payload).DataBlock as FFConversionTableBlock;

            int i = 0;
            foreach (Sensor sensor in payloadData.ConversionTableSensors)
            {
                // Stops once fewer than two argument slots remain: with 6 slots, sensors fill 0-1,
                // 2-3 and 4-5, and a fourth sensor breaks at i = 6; with 5 slots the last slot
                // stays unwritten. Slots past the last sensor keep their earlier values.
                if (args.ConversionTableSensors.Length <= i + 1)
                {
                    break;
                }

                // Invariant culture keeps the decimal separator a dot regardless of the local
                // culture.
                args.ConversionTableSensors[i].Value = sensor.MeasuredDistance.ToString(CultureInfo.InvariantCulture);
                args.ConversionTableSensors[++i].Value = sensor.LinearizedDistance.ToString(CultureInfo.InvariantCulture);
                i++;
            }

            // The whole array is returned, so slots not updated above are written too.
            return args.ConversionTableSensors;
        }

        public override void Act()
        {
            HMI.Core.Logger.Info("WriteConversionTableStateFF -> Act");

            if (DeviceAccess.OnlineAccess.ConnectionState.Online)
            {
                this.WriteOnline(GetDataToWrite());
            }
            else
            {
                // Offline ends the run without writing the sensors and rearms the start state.
                ParentStateMachine.Status = StateMachineStatus.Offline;

                ParentStateMachine.CurrentState = new StartWriteConversionTableStateFF(Arguments, DeviceAccess, ParentStateMachine);
            }
        }

        protected override void OnOnlineWriteSucceeded()
        {
            base.OnOnlineWriteSucceeded();

            HMI.Core.Logger.Info("WriteConversionTableStateFF -> OnOnlineWriteSucceeded");

            // Success after this step means both the table type and the sensor values have been
            // written.
            ParentStateMachine.Status = StateMachineStatus.Success;

            ParentStateMachine.CurrentState = new StartWriteConversionTableStateFF(Arguments, DeviceAccess, ParentStateMachine);
        }

        protected override void OnOnlineWriteFailed()
        {
            base.OnOnlineWriteFailed();

            HMI.Core.Logger.Error("WriteConversionTableStateFF -> OnOnlineWriteFailed");

            // A failed write while still connected counts as Failure; a lost connection counts as
            // Offline.
            ParentStateMachine.Status = DeviceAccess.OnlineAccess.ConnectionState.Online ? StateMachineStatus.Failure : StateMachineStatus.Offline;

            ParentStateMachine.CurrentState = new StartWriteConversionTableStateFF(Arguments, DeviceAccess, ParentStateMachine);
        }
    }
}
