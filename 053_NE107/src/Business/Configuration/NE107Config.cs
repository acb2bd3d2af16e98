using HMI.Core.Components.Business.StateMachine;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Clock;
using NE107.Business.Bus;
using NE107.Business.Payload;
using NE107.Contract;

namespace NE107.Business.Configuration
{
    /// <summary>
    /// What a status plug-in works with: its arguments, and a state machine that reads the device
    /// status into the status info, run again by a clock that starts with it.
    /// </summary>
    public class NE107Config
    {
        private const int CycleRestartMs = 5000;

        public IStateMachine StateMachine { get; private set; }

        public IClock Clock { get; private set; }

        public IArgumentGroups Arguments { get; private set; }

        public ITextTable TextTable { get; private set; }

        public IDeviceAccess DeviceAccess { get; private set; }

        public StatusInfo StatusInfo { get; private set; }

        public void Initialize(string pluginId, IContext context, StatusInfo statusInfo)
        {
            this.TextTable = context.TextTable;
            this.DeviceAccess = context.DeviceAccess;
            this.StatusInfo = statusInfo;
            this.Arguments = new NE107Args(((INE107Contract)context.HmiContract).Config);
            this.StateMachine = new StateMachine();
            this.Clock = new Clock(CycleRestartMs);
            this.StateMachine.Initialize(new StatusReadState(this.Arguments, this.DeviceAccess, this.StateMachine), statusInfo, this.Clock, pluginId);
            this.Clock.Start();
        }
    }
}
