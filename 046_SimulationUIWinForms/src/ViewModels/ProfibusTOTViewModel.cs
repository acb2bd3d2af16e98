/*
 * Drives the Profibus totalizer simulation panel, pairing fixed lookup lists from
 * ProfibusTOTSimulationInitializationData with the current ProfibusTOTSimulationData. The
 * constructor keeps both and then calls the base ReadSimulationData. Bound properties read from
 * and write into that data object: indexes are mapped through the matching lists, and numbers are
 * formatted with UIData.decimalPoints. Several text fields have setters that discard input.
 * Writing goes through the base WriteSimulationValues, which this class feeds with its own enable
 * state, refresh list and output packet.
 */
using System.Windows.Forms;
using HMI.Core.Infrastructure.Interfaces;
using Simulation.Business.Interfaces;
using Simulation.UI.WinForms.ViewModels.Interfaces;


namespace Simulation.UI.WinForms.ViewModels
{
	public class ProfibusTOTViewModel : ProfibusBaseViewModel, IProfibusTOTViewModel
	{
		/// <summary>
		/// Lookup lists and decimal count, set once in the constructor and only read afterwards.
		/// </summary>
		private ProfibusTOTSimulationInitializationData UIData;
		/// <summary>
		/// Current totalizer values, exposed to the base class through the SimulationData override.
		/// </summary>
		private ProfibusTOTSimulationData simulationData;
		/// <summary>
		/// True until EnableUI sets it otherwise.
		/// </summary>
		private bool guiEnabled = true;

		#region Constructor
		public ProfibusTOTViewModel(IProfibusBL business, ProfibusTOTSimulationInitializationData initData,
			ITextTable textTable, IEnvironment env, UserControl uiControl)
			: base(business, textTable, env, uiControl)
		{
			// Set before ReadSimulationData so that the overrides it may reach see the lists and
			// initial data rather than defaults.
			this.UIData = initData;
			this.simulationData = initData.initialDataSet;

			ReadSimulationData();
		}
		#endregion

		#region Properties
		public override ProfibusSimulationData SimulationData
		{
			get
			{
				return simulationData;
			}
			// With 'as', any object that is not ProfibusTOTSimulationData leaves the field null.
			protected set
			{
				simulationData = value as ProfibusTOTSimulationData;
			}
		}

		/// <summary>
		/// A fresh array is built on every read from the list and textTable.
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

		public string[] ModeValues
		{
			get
			{
				return GlobalMethods.GetValueList(UIData.modeList, textTable);
			}
		}

		public string[] TotalizerFunctionValues
		{
			get
			{
				return GlobalMethods.GetValueList(UIData.totalizerFunctionList, textTable);
			}
		}

		public string[] TotalizerModeValues
		{
			get
			{
				return GlobalMethods.GetValueList(UIData.totalizerModeList, textTable);
			}
		}

		public string[] FailSafeModeValues
		{
			get
			{
				return GlobalMethods.GetValueList(UIData.failSafeModeList, textTable);
			}
		}
		
		public bool GUIEnabled
		{
			get
			{
				return this.guiEnabled;
			}
			internal set
			{
				this.guiEnabled = value;
				RaisePropertyChanged("GUIEnabled");
			}
		}

		/// <summary>
		/// Enabled only for the Manual target mode; Automatic, OutOfService and unknown modes all
		/// disable the panel.
		/// </summary>
		public bool TotalizerPanelEnabled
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

		public string TotalizerValue
		{
			get
			{
				return GlobalMethods.GetValue(this.simulationData.totOut, UIData.decimalPoints);
			}
			// Parsed with env and textTable into totOut; the getter formats it back with
			// UIData.decimalPoints.
			set
			{
				this.simulationData.totOut = GlobalMethods.ParseValue(value, this.env, this.textTable);
			}
		}

		/// <summary>
		/// Index in the combo box maps to and from totQuality through qualityList; the status,
		/// mode, function and failsafe index properties follow the same pattern with their own
		/// lists.
		/// </summary>
		public int TotalizerQuality
		{
			get
			{
				return GlobalMethods.GetValueIndex(this.simulationData.totQuality, UIData.qualityList);
			}
			set
			{
				this.simulationData.totQuality = GlobalMethods.GetValueByIndex(value, UIData.qualityList);
			}
		}
		public int TotalizerStatus
		{
			get
			{
				return GlobalMethods.GetValueIndex(this.simulationData.totStatus, UIData.statusList);
			}
			set
			{
				this.simulationData.totStatus = GlobalMethods.GetValueByIndex(value, UIData.statusList);
			}
		}

		public int ActualMode
		{
			get
			{
				return GlobalMethods.GetValueIndex(this.simulationData.actualMode, UIData.modeList);
			}
			set
			{
				this.simulationData.actualMode = GlobalMethods.GetValueByIndex(value, UIData.modeList);
			}
		}

		public int TargetMode
		{
			get
			{
				return GlobalMethods.GetValueIndex(this.simulationData.targetMode, UIData.modeList);
			}
			set
			{
				this.simulationData.targetMode = GlobalMethods.GetValueByIndex(value, UIData.modeList);
				// TotalizerPanelEnabled depends on targetMode, so its change is raised here for
				// the bound panel.
				RaisePropertyChanged("TotalizerPanelEnabled");
			}
		}

		public int TotalizerFunction
		{
			get
			{
				return GlobalMethods.GetValueIndex(this.simulationData.totalizerFunction, UIData.totalizerFunctionList);
			}
			set
			{
				// Stores the value that totalizerFunctionList holds for the chosen index.
				this.simulationData.totalizerFunction = GlobalMethods.GetValueByIndex(value, UIData.totalizerFunctionList);
			}
		}

		public int TotalizerMode
		{
			get
			{
				return GlobalMethods.GetValueIndex(this.simulationData.totalizerMode, UIData.totalizerModeList);
			}
			set
			{
				this.simulationData.totalizerMode = GlobalMethods.GetValueByIndex(value, UIData.totalizerModeList);
			}
		}

		public int FailSafeMode
		{
			get
			{
				return GlobalMethods.GetValueIndex(this.simulationData.failSafeMode, UIData.failSafeModeList);
			}
			set
			{
				this.simulationData.failSafeMode = GlobalMethods.GetValueByIndex(value, UIData.failSafeModeList);
			}
		}

		public string FailSafeValue
		{
			get
			{
				return GlobalMethods.GetValue(this.simulationData.failSafeValue, UIData.decimalPoints);
			}
			// Input is ignored here and in the four limit properties and TotUnitValue, so these
			// fields show only what the simulation data holds.
			set
			{
			}
		}

		public string HiHiLim
		{
			get
			{
				return GlobalMethods.GetValue(this.simulationData.highLimitAlarm, UIData.decimalPoints);
			}
			set
			{
			}
		}

		public string HiLim
		{
			get
			{
				return GlobalMethods.GetValue(this.simulationData.highLimitWarning, UIData.decimalPoints);
			}
			set
			{
			}
		}

		public string LoLim
		{
			get
			{
				return GlobalMethods.GetValue(this.simulationData.lowLimitWarning, UIData.decimalPoints);
			}
			set
			{
			}
		}

		public string LoLoLim
		{
			get
			{
				return GlobalMethods.GetValue(this.simulationData.lowLimitAlarm, UIData.decimalPoints);
			}
			set
			{
			}
		}

		public string TotUnitValue
		{
			get
			{
				return GlobalMethods.GetUnit(this.simulationData.totUnit, UIData.unitList, textTable);
			}
			set
			{
			}
		}
		#endregion

		#region public Methods

		/// <summary>
		/// Delegates to the base WriteSimulationValues.
		/// </summary>
		public void OnWriteSimulationValues()
		{
			WriteSimulationValues();			
		}

		#endregion

		/// <summary>
		/// Called for a full refresh; it names each data-dependent property, while the value lists
		/// stay fixed after construction and are not raised.
		/// </summary>
		protected override void RaiseAllViewModelPropertiesChanged()
		{
			RaisePropertyChanged("GUIEnabled");

			RaisePropertyChanged("TotalizerPanelEnabled");

			RaisePropertyChanged("TotalizerValue");
			RaisePropertyChanged("TotalizerQuality");
			RaisePropertyChanged("TotalizerStatus");
			
			RaisePropertyChanged("ActualMode");
			RaisePropertyChanged("TargetMode");
			RaisePropertyChanged("TotalizerFunction");
			RaisePropertyChanged("TotalizerMode");
			RaisePropertyChanged("FailSafeMode");
			RaisePropertyChanged("FailSafeValue");

			RaisePropertyChanged("HiHiLim");
			RaisePropertyChanged("HiLim");
			RaisePropertyChanged("LoLim");
			RaisePropertyChanged("LoLoLim");

			RaisePropertyChanged("TotUnitValue");
		}

		/// <summary>
		/// Uses the GUIEnabled setter so that the change notification is raised.
		/// </summary>
		protected override void EnableUI(bool enable)
		{
			this.GUIEnabled = enable;
		}

		/// <summary>
		/// Write packet with simulation off, value 0, BAD quality and NON_SPECIFIC status; the
		/// function-block output takes totOut, totQuality and totStatus, plus the current target
		/// mode.
		/// </summary>
		protected override ProfibusSimulationValues CreateProfibusSimulationValues()
		{
			return new ProfibusSimulationValues
			{
				targetMode = simulationData.targetMode,
				simulationEnabled = ProfibusSimulationEnabledValues.NO,
				simulationValue = 0,
				simulationQuality = ProfibusQualityValues.ProfibusQuality_BAD,
				simulationStatus = ProfibusStatusValues.ProfibusStatus_NON_SPECIFIC,
				fboutValue = simulationData.totOut,
				fboutQuality = simulationData.totQuality,
				fboutStatus = simulationData.totStatus
			};
		}
	}
}
