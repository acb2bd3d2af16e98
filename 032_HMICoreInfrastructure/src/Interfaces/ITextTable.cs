using System.IO;

namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Represents an object that supports text identification furthermore.
    /// </summary>
    public interface ITextTable
    {
        #region Methods

        /// <summary>
        /// Returns a value with the specified key.
        /// </summary>
        /// <param name="key">Key to lookup the value.</param>
        /// <param name="defaultText">Default to return in case of key not found.</param>
        /// <returns>Text containing the text corresponding to the specified key and logical ID.</returns>
        string GetText(string key, string defaultText = "");

        #endregion

        #region Events

        /// <summary>
        /// Raise language event
        /// </summary>
        event LanguageChangedHandler LanguageChanged;

        #endregion

        #region Properties

        /// <summary>
        /// Gets and sets current lanagauge e.g. en-US
        /// </summary>
        string CurrentLanguage { get; set; }

        #endregion

        #region Operations

        /// <summary>
        /// Loads XML language file from application path
        /// </summary>
        /// <param name="streams">List of file streams</param>
        void LoadFromResources(Stream[] streams);

        #endregion
    }
}
