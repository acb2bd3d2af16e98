namespace HMI.Core.Infrastructure.Interfaces.Components.Services
{
    /// <summary>
    /// Represents service's status.
    /// </summary>
    public enum ServiceStatus
    {
        /// <summary>
        /// Service is stopped.
        /// </summary>
        Stopped,

        /// <summary>
        /// Service is starting.
        /// </summary>
        Starting,

        /// <summary>
        /// Service is running.
        /// </summary>
        Running,

        /// <summary>
        /// Service is paused.
        /// </summary>
        Paused
    };
}
