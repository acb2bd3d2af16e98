/*
 * Stands in for the host environment. Information-set lookups read the InformationSets dictionary
 * that a test fills in, and every other member returns a fixed value, does nothing, or throws
 * NotSupportedException.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;

namespace HmiCore.Tests
{
    /// <summary>
    /// Test double of the host environment: it gives the information sets it holds.
    /// </summary>
    internal class FakeEnvironment : IEnvironment
    {
        /// <summary>
        /// Keyed by set name. Each set maps an entry key (tests use "0", "1", ...) to that entry's
        /// field-name/value pairs.
        /// </summary>
        public Dictionary<string, IDictionary<string, IDictionary<string, string>>> InformationSets = new Dictionary<string, IDictionary<string, IDictionary<string, string>>>();

        /// <summary>
        /// An unknown key gives a new empty set rather than null or an exception, so loaders see no
        /// entries and callers need no null check.
        /// </summary>
        public IDictionary<string, IDictionary<string, string>> GetInformationSet(string key) =>
            this.InformationSets.TryGetValue(key, out var set) ? set : new Dictionary<string, IDictionary<string, string>>();

        public string AppPath => null;
        public string AppDataPath => null;
        public string SystemTag => null;
        public string Language => "eng";
        public CultureInfo Culture => CultureInfo.InvariantCulture;
        public string SettingsPath => null;
        public string VersionInformationName => null;
        /// <summary>
        /// Trace messages are discarded.
        /// </summary>
        public void TraceMessage(Severity severity, string message) { }
        public List<NameValuePair> LoadSettings() => throw new NotSupportedException();
        public bool SaveSettings(List<NameValuePair> settings) => throw new NotSupportedException();
        public ShowMessageDialogResult ShowMessage(string message, string caption, ShowMessageDialogButtons buttons, ShowMessageDialogIcon icon, ShowMessageDialogDefaultButton defaultButton) => throw new NotSupportedException();
    }
}
