using System;
using System.IO;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Runtime.Utils;

namespace HMI.Runtime.FDT1.Infrastructure
{
    /// <summary>
    /// The helper process's view of the DTM's text table: calls go through SafeCall, and the
    /// table's language changes are raised again from here.
    /// </summary>
    public class TextTableProxy : MarshalByRefObject, ITextTable
    {
        private readonly ITextTable textTable;

        public event LanguageChangedHandler LanguageChanged;

        public TextTableProxy(ITextTable textTable)
        {
            this.textTable = textTable;
            this.textTable.LanguageChanged += OnLanguageChanged;
        }

        public string CurrentLanguage
        {
            get { return SafeCall.GetValue(() => textTable.CurrentLanguage, "CurrentLanguage", "Cannot get CurrentLanguage property!"); }
            set { SafeCall.SetValue((param) => textTable.CurrentLanguage = param, value, "CurrentLanguage", "Cannot set CurrentLanguage property!"); }
        }

        public string GetText(string key, string defaultText = "")
        {
            return SafeCall.GetValue(() => textTable.GetText(key, defaultText), "GetText", "Cannot get text!");
        }

        /// <summary>
        /// The text of a key, as GetText gives it (a view binds TextTable[key]).
        /// </summary>
        public string this[string key] => GetText(key);

        public void LoadFromResources(Stream[] streams)
        {
            SafeCall.Execute(() => textTable.LoadFromResources(streams), "LoadFromResources", "Cannot load texts!");
        }

        public void OnLanguageChanged()
        {
            LanguageChanged?.Invoke();
        }

        public override object InitializeLifetimeService()
        {
            return null;
        }
    }
}
