using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Xml;
using HMI.Core;

namespace HMI.Runtime.Utils
{
    /// <summary>
    /// Reads text resources from an XML document whose root element children are _LANGUAGE items,
    /// each holding an ID and an optional Name.
    /// </summary>
    public class XmlLanguageParser
    {
        #region XML definition

        private const string TagLanguage = "_LANGUAGE";
        private const string TagId = "ID";
        private const string TagName = "Name";

        #endregion

        private XmlDocument document;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="textResource"></param>
        public XmlLanguageParser(Stream textResource)
        {
            try
            {
                document = new XmlDocument();
                // A null resolver stops external entities and DTDs from being fetched while the
                // file loads.
                document.XmlResolver = null;
                document.Load(textResource);
            }
            catch (Exception e)
            {
                // If loading fails, document stays empty or partially loaded, and later calls on
                // it fail or throw.
                Logger.Error(e.Message, e);
            }
        }

        /// <summary>
        /// Loads HMI text from XML document
        /// <param name="file">XML file</param>
        /// <returns>Dictionary of all text resources</returns>
        /// </summary>
        public Dictionary<string, string> LoadItemsFromXml(Stream file)
        {
            Dictionary<string, string> resources = new Dictionary<string, string>();

            try
            {
                if (!CheckIfLanguageFile())
                {
                    // Returns null for a file that is not a language file, but returns an empty or
                    // partial dictionary when parsing fails.
                    return null;
                }

                foreach (XmlNode item in document.GetElementsByTagName(TagLanguage))
                {
                    // An item without an ID causes a null reference exception, and a duplicate ID
                    // makes Add throw. Either one stops the loop, and only the items read so far
                    // are kept.
                    string resKey = item.SelectSingleNode(TagId).InnerText;
                    string resValue = item.SelectSingleNode(TagName) != null ? item.SelectSingleNode(TagName).InnerText : "";

                    resources.Add(resKey, resValue);
                }

            }
            catch (Exception e)
            {
                Logger.Error(e.Message, e);
            }

            return resources;
        }

        /// <summary>
        /// Checks if XML file has correct tag of item.
        /// </summary>
        /// <returns>If file is XML based on tag correct</returns>
        private bool CheckIfLanguageFile()
        {
            bool isRightFile = false;
            try
            {
                // Only the first child of the root is checked, so a leading comment or whitespace
                // node makes the file count as not a language file.
                if (document.DocumentElement.FirstChild.Name == TagLanguage)
                {
                    isRightFile = true;
                }
            }
            catch (Exception e)
            {
                Logger.Error(e.Message, e);
            }

            return isRightFile;
        }

        /// <summary>
        /// Gets the language from the root element name if it is a three-letter ISO language code. Ex. eng.
        /// If the name does not match any culture string.empty is returned.
        /// </summary>
        /// <returns></returns>
        public string GetFileLanguage()
        {
            string lang = string.Empty;

            // Throws if the document has no root element, for example after a failed load.
            if (document.DocumentElement.Name != null && document.DocumentElement.LocalName != null)
            {
                lang = document.DocumentElement.LocalName;
                // proverimo da li je to ISO 639-2/T kod - tj. kod koji je tro-slovni
                foreach (CultureInfo cultureInfo in CultureInfo.GetCultures(CultureTypes.NeutralCultures))
                {
                    // The comparison is ordinal and case-sensitive, so "eng" matches but "ENG"
                    // does not.
                    if (cultureInfo.ThreeLetterISOLanguageName.Equals(lang))
                    {
                        return lang;
                    }
                }
            }

            return string.Empty;
        }
    }
}
