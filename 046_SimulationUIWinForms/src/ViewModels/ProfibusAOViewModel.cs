/*
 * Drives the Profibus analog output simulation panel from the initialization lists and the current
 * ProfibusAOSimulationData. The constructor stores both and then calls the base
 * ReadSimulationData. After that, getters read from simulationData and setters write back into it,
 * raising no notification except where noted. Combo-box properties convert between stored values
 * and row indexes of the UIData lists, and numeric text is formatted with UIData.decimalPoints and
 * parsed with env and textTable. OnWriteSimulationValues starts the base write, and the three
 * protected overrides supply the AO-specific parts of it.
 */
using System.Windows.Forms;
using HMI.Core.Infrastructure.Interfaces;
using Simulation.Business.Interfaces;
using Simulation.UI.WinForms.ViewModels.Interfaces;

namespace Simulation.UI.WinForms.ViewModels
{
	public class ProfibusAOViewModel : ProfibusBaseViewModel, IProfibusAOViewModel
	{
		/// <summary>
		/// Lookup tables and decimal count fixed at construction; every list property, index
		/// mapping and number format reads from it.
		/// </summary>
		private ProfibusAOSimulationInitializationData UIData;
		/// <summary>
		/// Values shown and edited on the panel, shared with the base class through the
		/// SimulationData override.
		/// </summary>
		private ProfibusAOSimulationData simulationData;
		/// <summary>
		/// Starts true, so the controls are enabled until EnableUI turns them off.
		/// </summary>
		private bool guiEnabled = true;
		#region Constructor

		public ProfibusAOViewModel(IProfibusBL business, ProfibusAOSimulationInitializationData initData,
			ITextTable textTable, IEnvironment env, UserControl ucontrol)
			: base(business, textTable, env, ucontrol)
		{
			// Both fields are set before ReadSimulationData, so anything it reaches through the
			// overrides already finds the lists and the initial data set.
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
			// Because of 'as', a data object of any other type leaves simulationData null.
			protected set
			{
				simulationData = value as ProfibusAOSimulationData;
			}
		}

		/// <summary>
		/// Built anew on each read from qualityList and textTable, the same list AOQuality maps its
		/// index against.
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

		public string[] FailSafeModeValues
		{
			get
			{
				return GlobalMethods.GetValueList(UIData.failSafeModeList, textTable);
			}
		}
		
		public string[] ChannelValues
		{
			get
			{
				return GlobalMethods.GetValueList(UIData.channelList, textTable);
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
		/// Only a Manual target mode enables the output panel; Automatic, OutOfService and any
		/// unknown mode disable it.
		/// </summary>
		public bool AnalogOutputOutPanelEnabled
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

		public string AOValue
		{
			get
			{
				return GlobalMethods.GetValue(this.simulationData.aoOut, UIData.decimalPoints);
			}
			// The typed text is parsed with env and textTable, and the getter shows the stored
			// number again using UIData.decimalPoints.
			set
			{
				this.simulationData.aoOut = GlobalMethods.ParseValue(value, this.env, this.textTable);
			}
		}

		/// <summary>
		/// Get turns the stored quality into its row index in qualityList for the combo box; set
		/// turns a chosen index back into the value. Status, modes, FailSafeMode and Channel work
		/// the same with their own lists.
		/// </summary>
		public int AOQuality
		{
			get
			{
				return GlobalMethods.GetValueIndex(this.simulationData.aoQuality, UIData.qualityList);
			}
			set
			{
				this.simulationData.aoQuality = GlobalMethods.GetValueByIndex(value, UIData.qualityList);
			}
		}

		public int AOStatus
		{
			get
			{
				return GlobalMethods.GetValueIndex(this.simulationData.aoStatus, UIData.statusList);
			}
			set
			{
				this.simulationData.aoStatus = GlobalMethods.GetValueByIndex(value, UIData.statusList);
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
				// The panel flag is derived from targetMode, so bindings must re-read it after
				// every mode change.
				RaisePropertyChanged("AnalogOutputOutPanelEnabled");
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
			set
			{
				this.simulationData.failSafeValue = GlobalMethods.ParseValue(value, this.env, this.textTable);
			}
		}

		public string PVScaleMin
		{
			get
			{
				return GlobalMethods.GetValue(this.simulationData.pvScaleMin, UIData.decimalPoints);
			}
			set
			{
				this.simulationData.pvScaleMin = GlobalMethods.ParseValue(value, this.env, this.textTable);
			}
		}
		
		public string PVScaleMax
		{
			get
			{
				return GlobalMethods.GetValue(this.simulationData.pvScaleMax, UIData.decimalPoints);
			}
			set
			{
				this.simulationData.pvScaleMax = GlobalMethods.ParseValue(value, this.env, this.textTable);
			}
		}

		public string OutScaleMin
		{
			get
			{
				return GlobalMethods.GetValue(this.simulationData.outScaleMin, UIData.decimalPoints);
			}
			set
			{
				this.simulationData.outScaleMin = GlobalMethods.ParseValue(value, this.env, this.textTable);
			}
		}
		
		public string OutScaleMax
		{
			get
			{
				return GlobalMethods.GetValue(this.simulationData.outScaleMax, UIData.decimalPoints);
			}
			set
			{
				this.simulationData.outScaleMax = GlobalMethods.ParseValue(value, this.env, this.textTable);
			}
		}

		public int Channel
		{
			get
			{
				return GlobalMethods.GetValueIndex(this.simulationData.channel, UIData.channelList);
			}
			set
			{
				this.simulationData.channel = GlobalMethods.GetValueByIndex(value, UIData.channelList);
			}
		}

		/// <summary>
		/// The setter drops the value; the unit text comes only from simulationData.aoUnit looked
		/// up in unitList.
		/// </summary>
		public string AOUnitValue
		{
			get
			{
				return GlobalMethods.GetUnit(this.simulationData.aoUnit, UIData.unitList, textTable);
			}
			set
			{				
			}
		}

		public string ChannelUnitValue
		{
			get
			{
				return GlobalMethods.GetUnit(this.simulationData.channelUnit, UIData.unitList, textTable);
			}
			set
			{
			}
		}
		#endregion

		#region public Methods
		
		/// <summary>
		/// Hands off to the base WriteSimulationValues.
		/// </summary>
		public void OnWriteSimulationValues()
		{		
			WriteSimulationValues();			
		}

		#endregion

		/// <summary>
		/// Goes through GUIEnabled so that bindings are notified of the change.
		/// </summary>
		protected override void EnableUI(bool enable)
		{
			this.GUIEnabled = enable;
		}

		/// <summary>
		/// Refreshes every property that depends on simulationData; the value lists are left out
		/// because UIData does not change after construction.
		/// </summary>
		protected override void RaiseAllViewModelPropertiesChanged()
		{
			RaisePropertyChanged("GUIEnabled");
			
			RaisePropertyChanged("AnalogOutputOutPanelEnabled");

			RaisePropertyChanged("AOValue");
			RaisePropertyChanged("AOQuality");
			RaisePropertyChanged("AOStatus");

			RaisePropertyChanged("ActualMode");
			RaisePropertyChanged("TargetMode");
			RaisePropertyChanged("FailSafeMode");
			RaisePropertyChanged("FailSafeValue");

			RaisePropertyChanged("PVScaleMin");
			RaisePropertyChanged("PVScaleMax");
			RaisePropertyChanged("OutScaleMin");
			RaisePropertyChanged("OutScaleMax");
			RaisePropertyChanged("Channel");

			RaisePropertyChanged("AOUnitValue");
			RaisePropertyChanged("ChannelUnitValue");

		}

		/// <summary>
		/// Write packet with simulation switched off, value 0, BAD quality and NON_SPECIFIC status;
		/// the function-block output carries the AO out value, quality and status together with the
		/// current target mode.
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
				fboutValue = simulationData.aoOut,
				fboutQuality = simulationData.aoQuality,
				fboutStatus = simulationData.aoStatus
			};
		}
	}
}
