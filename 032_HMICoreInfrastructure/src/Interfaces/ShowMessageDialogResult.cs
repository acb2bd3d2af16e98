namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Represents the result of a dialog box
    /// </summary>
    public enum ShowMessageDialogResult
    {
        /// <summary>
        /// No result returned
        /// </summary>
        None,

        /// <summary>
        /// OK
        /// </summary>
        OK,

        /// <summary>
        /// Cancel
        /// </summary>
        Cancel,

        /// <summary>
        /// Abort
        /// </summary>
        Abort,

        /// <summary>
        /// Retry
        /// </summary>
        Retry,

        /// <summary>
        /// Ignore
        /// </summary>
        Ignore,

        /// <summary>
        /// Yes
        /// </summary>
        Yes,

        /// <summary>
        /// No
        /// </summary>
        No
    }
}
