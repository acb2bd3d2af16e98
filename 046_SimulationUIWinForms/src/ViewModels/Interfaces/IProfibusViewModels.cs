using System.Linq;

namespace Simulation.UI.WinForms.ViewModels.Interfaces
{
	/// <summary>
	/// Interface of a Profibus AI ViewModel
	/// </summary>
	public interface IProfibusAIViewModel
	{
		//************************************************************************
		// Properties
		//************************************************************************
		
		/// <summary>
		/// list of possible values quality
		/// </summary>
		string[] QualityValues { get; }
		
		/// <summary>
		/// list of possible values status
		/// </summary>
		string[] StatusValues { get; }
		
		/// <summary>
		/// list of possible values enabled
		/// </summary>
		string[] SimulationEnabledValues { get; }

		/// <summary>
		/// list of possible values mode
		/// </summary>
		string[] ModeValues { get;}
		

		/// <summary>
		/// list of possible values failsafe
		/// </summary>
		string[] FailSafeModeValues { get; }
		
		/// <summary>
		/// indicate that all GUI-Elements are enabled/disabled
		/// </summary>
		bool GUIEnabled { get; }

		/// <summary>
		/// indicate that all simulation gui elelments are enabled/disabled
		/// </summary>
		bool SimulationPanelEnabled { get; }
		/// <summary>
		/// indicate that all gui elements of AnalogInput are enabled/disabled
		/// </summary>
		bool AnalogInputPanelEnabled { get; }
		
		/// <summary>
		/// displayed value (Simulation)
		/// </summary>
		string     SimulationValue { get; set; } 

		/// <summary>
		/// value selected from quality (using index)
		/// </summary>
		int SimulationQuality { get; set; }
		
		/// <summary>
		/// value selected from status (using index)
		/// </summary>
		int SimulationStatus { get; set; }
		
		/// <summary>
		/// value selected from enabled (using index)
		/// </summary>
		int SimulationEnabled { get; set; }
		

		//
		// Function Block
		//

		/// <summary>
		/// displayed value of output of the function block
		/// </summary>
		string FunctionBlockOutValue { get; set; }
		
		/// <summary>
		/// value selected from quality (using index)
		/// </summary>
		int FunctionBlockOutQuality { get; set; }
		
		/// <summary>
		/// value selected from status (using index)
		/// </summary>
		int FunctionBlockOutStatus { get; set; }

		/// <summary>
		/// value selected from actualMode (using index)
		/// </summary>
		int FunctionBlockActualMode { get; set; }

		/// <summary>
		/// value selected from targetMode (using index)
		/// </summary>
		int FunctionBlockTargetMode { get; set; }
		
		/// <summary>
		/// get or set scaleMinimum
		/// </summary>
		string PVScaleMin { get; set; }
		
		/// <summary>
		/// get or set scaleMaximum
		/// </summary>
		string PVScaleMax { get; set; }
		

		/// <summary>
		/// get or set out scaleMinimum
		/// </summary>
		string OutScaleMin { get; set; }
		
		/// <summary>
		/// get or set out scaleMaximum
		/// </summary>
		string OutScaleMax { get; set; }


		/// <summary>
		/// upper range limit for alarming
		/// </summary>
		string HiHiLim { get; set; }
		/// <summary>
		/// upper range limit for warning
		/// </summary>
		string HiLim { get; set; }
		/// <summary>
		/// lower range limit for warning
		/// </summary>
		string LoLim { get; set; }
		/// <summary>
		/// lower range limit for alarming
		/// </summary>
		string LoLoLim { get; set; }

		/// <summary>
		/// value selected from failsafe mode (using index)
		/// </summary>
		int FailSafeMode { get; set; }
		/// <summary>
		/// failsafe value
		/// </summary>
		string FailSafeModeValue { get; set; }

		/// <summary>
		/// current PV unit selected
		/// </summary>
		string PVUnitValue { get; set; }

		/// <summary>
		/// current Simulation unit selected
		/// </summary>
		string OutUnitValue { get; set; }
		//************************************************************************
		// Functions
		//************************************************************************
		void OnWriteSimulationValues();
	}

	/// <summary>
	/// Interface of a Profibus AOViewModel
	/// </summary>
	public interface IProfibusAOViewModel
	{
		//************************************************************************
		// Properties
		//************************************************************************

		/// <summary>
		/// list of possible values quality
		/// </summary>
		string[] QualityValues { get; }

		/// <summary>
		/// list of possible values status
		/// </summary>
		string[] StatusValues { get; }

		/// <summary>
		/// list of possible values mode
		/// </summary>
		string[] ModeValues { get; }


		/// <summary>
		/// list of possible values failsafe
		/// </summary>
		string[] FailSafeModeValues { get; }

		/// <summary>
		/// list of possible values Channel
		/// </summary>
		string[] ChannelValues { get; }


		/// <summary>
		/// indicate that all GUI-Elements are enabled/disabled
		/// </summary>
		bool GUIEnabled { get; }

		/// <summary>
		/// indicate that AnalogOutputPanel is enabled/disabled
		/// </summary>

		bool AnalogOutputOutPanelEnabled { get; }

		/// <summary>
		/// displayed value (Output)
		/// </summary>
		string AOValue { get; set; }

		/// <summary>
		/// value selected from quality (using index)
		/// </summary>
		int AOQuality { get; set; }

		/// <summary>
		/// value selected from status (using index)
		/// </summary>
		int AOStatus { get; set; }

		//
		// Function Block
		//

		/// <summary>
		/// value selected from actualMode (using index)
		/// </summary>
		int ActualMode { get; set; }

		/// <summary>
		/// value selected from targetMode (using index)
		/// </summary>
		int TargetMode { get; set; }

		/// <summary>
		/// value selected from failsafe mode (using index)
		/// </summary>
		int FailSafeMode { get; set; }
		/// <summary>
		/// failsafe value
		/// </summary>
		string FailSafeValue { get; set; }

		/// <summary>
		/// get or set scaleMinimum
		/// </summary>
		string PVScaleMin { get; set; }

		/// <summary>
		/// get or set scaleMaximum
		/// </summary>
		string PVScaleMax { get; set; }


		/// <summary>
		/// get or set out scaleMinimum
		/// </summary>
		string OutScaleMin { get; set; }

		/// <summary>
		/// get or set out scaleMaximum
		/// </summary>
		string OutScaleMax { get; set; }

		/// <summary>
		/// Specifies the channel of the Analog Output hardware.
		/// </summary>
		int Channel { get; set; }
		
		/// <summary>
		/// current AO unit selected
		/// </summary>
		string AOUnitValue { get; set; }

		/// <summary>
		/// current OutChannel unit selected
		/// </summary>
		string ChannelUnitValue { get; set; }

		//************************************************************************
		// Functions
		//************************************************************************
		void OnWriteSimulationValues();
	}



	/// <summary>
	/// Interface of a TOT ViewModel
	/// </summary>
	public interface IProfibusTOTViewModel
	{
		//************************************************************************
		// Properties
		//************************************************************************

		/// <summary>
		/// list of possible values quality
		/// </summary>
		string[] QualityValues { get; }

		/// <summary>
		/// list of possible values status
		/// </summary>
		string[] StatusValues { get; }

		/// <summary>
		/// list of possible values mode
		/// </summary>
		string[] ModeValues { get; }

		/// <summary>
		/// list of possible values totalizer function
		/// </summary>
		string[] TotalizerFunctionValues { get; }

		/// <summary>
		/// list of possible values totalizer mode
		/// </summary>
		string[] TotalizerModeValues { get; }


		/// <summary>
		/// list of possible values failsafe
		/// </summary>
		string[] FailSafeModeValues { get; }


		/// <summary>
		/// indicate that all GUI-Elements are enabled/disabled
		/// </summary>
		bool GUIEnabled { get; }

		/// <summary>
		/// indicate that TotalizerPanel is enabled/disabled
		/// </summary>

		bool TotalizerPanelEnabled { get; }

		/// <summary>
		/// displayed value
		/// </summary>
		string TotalizerValue { get; set; }

		/// <summary>
		/// value selected from quality (using index)
		/// </summary>
		int TotalizerQuality { get; set; }

		/// <summary>
		/// value selected from status (using index)
		/// </summary>
		int TotalizerStatus { get; set; }

		//
		// Function Block
		//

		/// <summary>
		/// value selected from actualMode (using index)
		/// </summary>
		int ActualMode { get; set; }

		/// <summary>
		/// value selected from targetMode (using index)
		/// </summary>
		int TargetMode { get; set; }

		/// <summary>
		/// value selected from TotalizerFunction (using index)
		/// </summary>
		int TotalizerFunction { get; set; }

		/// <summary>
		/// value selected from TotalizerMode (using index)
		/// </summary>
		int TotalizerMode { get; set; }

		/// <summary>
		/// value selected from failsafe mode (using index)
		/// </summary>
		int FailSafeMode { get; set; }
		/// <summary>
		/// failsafe value
		/// </summary>
		string FailSafeValue { get; set; }

		/// <summary>
		/// upper range limit for alarming
		/// </summary>
		string HiHiLim { get; set; }
		/// <summary>
		/// upper range limit for warning
		/// </summary>
		string HiLim { get; set; }
		/// <summary>
		/// lower range limit for warning
		/// </summary>
		string LoLim { get; set; }
		/// <summary>
		/// lower range limit for alarming
		/// </summary>
		string LoLoLim { get; set; }

		/// <summary>
		/// current totalizer unit selected
		/// </summary>
		string TotUnitValue { get; set; }

		//************************************************************************
		// Functions
		//************************************************************************
		void OnWriteSimulationValues();
	}
}
