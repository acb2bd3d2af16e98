/*
 * Does one online read covering the status words, the extended status words and, when wanted, the
 * selected measurement's value and unit. It then stores the words in the StatusInfo payload and
 * sets the parent machine's status to Success, Failure or Offline.
 */
using System.Linq;
using HMI.Core.Components.Business.StateMachine;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using NE107.Business.Payload;

namespace NE107.Business.Bus
{
    /// <summary>
    /// Reads the status words (and the selected measurement, when the status info wants one) and
    /// hands them to the status info, the machine's payload.
    /// </summary>
    public class StatusReadState : State
    {
        /// <summary>
        /// Set in Act and read again in OnOnlineReadSucceeded, so the success handler reports
        /// whether a measurement was part of that read.
        /// </summary>
        private MeasurementArgs measurement;

        public StatusReadState(IArgumentGroups arguments, IDeviceAccess deviceAccess, IStateMachine parentStateMachine) : base(arguments, deviceAccess, parentStateMachine)
        {
        }

        private NE107Args Args => (NE107Args)this.Arguments;

        public override void Act()
        {
            this.ParentStateMachine.Status = StateMachineStatus.Active;
            // A measurement is read only when the payload asks for one and the selected index is
            // in range.
            this.measurement = StatusInfo.TryParse(this.ParentStateMachine.Payload).WithMeasurementValue ? this.Args.SelectedMeasurement : null;
            // An empty array keeps the concatenation below valid when no measurement is read.
            IArgument[] measured = this.measurement == null ? new IArgument[0] : new[] { this.measurement.ValueMeasurement, this.measurement.UnitValue };
            this.ReadOnline(this.Args.StatusArguments.Concat(this.Args.ExtendedStatusArguments).Concat(measured).ToArray());
        }

        protected override void OnOnlineReadSucceeded()
        {
            // Passing whether a measurement was read lets MeasurementValueMeaningful return true
            // only after a read that included it.
            StatusInfo.TryParse(this.ParentStateMachine.Payload).SetStatus(NE107Args.ToWords(this.Args.StatusArguments),
                NE107Args.ToWords(this.Args.ExtendedStatusArguments), this.measurement != null);
            this.ParentStateMachine.Status = StateMachineStatus.Success;
        }

        protected override void OnOnlineReadFailed()
        {
            // The connection state separates a device that answered badly (Failure) from one that
            // is not reachable (Offline).
            this.ParentStateMachine.Status = this.DeviceAccess.OnlineAccess.ConnectionState.Online ? StateMachineStatus.Failure : StateMachineStatus.Offline;
        }
    }
}
