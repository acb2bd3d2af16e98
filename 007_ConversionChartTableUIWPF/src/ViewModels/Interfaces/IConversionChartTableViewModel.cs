using ConversionChartTable.Business.DTO;
using ConversionChartTable.ViewModel.Common.Interfaces;
using HMI.UI.Utils;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace ConversionChartTable.UI.WPF.ViewModels.Interfaces
{
    /// <summary>
    /// Cell error codes reported by an IGridCellValidator through ValidateCell and turned into text
    /// by ITableErrorText.CellErrorToStringError.
    /// </summary>
    public enum eGridCellError
    {
        /// <summary>
        /// None is zero, so a default-initialized error reads as no error.
        /// </summary>
        None = 0,
        InvalidValue,
        ValueTooHigh,
        ValueToLow,
        OutOfMaxRange,
        OutOfMinRange,
        NotANumber,
    }
    
    /// <summary>
    /// Unknown is zero, so a default value means the device table has not been judged valid or
    /// invalid yet.
    /// </summary>
    public enum Validity
    {
        Unknown = 0,
        Invalid,
        Valid
    }

    public interface IConversionChartTableViewModel
    {
        /// <summary>
        /// When set, the first row is expected to hold zero values, which validation relies on.
        /// </summary>
        bool ConsiderFirstRowIsAlwaysZero { get; set; }
        /// <summary>
        /// When set, rows may not be left empty, so every row counts towards the table.
        /// </summary>
        bool ConsiderAllRowsAreNonEmpty { get; set; }

        string HeaderLabel { get; set; }

        /// <summary>
        /// Controls whether DeviceTableValidity is shown at all; the validity value is kept
        /// regardless.
        /// </summary>
        bool DeviceTableValidityVisible { get; set; }

        Validity DeviceTableValidity { get; set; }

        /// <summary>
        /// physical class of the sensor values
        /// </summary>
        string SensorUnitClass { get; set; }

        /// <summary>
        /// the physical unit of the sensor values
        /// </summary>
        string SensorUnit { get; set; }

        /// <summary>
        /// physical class of the conversion values
        /// </summary>
        string ConversionUnitClass { get; set; }

        /// <summary>
        /// the physical unit of the conversion values
        /// </summary>
        string ConversionUnit { get; set; }
        /// <summary>
        /// validates the status of the current conversion table, when the table status was changed while having an open error dialog
        /// </summary>
        /// <returns></returns>
        bool ValidateTable();
        
        /// <summary>
        /// the max count of rows that can be entered
        /// </summary>
        int MaxRowCount { get; set; }
        /// <summary>
        /// true if the values in a row can be edited
        /// </summary>
        bool IsCellEditable { get; set; }
        /// <summary>
        /// true if rows can be deleted
        /// </summary>
        bool CanUserDeleteRows { get; set; }
        /// <summary>
        /// the current validator for generic checks of the value in the sensor value column of the editing row
        /// </summary>
        IGridCellValidator SensorUnitCellValidator { get; set; }
        /// <summary>
        /// the current validator for generic checks of the value in the conversion value column of the editing row
        /// </summary>
        IGridCellValidator ConversionUnitCellValidator { get; set; }
        
        /// <summary>
        /// returns the non-empty rows of the sensor-value conversion table
        /// </summary>
        /// <returns></returns>
        List<IConversionItem> GetNonEmptyRows();
        /// <summary>
        /// loads an empty tabel
        /// </summary>
        void LoadEmptyTable();

        /// <summary>
        /// loads the sensor-value conversion table
        /// </summary>
        /// <param name="convParams"></param>
        void LoadTableRows(List <ConversionParameter> convParams);
        
        /// <summary>
        /// the items to display in the toolbar in the editor dialog
        /// </summary>
        ObservableCollection<ConversionChartTableToolBarItemModel> ToolbarItems { get; set; }
        
        /// <summary>
        /// The Default commands are the built-in row and CSV actions that toolbar items can bind
        /// to.
        /// </summary>
        DelegateCommand DefaultAddRowCommand { get; }
        DelegateCommand DefaultRemoveRowCommand { get; }
        DelegateCommand DefaultImportCSVCommand { get; }
        DelegateCommand DefaultExportCSVCommand { get; }

        /// <summary>
        /// Replaces the toolbar content with the given items.
        /// </summary>
        void LoadToolbarItems(IEnumerable<ConversionChartTableToolBarItemModel> items);

        string ReadFromDeviceButtonText { get; set; }
        string ReadFromDeviceButtonTooltip { get; set; }
        string WriteToDeviceButtonText { get; set; }
        string WriteToDeviceButtonTooltip { get; set; }
        string DeleteFromDeviceButtonText { get; set; }
        string DeleteFromDeviceButtonTooltip { get; set; }

        string AddAdditionalPointButtonText { get; set; }
        string AddAdditionalPointButtonTooltip { get; set; }

        string DeviceTableActiveText { get; set; }
        string DeviceTableActiveTooltip { get; set; }

        /// <summary>
        /// read the table from device
        /// </summary>
        DelegateCommand ReadFromDeviceCommand { get; set; }
        /// <summary>
        /// write the table to device
        /// </summary>
        DelegateCommand WriteToDeviceCommand { get; set; }
        /// <summary>
        /// delete the table in device
        /// </summary>
        DelegateCommand DeleteFromDeviceCommand { get; set; }

        /// <summary>
        /// Adds a point using AdditionalPointValue, which is null when no additional point value is
        /// available.
        /// </summary>
        DelegateCommand AddAdditionalPointCommand { get; set; }

        /// <summary>
        /// updates enable state property of all commands
        /// </summary>
        void UpdateCommandsState();

        /// <summary>
        /// additional point value
        /// </summary>
        double? AdditionalPointValue { get; }

        /// <summary>
        /// Controls whether the DeviceTableActive state is shown at all.
        /// </summary>
        bool DeviceTableActiveVisible { get; set; }

        bool DeviceTableActive { get; set; }

        /// <summary>
        /// Called when language was changed.
        /// </summary>
        void OnLanguageChanged();
    }

    /// <summary>
    /// validates the values in the cells of a conversion table, checks if the values are in the value range, not a number, ...
    /// </summary>
    public interface IGridCellValidator
    {
        /// <summary>
        /// Null means the range is open on that side, so no limit is checked there.
        /// </summary>
        double? MaxValue { get; set; }
        double? MinValue { get; set; }
        /// <summary>
        /// Returns false when the value is rejected; error, rowIndex and referenceValue then
        /// describe the conflict, for example the neighbouring row whose value is the reference,
        /// and feed CellErrorToStringError.
        /// </summary>
        bool ValidateCell(IConversionItem itm, 
                          object newObjectValue, 
                          string propertyName, 
                          ObservableCollection<ConversionChartTableItem> rows,
                          out eGridCellError error,
                          out int rowIndex,
                          out double referenceValue);
    }
}
