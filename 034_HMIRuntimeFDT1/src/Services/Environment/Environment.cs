/*
 * Adapts the DTM application environment to the HMI's IEnvironment. The constructor copies the
 * environment's tag, paths, language and version name once, so later DTM-side changes are not seen
 * unless a subclass uses the protected setters. TraceMessage, GetInformationSet and ShowMessage
 * call through to the DTM environment on each use. Settings are a flat list of name/value pairs in
 * Settings.xml under the application data path. SaveSettings writes that file and LoadSettings
 * reads it back. The object is remotable, and its lease never expires.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Xml;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Enumerations;
using MIDETRA.DTM.PrivateFunctions;
using Severity = MIDETRA.DTM.PrivateFunctions.TSeverity;
using HMI.Runtime.Utils;
using System.Collections.Generic;

namespace HMI.Runtime.FDT1.Services.Environment
{
    public class Environment : MarshalByRefObject, IEnvironment
    {
        #region Attributes

        /// <summary>
        /// Kept for the calls that must reach the DTM side after construction.
        /// </summary>
        IAppEnvironment dtmEnvironment;
        private string appPath;
        private string appDataPath;
        private string language;
        private CultureInfo cultureInfo;
        private string settingsPath;
        private string versionInformationName;

        #endregion

        #region Properties
        public String SystemTag { get; }

        /// <summary>
        /// Each getter returns its cached field through SafeCall.GetValue, passing the property
        /// name and "Failed!" as extra arguments. Virtual getters can be overridden by subclasses.
        /// </summary>
        public virtual string AppPath
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    return appPath;
                },
            "AppPath", "Failed!");
            }
            protected set { appPath = value; }
        }

        public string AppDataPath
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    return appDataPath;
                },
            "AppDataPath", "Failed!");
            }
            protected set { appDataPath = value; }
        }

        public virtual string Language
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    return language;
                },
            "Language", "Failed!");
            }
            protected set { language = value; }
        }

        public virtual CultureInfo Culture
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    return cultureInfo;
                },
            "Culture", "Failed!");
            }
            protected set { cultureInfo = value; }
        }

        public string SettingsPath
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    return settingsPath;
                },
            "SettingsPath", "Failed!");
            }
            protected set { settingsPath = value; }
        }

        public string VersionInformationName
        {
            get
            {
                return SafeCall.GetValue(() =>
                {
                    return versionInformationName;
                },
            "VersionInformationName", "Failed!");
            }
            protected set { versionInformationName = value; }
        }

        #endregion

        #region Constructors

        public Environment(IAppEnvironment dtmEnvironment)
        {
            this.dtmEnvironment = dtmEnvironment;

            SystemTag = dtmEnvironment.SystemTag;
            AppPath = dtmEnvironment.AppPath;
            Language = dtmEnvironment.Language;
            // Culture is not derived from Language. It is the current culture of the thread that
            // constructs this object.
            Culture = CultureInfo.CurrentCulture;
            VersionInformationName = dtmEnvironment.VersionInformationName;
            AppDataPath = dtmEnvironment.AppDataPath;
            // Must run after AppDataPath is assigned, because it reads that property back.
            // Example: if the getter yields D:\Data, the settings file is D:\Data\Settings.xml.
            SettingsPath = Path.Combine(AppDataPath, "Settings.xml");
        }

        #endregion

        #region Methods
      
        public void TraceMessage(HMI.Core.Infrastructure.Enumerations.Severity severity, string message)
        {
            // Starts at TrcOff, so any severity not listed in the switch is passed on as TrcOff.
            Severity dtmSeverity = Severity.TrcOff;
            switch (severity)
            {
                case HMI.Core.Infrastructure.Enumerations.Severity.Error:
                    dtmSeverity = Severity.TrcError;
                    break;
                case HMI.Core.Infrastructure.Enumerations.Severity.Critical:
                    dtmSeverity = Severity.TrcHigh;
                    break;
                case HMI.Core.Infrastructure.Enumerations.Severity.Warning:
                    dtmSeverity = Severity.TrcMedium;
                    break;
                case HMI.Core.Infrastructure.Enumerations.Severity.Info:
                    dtmSeverity = Severity.TrcLow;
                    break;
                // Debug maps to the same TrcOff level as the default. Example: Warning becomes
                // TrcMedium, while Critical becomes TrcHigh, which is a different level from
                // Error's TrcError.
                case HMI.Core.Infrastructure.Enumerations.Severity.Debug:
                    dtmSeverity = Severity.TrcOff;
                    break;
            }
            dtmEnvironment.TraceMessage(message, dtmSeverity);
        }

        /// <summary>
        /// Returns an empty list on any failure, such as a missing file or malformed XML. Callers
        /// therefore cannot tell a failed read from a file with no settings.
        /// </summary>
        public List<NameValuePair> LoadSettings()
        {
            try
            {
                XmlDocument xmldoc = new XmlDocument();
                // With no resolver, external DTDs and entities referenced by the file are not
                // fetched.
                xmldoc.XmlResolver = null;
                xmldoc.Load(SettingsPath);

                XmlElement xmlSettings = xmldoc.DocumentElement;

                List<NameValuePair> Settings = new List<NameValuePair>();

                // Iterates the root's children whatever the root element is called. A child that
                // is not an element, such as an XML comment, fails the cast here, and the catch
                // then returns an empty list. A missing Name or Value attribute gives an empty
                // value rather than an error.
                foreach (XmlElement xmlSetting in xmlSettings)
                {
                    string name = xmlSetting.GetAttribute("Name");
                    string value = xmlSetting.GetAttribute("Value");

                    Settings.Add(new NameValuePair(name, value));
                }
                return Settings;
            }
            catch
            {
                List<NameValuePair> Settings = new List<NameValuePair>();
                return Settings;
            }
        }

        /// <summary>
        /// Rebuilds the whole file from the given list, replacing any previous content. It returns
        /// false instead of throwing on any failure, including a null list.
        /// </summary>
        public bool SaveSettings(List<NameValuePair> settings)
        {
            try
            {
                XmlDocument xmldoc = new XmlDocument();
                XmlNode dec = xmldoc.CreateXmlDeclaration("1.0", "UTF-8", null);
                xmldoc.AppendChild(dec);

                XmlElement xmlSettings = xmldoc.CreateElement("Settings");

                foreach (var setting in settings)
                {
                    XmlElement xmlSetting = xmldoc.CreateElement("Setting");
                    XmlAttribute name = xmldoc.CreateAttribute("Name");
                    name.Value = setting.Name;
                    XmlAttribute value = xmldoc.CreateAttribute("Value");
                    value.Value = setting.Value;

                    xmlSetting.Attributes.Append(name);
                    xmlSetting.Attributes.Append(value);

                    xmlSettings.AppendChild(xmlSetting);
                }

                xmldoc.AppendChild(xmlSettings);

                // Creates the folder first, because Save fails when the directory is missing.
                // CreateDirectory does nothing if the folder already exists.
                Directory.CreateDirectory(Path.GetDirectoryName(SettingsPath));

                xmldoc.Save(SettingsPath);
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Turns the DTM raw table for the key into nested dictionaries, where row 0 holds the
        /// column names and column 0 the row keys. Example: rows {Name, Unit}, {P1, bar}, {P2, mA}
        /// give P1 -&gt; {Name: P1, Unit: bar} and P2 -&gt; {Name: P2, Unit: mA}. A table with only
        /// the header row gives an empty result.
        /// </summary>
        public IDictionary<string, IDictionary<string, string>> GetInformationSet(string key)
        {
            var informationSetHash = new Dictionary<string, IDictionary<string, string>>();
          
            string [,] informationSeT = dtmEnvironment.GetRawTable(key);

            int xLength = informationSeT.GetLength(0);
            int yLength = informationSeT.GetLength(1);

            // Starts at 1 to skip the header row. If a row key repeats, the first row is kept and
            // later ones are ignored.
            for (int x = 1; x < xLength; ++x)
            {
                String key1 = informationSeT[x, 0];
                if (informationSetHash.ContainsKey(key1) == false)
                {
                    var hashItem = new Dictionary<string, string>();

                        // Starts at 0, so each inner dictionary also maps the first column's
                        // header to the row key itself. If a column header repeats, its first
                        // value is kept.
                        for (int y = 0; y < yLength; ++y)
                        {
                        string key2 = informationSeT[0, y];
                        string value = informationSeT[x, y];

                            if (hashItem.ContainsKey(key2) == false)
                            {
                                hashItem.Add(key2, value);
                            }
                        }
                    informationSetHash.Add(key1, hashItem);
                    }
            }
       

            return informationSetHash;
        }


        public ShowMessageDialogResult ShowMessage(string message, string caption, ShowMessageDialogButtons buttons, 
            ShowMessageDialogIcon icon, ShowMessageDialogDefaultButton defaultButton)
        {
            // The dialog enums of the HMI have the values of the WinForms ones.
            return (ShowMessageDialogResult)dtmEnvironment.ShowMessage(message, caption, (System.Windows.Forms.MessageBoxButtons)buttons,
                (System.Windows.Forms.MessageBoxIcon)icon, (System.Windows.Forms.MessageBoxDefaultButton)defaultButton);
        }

        /// <summary>
        /// Returning null gives this remoting object an infinite lease, so it is never disconnected
        /// because a lease ran out.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            return null;
        }

        #endregion
    }
}
