/*
 * Calls the static private functions of the ESK4 device (alias F) with the Arg and Env doubles.
 * The functions cover date conversion, yes/no and message dialogs, switching tree-item hint flags,
 * device verification, and copying values with unit conversion. Each function reads a positional
 * argument array and writes its results back into those same arguments' Value or TreeItemFlags,
 * which the tests then inspect. The Env instance records every message box and returns a scripted
 * answer, and xUnit creates a new test class instance per test, so messages never carry over
 * between tests.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using MIDETRA.DTM.PrivateFunctions;
using Xunit;
using F = ESK4_PrivateFunctions.ESK4_PrivateFunctions;

namespace ESK4.Tests
{
    public class ESK4PrivateFunctionsTests
    {
        private readonly Env m_Env = new Env();

        /// <summary>
        /// Builds one argument per value, each with an empty default value.
        /// </summary>
        private static Arg[] Args(params string[] values) => values.Select(v => new Arg(v)).ToArray();

        [Fact]
        public void DatesAreConvertedBetweenGermanAndRFC1123Form()
        {
            // The first argument picks the direction: "0" converts dd.MM.yyyy to RFC 1123 form,
            // and "1" converts the other way.
            Assert.Equal("Mon, 21 Oct 2002 00:00:00 GMT", F.DateConversion(Args("0", "21.10.2002"), m_Env));
            Assert.Equal("21.10.2002", F.DateConversion(Args("1", "Mon, 21 Oct 2002 00:00:00 GMT"), m_Env));
            // A day and month without leading zeros, as in "1.2.2003", are still read and give 01
            // Feb.
            Assert.Equal("Sat, 01 Feb 2003 00:00:00 GMT", F.MyCreateRFC1123Date(Args("1.2.2003"), m_Env));
            // A date that cannot be read gives today's.
            Assert.Equal(DateTime.Now.ToString("dd.MM.yyyy"), F.DateConversion(Args("1", "21.10.2002"), m_Env));
        }

        [Fact]
        public void DialogsAnswerTrueForYesOnly()
        {
            // Answer is what Env.ShowMessage returns, so it stands in for the user's click.
            m_Env.Answer = DialogResult.Yes;
            Assert.True(F.MyYesNoDlg(Args("Go on?", "Question"), m_Env));
            Assert.True(F.MyOwnDialog(Args("Go on?", "Question"), m_Env));
            m_Env.Answer = DialogResult.No;
            Assert.False(F.MyYesNoDlg(Args("Go on?", "Question"), m_Env));
            // The message box offers OK only.
            m_Env.Answer = DialogResult.OK;
            // Even with Answer set to OK the function gives false. The message is recorded as
            // "caption: message", so the arguments are in the order message, caption.
            Assert.False(F.MyOwnMessageBox(Args("Failed", "Error"), m_Env));
            Assert.Equal("Error: Failed", m_Env.Messages.Last());
        }

        [Fact]
        public void TreeItemsAreShownAndHiddenByTheirHintFlags()
        {
            // The first argument switches the parameters on or off, and the second is the item
            // whose flags are changed.
            Arg[] lfc = Args("1", "0", "0");
            lfc[1].TreeItemFlags = TTreeItemFlags.tiVisible;
            Assert.True(F.ShowLFCParameters(lfc, m_Env));
            // A second call with the same input leaves the flags as they were instead of toggling
            // them.
            Assert.True(F.ShowLFCParameters(lfc, m_Env));
            Assert.Equal(TTreeItemFlags.tiVisible | TTreeItemFlags.eAdvancedHintFlag, lfc[1].TreeItemFlags);
            lfc[0].Value = "0";
            F.ShowLFCParameters(lfc, m_Env);
            // Switching off removes only the advanced hint flag and keeps tiVisible.
            Assert.Equal(TTreeItemFlags.tiVisible, lfc[1].TreeItemFlags);

            // Limit switches: hidden for the temperature sensor (3), shown again unless the EEPROM says 3.
            Arg[] limits = Args("3", "0", "0", "0", "0");
            // The layout is the sensor type at index 0, the three switch items at indexes 1 to 3,
            // and the EEPROM value at index 4.
            F.LimitSwitchFunctionDependencies(limits, m_Env);
            Assert.All(limits.Skip(1).Take(3), a => Assert.Equal(TTreeItemFlags.eAdvancedHintFlag | TTreeItemFlags.eHiddenHintFlag, a.TreeItemFlags));
            limits[0].Value = "1";
            limits[4].Value = "3";
            F.LimitSwitchFunctionDependencies(limits, m_Env);
            // The sensor type is now 1, but the EEPROM value 3 still keeps the first switch
            // hidden.
            Assert.Equal(TTreeItemFlags.eAdvancedHintFlag | TTreeItemFlags.eHiddenHintFlag, limits[1].TreeItemFlags);
            limits[4].Value = "0";
            F.LimitSwitchFunctionDependencies(limits, m_Env);
            // Once neither value is 3, all flags on the three items are cleared to 0, not only the
            // hidden flag.
            Assert.All(limits.Skip(1).Take(3), a => Assert.Equal((TTreeItemFlags)0, a.TreeItemFlags));

            Arg[] compressibility = Args("1", "0");
            // "1" gives the second argument the advanced hint flag alone.
            F.SwitchCompressibilityOnOff(compressibility, m_Env);
            Assert.Equal(TTreeItemFlags.eAdvancedHintFlag, compressibility[1].TreeItemFlags);
            Arg[] reference = Args("1", "0", "0", "0");
            F.ShowVFUnitReference(reference, m_Env);
            reference[1].Value = "1";
            F.ShowVFUnitReference(reference, m_Env);
            // Only the result of the second call is checked: index 3 ends with no flags.
            Assert.Equal((TTreeItemFlags)0, reference[3].TreeItemFlags);
        }

        [Fact]
        public void VerifyDeviceRefusesAnotherDevice()
        {
            // The argument's value is compared with its default value, and equal strings give
            // true.
            Assert.True(F.VerifyDevice(new[] { new Arg("ha45d601", "ha45d601") }, m_Env));
            Assert.False(F.VerifyDevice(new[] { new Arg("ha45B900", "ha45d601") }, m_Env));
            // A mismatch gives exactly one message, with the caption "Device".
            Assert.Equal("Device: The connected device is not the one of this DTM.", m_Env.Messages.Single());
        }

        [Fact]
        public void ValuesAreCopiedIntoTheTableAndTheUnitsConverted()
        {
            Arg[] values = Args("1", "2", "7");
            F.CopyValues(values, m_Env);
            // Every argument is expected to end with the last one's value, "7".
            Assert.All(values, a => Assert.Equal("7", a.Value));

            // The first row of the raw table is a header, and the rows after it map a unit code to
            // its factor.
            m_Env.RawTables["UNIT_CONVERSION"] = new[,] { { "UnitCode", "Factor" }, { "1", "1" }, { "2", "0.001" } };
            // Two table entries take 5; the unit arguments follow: current unit 1, selected 2, a value.
            Arg[] table = Args("2", "0", "0", "5", "1", "2", "0.25");
            F.CopyValuesAndDoUnitConversion(table, m_Env);
            // Indexes 1 and 2 take the 5 from index 3, and the current unit at index 4 becomes the
            // selected 2. The value is rescaled from factor 1 to factor 0.001: 0.25 * 1 / 0.001 =
            // 250.
            Assert.Equal(new[] { "5", "5", "2", "250" }, new[] { table[1].Value, table[2].Value, table[4].Value, table[6].Value });
            table[5].Value = "1";
            F.CopyValuesAndDoUnitConversionAfterUpload(table, m_Env);
            // After the upload the current unit follows the new selection 1, while the value at
            // index 6 stays 250.
            Assert.Equal(new[] { "1", "250" }, new[] { table[4].Value, table[6].Value });
        }
    }
}
