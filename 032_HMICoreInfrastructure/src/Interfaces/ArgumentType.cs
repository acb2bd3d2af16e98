namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Controls the argument properties
    /// </summary>
    public enum ArgumentType
    {
        /// <summary>
        /// Indicates an invalid argument
        /// </summary>
        None = 0,

        /// <summary>
        /// Indicates an read only argument
        /// </summary>
        Textbox = 1,

        /// <summary>
        /// Inidcates an Numeric argument
        /// </summary>
        Numeric = 2,

        /// <summary>
        /// Indicates ComboBox Argument with Values Dictionary
        /// </summary>
        Combobox = 3,

        /// <summary>
        /// Indicates ListBox Argument with Values Dictionary
        /// </summary>
        Listbox = 4,

        /// <summary>
        /// Indicates Button argument
        /// </summary>
        Button = 5,

        /// <summary>
        /// Indicates Separator argument
        /// </summary>
        Separator = 6
    }
}
