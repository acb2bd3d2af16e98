namespace HMI.Core.Infrastructure.Interfaces.StateMachine
{
    /// <summary>
    /// Represents state machine status.
    /// </summary>
    public enum StateMachineStatus
    {
        /// <summary>
        /// Offline status.
        /// </summary>
        Offline,

        /// <summary>
        /// Status marked active.
        /// </summary>
        Active,

        /// <summary>
        /// Status marked success.
        /// </summary>
        Success,

        /// <summary>
        /// Status marked failed.
        /// </summary>
        Failure,

        /// <summary>
        /// Status marked Paused.
        /// </summary>
        Paused
    }
}
