namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Represents the show message dialog icon type.
    /// </summary>
    public enum ShowMessageDialogIcon
    {
        /// <summary>
        /// No icon.
        /// </summary>
        None = 0x00,

        /// <summary>
        /// An icon consisting of a white X in a circle with a red background.
        /// </summary>
        Error = 0x10,

        /// <summary>
        /// An icon consisting of a white X in a circle with a red background.
        /// </summary>
        Hand = Error,

        /// <summary>
        /// An icon consisting of a white X in a circle with a red background.
        /// </summary>
        Stop = Hand,

        /// <summary>
        /// An icon consisting of a question mark in a circle.
        /// </summary>
        /// <remarks>Not Recommended.</remarks>
        Question = 0x20,

        /// <summary>
        /// An icon consisting of an exclamation point in a triangle with a yellow background.
        /// </summary>
        Exclamation = 0x30,

        /// <summary>
        /// An icon consisting of an exclamation point in a triangle with a yellow background.
        /// </summary>
        Warning = Exclamation,

        /// <summary>
        /// An icon consisting of a lowercase letter i in a circle.
        /// </summary>
        Information = 0x40,

        /// <summary>
        /// An icon consisting of a lowercase letter i in a circle.
        /// </summary>
        Asterisk = Information
    }
}
