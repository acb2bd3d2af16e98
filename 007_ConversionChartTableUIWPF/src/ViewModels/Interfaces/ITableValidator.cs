using ConversionChartTable.ViewModel.Common.Interfaces;
using System.Collections.Generic;

namespace ConversionChartTable.UI.WPF.ViewModels.Interfaces
{
    /// <summary>
    /// Table-level error codes from ITableValidator, turned into text by TableErrorToStringError.
    /// </summary>
    public enum eTableValidatorError
    {
        None,
        TooFewRows,
        InvalidaPoint,
        ValueTooHigh,
        ConvertedValueTooHigh
    }

    /// <summary>
    /// Checks the whole table, unlike IGridCellValidator, which checks one edited cell.
    /// </summary>
    public interface ITableValidator
    {
        /// <summary>
        /// checks a set of conversion table items for validity, 
        /// </summary>
        /// <param name="rows"></param>
        /// <param name="err"></param>
        /// <param name="rowIndex"></param>
        /// <param name="wrongItem"></param>
        /// <returns></returns>
        bool ValidateTable(List<IConversionItem> rows, out eTableValidatorError err, out int rowIndex, out IConversionItem wrongItem);
    }
}
