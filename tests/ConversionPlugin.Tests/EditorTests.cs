/*
 * Checks the table editor's row and validator rules and the conversion page's notice on their view
 * models alone, with no window shown. CSV lines are read into rows and written back, an edit is
 * cancelled, whole tables are validated for the first row that breaks a rule, and single cells are
 * validated with the message text built for them. The notification is shown twice to record how
 * its ViewType changes. The cell and notice tests take their texts from Rig.Texts(), which loads
 * the plug-in's own text table from its assembly resources.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using ConversionChartTable.UI.WPF.ViewModels;
using ConversionChartTable.UI.WPF.ViewModels.Interfaces;
using ConversionChartTable.ViewModel.Common.Interfaces;
using ConversionPlugin.UI.WPF.CustomControls.ConversionChartTableOperations.ViewModel;
using ConversionPlugin.UI.WPF.ViewsModels.Steps;
using HMI.Controls.WPF.Containers.NotificationContainer;
using Xunit;

namespace ConversionPlugin.Tests
{
    /// <summary>
    /// The table editor's rules (007) and the conversion page's notice (009), which run without WPF.
    /// </summary>
    public class EditorTests
    {
        [Fact]
        public void CsvLines_ImportInBothForms_AndExportAsTheyAreRead()
        {
            // The three-field form is expected to put its last two fields into Unit and
            // ConvertedValue, and "1,5" is expected to be read as 1.5.
            ConversionChartTableItem withIndex = ConversionChartTableItem.FromCSVLine("2;1,5;20");
            // The two-field form uses point decimals and a negative value, and the next assertion
            // expects ToCSVLine to give back exactly the same text.
            ConversionChartTableItem plain = ConversionChartTableItem.FromCSVLine("3.25;-4");

            Assert.Equal(new double?[] { 1.5, 20 }, new[] { withIndex.Unit, withIndex.ConvertedValue });
            Assert.Equal("3.25;-4", plain.ToCSVLine());
            // A header line with non-numeric fields is expected to give null rather than throw.
            Assert.Null(ConversionChartTableItem.FromCSVLine("level;volume"));
        }

        [Fact]
        public void CancelledEdit_RestoresTheRow_AlsoAMissingValue()
        {
            // The converted value starts as null, so the row is invalid before the edit begins.
            var item = new ConversionChartTableItem(5, null);

            // BeginEdit keeps the current values so that CancelEdit can restore them. The test
            // expects the null to come back, not the 20 set during the edit, and the row to be
            // invalid again.
            item.BeginEdit();
            item.ConvertedValue = 20;
            item.CancelEdit();

            Assert.Equal(new double?[] { 5, null }, new[] { item.Unit, item.ConvertedValue });
            Assert.False(item.IsValidItem);
        }

        /// <summary>
        /// Rows are separated by spaces and written as "unit;converted", with nothing after the
        /// semicolon meaning a missing value. The expected row is a zero-based index, so "0;0 5;"
        /// expects index 1 for the second row's missing value. A single row blames no row and
        /// expects int.MinValue.
        /// </summary>
        [Theory]
        [InlineData(eTableValidatorError.InvalidaPoint, 1, "0;0 5;")]
        [InlineData(eTableValidatorError.ValueTooHigh, 1, "0;0 0;10")]
        [InlineData(eTableValidatorError.ConvertedValueTooHigh, 2, "0;0 5;10 6;9")]
        [InlineData(eTableValidatorError.TooFewRows, int.MinValue, "0;0")]
        public void TableRules_ReportTheFirstRowThatBreaksThem(eTableValidatorError expected, int expectedRow, string table)
        {
            var rows = new List<IConversionItem>();
            // "5;" still splits into two parts, the second one empty, so pair[1] always exists.
            foreach (string[] pair in table.Split(' ').Select(p => p.Split(';')))
            {
                // double.Parse follows the current culture, but these data hold only integers, so
                // the decimal separator plays no part.
                rows.Add(new ConversionChartTableItem(double.Parse(pair[0]), pair[1].Length > 0 ? double.Parse(pair[1]) : (double?)null));
            }

            // The third out value is not checked by this test.
            Assert.False(new DefaultTableValidator().ValidateTable(rows, out eTableValidatorError error, out int row, out _));
            Assert.Equal(expected, error);
            Assert.Equal(expectedRow, row);
        }

        [Fact]
        public void CellInput_MustBeANumberWithinTheLimits_AndAValidCellClearsTheMessage()
        {
            // The item is the second entry of rows, and every message below names it as row 2.
            var item = new ConversionChartTableItem(1, 1);
            var rows = new ObservableCollection<ConversionChartTableItem> { new ConversionChartTableItem(0, 0), item };
            // Cell values are limited to the range 0 through 100.
            var validator = new DefaultGridCellValidator { MinValue = 0, MaxValue = 100 };
            var texts = new TableErrorTextProvider(Rig.Texts());

            // Text that does not parse gives the no-number error.
            Assert.False(validator.ValidateCell(item, "ten", "Unit", rows, out eGridCellError error, out int row, out double limit));
            Assert.Equal("Row 2: the value is no number.", texts.CellErrorToStringError(error, row, limit));
            // -1 is below MinValue, and the limit handed back is 0, which the message shows.
            Assert.False(validator.ValidateCell(item, "-1", "Unit", rows, out error, out row, out limit));
            Assert.Equal("Row 2: the value is below 0.", texts.CellErrorToStringError(error, row, limit));
            // 100.5 is above MaxValue 100, so the error is OutOfMaxRange; the row is discarded
            // here.
            Assert.False(validator.ValidateCell(item, "100.5", "Unit", rows, out error, out _, out limit));
            Assert.Equal(eGridCellError.OutOfMaxRange, error);
            // An empty cell is accepted, and its error maps to an empty string, which is how a
            // valid cell clears the message.
            Assert.True(validator.ValidateCell(item, "", "Unit", rows, out error, out row, out limit));
            Assert.Equal(string.Empty, texts.CellErrorToStringError(error, row, limit));
        }

        [Fact]
        public void Notice_ShownAgainWhileVisible_IsHiddenFirst_SoTheOverlayShowsIt()
        {
            var notification = new NotificationViewModel(Rig.Texts());
            // The first notice is shown before the handler is attached, so only the changes made
            // by the second Show are recorded.
            notification.Show(NotificationType.DeviceOffline);
            var viewTypes = new List<eViewType>();
            ((INotifyPropertyChanged)notification).PropertyChanged += (s, e) =>
            {
                // Only ViewType changes are recorded, in the order they are raised.
                if (e.PropertyName == "ViewType")
                {
                    viewTypes.Add(notification.ViewType);
                }
            };

            // Showing a notice while another is visible is expected to raise Hidden and then
            // Timeout, so the overlay sees a change even though a notice was already up.
            // DeviceBusy is also expected to give a warning titled "Device busy".
            notification.Show(NotificationType.DeviceBusy);

            Assert.Equal(new List<eViewType> { eViewType.Hidden, eViewType.Timeout }, viewTypes);
            Assert.Equal(eMessageType.Warning, notification.MessageType);
            Assert.Equal("Device busy", notification.Title);
        }
    }
}
