namespace HMI.Core.Infrastructure.Interfaces.StateMachine.Clock
{
    /// <summary>
    /// Represents a clock confiugration
    /// </summary>
    public interface IClockConfig
    {
        /// <summary>
        /// Gets number of miliseconds for time elapsed
        /// </summary>
        int CycleRestartMs { get; }
    }
}
