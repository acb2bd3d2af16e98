/*
 * Loads translated texts from XML streams into one string map per language and looks texts up by
 * key in the current language. Each stream's root element local name picks the language map, and
 * each `_LANGUAGE` child adds or replaces one ID-to-Name entry. Loads through the constructor or
 * LoadFromResources merge into the same maps. GetText tries the current language first and, if
 * that yields null or empty text, tries "eng". Changing CurrentLanguage notifies LanguageChanged
 * subscribers so bound views can refresh.
 */
using HMI.Core.Infrastructure.Interfaces;
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;

namespace Common.Translation
{
    public class TextTable : MarshalByRefObject, ITextTable
    {
        private const string DefaultLanguageCode = "eng";
        private const string LanguageXMLTextIdTag = "ID";
        private const string LanguageXMLTextNameTag = "Name";
        private const string LanguageXMLTag = "_LANGUAGE";
        /// <summary>
        /// Outer key is a root element's local name, used as the language code; inner map goes from
        /// text ID to translated text.
        /// </summary>
        private IDictionary<string, IDictionary<string, string>> dictionaries;
        private string currentLanguage;

        /// <summary>
        /// Setting another language raises LanguageChanged.
        /// </summary>
        public string CurrentLanguage
        {
            get { return currentLanguage; }
            set
            {
                if (currentLanguage != value)
                {
                    currentLanguage = value;
                    InvokeLanguageChanged();
                }
            }
        }
        public TextTable(string currentLanguage, IEnumerable<Stream> textResources)
        {
            // No handler can be subscribed yet, so this assignment raises no LanguageChanged call.
            this.CurrentLanguage = currentLanguage;
            dictionaries = new Dictionary<string, IDictionary<string, string>>();

            foreach (Stream textResource in textResources)
            {
                CreateDictionary(textResource);
            }
        }

        private void CreateDictionary(Stream textResource)
        {
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            using (StreamReader sr = new StreamReader(textResource))
            {
                string contents = sr.ReadToEnd();
                doc.LoadXml(contents);
            }
            if (null == doc)
                return;

            XmlNode root = doc.DocumentElement;
            if (null == root)
                return;
            IDictionary<string, string> dict = null;
            // A root name seen before reuses its map, so streams with the same root merge; a new
            // name gets a fresh map.
            if (null != root.Name && null != root.LocalName && dictionaries.ContainsKey(root.LocalName))
                dict = dictionaries[root.LocalName];
            else if (null != root.Name && null != root.LocalName)
            {
                dict = new Dictionary<string, string>();
                dictionaries.Add(root.LocalName, dict);
            }
            else
                return;
            // Only direct `_LANGUAGE` children of the root are read; other elements are ignored.
            foreach (XmlNode node in root.SelectNodes(LanguageXMLTag))
            {
                XmlNode keyNode = node.SelectSingleNode(LanguageXMLTextIdTag);
                XmlNode valueNode = node.SelectSingleNode(LanguageXMLTextNameTag);

                // Entries missing an ID or Name child, or with empty text in either, are skipped.
                // A repeated ID keeps the last value read, across streams too.
                if (null != keyNode && null != valueNode && !string.IsNullOrEmpty(keyNode.InnerText) && !string.IsNullOrEmpty(valueNode.InnerText))
                {
                    if (dict.ContainsKey(keyNode.InnerText))
                        dict[keyNode.InnerText] = valueNode.InnerText;
                    else
                        dict.Add(keyNode.InnerText, valueNode.InnerText);
                }
            }
        }

        private string GetText(string language, string key, string defaultText)
        {
            string text = defaultText;
            IDictionary<string, string> dict = GetDictionary(language);
            if(null != dict)
            {
                // One leading '$' is stripped, so "$OK" and "OK" find the same entry.
                if (key != null && key.Length > 0 && key[0] == '$')
                    key = key.Remove(0, 1);
                // An unknown language returns defaultText unchanged.
                if (null != key)
                    text = dict.ContainsKey(key) ? dict[key] : defaultText;
            }
            return text;
        }
        public virtual string GetText(string key, string defaultText = "")
        {
            string result = GetText(CurrentLanguage, key, defaultText);
            // The fallback runs only on null or empty results. With defaultText "Cancel" and a key
            // missing from the current language, "Cancel" is returned and "eng" is never
            // consulted; with the default "" it is.
            if(string.IsNullOrEmpty(result))
            {
                result = GetText(DefaultLanguageCode, key, defaultText);
            }
            return result;
        }

        /// <summary>
        /// The text of a key, as GetText gives it (a view binds TextTable[key]).
        /// </summary>
        public string this[string key] => GetText(key);

        public event LanguageChangedHandler LanguageChanged;

        protected void InvokeLanguageChanged()
        {
            // Subscribers are called in subscription order; an exception in one stops the calls
            // after it.
            LanguageChangedHandler handler = LanguageChanged;
            if (null != handler)
            {
                foreach (Delegate del in handler.GetInvocationList())
                {
                    ((LanguageChangedHandler)del)();
                }
            }
        }


        /// <summary>
        /// Streams add to or overwrite the maps built so far, following the same merge rules as the
        /// constructor.
        /// </summary>
        public virtual void LoadFromResources(Stream[] streams)
        {
            foreach (Stream textResource in streams)
            {
                CreateDictionary(textResource);
            }
        }

        private IDictionary<string, string> GetDictionary(string language)
        {
            IDictionary<string, string> result = null;
            if (dictionaries.ContainsKey(language))
            {
                result = dictionaries[language];
            }
            return result;
        }
    }
}
