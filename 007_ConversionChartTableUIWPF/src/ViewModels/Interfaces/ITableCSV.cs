using ConversionChartTable.ViewModel.Common.Interfaces;

namespace ConversionChartTable.UI.WPF.ViewModels.Interfaces
{
    /// <summary>
    /// CSV import results; None means every row was taken over.
    /// </summary>
    public enum eTableCSVError
    {
        None,
        /// <summary>
        /// Raised when the file holds more rows than MaxRowCount allows.
        /// </summary>
        ImportTooManyRows,
        NotAllRowsImported,
    }

    public interface ITableCSV
    { 
        /// <summary>
        /// suggested file name for export an import
        /// </summary>
        /// <returns></returns>
        string GetFilenameToExport();
        /// <summary>
        /// returns a error text for a given error code
        /// </summary>
        /// <param name="error"></param>
        /// <returns></returns>
        string ErrorToString(eTableCSVError error);
    }
}
