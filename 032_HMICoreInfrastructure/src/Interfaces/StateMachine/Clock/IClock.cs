using System;

namespace HMI.Core.Infrastructure.Interfaces.StateMachine.Clock
{
    /// <summary>
    /// Represents the clock
    /// </summary>
    public interface IClock
    {
        /// <summary>
        /// Clock ticked event
        /// </summary>
        event EventHandler OnTimeElapsed;

        /// <summary>
        /// Gets clock configuration
        /// </summary>
        IClockConfig Config { get; }

        /// <summary>
        /// Starts the clock
        /// </summary>
        void Start();

        /// <summary>
        /// Halts the clock
        /// </summary>
        void Stop();
    }
}
