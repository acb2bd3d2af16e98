using Fdi.Frame;
using HMI.Core;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Xml.Linq;

namespace HMI.Runtime.FDI.Services.Environment
{
    public partial class Environment : IEnvironment
    {
        private readonly IFrame _fdiFrame;
        private readonly CultureInfo _currentCulture;

        private string _appPath;
        private string _appDataPath;
        private string _settingsPath;

        /// <summary>
        /// The path to the application.
        /// This path is set after Attach has been called.
        /// If this path hasn't been set an invalid operation exception is thrown.
        /// </summary>
        public string AppPath
        {
            get
            {
                if (this._appPath == null)
                {
                    // Getter fails until Attach has run.
                    throw new InvalidOperationException("The UIP needs to be attached to Environment first.");
                }
                return this._appPath;
            }
        }

        /// <summary>
        /// The path to the application data folder where the settings and caches are stored.
        /// This path is set after Attach has been called.
        /// If this path hasn't been set an invalid operation exception is thrown.
        /// </summary>
        public string AppDataPath
        {
            get
            {
                if (this._appDataPath == null)
                {
                    throw new InvalidOperationException("The UIP needs to be attached to Environment first.");
                }
                // The folder is created lazily on first read; failures are only logged and the
                // path is still returned.
                if (System.IO.Directory.Exists(this._appDataPath) == false)
                {
                    try
                    {
                        System.IO.Directory.CreateDirectory(this._appDataPath);
                        HMI.Utils.Common.FileUtils.GrantEveryoneFullAccess(this._appDataPath);
                    }
                    catch (Exception e)
                    {
                        Logger.Error(string.Format("Could not create settings folder path: {0}", this._appDataPath), e);
                    }
                }

                return this._appDataPath;
            }
        }

        /// <summary>
        /// The tag in the SPS for the system
        /// </summary>
        public string SystemTag { get; private set; }

        /// <summary>
        /// The path to the settings file.
        /// This path is set after Attach has been called.
        /// If this path hasn't been set an invalid operation exception is thrown.
        /// </summary>
        public string SettingsPath
        {
            get
            {
                if (this._settingsPath == null)
                {
                    throw new InvalidOperationException("The UIP needs to be attached to Environment first.");
                }
                return this._settingsPath;
            }
        }

        /// <summary>
        /// The culture of the displayed product.
        /// </summary>
        public CultureInfo Culture
        {
            get { return this._currentCulture; }
        }

        /// <summary>
        /// The language in ISO 639-3 format of the displayed product.
        /// </summary>
        public string Language => this._currentCulture.ThreeLetterISOLanguageName;

        public string VersionInformationName => string.Empty;


        /// <summary>
        /// Create an Environment
        /// </summary>
        /// <param name="frame">The frame instance for Traceing</param>
        public Environment(IFrame frame, CultureInfo currentCulture)
        {
            this._fdiFrame = frame;

            if (currentCulture == null)
            {
                // A null culture falls back to the installed OS UI culture, so Language is never
                // derived from null.
                this._currentCulture = CultureInfo.InstalledUICulture;
            }
            else
            {
                this._currentCulture = currentCulture;
            }
        }

        /// <summary>
        /// Attaches a UIP to the framework environment by setting up relevant paths for the given object.
        /// </summary>
        /// <param name="uip">The UIP instance</param>
        public void Attach(object uip, string appDataPath)
        {
            //use an instance of UriBuilder class to get the right path
            var uriBuilderPlugin = new UriBuilder(Assembly.GetAssembly(uip.GetType()).CodeBase);

            //get the right path, not to be escaped
            var fstrPluginPath = Uri.UnescapeDataString(uriBuilderPlugin.Path);

            //build the app path based on the assembly the UIP is in
            this._appPath = Path.GetDirectoryName(fstrPluginPath);

            this._appDataPath = appDataPath;
            // Settings file always lives directly in the app data folder.
            this._settingsPath = Path.Combine(this._appDataPath, "Settings.xml");
        }

        /// <summary>
        /// Loads all HMI settings from the XML file located at AppDataPath/Settings.xml.
        /// </summary>
        /// <returns>The list of Name/Value pairs deserialized from the XML file.</returns>
        public List<NameValuePair> LoadSettings()
        {
            try
            {
                // Any failure, a missing file, root or attribute, yields an empty list rather than
                // an exception.
                var xDocument = XDocument.Load(this.SettingsPath);
                var settingsElement = xDocument.Element("Settings");
                var name = new List<NameValuePair>();
                foreach (var element in settingsElement.Elements())
                {
                    var attributeName = element.Attribute("Name").Value;
                    var attributeValue = element.Attribute("Value").Value;
                    name.Add(new NameValuePair(attributeName, attributeValue));
                }
                return name;
            }
            catch
            {
            }
            return new List<NameValuePair>();
        }

        /// <summary>
        /// Save all HMI settings to the XML file located at AppDataPath/Settings.xml.
        /// </summary>
        /// <returns>Returns true if the the operation succeeds, false if otherwise</returns>
        public bool SaveSettings(List<NameValuePair> settings)
        {
            try
            {
                XDocument xDocument = new XDocument();
                XElement rootElement = new XElement("Settings");

                xDocument.Add(rootElement);
                foreach (var setting in settings)
                {
                    XElement element = new XElement("Setting");
                    element.Add(new XAttribute("Name", setting.Name));
                    element.Add(new XAttribute("Value", setting.Value));
                    rootElement.Add(element);
                }

                // Creates the folder if missing, since Save does not create directories.
                DirectoryInfo directoryInfo = Directory.CreateDirectory(Path.GetDirectoryName(this.SettingsPath));
                xDocument.Save(this.SettingsPath);

                return true;
            }
            catch
            {
            }

            return false;
        }

        /// <summary>
        /// Writes the trace message to the FdiFrame if severity is not Cancel (which is ignored). Only Error severities appear in the DTMs trace log.
        /// For other severities look in Logger for messages, which are also added.
        /// </summary>
        /// <param name="severity">The severity of the message</param>
        /// <param name="message">The message</param>
        public void TraceMessage(HMI.Core.Infrastructure.Enumerations.Severity severity, string message)
        {
            // Unmapped severities keep this zero value and are still traced.
            TraceEventTypes fdiSeverity = 0;

            switch (severity)
            {
                case Severity.Debug:
                    fdiSeverity = TraceEventTypes.Verbose;
                    break;
                case Severity.Info:
                    fdiSeverity = TraceEventTypes.Information;
                    break;
                case Severity.Warning:
                    fdiSeverity = TraceEventTypes.Warning;
                    break;
                case Severity.Error:
                    fdiSeverity = TraceEventTypes.Error;
                    break;
                case Severity.Critical:
                    fdiSeverity = TraceEventTypes.Critical;
                    break;
            }

            // With no frame the message is dropped silently.
            this._fdiFrame?.Trace.TraceEvent(fdiSeverity, "", message);
        }

        public ShowMessageDialogResult ShowMessage(
            string message,
            string caption,
            ShowMessageDialogButtons buttons,
            ShowMessageDialogIcon icon,
            ShowMessageDialogDefaultButton defaultButton)
        {
            // No dialog is shown; callers always get None.
            return ShowMessageDialogResult.None;
        }
    }
}
