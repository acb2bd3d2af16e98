using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using System.Collections.Generic;
using System.Globalization;

namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Represents the device Environment
    /// </summary>
    public interface IEnvironment
    {
        /// <summary>
        /// Gets the Application path where it is running from
        /// </summary>
        string AppPath { get; }

        /// <summary>
        /// Gets Application specific data exchange path for infrastructure and plugins
        /// </summary>
        string AppDataPath { get; }

        /// <summary>
        /// Gets unique system tag
        /// </summary>
        string SystemTag { get; }

        /// <summary>
        /// Gets language defined in host application.
        /// </summary>
        string Language { get; }

        /// <summary>
        /// Gets culture of environment.
        /// </summary>
        CultureInfo Culture { get; }

        /// <summary>
        /// Trace out of process
        /// </summary>
        /// <param name="severity">Trace message level</param>
        /// <param name="message">Message to be traced</param>
        void TraceMessage(Severity severity, string message);

        /// <summary>
        /// Loads setting path
        /// </summary>
        /// <returns>List of settings</returns>
        List<NameValuePair> LoadSettings();

        /// <summary>
        /// Saves settings to the file system or database
        /// </summary>
        /// <param name="settings">List of system settings</param>
        /// <returns>Save status</returns>
        bool SaveSettings(List<NameValuePair> settings);

        /// <summary>
        /// Gets the path where data will be saved
        /// </summary>
        string SettingsPath { get; }

        /// <summary>
        /// Gets the version information representation
        /// </summary>
        string VersionInformationName { get; }

        /// <summary>
        /// Show a message box dialog.
        /// </summary>
        /// <param name="message">Text.</param>
        /// <param name="caption">Dialog Title.</param>
        /// <param name="buttons">Diaplay buttons.</param>
        /// <param name="icon">Dialog icon.</param>
        /// <param name="defaultButton">Default button to click.</param>
        /// <returns>Message dialog result.</returns>
        ShowMessageDialogResult ShowMessage(string message, string caption, ShowMessageDialogButtons buttons, ShowMessageDialogIcon icon, ShowMessageDialogDefaultButton defaultButton);

        /// <summary>
        /// Gets the information set.
        /// This method will return the information set for the supplied key.
        /// </summary>
        /// <param name="key">The key to find the information set. This shall be the name of the information set.</param>
        /// <returns>Dictionary of dictionaries. This will be empty if the key is not found.</returns>
        IDictionary<string, IDictionary<string, string>> GetInformationSet(string key);
    }
}
