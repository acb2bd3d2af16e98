/*
 * Checks the text typed into a table cell. Blank text is accepted; any other text must parse as a
 * number in the current culture and stay within the optional limits, and the first check that
 * fails names the error.
 */
using System.Collections.ObjectModel;
using System.Globalization;
using ConversionChartTable.UI.WPF.ViewModels.Interfaces;
using ConversionChartTable.ViewModel.Common.Interfaces;

namespace ConversionChartTable.UI.WPF.ViewModels
{
    /// <summary>
    /// Checks the text entered in a cell: empty is allowed, anything else must be a number within
    /// MinValue and MaxValue (the limit broken is the reference value).
    /// </summary>
    public class DefaultGridCellValidator : IGridCellValidator
    {
        /// <summary>
        /// Null means no limit on that side, because a lifted comparison with null is false and
        /// never reports a range error.
        /// </summary>
        public double? MaxValue { get; set; }

        public double? MinValue { get; set; }

        public bool ValidateCell(IConversionItem itm, object newObjectValue, string propertyName, ObservableCollection<ConversionChartTableItem> rows,
                                 out eGridCellError error, out int rowIndex, out double referenceValue)
        {
            error = eGridCellError.None;
            // -1 when the item is not found in rows, for example when it is no
            // ConversionChartTableItem.
            rowIndex = rows.IndexOf(itm as ConversionChartTableItem);
            referenceValue = 0;

            string text = System.Convert.ToString(newObjectValue, CultureInfo.CurrentCulture);
            if (string.IsNullOrWhiteSpace(text))
            {
                return true;
            }

            double value;
            if (!double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, out value))
            {
                error = eGridCellError.NotANumber;
            }
            else if (value > MaxValue)
            {
                // E.g. MaxValue 100 and the text "120" give OutOfMaxRange with reference value
                // 100.
                error = eGridCellError.OutOfMaxRange;
                referenceValue = MaxValue.Value;
            }
            else if (value < MinValue)
            {
                error = eGridCellError.OutOfMinRange;
                referenceValue = MinValue.Value;
            }

            // rowIndex is filled in even when the cell is valid.
            return error == eGridCellError.None;
        }
    }
}
