using System.Collections.Generic;
using System.Linq;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;
using HMI.UI.Utils;
using NE107.Business.Bus;
using NE107.Business.Configuration;
using NE107.Business.Payload;
using NE107.Business.Payload.Components;
using NE107.Contract;
using NE107StatusPlugin.UI.WPF.ViewModels.Utils;

namespace NE107StatusPlugin.UI.WPF.ViewModels.InfoStatus 
{
    /// <summary>
    /// Base class of the status view models implementing <see cref="IDataProcessor"/>.
    /// </summary>
    public abstract class InfoStatusViewModelBase : NotificationObject, IDataProcessor
    {
        #region Fields

        #region Fields of properties
        /// <summary> Configuration instance.</summary>   
        protected readonly NE107Config config;
        /// <summary> Instance of the text table.</summary>   
        protected ITextTable textTable;
        /// <summary> Instance of the bus arguments.</summary>   
        protected NE107Args args;
        private string stateLabel;
        private string deviceOKLabel;
        private string offlineLabel;
        private string valueLabel;
        private string statusIconPath;
        private string categoryLabel;
        private string detailsLabel;
        private bool deviceOK;
        private bool showStatus;
        private bool isStatusIconVisible;
        private bool isStateLabelVisible;
        private bool isCategoryLabelVisible;
        private bool isDetailsLabelVisible;
        private List<string> measurementValueNames;
        #endregion

        #region Fields of methods
        /// <summary>
        /// Starts true so the view shows offline until the first successful update.
        /// </summary>
        private bool isOffline = true;
        #endregion
        #endregion

        #region Constructor
        /// <summary>
        /// Constructor of class <see cref="InfoStatusViewModelBase"/>.
        /// </summary>
        /// <param name="config"> The plugin configuration. </param>
        protected InfoStatusViewModelBase(NE107Config config)
        {
            this.config = config;
            StateMachine = config.StateMachine;
            // args is null if Arguments is not an NE107Args, and the measurement members then
            // fail.
            args = config.Arguments as NE107Args;
            textTable = config.TextTable;

            DeviceOKLabel = textTable.GetText(Constants.TextRefIdentDeviceOk);
            OfflineLabel = textTable.GetText(Constants.TextRefIdentInactive);
            
            // Runs a virtual override from the base constructor, before the derived constructor
            // body.
            InitializeMeasurementVisualization();  
            // Sets the initial offline labels and icon before any payload arrives.
            SetOfflineState();
            // The handler is never removed, so the connection state keeps a reference to this
            // instance.
            this.config.DeviceAccess.OnlineAccess.ConnectionState.DeviceConnectionStateChaged +=
                OnConnectionStateChaged;
        }
        #endregion

        #region Properties

        #region Template properties
        /// <summary> Gets the text for the state label.</summary>       
        public string StateLabel
        {
            get { return stateLabel; }
            set { SetProperty(ref stateLabel, value); }
        }

        /// <summary> Gets the text for "OK".</summary>       
        public string DeviceOKLabel
        {
            get { return deviceOKLabel; }
            set { SetProperty(ref deviceOKLabel, value); }
        }

        /// <summary> Gets the text for "Offline".</summary>       
        public string OfflineLabel
        {
            get { return offlineLabel; }
            set { SetProperty(ref offlineLabel, value); }
        }

        /// <summary> Gets the text for the value label.</summary>       
        public string ValueLabel
        {
            get { return valueLabel; }
            set { SetProperty(ref valueLabel, value); }
        }

        /// <summary> Gets the path of the icon.</summary>       
        public string StatusIconPath
        {
            get { return statusIconPath; }
            set { SetProperty(ref statusIconPath, value); }
        }

        /// <summary> Gets the text for category label.</summary>       
        public string CategoryLabel
        {
            get { return categoryLabel; }
            set { SetProperty(ref categoryLabel, value); }
        }

        /// <summary> Gets the text for details label.</summary>       
        public string DetailsLabel
        {
            get { return detailsLabel; }
            set { SetProperty(ref detailsLabel, value); }
        }
        
        /// <summary> Gets the value indicating if device is ok.</summary>       
        public bool DeviceOK
        {
            get { return deviceOK; }
            set { SetProperty(ref deviceOK, value); }
        }

        /// <summary> Gets the value indicating if device is offline.</summary>       
        public bool IsOffline
        {
            get { return isOffline; }
            set { SetProperty(ref isOffline, value); }
        }

        /// <summary> Gets the value indicating if the status will be shown.</summary>       
        public bool ShowStatus
        {
            get { return showStatus; }
            set { SetProperty(ref showStatus, value); }
        }

        /// <summary> Gets the value indicating if the status icon will be shown.</summary>       
        public bool IsStatusIconVisible
        {
            get { return isStatusIconVisible; }
            set { SetProperty(ref isStatusIconVisible, value); }
        }

        
        /// <summary> Gets the value indicating if the state label will be shown.</summary>       
        public bool IsStateLabelVisible
        {
            get { return isStateLabelVisible; }
            set { SetProperty(ref isStateLabelVisible, value); }
        }

        /// <summary> Gets the value indicating if the category label will be shown.</summary>       
        public bool IsCategoryLabelVisible
        {
            get { return isCategoryLabelVisible; }
            set { SetProperty(ref isCategoryLabelVisible, value); }
        }

        /// <summary> Gets the value indicating if the details label will be shown.</summary>       
        public bool IsDetailsLabelVisible
        {
            get { return isDetailsLabelVisible; }
            set { SetProperty(ref isDetailsLabelVisible, value); }
        }
        #endregion

        #region Own properties

        /// <summary> Gets or sets the index of the selected measurement value from <see cref="MeasurementValueNames"/>.</summary>       
        public int MeasurementValueIndex
        {
            get { return args.SelectedMeasurementIndex.GetValueAsInt(); }
            set { args.SelectedMeasurementIndex.SetValueFromInt(value); }
        }

        /// <summary> Gets names of the available measurement values.</summary>       
        public IEnumerable<string> MeasurementValueNames
        {
            get
            {
                // Names are built once and cached; later changes to AvailableMeasurements are not
                // shown.
                if (measurementValueNames == null)
                {
                    measurementValueNames = new List<string>();
                    foreach (var arg in args.AvailableMeasurements.Select(x => x.ValueMeasurement))
                    {
                        measurementValueNames.Add(arg.Label);
                    }
                }
                return measurementValueNames;
            }
        }

        /// <summary> Gets or sets the current device state.</summary>       
        public string DeviceStatus { get; set; }

        /// <summary> Gets the StateMachine instance. </summary>       
        public IStateMachine StateMachine { get; private set; }
        #endregion

        #endregion

        #region Methods

        /// <summary>
        /// Virtual method of the visualization initialization.
        /// </summary>
        protected virtual void InitializeMeasurementVisualization()
        {
        }

        /// <summary>
        /// Method of handling the click.
        /// </summary>
        protected void OnClick()
        {
            StateMachine.Run();
        }

        /// <summary>
        /// Virtual method of notification if wether <see cref="NE107StatusPlugin"/> successful.
        /// </summary>
        /// <param name="payload"> The payload of <see cref="NE107StatusPlugin"/>. </param>       
        public virtual bool NotifySuccess(IPayload payload)
        {
            return true;
        }

        /// <summary>
        /// Method of notification if wether <see cref="NE107StatusPlugin"/> unsuccessful.
        /// </summary>       
        public bool NotifyFailure()
        {
            return true;
        }

        /// <summary>
        /// Method of creating <see cref="MeasurementValue"/>.
        /// </summary>
        private MeasurementValue CreateFormatMeasurementValue()
        {
            // The stored index must be within AvailableMeasurements, or the indexer throws.
            var selectedMeasurement = args.AvailableMeasurements[args.SelectedMeasurementIndex.GetValueAsInt()];
            var measurementValue = new MeasurementValue(selectedMeasurement.ValueMeasurement.Label,
                selectedMeasurement.ValueMeasurement.Value, textTable.GetText(
                    selectedMeasurement.AvailableUnits.FirstOrDefault(x =>
                        selectedMeasurement.UnitValue.Value.Equals(x.Value)).Name));
            return measurementValue;
        }

        /// <summary>
        /// Method of checking whether the selection of <see cref="MeasurementValue"/>is allowed.
        /// </summary>
        protected bool CanSelectMeasurementItem()
        {
            // Selection is allowed only once the state machine has processed data, so a run is not
            // started mid-cycle.
            return config.StateMachine.Status == StateMachineStatus.Success;
        }

        /// <summary>
        /// Method of handling the connection state change.
        /// </summary>
        /// <param name="sender"> Unused instance as <see cref="object"/>.</param>
        /// <param name="e"> Instance of <see cref="DeviceConnectionStateChangedEventArgs"/>. </param>  
        private void OnConnectionStateChaged(object sender, DeviceConnectionStateChangedEventArgs e)
        {
            DeviceConnectionStateChanged(e.Online);
        }

        /// <summary>
        /// Abstract method of handling the device connection state change.
        /// </summary>
        /// <param name="online"> Connection state as <see cref="bool"/>.</param> 
        protected abstract void DeviceConnectionStateChanged(bool online);

        /// <summary>
        /// Method of setting the state to offline.
        /// </summary>
        protected void SetOfflineState()
        {          
            IsOffline = true;           
            StateLabel = textTable.GetText(Constants.TextRefIdentUpdateBlock);
            ValueLabel = string.Empty;
            // Path relative to the application resources; the OK path below uses the same form.
            StatusIconPath = @"Resources\NE107_Inactive.png";
        }

        /// <summary>
        /// Method of updating the status info.
        /// </summary>
        protected void UpdateStatusInfo(StatusInfo statusInfo)
        {
            IsOffline = false;
            if (statusInfo.MeasurementValueMeaningful())
            {
                var measurementValue = CreateFormatMeasurementValue();
                // Example: name "Temp", value 21.5 and unit "°C" give "Temp: 21.5 °C".
                ValueLabel = measurementValue.Name + ": " + measurementValue.Value + " " + measurementValue.Unit;
            }
            else
            {
                // Null rather than empty, unlike SetOfflineState, which uses string.Empty.
                ValueLabel = null;
            }

            if (DeviceOK)
            {
                // Only the OK branch sets the icon; otherwise the icon set by the caller is kept.
                StatusIconPath = @"Resources\NE107_OK.ico";
                IsStatusIconVisible = true;
                IsStateLabelVisible = true;
                IsCategoryLabelVisible = false;
                IsDetailsLabelVisible = false;
            }
            else
            {
                IsStatusIconVisible = true;
                IsStateLabelVisible = false;
                IsCategoryLabelVisible = true;
                IsDetailsLabelVisible = true;
            }
        }
        #endregion
    }
}
