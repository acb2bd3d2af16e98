using ConversionChartTable.UI.WPF.ViewModels.Interfaces;
using ConversionChartTable.ViewModel.Common.Interfaces;
using HMI.Core.Infrastructure.Interfaces;

namespace ConversionPlugin.UI.WPF.CustomControls.ConversionChartTableOperations.ViewModel
{
    /// <summary>
    /// The editor's error messages from the text table ("ConversionPlugin.View." and the error's
    /// name); {0} is the row (counted from 1), {1} the limit or the sensor value concerned.
    /// </summary>
    public class TableErrorTextProvider : ITableErrorText
    {
        private readonly ITextTable textTable;

        public TableErrorTextProvider(ITextTable textTable)
        {
            this.textTable = textTable;
        }

        public string CellErrorToStringError(eGridCellError error, int row, double referenceValue)
        {
            return error == eGridCellError.None ? string.Empty : this.Format(error.ToString(), row, referenceValue);
        }

        public string TableErrorToStringError(eTableValidatorError error, int row, IConversionItem wrongItem)
        {
            return error == eTableValidatorError.None ? string.Empty : this.Format(error.ToString(), row, wrongItem?.Unit);
        }

        private string Format(string error, int row, object value)
        {
            return string.Format(this.textTable.GetText("ConversionPlugin.View." + error, error), row + 1, value);
        }
    }
}
