using System;

namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Represents a log handler class
    /// </summary>
    public interface ILogHandler
    {
        /// <summary>
        /// Process log
        /// </summary>
        /// <param name="timeStamp">Date and Time of failure</param>
        /// <param name="logLevel">Log level type</param>
        /// <param name="text">Log Text</param>
        /// <param name="e">Exception</param>
        void Log(DateTime timeStamp, LogLevel logLevel, string text, Exception e = null);
    }
}
