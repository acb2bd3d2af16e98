namespace HMI.Core.Infrastructure.DeviceAccess
{
    /// <summary>
    /// Specifies the outcome of the operation.
    /// </summary>
    public enum RequestStatus
    {
        /// <summary>
        /// Success.
        /// </summary>
        Success,

        /// <summary>
        /// Failure.
        /// </summary>
        Failure,

        /// <summary>
        /// Discarded.
        /// </summary>
        Discarded
    }
}
