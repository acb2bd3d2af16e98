/*
 * Holds a device type whose display Name is looked up from a text table by its DictionaryKey.
 */
using HMI.Core.Infrastructure.Interfaces;

namespace StartPlugin.Contract
{
    public class DeviceTypeInfo
    {
        public string Id { get; set; }
        public string DictionaryKey { get; set; }
        public string Value { get; set; }

        public string Name { get; private set; }

        /// <summary>
        /// Name stays null until this runs, so call it before reading Name.
        /// </summary>
        public void Initialize(ITextTable textTable) {
            Name = textTable.GetText(DictionaryKey, "");
        
        }
    }
}
