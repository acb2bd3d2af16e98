using ConversionChartTable.ViewModel.Common.Interfaces;
using HMI.Core;
using HMI.Core.Infrastructure.Interfaces;
using HMI.UI.Utils;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;
using ConversionChartTable.UI.WPF.Converters;
using ConversionChartTable.UI.WPF.ViewModels.Interfaces;
using ConversionChartTable.Business.DTO;
using System.Windows.Media.Imaging;

namespace ConversionChartTable.UI.WPF.ViewModels
{
    /// <summary>
    /// View model to diplay chart and table (X400, X500)
    /// </summary>
    public class ConversionChartTableViewModel : NotificationObject, IConversionChartTableViewModel
    {
        #region private fields

        private Dispatcher UIDispatcher { get; set; }

        private const string ResourcesUri = "pack://application:,,,/ConversionChartTable.UI.WPF;component/Resources/ComponentResource.xaml";
        private ResourceDictionary Resources = new ResourceDictionary();

        private ObservableCollection<ConversionChartTableToolBarItemModel> toolbarItems;

        private double minimumXAxsis = double.NegativeInfinity;
        private double minimumYAxsis = double.NegativeInfinity;

        private string headerLabel = string.Empty;

        private bool canUserDeleteRows = true;

        private DispatcherTimer errorDispactchTimerHideError;

        private double maxAdditionalPointValue = Int32.MaxValue;
        private double minAdditionalPointValue = 0;

        private bool isCellEditable = true;

        private bool deviceTableValidityVisible = false;
        private Validity deviceTableValidity = Validity.Unknown;
        private BitmapImage deviceTableValidityImage;
        private string deviceTableValidityText;

        private string errorMessage;

        //gridview title
        private string gridViewTitle = string.Empty;

        //Column header of the list, and sensor unit
        private string sensorUnitClass;
        private string sensorUnit;

        //Column header of the list, and conversion unit
        private string conversionUnitClass;
        private string conversionUnit;

        //Column header of the first column
        private string sensor_ColumnHeader;
        //Column header of the second column
        private string conversion_ColumnHeader;

        //Textboxes
        private string readFromDeviceButtonText;
        private string readFromDeviceButtonTooltip;
        private string writeToDeviceButtonText;
        private string writeToDeviceButtonTooltip;
        private string deleteFromDeviceButtonText;
        private string deleteFromDeviceButtonTooltip;
        private string addAdditionalPointButtonText;
        private string addAdditionalPointButtonTooltip;
        private string deviceTableActiveText;
        private string deviceTableActiveTooltip;

        private ConversionChartTableItem selectedRowItem;
        private double? additionalPointValue;

        private DelegateCommand readFromDeviceCommand;
        private DelegateCommand writeToDeviceCommand;
        private DelegateCommand deleteFromDeviceCommand;
        private DelegateCommand addAdditionalPointCommand;

        private bool deviceTableActiveVisible = false;
        private bool deviceTableActive = false;

        #endregion private fields 

        #region default commands

        private DelegateCommand defaultImportCSVCommand;
        private DelegateCommand defaultExportCSVCommand;
        private DelegateCommand defaultRemoveRowCommand;
        private DelegateCommand defaultAddRowCommand;

        #endregion default commands

        #region constructor

        /// <summary>
        /// Constructor called by XAML
        /// </summary>
        public ConversionChartTableViewModel(ITableErrorText errorTextProvider,
            ITableCSV tableCSV = null,
            ITableValidator tableValidator = null,
            IGridCellValidator sensorUnitCellValidator = null,
            IGridCellValidator conversionUnitCellValidator = null,
            ITextTable textTable = null,
            string numberFormat = null)
        {
            TableErrorText = errorTextProvider;
            TableCSVHelper = tableCSV;
            TextTable = textTable;

            // The dispatcher of the constructing thread is captured. OnLanguageChanged later posts
            // its text update to that thread.
            UIDispatcher = Dispatcher.CurrentDispatcher;
            Resources.Source = new Uri(ResourcesUri);

            #region validators
            // Each missing validator is replaced by a default, so TableValidator and both cell
            // validators start out non-null.
            TableValidator = tableValidator;
            if (TableValidator == null)
            {
                TableValidator = new DefaultTableValidator();
            }

            SensorUnitCellValidator = sensorUnitCellValidator;
            if (SensorUnitCellValidator == null)
            {
                SensorUnitCellValidator = new DefaultGridCellValidator();
            }
            ConversionUnitCellValidator = conversionUnitCellValidator;
            if (ConversionUnitCellValidator == null)
            {
                ConversionUnitCellValidator = new DefaultGridCellValidator();
            }
            #endregion validators

            // Set default logically
            ConsiderFirstRowIsAlwaysZero = true;
            ConsiderAllRowsAreNonEmpty = true;
            MaxRowCount = Int32.MaxValue;

            TableRows = new ObservableCollection<ConversionChartTableItem>();

            errorDispactchTimerHideError = new DispatcherTimer();
            // Error messages disappear 7 seconds after the last non-empty message was set.
            errorDispactchTimerHideError.Interval = TimeSpan.FromSeconds(7);
            errorDispactchTimerHideError.Tick += ErrorDispactchTimer_Tick;

            // Device Table
            DeviceTableValidityVisible = false;
            DeviceTableValidity = Validity.Unknown;
            // The number format is stored on StringNumberConvertor, outside this instance. Every
            // table that uses it formats with the pattern set last; "0.###" is the default when
            // none is given.
            if (!string.IsNullOrEmpty(numberFormat))
            {
                StringNumberConvertor.FormatNumberPattern = numberFormat;
            }
            else
            {
                StringNumberConvertor.FormatNumberPattern = DefaultFormatNumber;
            }


        }

        #endregion constructor

        #region public fields

        /// <summary>
        /// Flag to indicate if the first row of conversion chart should considered to be always (0,0)
        /// / Default = true
        /// </summary>
        public bool ConsiderFirstRowIsAlwaysZero { get; set; }

        /// <summary>
        /// Flag to indicate if all rows are consider to be non empty rows
        /// / In this case all the xml conversion elements are considered to be non-empty
        /// / (length, conversion)
        /// / rows with some value empty are not rejected from file when this flag is TRUE
        /// / Default = true
        /// </summary>
        public bool ConsiderAllRowsAreNonEmpty { get; set; }

        /// <summary>
        /// Object to be passed to Additional Point Command (Validation, logic...etc)
        /// </summary>
        public object ExternalControlViewModel { get; set; }

        /// <summary>
        /// Helper to manage the CSV import, export
        /// </summary>
        public ITableCSV TableCSVHelper { get; private set; }

        /// <summary>
        /// Table error text provider
        /// to manage validation errors of the chart / table
        /// </summary>
        public ITableErrorText TableErrorText { get; set; }

        /// <summary>
        /// Table validator
        /// to manage validation of a table (complete)
        /// </summary>
        public ITableValidator TableValidator { get; set; }

        /// <summary>
        /// Table Unit Cell Validator
        /// to manage validation of an individual cell
        /// </summary>
        public IGridCellValidator SensorUnitCellValidator { get; set; }

        /// <summary>
        /// Conversion Unit Cell Validator
        /// to manage validation of an individual cell
        /// </summary>
        public IGridCellValidator ConversionUnitCellValidator { get; set; }

        /// <summary>
        /// Models for toolbar items
        /// (Different for 400 and 500)
        /// </summary>
        public ObservableCollection<ConversionChartTableToolBarItemModel> ToolbarItems
        {
            get { return toolbarItems; }
            set { SetProperty(ref toolbarItems, value); }
        }

        /// <summary>
        /// Value of minimum X axis of the chart 
        /// (is bound to the property value of the control to fix minimum of the axis)
        /// </summary>
        public double MinimumXAxsis
        {
            get { return this.minimumXAxsis; }
            set { this.SetProperty(ref minimumXAxsis, value); }
        }

        /// <summary>
        /// Value of minimum Y axis of the triggering diagram
        /// (is bound to the property value of the control to fix minimum of the axis)
        /// </summary>
        public double MinimumYAxsis
        {
            get { return this.minimumYAxsis; }
            set { this.SetProperty(ref minimumYAxsis, value); }
        }

        /// <summary>
        /// Value of the header label
        /// (Bound to HMI.CF packages property)
        /// </summary>
        public string HeaderLabel
        {
            get { return this.headerLabel; }
            set { this.SetProperty(ref this.headerLabel, value); }
        }

        /// <summary>
        /// The validity text box visibility indicator
        /// </summary>
        public bool DeviceTableValidityVisible
        {
            get { return deviceTableValidityVisible; }
            set { this.SetProperty(ref this.deviceTableValidityVisible, value); }
        }

        /// <summary>
        /// The device table validity
        /// </summary>
        public Validity DeviceTableValidity
        {
            get { return deviceTableValidity; }
            set 
            {
                deviceTableValidity = value;

                // Update the device validity image
                DeviceTableValidityImage = GetDeviceTableValidityImage(value);

                // Update the device validity text box
                DeviceTableValidityText = GetDeviceTableValidityText(value);
            }
        }

        /// <summary>
        /// The validity bit map image
        /// </summary>
        public BitmapImage DeviceTableValidityImage
        {
            get { return deviceTableValidityImage; }
            set { this.SetProperty(ref deviceTableValidityImage, value); }
        }

        /// <summary>
        /// The Device Table Validity Text
        /// </summary>
        public string DeviceTableValidityText
        {
            get { return deviceTableValidityText; }
            set { this.SetProperty(ref deviceTableValidityText, value); }
        }

        /// <summary>
        /// A validity value outside the three cases yields a null image.
        /// </summary>
        private BitmapImage GetDeviceTableValidityImage(Validity validity)
        {
            BitmapImage image = null;
            switch (validity)
            {
                case Validity.Unknown:
                    image = Resources["imgValidityUnknown"] as BitmapImage;
                    break;
                case Validity.Invalid:
                    image = Resources["imgValidityInvalid"] as BitmapImage;
                    break;
                case Validity.Valid:
                    image = Resources["imgValidityValid"] as BitmapImage;
                    break;
                default:
                    break;
            }
            return image;
        }

        /// <summary>
        /// The text is null when no TextTable is set, and empty for a validity outside the three
        /// cases.
        /// </summary>
        private string GetDeviceTableValidityText(Validity validity)
        {
            string text = string.Empty;
            switch (validity)
            {
                case Validity.Unknown:
                    text = TextTable?.GetText("ConversionChartTable.Validity.Unknown");
                    break;
                case Validity.Invalid:
                    text = TextTable?.GetText("ConversionChartTable.Validity.Invalid");
                    break;
                case Validity.Valid:
                    text = TextTable?.GetText("ConversionChartTable.Validity.Valid");
                    break;
                default:
                    break;
            }
            return text;
        }

        public bool IsErrorMessageVisible
        {
            get
            {
                if (string.IsNullOrEmpty(ErrorMessage))
                {
                    return false;
                }
                return true;
            }
        }

        /// <summary>
        /// Current error message displayed at the bottom of the chart / table
        /// </summary>
        public string ErrorMessage
        {
            get { return errorMessage; }
            set
            {
                // Each non-empty message restarts the timer, giving it a full 7 seconds before it
                // is cleared. Setting an empty message leaves any running timer alone.
                this.SetProperty(ref this.errorMessage, value);
                if (!string.IsNullOrEmpty(errorMessage))
                {
                    errorDispactchTimerHideError.Stop();
                    errorDispactchTimerHideError.Start();
                }

                // to hide error message
                RaisePropertyChanged("IsErrorMessageVisible");
            }
        }

        /// <summary>
        /// Text for grid view title
        /// </summary>
        public string GridViewTitle
        {
            get { return this.gridViewTitle; }
            set { this.SetProperty(ref gridViewTitle, value); }
        }

        /// <summary>
        /// Content property (Not working on Generic...)
        /// </summary>
        public UserControl Content { get; private set; }

        /// <summary>
        /// Optional. Returns localized texts for keys
        /// </summary>
        public ITextTable TextTable { get; set; }

        /// <summary>
        /// Flag to determin if the user can delete row of the gridview of the conversion table
        /// </summary>
        public bool CanUserDeleteRows
        {
            get { return this.canUserDeleteRows; }
            set { this.SetProperty(ref this.canUserDeleteRows, value); }
        }

        /// <summary>
        /// Rows of the table
        /// </summary>
        public ObservableCollection<ConversionChartTableItem> TableRows { get; private set; }

        /// <summary>
        /// Header of the unit column of the gridview unit (ex: velocity)
        /// </summary>
        public string SensorUnitClass
        {
            get { return this.sensorUnitClass; }
            set
            {
                this.SetProperty(ref this.sensorUnitClass, value);
                // The column header is rebuilt from both the class and the unit whenever either
                // one changes.
                this.Sensor_ColumnHeader = this.FormatUnit(this.sensorUnitClass, this.sensorUnit);
            }
        }
        /// <summary>
        /// Unit header of the unit column of the gridview unit (ex: m/s)
        /// </summary>
        public string SensorUnit
        {
            get { return this.sensorUnit; }
            set
            {
                this.SetProperty(ref this.sensorUnit, value);
                this.Sensor_ColumnHeader = this.FormatUnit(this.sensorUnitClass, this.sensorUnit);
            }
        }

        /// <summary>
        /// Header of the unit column of the gridview unit (ex: velocity)
        /// </summary>
        public string ConversionUnitClass
        {
            get { return this.conversionUnitClass; }
            set
            {
                this.SetProperty(ref this.conversionUnitClass, value);
                this.Conversion_ColumnHeader = this.FormatUnit(this.conversionUnitClass, this.conversionUnit);
            }
        }
        /// <summary>
        /// Unit header of the unit column of the gridview unit (ex: m/s)
        /// </summary>
        public string ConversionUnit
        {
            get { return this.conversionUnit; }
            set
            {
                this.SetProperty(ref this.conversionUnit, value);
                this.Conversion_ColumnHeader = this.FormatUnit(this.conversionUnitClass, this.conversionUnit);
            }
        }

        /// <summary>
        /// Fully formated header of the gridview 1st column
        /// </summary>
        public string Sensor_ColumnHeader
        {
            get { return this.sensor_ColumnHeader; }
            set { this.SetProperty(ref this.sensor_ColumnHeader, value); }
        }
        /// <summary>
        /// Fully formated header of the gridview 2nd column
        /// </summary>
        public string Conversion_ColumnHeader
        {
            get { return this.conversion_ColumnHeader; }
            set { this.SetProperty(ref this.conversion_ColumnHeader, value); }
        }

        /// <summary>
        /// Read from Device Button Text
        /// </summary>
        public string ReadFromDeviceButtonText
        {
            get { return this.readFromDeviceButtonText; }
            set { this.SetProperty(ref this.readFromDeviceButtonText, value); }
        }

        /// <summary>
        /// Read from Device Button Tooltip
        /// </summary>
        public string ReadFromDeviceButtonTooltip
        {
            get { return this.readFromDeviceButtonTooltip; }
            set { this.SetProperty(ref this.readFromDeviceButtonTooltip, value); }
        }

        /// <summary>
        /// Write to Device Button Text
        /// </summary>
        public string WriteToDeviceButtonText
        {
            get { return this.writeToDeviceButtonText; }
            set { this.SetProperty(ref this.writeToDeviceButtonText, value); }
        }

        /// <summary>
        /// Write to Device Button Tooltip
        /// </summary>
        public string WriteToDeviceButtonTooltip
        {
            get { return this.writeToDeviceButtonTooltip; }
            set { this.SetProperty(ref this.writeToDeviceButtonTooltip, value); }
        }

        /// <summary>
        /// Delete from Device Button Text
        /// </summary>
        public string DeleteFromDeviceButtonText
        {
            get { return this.deleteFromDeviceButtonText; }
            set { this.SetProperty(ref this.deleteFromDeviceButtonText, value); }
        }

        /// <summary>
        /// Delete from Device Button Tooltip
        /// </summary>
        public string DeleteFromDeviceButtonTooltip
        {
            get { return this.deleteFromDeviceButtonTooltip; }
            set { this.SetProperty(ref this.deleteFromDeviceButtonTooltip, value); }
        }

        /// <summary>
        /// Add Additional Point Button Text
        /// </summary>
        public string AddAdditionalPointButtonText
        {
            get { return this.addAdditionalPointButtonText; }
            set { this.SetProperty(ref this.addAdditionalPointButtonText, value); }
        }

        /// <summary>
        /// Add Additional Point Button Tooltip
        /// </summary>
        public string AddAdditionalPointButtonTooltip
        {
            get { return this.addAdditionalPointButtonTooltip; }
            set { this.SetProperty(ref this.addAdditionalPointButtonTooltip, value); }
        }

        /// <summary>
        /// Device Table Active Text
        /// </summary>
        public string DeviceTableActiveText
        {
            get { return this.deviceTableActiveText; }
            set { this.SetProperty(ref this.deviceTableActiveText, value); }
        }

        /// <summary>
        /// Device Table Active Tooltip
        /// </summary>
        public string DeviceTableActiveTooltip
        {
            get { return this.deviceTableActiveTooltip; }
            set { this.SetProperty(ref this.deviceTableActiveTooltip, value); }
        }

        /// <summary>
        /// Index of current selected row (Used to display info for the external dialog editor)
        /// </summary>
        public int SelectedRowIndex
        {
            get
            {
                // Returns -1 when nothing is selected or the selected item is no longer in
                // TableRows.
                if (SelectedRowItem != null)
                {
                    //Return found index of current Dialog object
                    return TableRows.IndexOf(SelectedRowItem);
                }
                return -1;
            }
        }

        /// <summary>
        /// Current selected row
        /// </summary>
        public ConversionChartTableItem SelectedRowItem
        {
            get { return this.selectedRowItem; }
            set
            {
                // The old row's flag is cleared before the switch, so at most one item has
                // IsSelected set.
                if (this.selectedRowItem != null)
                {
                    this.selectedRowItem.IsSelected = false;
                }
                this.SetProperty(ref this.selectedRowItem, value);
                if (value != null)
                {
                    this.selectedRowItem.IsSelected = true;
                }
                RaisePropertyChanged("DataItem");

                // Update button states
                this.DefaultRemoveRowCommand.RaiseCanExecuteChanged();
            }
        }

        /// <summary>
        /// Minimum additional point value, displayed in min-max range in the chart, displayed above the chart
        /// </summary>
        public double MinAdditionalPointValue
        {
            get { return minAdditionalPointValue; }
            set { this.SetProperty(ref minAdditionalPointValue, value); }
        }

        /// <summary>
        /// Maximum additional point value, displayed in min-max range in the chart, displayed above the chart
        /// </summary>
        public double MaxAdditionalPointValue
        {
            get { return maxAdditionalPointValue; }
            set { this.SetProperty(ref maxAdditionalPointValue, value); }
        }

        /// <summary>
        /// Current additional point value
        /// </summary>
        public double? AdditionalPointValue
        {
            get { return additionalPointValue; }
            set { this.SetProperty(ref additionalPointValue, value); }
        }
        public int MaxRowCount { get; set; }

        #endregion public fields

        #region public commands

        /// <summary>
        /// Command to read
        /// </summary>
        public DelegateCommand ReadFromDeviceCommand
        {
            get { return this.readFromDeviceCommand; }
            set { this.SetProperty(ref this.readFromDeviceCommand, value); }
        }

        /// <summary>
        /// Command to write
        /// </summary>
        public DelegateCommand WriteToDeviceCommand
        {
            get { return this.writeToDeviceCommand; }
            set { this.SetProperty(ref this.writeToDeviceCommand, value); }
        }

        /// <summary>
        /// Command to delete
        /// </summary>
        public DelegateCommand DeleteFromDeviceCommand
        {
            get { return this.deleteFromDeviceCommand; }
            set { this.SetProperty(ref this.deleteFromDeviceCommand, value); }
        }

        /// <summary>
        /// Command to add an additional point to the table (X400)
        /// </summary>
        public DelegateCommand AddAdditionalPointCommand
        {
            get { return this.addAdditionalPointCommand; }
            set { this.SetProperty(ref this.addAdditionalPointCommand, value); }
        }

        /// <summary>
        /// Is the device table mode selector visible
        /// </summary>
        public bool DeviceTableActiveVisible
        {
            get { return this.deviceTableActiveVisible; }
            set { this.SetProperty(ref this.deviceTableActiveVisible, value); }
        }

        /// <summary>
        /// Is device table mode selected (true) or file mode (false)
        /// </summary>
        public bool DeviceTableActive
        {
            get { return this.deviceTableActive; }
            set { this.SetProperty(ref this.deviceTableActive, value); }
        }
        #endregion public commands

        #region public methods

        /// <summary>
        /// Updates text when language change
        /// </summary>
        public void OnLanguageChanged()
        {
            // The update is queued asynchronously on the captured dispatcher, so it runs after
            // this method returns.
            this.UIDispatcher.BeginInvoke(new System.Action(() =>
            {
                DeviceTableValidityText = GetDeviceTableValidityText(DeviceTableValidity);
            }));
        }

        /// <summary>
        /// Returns all the non empty rows
        /// </summary>
        /// <returns></returns>
        public List<IConversionItem> GetNonEmptyRows()
        {
            // A null TableRows yields null rather than an empty list.
            if (this.TableRows == null)
            {
                return null;
            }

            IEnumerable<IConversionItem> nonEmptyRows;
            // With this flag set, every row is returned, including empty padding rows. The
            // validator then sees them as well.
            if (this.ConsiderAllRowsAreNonEmpty)
            {
                nonEmptyRows = this.TableRows.ToList<IConversionItem>();
            }
            else
            {
                // If at least one of the cell is non empty (Unit or Converted Value)
                nonEmptyRows = this.TableRows.ToList().Where(row => (row.Unit != null || row.ConvertedValue != null));
            }

            return nonEmptyRows.ToList();
        }

        #endregion public methods

        #region protected methods

        /// <summary>
        /// Hide error timer, executed after a few seconds to delete error message
        /// in the text box at the bottom
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ErrorDispactchTimer_Tick(object sender, EventArgs e)
        {
            // The timer is stopped before clearing; the empty message then does not restart it, so
            // the timer fires once per message.
            this.errorDispactchTimerHideError.Stop();
            this.ErrorMessage = string.Empty;
        }

        #endregion protected methods

        #region protected methods    
        /// <summary>
        /// Load rows (.json datasource)
        /// </summary>
        public void LoadTableRows(List<ConversionParameter> convParams)
        {
            this.ErrorMessage = string.Empty;

            // Create new grid content
            this.TableRows = new ObservableCollection<ConversionChartTableItem>();

            // Create table content
            int index = 0;
            // Index counts every parameter, including ones turned empty, so only the very first
            // entry is exempt from the zero rule.
            convParams.ForEach((ConversionParameter itm) =>
            {
                double? valLen = null;
                double? valCon = null;

                // When ConsiderFirstRowIsAlwaysZero is set, a (0,0) pair after the first row
                // counts as an empty row. It gets the Int32.MaxValue marker and ends up with null
                // cells. For example, (0,0),(5,2),(0,0) loads as (0,0),(5,2),(empty,empty). The
                // change is written back into the caller's ConversionParameter items.
                if (ConsiderFirstRowIsAlwaysZero && index != 0 && itm.Length == 0.0 && itm.Conversion == 0.0)
                {
                    itm.Length = Int32.MaxValue;
                    itm.Conversion = Int32.MaxValue;
                }
                
                // Int32.MaxValue marks an empty cell, so either cell can end up null on its own.
                if (itm.Length != Int32.MaxValue)
                {
                    valLen = itm.Length;
                }
                if (itm.Conversion != Int32.MaxValue)
                {
                    valCon = itm.Conversion;
                }

                index++;
                TableRows.Add(new ConversionChartTableItem(valLen, valCon));
            });

            // Adjust table row calling EnforceMaxRowCount
            EnforceMaxRowCount();

            // Adjust Table
            this.RaisePropertyChanged("TableRows");
        }

        /// <summary>
        /// Load empty rows (it avoids the MaxRowCount = Int32.MaxValue)
        /// </summary>
        public void LoadEmptyTable()
        {
            // Placeholder rows are built only when MaxRowCount has been changed from its
            // Int32.MaxValue default. Each placeholder uses the Int32.MaxValue empty marker.
            if (this.MaxRowCount != Int32.MaxValue)
            {
                var convParams = new List<ConversionParameter>();
                for (int ctr = 0; ctr < MaxRowCount; ctr++)
                {
                    convParams.Add(new ConversionParameter { Length = Int32.MaxValue, Conversion = Int32.MaxValue });
                }

                this.LoadTableRows(convParams);
            }
        }

        public bool OnCellValidating(ConversionChartTableItem itm, object newValue, ColumnId columnId, string columnName)
        {
            bool success = true;
            // Cell validation
            IGridCellValidator validator = GetGridCellValidator(columnId);
            if (validator != null)
            {
                eGridCellError errorCode = eGridCellError.None;
                int errorRow = int.MinValue;
                double errorValue = double.PositiveInfinity;
                success = validator.ValidateCell(itm, newValue, columnName, this.TableRows, out errorCode, out errorRow, out errorValue);
                // The message is replaced on every validation, so a valid cell overwrites the
                // previous error with the text returned for the validator's code.
                ErrorMessage = this.TableErrorText?.CellErrorToStringError(errorCode, errorRow, errorValue);
            }
            return success;
        }

        private IGridCellValidator GetGridCellValidator(ColumnId columnId)
        {
            IGridCellValidator validator = null;

            switch (columnId)
            {
                case ColumnId.SensorUnit:
                    // class = 0 = Unit
                    validator = SensorUnitCellValidator;
                    break;
                case ColumnId.ConversionUnit:
                    // class = 1 = Conversion
                    validator = ConversionUnitCellValidator;
                    break;
                // Any unknown column falls back to the sensor unit validator.
                default:
                    validator = SensorUnitCellValidator;
                    break;
            }

            return validator;
        }
        #endregion protected methods        





        public void LoadToolbarItems(IEnumerable<ConversionChartTableToolBarItemModel> items)
        {
            // The toolbar collection is replaced as a whole, so the bound toolbar receives a new
            // collection.
            this.ToolbarItems = new ObservableCollection<ConversionChartTableToolBarItemModel>(items);
        }



        private int FromCSV(List<string> lines)
        {
            // Number of lines imported
            int importedLineCount = 0;

            // create empty rows from lines
            this.TableRows = new ObservableCollection<ConversionChartTableItem>();

            lines.ForEach((string line) =>
            {
                var row = ConversionChartTableItem.FromCSVLine(line);
                // Lines that ConversionChartTableItem.FromCSVLine cannot turn into a row are
                // skipped, and only the rows it returns are counted.
                if(row != null)
                {
                    this.TableRows.Add(row);
                    importedLineCount++;
                }
            });

            // set max row count
            this.EnforceMaxRowCount();

            // update data model
            this.RaisePropertyChanged("TableRows");

            // Return number of lines imported
            return importedLineCount;
        }

        private string ToCSV()
        {
            StringBuilder builder = new StringBuilder();

            if (this.TableRows != null)
            {
                foreach (var row in this.TableRows)
                {
                    // Only non-empty rows are written, so padding rows never reach the exported
                    // file.
                    if (row.IsNonEmpty)
                    {
                        builder.AppendLine(row.ToCSVLine());
                    }
                }
            }

            return builder.ToString();
        }
        #region validation

        /// <summary>
        /// Validate the current chart table row and display error messages in Error message text box
        /// at the bottom of the control
        /// / Executes the table validation provided by IConversionChartTableInitializer interface
        /// </summary>
        /// <returns></returns>
        public bool ValidateTable()
        {
            int errorRowIndex = int.MinValue;
            eTableValidatorError errorValidity = eTableValidatorError.None;
            IConversionItem errorWrongItem = null;
            if (!this.ValidateTable(out errorValidity, out errorRowIndex, out errorWrongItem))
            {
                // manage error, display message on error label
                this.ErrorMessage = this.TableErrorText.TableErrorToStringError(errorValidity, errorRowIndex, errorWrongItem);
                // The offending row is selected only when the validator reports an index inside
                // the table, because the index may stay at Int32.MinValue.
                if (errorRowIndex >= 0 && errorRowIndex < (this.TableRows.Count))
                {
                    // Select wrong row
                    this.SelectedRowItem = this.TableRows[errorRowIndex];
                }
                return false;
            }
            return true;
        }
        public bool IsTableValid()
        {
            eTableValidatorError errorValidity = eTableValidatorError.None;
            int errorRowIndex = int.MinValue;
            IConversionItem errorWrongItem = null;
            // Same check as ValidateTable, but it neither sets an error message nor changes the
            // selection.
            return this.ValidateTable(out errorValidity, out errorRowIndex, out errorWrongItem);
        }

        private bool ValidateTable(out eTableValidatorError error, out int rowIndex, out IConversionItem wrongItem)
        {
            // Must respect the validation order as described in the Ralrora Conversion Chart Table specifications (revison 36)
            // Validation order:
            // 1- Duplicate Sensor Point: "Two points have the same position for sensor data, index {0}"
            // 1- Conversion Constant Order: "Conversion value must be non-decreasing"
            // 1- Sensor Constant Order: "Failure: Position point x must be non-decreasing"
            error = eTableValidatorError.None;
            rowIndex = Int32.MinValue;
            wrongItem = null;
            // With no TableValidator the table counts as valid. Validation covers only the rows
            // that GetNonEmptyRows returns.
            return this.TableValidator == null ? true : this.TableValidator.ValidateTable(this.GetNonEmptyRows(), out error, out rowIndex, out wrongItem);
        }
        #endregion validation

        #region default commands

        /// <summary>
        /// Default logic to import a cvs file
        /// </summary>
        public DelegateCommand DefaultImportCSVCommand
        {
            get
            {
                if (defaultImportCSVCommand == null)
                {
                    defaultImportCSVCommand = new DelegateCommand(OnDefaultImportCmd);
                }
                return defaultImportCSVCommand;
            }
        }

        /// <summary>
        /// Default logic to import a csv file
        /// </summary>
        /// <param name="param"></param>
        private void OnDefaultImportCmd(object param)
        {
            // Create OpenFileDialog 
            OpenFileDialog dlgOpen = new OpenFileDialog();

            // Set filter for file extension and default file extension 
            dlgOpen.Filter = FilterFileCSV;

            // Display OpenFileDialog by calling ShowDialog method 
            Nullable<bool> result = dlgOpen.ShowDialog();

            // Read the selected file 
            if (result == true)
            {
                //read csv file from stream
                StreamReader streamReader = null;
                try
                {
                    List<string> linesToImport = new List<string>();
                    streamReader = new StreamReader(dlgOpen.OpenFile());

                    // read lines and import to much
                    int numberOfLinesRead = 0;
                    while (!streamReader.EndOfStream)
                    {
                        string line = streamReader.ReadLine();
                        // Lines beyond MaxRowCount are counted but not kept, so the too-many-rows
                        // message can report both numbers. For example, with a limit of 10, a
                        // 14-line file keeps 10 lines and reports 10 of 14.
                        if (linesToImport.Count < MaxRowCount)
                        {
                            linesToImport.Add(line);
                        }
                        numberOfLinesRead++;
                    }

                    // Import and check if all lines are read
                    int importedLineCount = this.FromCSV(linesToImport);
                    // The too-many-rows message takes precedence over the unreadable-lines
                    // message; only one is shown.
                    if (numberOfLinesRead > MaxRowCount)
                    {
                        // Too many rows, can not import all lines
                        ErrorMessage = string.Format(TableCSVHelper?.ErrorToString(eTableCSVError.ImportTooManyRows), linesToImport.Count, numberOfLinesRead);
                    }
                    else if (importedLineCount < numberOfLinesRead)
                    {
                        // Some wrong line formats are detected (not number ex.)
                        ErrorMessage = string.Format(TableCSVHelper?.ErrorToString(eTableCSVError.NotAllRowsImported), importedLineCount, numberOfLinesRead);
                    }
                }
                catch (Exception ex)
                {
                    Logger.Error("Can not open file:", ex);
                    this.ErrorMessage = TextTable?.GetText("ConversionChartTable.CannotOpenFile");
                }
                finally
                {
                    // The reader is closed even after a failed read.
                    if (streamReader != null)
                    {
                        streamReader.Close();
                    }
                }

            }
        }



        /// <summary>
        /// Default logic Export CSV file
        /// </summary>
        public DelegateCommand DefaultExportCSVCommand
        {
            get
            {
                if (defaultExportCSVCommand == null)
                {
                    defaultExportCSVCommand = new DelegateCommand(OnDefaultExportCmd);
                }
                return defaultExportCSVCommand;
            }
        }

        /// <summary>
        /// Performs task to export the current table 
        /// to a file
        /// </summary>
        /// <param name="param"></param>
        private void OnDefaultExportCmd(object param)
        {
            SaveFileDialog dlgSave = new SaveFileDialog();
            StreamWriter writeFile = null;

            // Set defaults
            dlgSave.RestoreDirectory = true;
            if (TableCSVHelper != null)
            {
                // The helper supplies the suggested export name when present; otherwise a fixed
                // name is proposed.
                dlgSave.FileName = TableCSVHelper.GetFilenameToExport();
            }
            else
            {
                dlgSave.FileName = "RalroraX400X500";
            }
            dlgSave.DefaultExt = ".csv";
            dlgSave.Filter = FilterFileCSV;

            Nullable<bool> result = dlgSave.ShowDialog();
            if (result == true)
            {
                try
                {
                    writeFile = new StreamWriter(dlgSave.FileName);
                    writeFile.Write(this.ToCSV());
                }
                catch (Exception ex)
                {
                    Logger.Error("Can not write file:", ex);
                    this.ErrorMessage = ex.Message;
                }
                finally
                {
                    if (writeFile != null)
                    {
                        writeFile.Close();
                    }
                }
            }
        }


        /// <summary>
        /// Row removal needs a selected row to act on.
        /// </summary>
        private bool CanExecuteRemoveRow(object o)
        {
            if (this.SelectedRowItem != null)
            {
                return true;
            }
            return false;
        }

        public DelegateCommand DefaultRemoveRowCommand
        {
            get
            {
                if (defaultRemoveRowCommand == null)
                {
                    defaultRemoveRowCommand = new DelegateCommand(OnDefaultRemoveRowCmd, CanExecuteRemoveRow);
                }
                return defaultRemoveRowCommand;
            }
        }
        private void OnDefaultRemoveRowCmd(object param)
        {
            // Remove the current row, and adjust the row selection
            RemoveSelectedRow();
        }

        public DelegateCommand DefaultAddRowCommand
        {
            get
            {
                if (defaultAddRowCommand == null)
                {
                    defaultAddRowCommand = new DelegateCommand(OnDefaultAddRowCmd);
                }
                return defaultAddRowCommand;
            }
        }
        private void OnDefaultAddRowCmd(object param)
        {
            //create default empty item
            ConversionChartTableItem addedRow = new ConversionChartTableItem(null, null);

            //insert row to current position
            InsertRow(addedRow);
        }

        #endregion default commands   

        /// <summary>
        /// Flag to indicate if the cell is editable (according to the setting of the AutoGenerateColumns rules of the gridview control)
        /// / If false then IsReadOnly is set to true for sensor data and diplay data cells of the gridview
        /// </summary>
        public bool IsCellEditable
        {
            get { return this.isCellEditable; }
            set { this.SetProperty(ref this.isCellEditable, value); }
        }

        /// <summary>
        /// Format de unit class and unity to be displayed in UI
        /// </summary>
        /// <param name="unitClass"></param>
        /// <param name="unit"></param>
        /// <returns></returns>
        private string FormatUnit(string unitClass, string unit)
        {
            // Example: class "velocity" and unit "m/s" give "velocity [m/s]". A null part leaves
            // its slot empty.
            return string.Format("{0} [{1}]", unitClass, unit);
        }

        #region helpers
        private static string FilterFileCSV = "CSV documents(.csv)|*.csv";
        private static string DefaultFormatNumber = "0.###";
        #endregion helpers

        #region private methods for rows
        /// <summary>
        /// Inserts a row to the current position
        /// </summary>
        /// <param name="itm"></param>
        private void InsertRow(ConversionChartTableItem itm, int? index = null)
        {
            // A full table first drops its last row, so the insert cannot exceed MaxRowCount. If
            // the dropped row was selected, the new last row takes the selection. With a limit of
            // 5 and row 4 selected, row 4 is removed, selectRow 4 equals the new count 4, and row
            // 3 becomes selected.
            if (this.TableRows.Count >= this.MaxRowCount)
            {
                int selectRow = this.SelectedRowIndex;
                this.RemoveRow(this.TableRows.Count - 1);
                if (selectRow == this.TableRows.Count)
                {
                    this.SelectedRowItem = this.TableRows[this.TableRows.Count - 1];
                }
            }

            //is there is not items
            if (SelectedRowIndex >= 0 && !index.HasValue)
            {
                index = SelectedRowIndex;
            }
            else
            {
                index = 0;
            }

            //insert row to current position
            TableRows.Insert(index.Value, itm);

            // The inserted row becomes the selection, which also refreshes the remove command
            // state.
            SelectedRowItem = TableRows[index.Value];
        }

        /// <summary>
        /// Removes a row to the current position
        /// </summary>
        /// <param name="index"></param>
        public void RemoveRow(int index)
        {
            // An out-of-range index, including the -1 from an empty selection, does nothing.
            if ((index < 0) || (index >= this.TableRows.Count)) return;
            ConversionChartTableItem itm = this.TableRows[index];
            if (itm != null)
            {
                //remove row from selected current position
                this.TableRows.Remove(itm);
            }
        }

        private void RemoveSelectedRow()
        {
            int index = this.SelectedRowIndex;
            this.RemoveRow(index);

            // Apply constraint MaxRowCount
            this.EnforceMaxRowCount();

            // After a removal the selection moves to the row above. Removing row 3 selects row 2,
            // and removing row 0 selects the new first row. EnforceMaxRowCount runs first, so
            // padding may have restored the row count.
            if (index > 0 && index <= this.TableRows.Count)
            {
                index--;
            }

            if (index >= 0 && index < this.TableRows.Count)
            {
                this.SelectedRowItem = this.TableRows[index];
            }
            else
            {
                // The selection is cleared only when the table is now empty, which disables the
                // remove command.
                this.SelectedRowItem = null;
            }
        }

        private void EnforceMaxRowCount()
        {
            // The table is kept at exactly MaxRowCount rows when a limit other than the
            // Int32.MaxValue default is set: empty rows are appended, then surplus
            // rows are dropped from the end. With MaxRowCount 10, 7 rows gain 3 empty rows and 12
            // rows lose the last 2.
            while (this.MaxRowCount != Int32.MaxValue && this.TableRows.Count < this.MaxRowCount)
            {
                this.TableRows.Add(new ConversionChartTableItem(null, null));
            }
            while (this.TableRows.Count > this.MaxRowCount)
            {
                this.RemoveRow(this.TableRows.Count - 1);
            }
        }
        #endregion private methods for rows

        /// <summary>
        /// UI Column id, used for cell validation (for different gridview columns)
        /// </summary>
        public enum ColumnId
        {
            SensorUnit,
            ConversionUnit
        }

        #region command states
        /// <summary>
        /// Updates rights to execute commands, based on control state
        /// </summary>
        public void UpdateCommandsState()
        {
            // Device commands are optional, so each one is refreshed only when it has been
            // assigned.
            this.ReadFromDeviceCommand?.RaiseCanExecuteChanged();
            this.WriteToDeviceCommand?.RaiseCanExecuteChanged();
            this.DeleteFromDeviceCommand?.RaiseCanExecuteChanged();
            this.AddAdditionalPointCommand?.RaiseCanExecuteChanged();
        }

        #endregion command states
    }
}
