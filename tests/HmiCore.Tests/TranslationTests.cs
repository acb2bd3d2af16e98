/*
 * Builds TextTables from in-memory XML and checks lookups. Table turns each XML string into its
 * own UTF-8 stream and is also used by UnitTests.
 */
using System.IO;
using System.Linq;
using System.Text;
using Common.Translation;
using Xunit;

namespace HmiCore.Tests
{
    public class TranslationTests
    {
        internal static TextTable Table(string language, params string[] xmls) =>
            new TextTable(language, xmls.Select(x => (Stream)new MemoryStream(Encoding.UTF8.GetBytes(x))));

        /// <summary>
        /// One language root holding one _LANGUAGE entry; id and name are inserted without XML
        /// escaping.
        /// </summary>
        private static string Xml(string language, string id, string name) =>
            $"<{language}><_LANGUAGE><ID>{id}</ID><Name>{name}</Name></_LANGUAGE></{language}>";

        [Fact]
        public void TextTable_GivesTextsPerLanguage_FallsBackToEnglish_IgnoresDollar()
        {
            // deu is current. Stop exists in deu and eng, while Start exists only in eng.
            TextTable table = Table("deu", Xml("eng", "Start", "Start"), Xml("deu", "Stop", "Halt"), Xml("eng", "Stop", "Stop"));

            // A leading $ is ignored, Start falls back to eng, and an unknown id gives the
            // supplied default.
            Assert.Equal("Halt", table.GetText("$Stop"));
            Assert.Equal("Start", table.GetText("Start"));
            Assert.Equal("none", table.GetText("Missing", "none"));

            table.CurrentLanguage = "fra";
            // fra has no texts yet, so Stop falls back to eng.
            Assert.Equal("Stop", table.GetText("Stop"));

            // LoadFromResources adds the fra entries to the existing table, after which the fra
            // text wins.
            table.LoadFromResources(new Stream[] { new MemoryStream(Encoding.UTF8.GetBytes(Xml("fra", "Stop", "Arrêt"))) });
            Assert.Equal("Arrêt", table.GetText("Stop"));
        }
    }
}
