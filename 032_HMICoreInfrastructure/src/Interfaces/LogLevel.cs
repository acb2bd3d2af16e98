namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Represents the file log level
    /// </summary>
    public enum LogLevel
    {
        /// <summary>
        /// Values rise with severity, so level filtering can compare numbers.
        /// </summary>
        DEBUG = 0,
        INFO = 1,
        WARN = 2,
        ERROR = 3
    }
}
