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
    /// DTM's process; the helper process reaches it through remoting.
    /// </summary>
    public class TextTable : Common.Translation.TextTable
    {
        public TextTable(string currentLanguage, IEnumerable<Stream> textResources)
            : base(currentLanguage, textResources)
        {
        }

        /// <summary>
        /// The DTM names its language by the two-letter code, the text resources by the
        /// three-letter one ("en" → "eng").
        /// </summary>
        public static ITextTable BuildTextTable(IAppEnvironment environment, string pluginAssemblyName)
        {
            return new TextTable(new CultureInfo(environment.Language).ThreeLetterISOLanguageName, new Stream[0]);
        }

        public override object InitializeLifetimeService()
        {
            return null;
        }
    }
}
