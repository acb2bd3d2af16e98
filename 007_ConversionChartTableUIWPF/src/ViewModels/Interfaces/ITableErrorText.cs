/*
 * Turns cell and table validation errors, with their row and offending value or item, into text to
 * show.
 */
using ConversionChartTable.ViewModel.Common.Interfaces;

namespace ConversionChartTable.UI.WPF.ViewModels.Interfaces
{
    /// <summary>
    /// returns localized error texts 
    /// </summary>
    public interface ITableErrorText
    {
        /// <summary>
        /// Takes the error, row index and reference value in the shape that
        /// IGridCellValidator.ValidateCell returns them.
        /// </summary>
        string CellErrorToStringError(eGridCellError error, int row, double referenceValue);
        /// <summary>
        /// Takes the error, row index and wrong item in the shape that
        /// ITableValidator.ValidateTable returns them.
        /// </summary>
        string TableErrorToStringError(eTableValidatorError error, int row, IConversionItem wrongItem);
    }
}
