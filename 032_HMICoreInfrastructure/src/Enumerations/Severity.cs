using System;

namespace HMI.Core.Infrastructure.Enumerations
{
    /// <summary>
    /// Represents the message level for out of the process tracing.
    /// </summary>
    [Serializable]
    public enum Severity
    {
        /// <summary>
        /// The industry feedback just following the sensor detected the error message may reveals message includes RFC message error, parity error, overrun error and boundary field of LRC error etc.
        /// </summary>
        Critical,

        /// <summary>
        /// The internal error messages.
        /// </summary>
        Error,

        /// <summary>
        /// The industry feedback message following the sensor detected the warning message may includes comment error, communication status error, and device busy error etc.
        /// </summary>
        Warning,

        /// <summary>
        /// The information message that the industry feedback following the sensor have no input sent back or feedback.
        /// </summary>
        Info,

        /// <summary>
        /// The industry feedback following the sending command include register and intermediate level result, and this message indicates a lower level of information for debugging purpose.
        /// </summary>
        Debug
    }
}
