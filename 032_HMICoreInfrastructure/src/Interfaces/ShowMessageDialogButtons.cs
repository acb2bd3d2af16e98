namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Show message dialog button types.
    /// </summary>
    public enum ShowMessageDialogButtons
    {
        /// <summary>
        /// OK only.
        /// </summary>
        OK,

        /// <summary>
        /// OK and Cancel.
        /// </summary>
        OKCancel,

        /// <summary>
        /// There are three buttons, which are abort, retry and ignore.
        /// </summary>
        AbortRetryIgnore,

        /// <summary>
        /// There are three buttons, which are Yes, No and Cancel.
        /// </summary>
        YesNoCancel,

        /// <summary>
        /// There are two buttons, which are Yes and No.
        /// </summary>
        YesNo,

        /// <summary>
        /// There are two buttons, which are Retry and Cancel.
        /// </summary>
        RetryCancel
    }
}
