using System.Collections.Generic;
using System.Globalization;
using System.IO;
using HMI.Core.Infrastructure.Interfaces;
using MIDETRA.DTM.PrivateFunctions;

namespace HMI.Runtime.FDT1.Infrastructure
{
    /// <summary>
    /// The text table of a plug-in in a DTM: the runtime's own texts (loaded from this assembly
    /// by FdtPluginIdentifierBuilder) and the plug-in's, in the DTM's language. It stays in the
    /// DTM's process; the helper process reaches it through remoting. A key with a leading '$' names
    /// a text of the DTM's dictionary.
    /// </summary>
    public class TextTable : Common.Translation.TextTable
    {
        private readonly IAppEnvironment environment;

        public TextTable(string currentLanguage, IEnumerable<Stream> textResources, IAppEnvironment environment)
            : base(currentLanguage, textResources)
        {
            this.environment = environment;
        }

        /// <summary>
        /// The DTM's text of a '$' key (without the '$'); the table's own texts stand in for one that
        /// the DTM's dictionary lacks.
        /// </summary>
        public override string GetText(string key, string defaultText = "")
        {
            string text = key != null && key.StartsWith("$") ? environment.GetDictionaryText(key.Substring(1)) : null;
            return string.IsNullOrEmpty(text) ? base.GetText(key, defaultText) : text;
        }

        /// <summary>
        /// The DTM names its language by the two-letter code, the text resources by the
        /// three-letter one ("en" → "eng").
        /// </summary>
        public static ITextTable BuildTextTable(IAppEnvironment environment, string pluginAssemblyName)
        {
            return new TextTable(new CultureInfo(environment.Language).ThreeLetterISOLanguageName, new Stream[0], environment);
        }

        public override object InitializeLifetimeService()
        {
            return null;
        }
    }
}
