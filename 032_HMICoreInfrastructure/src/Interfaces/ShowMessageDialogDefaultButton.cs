namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Represents the default button.
    /// </summary>
    public enum ShowMessageDialogDefaultButton
    {
        /// <summary>
        /// The first button of the message box is the default button.
        /// </summary>
        Button1 = 0x000,

        /// <summary>
        /// The second button of the message box is the default button.
        /// </summary>
        Button2 = 0x100,

        /// <summary>
        /// The third button of the message box is the default button.
        /// </summary>
        Button3 = 0x200
    }
}
