/*
 * A WinForms view model for the simulation of a Profibus analog input block, exposing a typed
 * simulation data set to a user control through bindable properties. The constructor keeps the
 * initialization data, whose value tables, unit table and decimal counts feed most getters and
 * setters. It takes the initial data set and then calls the base ReadSimulationData. Combo-box
 * properties convert between a row index and the stored code through GlobalMethods, which also
 * formats and parses numeric text. CreateProfibusSimulationValues packs only the writable fields,
 * target mode, simulation values and function-block output, into a ProfibusSimulationValues.
 */
using Simulation.Business.Interfaces;
using Simulation.UI.WinForms.ViewModels;
using Simulation.UI.WinForms.ViewModels.Interfaces;

namespace Simulation.UI.WinForms.ViewModels
{
    public class ProfibusAIViewModel : ProfibusBaseViewModel, IProfibusAIViewModel
    {
        #region ivars

        /// <summary>
        /// Backs GUIEnabled and starts true; EnableUI changes it through the setter so that a
        /// change notification is raised.
        /// </summary>
        private bool guiEnabled = true;

        /// <summary>
        /// Value tables, unit table and decimal counts read by the properties; the shown code
        /// assigns it only in the constructor.
        /// </summary>
        private ProfibusAISimulationInitializationData UIData;
        
        /// <summary>
        /// Typed view of the data set that the properties read and write directly; the base class
        /// reaches it through the SimulationData override.
        /// </summary>
        private ProfibusAISimulationData simulationData; // is the simulation data set (typed)

        #endregion ivars

        #region ctors
        public ProfibusAIViewModel(IProfibusBL business, ProfibusAISimulationInitializationData initData, HMI.Core.Infrastructure.Interfaces.ITextTable textTable, HMI.Core.Infrastructure.Interfaces.IEnvironment env, System.Windows.Forms.UserControl ucontrol) 
            : base(business, textTable, env, ucontrol)
        {
            UIData = initData;

            // The typed field is filled before ReadSimulationData is called, so SimulationData
            // already returns this set while that call runs.
            simulationData = initData.initialDataSet;

            ReadSimulationData();
        }

        #endregion ctors
        
        #region IProfibusAIViewModel properties for UIControl

        public bool GUIEnabled
        {
            get { return guiEnabled; }
            internal set
            {
                guiEnabled = value;
                RaisePropertyChanged("GUIEnabled");
            }
        }

        /// <summary>
        /// Only Automatic (8) enables this panel; Manual, OutOfService and any other code disable
        /// it, so a combined value such as 24 falls to the default and gives false.
        /// </summary>
        public bool SimulationPanelEnabled
        {
            get
            {
                switch (simulationData.targetMode)
                {
                    case GlobalConst.Automatic:
                        return true;
                    case GlobalConst.Manual:
                        return false;
                    case GlobalConst.OutOfService:
                        return false;
                    default:
                        return false;
                }
            }
        }

        /// <summary>
        /// The counterpart of SimulationPanelEnabled: only Manual enables it. A target of 16 gives
        /// true here and false there, and 128 disables both panels.
        /// </summary>
        public bool AnalogInputPanelEnabled
        {
            get
            {
                switch (simulationData.targetMode)
                {
                    case GlobalConst.Automatic:
                        return false;
                    case GlobalConst.Manual:
                        return true;
                    case GlobalConst.OutOfService:
                        return false;
                    default:
                        return false;
                }
            }
        }
        
        /// <summary>
        /// Rebuilt on every read from the first column of the table, with "$" keys resolved through
        /// the text table.
        /// </summary>
        public string[] QualityValues
        {
            get
            {
                return GlobalMethods.GetValueList(UIData.qualityList, textTable);
            }
        }

        public string[] StatusValues
        {
            get
            {
                return GlobalMethods.GetValueList(UIData.statusList, textTable);
            }
        }

        public string[] SimulationEnabledValues
        {
            get
            {
                return GlobalMethods.GetValueList(UIData.simulationEnabledList, textTable);
            }
        }

        public string[] ModeValues
        {
            get
            {
                return GlobalMethods.GetValueList(UIData.modeList, textTable);
            }
        }

        public string[] FailSafeModeValues
        {
            get
            {
                return GlobalMethods.GetValueList(UIData.failSafeModeList, textTable);
            }
        }

        public string SimulationValue
        {
            get
            {
                // The simulated value is shown with decimalPoints, while the output-side values
                // use decimalPointsOut.
                return GlobalMethods.GetValue(simulationData.simulationValue, UIData.decimalPoints);
            }
            set
            {
                // Accepts comma or dot as the separator. Text that does not parse shows a dialog
                // and stores NaN, which the getter then formats as the culture's NaN symbol.
                simulationData.simulationValue = GlobalMethods.ParseValue(value, env, textTable);
            }
        }

        public int SimulationQuality
        {
            get
            {
                // Returns the row whose code equals the stored quality, or -1 when that code is
                // not in qualityList.
                return GlobalMethods.GetValueIndex(simulationData.simulationQuality, UIData.qualityList);
            }
            set
            {
                // value is a row index from the control and is turned back into that row's code:
                // index 2 stores the integer parsed from qualityList[2,1].
                simulationData.simulationQuality = GlobalMethods.GetValueByIndex(value, UIData.qualityList);
            }
        }

        public int SimulationStatus
        {
            get
            {
                return GlobalMethods.GetValueIndex(simulationData.simulationStatus, UIData.statusList);
            }
            set
            {
                simulationData.simulationStatus = GlobalMethods.GetValueByIndex(value, UIData.statusList);
            }
        }

        public int SimulationEnabled
        {
            get
            {
                return GlobalMethods.GetValueIndex(simulationData.simulationEnabled, UIData.simulationEnabledList);
            }
            set
            {
                // The same index-to-code conversion as SimulationQuality, using its own table.
                simulationData.simulationEnabled = GlobalMethods.GetValueByIndex(value, UIData.simulationEnabledList);
            }
        }

        public string FunctionBlockOutValue
        {
            get
            {
                return GlobalMethods.GetValue(simulationData.aiOut, UIData.decimalPointsOut);
            }
            set
            {
                simulationData.aiOut = GlobalMethods.ParseValue(value, env, textTable);
            }
        }

        public int FunctionBlockOutQuality
        {
            get
            {
                // Output quality and status use the same tables as the simulated quality and
                // status.
                return GlobalMethods.GetValueIndex(simulationData.aiQuality, UIData.qualityList);
            }
            set
            {
                simulationData.aiQuality = GlobalMethods.GetValueByIndex(value, UIData.qualityList);
            }
        }

        public int FunctionBlockOutStatus
        {
            get
            {
                return GlobalMethods.GetValueIndex(simulationData.aiStatus, UIData.statusList);
            }
            set
            {
                simulationData.aiStatus = GlobalMethods.GetValueByIndex(value, UIData.statusList);
            }
        }

        public int FunctionBlockActualMode
        {
            get
            {
                // The setter does nothing, and actualMode is not copied by
                // CreateProfibusSimulationValues, so this value is only shown.
                return GlobalMethods.GetValueIndex(simulationData.actualMode, UIData.modeList);
            }
            set
            {
            }
        }

        public int FunctionBlockTargetMode
        {
            get
            {
                // Returns the row of the current target mode in modeList; its setter also drives
                // the two panel-enable properties.
                return GlobalMethods.GetValueIndex(simulationData.targetMode, UIData.modeList);
            }
            set
            {
                // Changing the target mode changes which panel is enabled, so the panels are
                // notified here.
                simulationData.targetMode = GlobalMethods.GetValueByIndex(value, UIData.modeList);
                RaisePropertyChanged("SimulationPanelEnabled");
                RaisePropertyChanged("AnalogInputPanelEnabled");
            }
        }

        /// <summary>
        /// The scale, limit, fail-safe and unit properties all have empty setters, so a binding can
        /// write to them without effect, and none of their fields is copied into
        /// CreateProfibusSimulationValues.
        /// </summary>
        public string PVScaleMin
        {
            get
            {
                return GlobalMethods.GetValue(simulationData.pvScaleMin, UIData.decimalPoints); // read-only
            }
            set
            {
            }
        }

        public string PVScaleMax
        {
            get
            {
                return GlobalMethods.GetValue(simulationData.pvScaleMax, UIData.decimalPoints); // read-only
            }
            set
            {
            }
        }

        public string OutScaleMin
        {
            get
            {
                return GlobalMethods.GetValue(simulationData.outScaleMin, UIData.decimalPointsOut); // read-only
            }
            set
            {
            }
        }

        public string OutScaleMax
        {
            get
            {
                return GlobalMethods.GetValue(simulationData.outScaleMax, UIData.decimalPointsOut); // read-only
            }
            set
            {
            }
        }

        /// <summary>
        /// The alarm and warning limits are formatted with decimalPointsOut, like the output scale.
        /// </summary>
        public string HiHiLim
        {
            get
            {
                return GlobalMethods.GetValue(simulationData.highLimitAlarm, UIData.decimalPointsOut); // read-only
            }
            set
            {
            }
        }

        public string HiLim
        {
            get
            {
                return GlobalMethods.GetValue(simulationData.highLimitWarning, UIData.decimalPointsOut); // read-only
            }
            set
            {
            }
        }

        public string LoLim
        {
            get
            {
                return GlobalMethods.GetValue(simulationData.lowLimitWarning, UIData.decimalPointsOut); // read-only
            }
            set
            {
            }
        }

        public string LoLoLim
        {
            get
            {
                 return GlobalMethods.GetValue(simulationData.lowLimitAlarm, UIData.decimalPointsOut); // read-only
            }
            set
            {
            }
        }

        public int FailSafeMode
        {
            get
            {
                // Shown as a row index in failSafeModeList, or -1 when the stored code is not
                // listed.
                return GlobalMethods.GetValueIndex(simulationData.failSafeMode, UIData.failSafeModeList); // read-only
            }
            set
            {
            }
        }

        public string FailSafeModeValue
        {
            get
            {
                // The fail-safe value is formatted with the output decimal count.
                return GlobalMethods.GetValue(simulationData.failSafeValue, UIData.decimalPointsOut);
            }
            set
            {
            }
        }

        public string PVUnitValue
        {
            get
            {
                // Both unit properties look up the same unitList by code and give an empty string
                // for an unknown code.
                return GlobalMethods.GetUnit(simulationData.channelUnit, UIData.unitList, textTable);
            }
            set
            {
            }
        }

        public string OutUnitValue
        {
            get
            {
                return GlobalMethods.GetUnit(simulationData.aiUnit, UIData.unitList, textTable);
            }
            set
            {
            }
        }


        #endregion IProfibusAIViewModel properties for UIControl
        
        #region IProfibusAIViewModel methods for UIControl

        /// <summary>
        /// The control's write action calls this; it hands off to the base WriteSimulationValues.
        /// </summary>
        public void OnWriteSimulationValues()
        {
            WriteSimulationValues();
        }

        #endregion IProfibusAIViewModel methods for UIControl

        protected override void EnableUI(bool enable)
        {
            // Going through the property setter rather than the field makes sure the control is
            // told about the change.
            GUIEnabled = enable;
        }

        /// <summary>
        /// Raises a notification for every bindable property so the control reads all values again.
        /// The names are plain strings, so a renamed property must be renamed here as well.
        /// </summary>
        protected override void RaiseAllViewModelPropertiesChanged()
        {
            RaisePropertyChanged("GUIEnabled");
            RaisePropertyChanged("SimulationPanelEnabled");
            RaisePropertyChanged("AnalogInputPanelEnabled");

            RaisePropertyChanged("SimulationValue");
            RaisePropertyChanged("SimulationQuality");
            RaisePropertyChanged("SimulationStatus");
            RaisePropertyChanged("SimulationEnabled");

            RaisePropertyChanged("FunctionBlockOutValue");
            RaisePropertyChanged("FunctionBlockOutQuality");
            RaisePropertyChanged("FunctionBlockOutStatus");
            RaisePropertyChanged("FunctionBlockActualMode");
            RaisePropertyChanged("FunctionBlockTargetMode");

            RaisePropertyChanged("PVScaleMin");
            RaisePropertyChanged("PVScaleMax");
            RaisePropertyChanged("OutScaleMin");
            RaisePropertyChanged("OutScaleMax");
            RaisePropertyChanged("HiHiLim");
            RaisePropertyChanged("HiLim");
            RaisePropertyChanged("LoLim");
            RaisePropertyChanged("LoLoLim");
            RaisePropertyChanged("FailSafeMode");
            RaisePropertyChanged("FailSafeModeValue");
            RaisePropertyChanged("PVUnitValue");
            RaisePropertyChanged("OutUnitValue");
        }

        /// <summary>
        /// Builds a new object on each call and copies only the eight writable fields; scales,
        /// limits, units, fail-safe values and actual mode are left out.
        /// </summary>
        protected override ProfibusSimulationValues CreateProfibusSimulationValues()
        {
            ProfibusSimulationValues profibusSimulationValues = new ProfibusSimulationValues();
            
            profibusSimulationValues.targetMode = simulationData.targetMode;
            profibusSimulationValues.simulationEnabled = simulationData.simulationEnabled;
            profibusSimulationValues.simulationValue = simulationData.simulationValue;
            profibusSimulationValues.simulationQuality = simulationData.simulationQuality;
            profibusSimulationValues.simulationStatus = simulationData.simulationStatus;

            profibusSimulationValues.fboutValue = simulationData.aiOut;
            profibusSimulationValues.fboutQuality = simulationData.aiQuality;
            profibusSimulationValues.fboutStatus = simulationData.aiStatus;

            return profibusSimulationValues;
        }

        #region ProfibusBaseViewModel implementation

        public override Business.Interfaces.ProfibusSimulationData SimulationData
        {
            get { return simulationData; }
            protected set
            {
                // The "as" cast turns a set of any other type into null, and that null then
                // reaches the getters, which read simulationData fields directly.
                simulationData = value as Business.Interfaces.ProfibusAISimulationData;
            }
        }

        #endregion

    }
}
