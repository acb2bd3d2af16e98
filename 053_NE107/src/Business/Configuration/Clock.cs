/*
 * Raises OnTimeElapsed on a timer once per CycleRestartMs after Start, until Stop.
 */
using System;
using System.Threading;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Clock;

namespace NE107.Business.Configuration
{
    /// <summary>
    /// Ticks every CycleRestartMs while started.
    /// </summary>
    public class Clock : IClock, IClockConfig
    {
        private readonly Timer timer;

        public Clock(int cycleRestartMs)
        {
            this.CycleRestartMs = cycleRestartMs;
            // Created with no due time, the timer stays idle until Start calls Change; with no
            // subscribers a tick does nothing.
            this.timer = new Timer(state => this.OnTimeElapsed?.Invoke(this, EventArgs.Empty));
        }

        public event EventHandler OnTimeElapsed;

        public IClockConfig Config => this;

        public int CycleRestartMs { get; private set; }

        public void Start()
        {
            // The first tick comes one period after Start; NE107Config uses 5000 ms.
            this.timer.Change(this.CycleRestartMs, this.CycleRestartMs);
        }

        public void Stop()
        {
            this.timer.Change(Timeout.Infinite, Timeout.Infinite);
        }
    }
}
