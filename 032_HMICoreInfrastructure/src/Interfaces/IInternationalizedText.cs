namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Represents the Internationalized Text class.
    /// </summary>
    public interface IInternationalizedText : INotifyLanguageChanged
    {
        /// <summary>
        /// Gets the actual text.
        /// </summary>
        string ActualText { get; }

        /// <summary>
        /// Gets the <see cref="TextTable"/>.
        /// </summary>
        ITextTable TextTable { get; }

        /// <summary>
        /// Initializes the internationalized text instance.
        /// </summary>
        /// <param name="textTable">The associated TextTable.</param>
        /// <param name="textKey">The text key.</param>
        void Initialize(ITextTable textTable, string textKey);
    }
}
