/*
 * Runs one wizard page that edits a conversion chart table, which maps sensor values to output
 * values, and exchanges that table with a connected device. The constructor builds the table view
 * model, its toolbar items and its commands, then subscribes to language and device events; Close
 * removes those subscriptions. The asAddAdditionalPoint flag picks one of two modes. In normal
 * mode the page offers editing, CSV import/export and read/write/delete device commands. In
 * additional-point mode the cells are read-only, and one command reads the live sensor value,
 * inserts it into the sorted table and writes the table back. Device calls are asynchronous: their
 * callbacks move onto the UI dispatcher, and a successful write or delete starts a re-read whose
 * completion shows the pending notification.
 */
namespace ConversionPlugin.UI.WPF.ViewsModels.Steps
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows.Controls;

    using ConversionChartTable.Business;
    using ConversionChartTable.Business.DTO;
    using ConversionChartTable.UI.WPF.ViewModels;
    using ConversionChartTable.UI.WPF.ViewModels.Interfaces;
    using ConversionChartTable.ViewModel.Common.Interfaces;

    using ConversionPlugin.Business;
    using ConversionPlugin.UI.WPF.CustomControls.ConversionChartTableOperations.ViewModel;

    using HMI.Controls.WPF.Containers.NotificationContainer;
    using HMI.UI.Utils;

    using UnitHandling;

    /// <summary>
    /// The page is both a WizardPageModel and the IConversionWizardPageModel that the table view
    /// model receives as its owner in InitChartTableModel.
    /// </summary>
    public class ConversionWizardPageModel : WizardPageModel, IConversionWizardPageModel
    {
        #region Fields

        /// <summary>
        /// Each toolbar item is created once in InitChartTableModel. LoadChartTableModel reuses
        /// them whenever the mode changes, picking which ones the table shows.
        /// </summary>
        private ConversionChartTableToolBarItemModel addRowToolbarItem;

        private ConversionChartTableToolBarItemModel removeRowToolbarItem;

        private ConversionChartTableToolBarItemModel importToolbarItem;

        private ConversionChartTableToolBarItemModel exportToolbarItem;

        /// <summary>
        /// These commands are built once in InitChartTableModel. LoadChartTableModel either hands
        /// each one to the table model or sets that slot to null, depending on the mode.
        /// </summary>
        private DelegateCommand readFromDeviceCommand;

        private DelegateCommand writeToDeviceCommand;

        private DelegateCommand deleteFromDeviceCommand;

        /// <summary>
        /// Add addititional point command instance.
        /// </summary>
        private DelegateCommand addAdditionalPointCommand;

        /// <summary>
        /// Given to the table view model so it can turn validation errors into localized text from
        /// TextTable.
        /// </summary>
        private TableErrorTextProvider tableErrorTextProvider;

        /// <summary>
        /// The validator is shared with the table view model. Its AsAddAdditionalPoint flag is kept
        /// equal to this page's mode by the constructor and by the property setter.
        /// </summary>
        private TableValidator tableValidator;

        /// <summary>
        /// Set to true when a table read starts in additional-point mode and reset by OnEnter.
        /// While it is false, Device_OnlineChanged starts a read when the device comes online.
        /// </summary>
        private bool hasReadAdditionalPointTable;

        private bool asAddAdditionalPoint;

        /// <summary>
        /// A notification waiting to be shown. WriteTableCompleted or DeleteTableCompleted sets it
        /// before re-reading, and ReadTableCompleted shows it and then clears it back to None.
        /// </summary>
        NotificationType operationCompletedNotificationType = NotificationType.None;

        /// <summary>
        /// The last sensor unit class and unit applied to the table. ChangeSensorUnit compares
        /// against them to decide whether existing rows must be rescaled, and ReadTableCompleted
        /// overwrites them with the device's units.
        /// </summary>
        private IMeasurementUnitClassViewModel sensorUnitClass;

        private IMeasurementUnitViewModel sensorUnit;

        /// <summary>
        /// The output-side counterparts of the sensor fields above, used the same way by
        /// ChangeOutputUnit and ReadTableCompleted.
        /// </summary>
        private IMeasurementUnitClassViewModel outputUnitClass;

        private IMeasurementUnitViewModel outputUnit;

        #endregion

        #region Constructors

        /// <summary>
        /// The order matters. The validator and text provider must exist before InitChartTableModel
        /// passes them to the table model. LoadChartTableModel needs the toolbar items and commands
        /// that InitChartTableModel creates. LoadTexts needs the table model.
        /// </summary>
        public ConversionWizardPageModel(UserControl content, IBusiness business, MeasurementUnitClassesViewModel sensorUnitClasses, MeasurementUnitClassesViewModel outputUnitClasses, Boolean asAddAdditionalPoint)
            : base(content, business, sensorUnitClasses, outputUnitClasses)
        {
            this.asAddAdditionalPoint = asAddAdditionalPoint;
            this.tableErrorTextProvider = new TableErrorTextProvider(this.TextTable);
            this.tableValidator = new TableValidator();
            this.tableValidator.AsAddAdditionalPoint = asAddAdditionalPoint;
            this.InitChartTableModel();

            this.LoadChartTableModel(asAddAdditionalPoint);
            this.LoadTexts();
            // Each of these four subscriptions is removed in Close, in reverse order.
            this.business.LanguageChanged += this.Business_LanguageChanged;
            this.business.Device.OnlineChanged += this.Device_OnlineChanged;
            this.business.Device.BusyChanged += this.Device_BusyChanged;
            this.business.Device.ContractUpdated += this.Device_ContractUpdated;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Assigning the current value does nothing. A different value updates the validator and
        /// reconfigures editing, toolbar and commands, but does not reload the rows.
        /// </summary>
        public Boolean AsAddAdditionalPoint
        {
            get
            {
                return this.asAddAdditionalPoint;
            }

            set
            {
                if (this.asAddAdditionalPoint != value)
                {
                    this.asAddAdditionalPoint = value;
                    this.tableValidator.AsAddAdditionalPoint = value;
                    this.LoadChartTableModel(value);
                }
            }
        }

        #endregion

        /// <summary>
        /// Applies the currently selected units, which rescales existing rows if the unit changed
        /// within the same class. In additional-point mode it then re-reads the device table. If
        /// the device is offline, that read only shows a notification and the flag stays false, so
        /// Device_OnlineChanged retries later.
        /// </summary>
        public override void OnEnter()
        {
            this.ChangeSensorUnit(this.SensorUnitClasses.SelectedUnitClass, this.SensorUnitClasses.SelectedUnitClass?.SelectedUnit);
            this.ChangeOutputUnit(this.OutputUnitClasses.SelectedUnitClass, this.OutputUnitClasses.SelectedUnitClass?.SelectedUnit);
            if (this.asAddAdditionalPoint)
            {
                hasReadAdditionalPointTable = false;
                this.ReadTableFromDevice(null);
            }
        }

        /// <summary>
        /// Only detaches the event handlers; the table contents and pending notification are left
        /// as they are.
        /// </summary>
        public override void Close()
        {
            this.business.Device.ContractUpdated -= this.Device_ContractUpdated;
            this.business.Device.BusyChanged -= this.Device_BusyChanged;
            this.business.Device.OnlineChanged -= this.Device_OnlineChanged;
            this.business.LanguageChanged -= this.Business_LanguageChanged;
        }

        public IConversionChartTableViewModel ConversionChartTableModel { get; private set; }

        public string GetFilenameToExport()
        {
            return this.business.GetExportFileName();
        }

        /// <summary>
        /// Turns CSV import/export error codes into localized messages. None and any unlisted value
        /// give an empty string.
        /// </summary>
        public string ErrorToString(eTableCSVError error)
        {
            var retValue = string.Empty;

            switch (error)
            {
                case eTableCSVError.ImportTooManyRows:
                    retValue = this.TextTable.GetText("ConversionPlugin.View.ImportTooManyLines");
                    break;

                case eTableCSVError.NotAllRowsImported:
                    retValue = this.TextTable.GetText("ConversionPlugin.View.NotAllRowsImported");
                    break;

                case eTableCSVError.None:
                default:
                    retValue = string.Empty;
                    break;
            }

            return retValue;
        }

        #region Private Methods

        /// <summary>
        /// An offline device only produces a notification. In additional-point mode the flag is set
        /// before the async read begins, regardless of how that read later ends. The result arrives
        /// in ReadTableCompleted.
        /// </summary>
        private void ReadTableFromDevice(Object param)
        {
            if (!this.business.Device.IsOnline())
            {
                this.Notification.Show(NotificationType.DeviceOffline);
                return;
            }

            if (this.asAddAdditionalPoint)
            {
                this.hasReadAdditionalPointTable = true;
            }

            this.business.Device.ReadTableAsync(this.ReadTableCompleted);
        }

        /// <summary>
        /// Enabled whenever the device is not busy, even when offline; running it offline then
        /// shows the DeviceOffline notification. Write and delete additionally require the device
        /// to be online.
        /// </summary>
        private Boolean CanReadTableFromDevice(Object o)
        {
            return !this.business.Device.IsBusy();
        }

        /// <summary>
        /// Nothing is sent unless the table validates. The units come from the current selections,
        /// the entries from non-empty rows that have a converted value, and the active flag from
        /// the table model. The result arrives in WriteTableCompleted.
        /// </summary>
        private void WriteTableToDevice(Object param)
        {
            if (!this.business.Device.IsOnline())
            {
                this.Notification.Show(NotificationType.DeviceOffline);
                return;
            }

            if (this.ConversionChartTableModel.ValidateTable())
            {
                TableUnits tableUnits = this.GetTableUnits(this.SensorUnitClasses, this.OutputUnitClasses);
                TableEntries tableEntries = this.GetTableEntries(this.ConversionChartTableModel.GetNonEmptyRows());

                this.business.Device.WriteTableAsync(tableUnits, tableEntries, this.ConversionChartTableModel.DeviceTableActive, this.WriteTableCompleted);
            }
        }

        private Boolean CanWriteTableToDevice(Object o)
        {
            return this.business.Device.IsOnline() && !this.business.Device.IsBusy();
        }

        /// <summary>
        /// Unlike writing, deleting does no table validation; it sends only the selected units and
        /// the active flag. The result arrives in DeleteTableCompleted.
        /// </summary>
        private void DeleteTableFromDevice(Object param)
        {
            if (!this.business.Device.IsOnline())
            {
                this.Notification.Show(NotificationType.DeviceOffline);
                return;
            }

            TableUnits tableUnits = this.GetTableUnits(this.SensorUnitClasses, this.OutputUnitClasses);

            this.business.Device.DeleteTableAsync(tableUnits, this.ConversionChartTableModel.DeviceTableActive, this.DeleteTableCompleted);
        }

        private Boolean CanDeleteTableFromDevice(Object o)
        {
            return this.business.Device.IsOnline() && !this.business.Device.IsBusy();
        }

        /// <summary>
        /// Adds additinoal point
        /// </summary>
        /// <param name="obj"></param>
        private void AddAdditionalPoint(Object obj)
        {
            // The command handler first checks that the table has room. For example, with
            // MaxRowCount 32 and 32 non-empty rows, an error message is shown and no sensor read
            // happens. Otherwise the live sensor value is read asynchronously and passed through
            // ReadSensorCompleted to the string overload of AddAdditionalPoint.
            if (!this.business.Device.IsOnline())
            {
                this.Notification.Show(NotificationType.DeviceOffline);
                return;
            }

            if (this.ConversionChartTableModel.GetNonEmptyRows().Count >= this.ConversionChartTableModel.MaxRowCount)
            {
                this.Notification.ShowMessageWithTimeout(this.TextTable.GetText("ConversionPlugin.View.ErrorMessage"), this.TextTable.GetText("ConversionPlugin.View.TooManyAdditionalPoints"), eMessageType.Error);
            }
            else
            {
                this.business.Device.ReadSensorAsync(this.ReadSensorCompleted);
            }
        }

        /// <summary>
        /// Enabled while the device is not busy; an offline device is reported only when the
        /// command runs.
        /// </summary>
        private Boolean CanAddAdditionalPoint(Object obj)
        {
            return !this.business.Device.IsBusy();
        }

        /// <summary>
        /// The device callback may arrive on another thread, so both the success and failure paths
        /// run on the UI dispatcher.
        /// </summary>
        private void ReadSensorCompleted(bool successfull, string sensorValue, string sensorUnit)
        {
            this.UIDispatcher.BeginInvoke(
                    () =>
                    {
                        if (successfull)
                        {
                            this.AddAdditionalPoint(sensorValue, sensorUnit);
                        }
                        else
                        {
                            this.Notification.Show(NotificationType.DeviceError);
                        }
                    });
        }

        /// <summary>
        /// Both columns start with validation limits of 0 to Int32.MaxValue; ChangeSensorUnit and
        /// ChangeOutputUnit later lower the minimum for units that allow negative values. Device
        /// table validity stays Unknown until the first successful read sets it.
        /// </summary>
        private void InitChartTableModel()
        {
            this.ConversionChartTableModel = new ConversionChartTableViewModel(this.tableErrorTextProvider, this, this.tableValidator, null, null, this.TextTable);
            ((ConversionChartTableViewModel)this.ConversionChartTableModel).MaxAdditionalPointValue = Int32.MaxValue;

            this.ConversionChartTableModel.ConsiderFirstRowIsAlwaysZero = false;
            this.ConversionChartTableModel.ConsiderAllRowsAreNonEmpty = false;

            this.ConversionChartTableModel.SensorUnitCellValidator.MaxValue = Int32.MaxValue;
            this.ConversionChartTableModel.SensorUnitCellValidator.MinValue = 0;
            this.ConversionChartTableModel.ConversionUnitCellValidator.MaxValue = Int32.MaxValue;
            this.ConversionChartTableModel.ConversionUnitCellValidator.MinValue = 0;

            // The row limit comes from the business table and is refreshed after each successful
            // device read.
            this.ConversionChartTableModel.MaxRowCount = this.business.Table.MaxEntryCount;
            this.ConversionChartTableModel.DeviceTableValidity = Validity.Unknown;
            this.ConversionChartTableModel.DeviceTableValidityVisible = true;

            this.ConversionChartTableModel.DeviceTableActive = business.Table.IsActive;
            this.ConversionChartTableModel.DeviceTableActiveVisible = true;

            this.ConversionChartTableModel.LoadEmptyTable();

            // Toolbar items wrap the table model's default row and CSV commands. The last argument
            // is a resource key that LoadTexts turns into each item's tooltip.
            this.addRowToolbarItem = new ConversionChartTableToolBarItemModel(
                "/ConversionPlugin.UI.WPF;component/Resources/add_row.png",
                ConversionChartTableModel.DefaultAddRowCommand,
                "ConversionPlugin.View.InsertRow");
            this.removeRowToolbarItem = new ConversionChartTableToolBarItemModel(
                "/ConversionPlugin.UI.WPF;component/Resources/remove_row.png",
                ConversionChartTableModel.DefaultRemoveRowCommand,
                "ConversionPlugin.View.DeleteRow");

            this.importToolbarItem = new ConversionChartTableToolBarItemModel(
                "/ConversionPlugin.UI.WPF;component/Resources/import_table.png",
                ConversionChartTableModel.DefaultImportCSVCommand,
                "ConversionPlugin.View.Import");
            this.exportToolbarItem = new ConversionChartTableToolBarItemModel(
                "/ConversionPlugin.UI.WPF;component/Resources/export_table.png",
                ConversionChartTableModel.DefaultExportCSVCommand,
                "ConversionPlugin.View.Export");

            // The can-execute delegates are checked again whenever UpdateCommandsState runs, which
            // happens on busy and online changes and after table reads.
            this.readFromDeviceCommand = new DelegateCommand(this.ReadTableFromDevice, this.CanReadTableFromDevice);
            this.writeToDeviceCommand = new DelegateCommand(this.WriteTableToDevice, this.CanWriteTableToDevice);
            this.deleteFromDeviceCommand = new DelegateCommand(this.DeleteTableFromDevice, this.CanDeleteTableFromDevice);
            this.addAdditionalPointCommand = new DelegateCommand(this.AddAdditionalPoint, this.CanAddAdditionalPoint);
        }

        /// <summary>
        /// Additional-point mode makes cells read-only, blocks row deletion and leaves only the
        /// export item. It also gives the table only the add-point command, with the three device
        /// commands set to null. Normal mode is the exact inverse.
        /// </summary>
        private void LoadChartTableModel(Boolean asAddAdditionalPoint)
        {
            this.ConversionChartTableModel.IsCellEditable = !asAddAdditionalPoint;
            this.ConversionChartTableModel.CanUserDeleteRows = !asAddAdditionalPoint;

            List<ConversionChartTableToolBarItemModel> list;
            if (!asAddAdditionalPoint)
            {
                list = new List<ConversionChartTableToolBarItemModel>()
                {
                    this.addRowToolbarItem,
                    this.removeRowToolbarItem,
                    this.importToolbarItem,
                    this.exportToolbarItem
                };
            }
            else
            {
                list = new List<ConversionChartTableToolBarItemModel>()
                {
                    this.exportToolbarItem
                };
            }

            // Replaces whatever toolbar items the table model held before, so switching modes does
            // not accumulate items.
            this.ConversionChartTableModel.LoadToolbarItems(list);

            this.ConversionChartTableModel.ReadFromDeviceCommand = asAddAdditionalPoint ? null : this.readFromDeviceCommand;
            this.ConversionChartTableModel.WriteToDeviceCommand = asAddAdditionalPoint ? null : this.writeToDeviceCommand;
            this.ConversionChartTableModel.DeleteFromDeviceCommand = asAddAdditionalPoint ? null : this.deleteFromDeviceCommand;
            this.ConversionChartTableModel.AddAdditionalPointCommand = asAddAdditionalPoint ? this.addAdditionalPointCommand : null;
        }

        /// <summary>
        /// The language event may arrive off the UI thread. Texts are reloaded, and then the table
        /// model refreshes its own localized content.
        /// </summary>
        private void Business_LanguageChanged()
        {
            this.UIDispatcher.BeginInvoke(
                () =>
                {
                    this.LoadTexts();
                    this.ConversionChartTableModel.OnLanguageChanged();
                });
        }

        /// <summary>
        /// Besides labels, this copies the names of the currently selected unit classes and units
        /// into the table headers. It sets tooltips only for the toolbar items loaded at that
        /// moment, so it runs again after each table read.
        /// </summary>
        private void LoadTexts()
        {
            this.ConversionChartTableModel.HeaderLabel = this.TextTable.GetText("ConversionPlugin.View.ConversionPage.Headline");

            this.ConversionChartTableModel.SensorUnitClass = this.SensorUnitClasses.SelectedUnitClass.Name;
            this.ConversionChartTableModel.SensorUnit = this.SensorUnitClasses.SelectedUnitClass?.SelectedUnit?.Name;
            this.ConversionChartTableModel.ConversionUnitClass = this.OutputUnitClasses.SelectedUnitClass.Name;
            this.ConversionChartTableModel.ConversionUnit = this.OutputUnitClasses.SelectedUnitClass?.SelectedUnit?.Name;

            // ToolList is built from a copy, and a null ToolbarItems collection is skipped
            // entirely.
            this.ConversionChartTableModel.ToolbarItems?.ToList().ForEach(item =>
            {
                item.ToolTip = this.TextTable.GetText(item.ResourceKeyText);
            });

            this.ConversionChartTableModel.ReadFromDeviceButtonText = this.TextTable.GetText("ConversionPlugin.View.ReadFromDeviceButtonText");
            this.ConversionChartTableModel.ReadFromDeviceButtonTooltip = this.TextTable.GetText("ConversionPlugin.View.ReadFromDeviceButtonTooltip");

            this.ConversionChartTableModel.WriteToDeviceButtonText = this.TextTable.GetText("ConversionPlugin.View.WriteToDeviceButtonText");
            this.ConversionChartTableModel.WriteToDeviceButtonTooltip = this.TextTable.GetText("ConversionPlugin.View.WriteToDeviceButtonTooltip");

            this.ConversionChartTableModel.DeleteFromDeviceButtonText = this.TextTable.GetText("ConversionPlugin.View.DeleteFromDeviceButtonText");
            this.ConversionChartTableModel.DeleteFromDeviceButtonTooltip = this.TextTable.GetText("ConversionPlugin.View.DeleteFromDeviceButtonTooltip");

            this.ConversionChartTableModel.AddAdditionalPointButtonText = this.TextTable.GetText("ConversionPlugin.View.AddAdditionalPointButtonText");
            this.ConversionChartTableModel.AddAdditionalPointButtonTooltip = this.TextTable.GetText("ConversionPlugin.View.AddAdditionalPointButtonTooltip");

            this.ConversionChartTableModel.DeviceTableActiveText = this.TextTable.GetText("ConversionPlugin.View.DeviceTableActiveText");
            this.ConversionChartTableModel.DeviceTableActiveTooltip = this.TextTable.GetText("ConversionPlugin.View.DeviceTableActiveTooltip");
        }

        /// <summary>
        /// On success, the device's units are selected and stored directly in the tracking fields
        /// instead of going through ChangeSensorUnit/ChangeOutputUnit. Because of that, the rows
        /// loaded afterwards are not rescaled. On failure, only a DeviceError notification is
        /// shown.
        /// </summary>
        private void ReadTableCompleted(bool successfull, ITable table)
        {
            if (successfull)
            {
                this.UIDispatcher.BeginInvoke(
                    () =>
                    {
                        this.SensorUnitClasses.Select(table.Units.SensorValue);
                        this.sensorUnitClass = this.SensorUnitClasses.SelectedUnitClass;
                        this.sensorUnit = this.SensorUnitClasses.SelectedUnitClass?.SelectedUnit;
                        this.OutputUnitClasses.Select(table.Units.OutputValue);
                        this.outputUnitClass = this.OutputUnitClasses.SelectedUnitClass;
                        this.outputUnit = this.OutputUnitClasses.SelectedUnitClass?.SelectedUnit;
                        this.ConversionChartTableModel.DeviceTableValidity = table.IsValid ? Validity.Valid : Validity.Invalid;
                        this.ConversionChartTableModel.DeviceTableActive = table.IsActive;
                        this.ConversionChartTableModel.MaxRowCount = this.business.Table.MaxEntryCount;
                        // Each device entry becomes a row: its SensorValue goes to Length and its
                        // OutputValue to Conversion.
                        List<ConversionParameter> conversionParameters = this.GetConversionParameters(table.Entries);
                        this.ConversionChartTableModel.LoadTableRows(conversionParameters);

                        // just to make sure that all changes are taken into account
                        this.ConversionChartTableModel.UpdateCommandsState();
                        this.LoadTexts();

                        // sometimes it makes sense to show the notification, if table is successfully deleted etc...
                        if (this.operationCompletedNotificationType != NotificationType.None)
                        {
                            if (!this.asAddAdditionalPoint)
                            {
                                this.Notification.Show(this.operationCompletedNotificationType);
                            }

                            this.operationCompletedNotificationType = NotificationType.None;
                        }
                    });
            }
            else
            {
                this.UIDispatcher.BeginInvoke(
                    () =>
                    {
                        this.Notification.Show(NotificationType.DeviceError);
                    });
            }
        }

        /// <summary>
        /// A successful write is confirmed by re-reading the table, so the grid shows what the
        /// device actually holds. The notification is set first so that ReadTableCompleted can
        /// display it. The re-read starts directly from this callback, not through the dispatcher.
        /// </summary>
        private void WriteTableCompleted(bool successfull)
        {
            if (successfull)
            {
                // set the completed notification type to be shown after device table has been read
                this.operationCompletedNotificationType = NotificationType.DeviceWriteCompleted;
                this.business.Device.ReadTableAsync(this.ReadTableCompleted);
            }
            else
            {
                this.UIDispatcher.BeginInvoke(
                    () =>
                    {
                        this.Notification.Show(NotificationType.DeviceError);
                    });
            }
        }

        /// <summary>
        /// Follows the same pattern as WriteTableCompleted: on success, set DeviceDeleteCompleted
        /// as pending and re-read the table; on failure, show DeviceError.
        /// </summary>
        private void DeleteTableCompleted(bool successfull)
        {
            if (successfull)
            {
                this.operationCompletedNotificationType = NotificationType.DeviceDeleteCompleted;
                this.business.Device.ReadTableAsync(this.ReadTableCompleted);
            }
            else
            {
                this.UIDispatcher.BeginInvoke(
                    () =>
                    {
                        this.Notification.Show(NotificationType.DeviceError);
                    });
            }
        }

        /// <summary>
        /// When the device comes back online in additional-point mode and no read has started since
        /// OnEnter, the table is read now. Command states are refreshed on every online change.
        /// </summary>
        private void Device_OnlineChanged(bool online)
        {
            this.UIDispatcher.BeginInvoke(
                () =>
                {
                    // if asAddAdditionalPoint is set to, true, table has not been read yet, and is device comes online again, read table
                    if (this.AsAddAdditionalPoint && online && !this.hasReadAdditionalPointTable)
                    {
                        this.ReadTableFromDevice(null);
                    }

                    this.ConversionChartTableModel.UpdateCommandsState();
                });
        }

        /// <summary>
        /// Busy state feeds every can-execute delegate, so all table commands are re-evaluated.
        /// </summary>
        private void Device_BusyChanged(bool busy)
        {
            this.UIDispatcher.BeginInvoke(
                () =>
                {
                    this.ConversionChartTableModel.UpdateCommandsState();
                });
        }

        /// <summary>
        /// After a contract update the table is re-read through the usual completion path. Any
        /// notification already pending is shown when that read finishes.
        /// </summary>
        private void Device_ContractUpdated()
        {
            this.UIDispatcher.BeginInvoke(
                () =>
                {
                    this.business.Device.ReadTableAsync(this.ReadTableCompleted, true);
                });
        }

        /// <summary>
        /// Sets the header names and the minimum for sensor cells: Int32.MinValue if the unit
        /// allows negative values, otherwise 0. Rows are rescaled only when the class is unchanged
        /// but the unit differs. A change of class just records the new selection without
        /// converting anything.
        /// </summary>
        private void ChangeSensorUnit(IMeasurementUnitClassViewModel unitClass, IMeasurementUnitViewModel unit)
        {
            this.ConversionChartTableModel.SensorUnitClass = unitClass.Name;
            this.ConversionChartTableModel.SensorUnit = unit?.Name;

            this.ConversionChartTableModel.SensorUnitCellValidator.MaxValue = Int32.MaxValue;
            this.ConversionChartTableModel.SensorUnitCellValidator.MinValue = unit != null && unit.Unit.NegativeValuesAllowed ? Int32.MinValue : 0;

            // if selected unit has changed, then calculate conversion unit based to a new sensor unit,
            // and then update table
            if (this.sensorUnitClass == unitClass && this.sensorUnit != unit)
            {
                // Only non-empty rows with a sensor value are converted, from the previously
                // stored unit to the new one; empty sensor cells stay empty.
                foreach (IConversionItem item in this.ConversionChartTableModel.GetNonEmptyRows())
                {
                    if (item.Unit.HasValue)
                    {
                        item.Unit = UnitConversion.ConvertActualValueInCustomUnit(item.Unit.Value, this.sensorUnit.Unit, unit.Unit);
                    }
                }
            }

            // These fields are updated after the loop so that the conversion above still uses the
            // old unit as its source.
            this.sensorUnitClass = unitClass;
            this.sensorUnit = unit;
        }

        /// <summary>
        /// The output-side mirror of ChangeSensorUnit: it sets the headers and minimum, and
        /// rescales converted values only when the unit changes within the same class.
        /// </summary>
        private void ChangeOutputUnit(IMeasurementUnitClassViewModel unitClass, IMeasurementUnitViewModel unit)
        {
            this.ConversionChartTableModel.ConversionUnitClass = unitClass.Name;
            this.ConversionChartTableModel.ConversionUnit = unit?.Name;

            this.ConversionChartTableModel.ConversionUnitCellValidator.MaxValue = Int32.MaxValue;
            this.ConversionChartTableModel.ConversionUnitCellValidator.MinValue = unit != null && unit.Unit.NegativeValuesAllowed ? Int32.MinValue : 0;

            // if selected unit has changed, then calculate converted values based on the new output unit,
            // and then update table
            if (this.outputUnitClass == unitClass && this.outputUnit != unit)
            {
                foreach (IConversionItem item in this.ConversionChartTableModel.GetNonEmptyRows())
                {
                    if (item.ConvertedValue.HasValue)
                    {
                        item.ConvertedValue = UnitConversion.ConvertActualValueInCustomUnit(item.ConvertedValue.Value, this.outputUnit.Unit, unit.Unit);
                    }
                }
            }

            this.outputUnitClass = unitClass;
            this.outputUnit = unit;
        }
        #endregion

        #region Helper methods

        /// <summary>
        /// Maps device entries to table rows, with sensor value to Length and output value to
        /// Conversion, keeping the device's order.
        /// </summary>
        private List<ConversionParameter> GetConversionParameters(TableEntries tableEntries)
        {
            return new List<ConversionParameter>(tableEntries.Select(entry => new ConversionParameter() { Length = entry.SensorValue, Conversion = entry.OutputValue }));
        }

        /// <summary>
        /// If a side has no selected class or unit, that side of the returned TableUnits keeps its
        /// default value.
        /// </summary>
        private TableUnits GetTableUnits(MeasurementUnitClassesViewModel sensorUnitClasses, MeasurementUnitClassesViewModel outputUnitClasses)
        {
            TableUnits tableUnits = new TableUnits();

            if (sensorUnitClasses.SelectedUnitClass != null && sensorUnitClasses.SelectedUnitClass.SelectedUnit != null)
            {
                tableUnits.SensorValue = sensorUnitClasses.SelectedUnitClass.SelectedUnit.Unit.Value;
            }

            if (outputUnitClasses.SelectedUnitClass != null && outputUnitClasses.SelectedUnitClass.SelectedUnit != null)
            {
                tableUnits.OutputValue = outputUnitClasses.SelectedUnitClass.SelectedUnit.Unit.Value;
            }

            return tableUnits;
        }

        /// <summary>
        /// Rows without a converted value are skipped. For example, rows (10, 5), (20, empty) and
        /// (30, 15) produce two entries, 10→5 and 30→15.
        /// </summary>
        private TableEntries GetTableEntries(List<IConversionItem> conversionItems)
        {
            TableEntries tableEntries = new TableEntries();

            foreach (IConversionItem conversionItem in conversionItems)
            {
                if (!conversionItem.ConvertedValue.HasValue)
                {
                    // Conversion points with empty converted value are not sent to device
                    continue;
                }

                TableEntry tableEntry = new TableEntry()
                {
                    SensorValue = conversionItem.Unit.Value,
                    OutputValue = conversionItem.ConvertedValue.Value
                };

                tableEntries.Add(tableEntry);
            }

            return tableEntries;
        }

        /// <summary>
        /// Adds the additional point.
        /// </summary>
        /// <param name="sensorValue">Sensor value.</param>
        /// <param name="sensorUnit">Sensor unit.</param>
        private void AddAdditionalPoint(String sensorValue, String sensorUnit)
        {
            // The unit string reported by the sensor is looked up across all sensor unit classes.
            // An unknown unit, or one from a class other than the table's current class, aborts
            // with an error message that names the units involved. No row is added in either case.
            IMeasurementUnitClassViewModel sensorUnitClass;
            IMeasurementUnitViewModel sensorUnitItem;
            if (!this.SensorUnitClasses.Find(sensorUnit, out sensorUnitClass, out sensorUnitItem))
            {
                this.Notification.ShowMessageWithTimeout(
                    this.TextTable.GetText("ConversionPlugin.View.ErrorMessage"),
                    String.Format(this.TextTable.GetText("ConversionPlugin.View.NoSuchSensorUnit"), sensorUnit),
                   eMessageType.Error);
                return;
            }

            if (sensorUnitClass != this.sensorUnitClass)
            {
                this.Notification.ShowMessageWithTimeout(
                    this.TextTable.GetText("ConversionPlugin.View.ErrorMessage"),
                    String.Format(
                        this.TextTable.GetText("ConversionPlugin.View.SensorUnitClassMismatch"),
                        sensorUnitClass.Name,
                        this.sensorUnitClass.Name),
                   eMessageType.Error);
                return;
            }

            ConversionParameter additionalPoint = new ConversionParameter();
            // The new point's output value is taken from the table's AdditionalPointValue field,
            // or 0 when that field is empty.
            additionalPoint.Conversion = this.ConversionChartTableModel.AdditionalPointValue.HasValue ? this.ConversionChartTableModel.AdditionalPointValue.Value : 0;

            // The parsed reading is converted into the page's current sensor unit unless the
            // sensor reported that same unit.
            double actualValue = UnitConversion.StringToDouble(sensorValue);
            additionalPoint.Length = sensorUnitItem == this.sensorUnit
        ? actualValue
        : UnitConversion.ConvertActualValueInCustomUnit(actualValue, sensorUnitItem.Unit, this.sensorUnit.Unit);

            // A table that validates with the new point is written to the device, and the write's
            // completion then re-reads it. A table that fails validation is replaced by re-reading
            // the device table, which discards the inserted point.
            if (this.InsertAdditionalPointIntoTable(additionalPoint))
            {
                this.WriteTableToDevice(null);
            }
            else
            {
                this.ReadTableFromDevice(null);
            }
        }

        /// <summary>
        /// Combines the complete rows with the new point, sorts them ascending by Length and loads
        /// them into the table before validating. The rows are replaced even when validation fails.
        /// For example, Lengths 10 and 30 plus a new 20 become 10, 20, 30. List.Sort is not stable,
        /// so points with equal Length may end up in either order.
        /// </summary>
        private bool InsertAdditionalPointIntoTable(ConversionParameter additionalPoint)
        {
            List<ConversionParameter> parameterList = this.MakeValidParameters(this.ConversionChartTableModel.GetNonEmptyRows());
            List<ConversionParameter> parameterToAdd = new List<ConversionParameter>();

            parameterToAdd.AddRange(parameterList);
            parameterToAdd.Add(additionalPoint);

            parameterToAdd.Sort((ConversionParameter x, ConversionParameter y) =>
            {
                return x.Length.CompareTo(y.Length);
            });

            this.ConversionChartTableModel.LoadTableRows(parameterToAdd);

            if (!this.ConversionChartTableModel.ValidateTable())
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Keeps only rows where both the sensor value and the converted value are present;
        /// half-filled rows are dropped from the rebuilt table.
        /// </summary>
        private List<ConversionParameter> MakeValidParameters(List<IConversionItem> itemList)
        {
            List<ConversionParameter> conversionParameterList = new List<ConversionParameter>();

            foreach (IConversionItem item in itemList)
            {
                if (item.Unit.HasValue)
                {
                    if (item.ConvertedValue.HasValue)
                    {
                        ConversionParameter param = new ConversionParameter()
                        {
                            Length = item.Unit.Value,
                            Conversion = item.ConvertedValue.Value
                        };

                        conversionParameterList.Add(param);
                    }
                }
            }

            return conversionParameterList;
        }
        #endregion
    }
}
