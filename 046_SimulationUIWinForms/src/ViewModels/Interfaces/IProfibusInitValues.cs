using System.Linq;

using Simulation.Business.Interfaces;


namespace Simulation.UI.WinForms.ViewModels.Interfaces
{
	/// <summary>
	/// Specific Initialization data for Profibus AI
	/// </summary>
	public struct ProfibusAISimulationInitializationData
	{
		/// <summary>
		/// list of units [index, unitname]  (not readed from datamanager)
		/// </summary>
		public string[,] unitList;

		/// <summary>
		/// list of qualities [index, qualityname]  (not readed from datamanager)
		/// </summary>
		public string[,] qualityList;

		/// <summary>
		/// list of status [index, statusname]  (not readed from datamanager)
		/// </summary>
		public string[,] statusList;

		/// <summary>
		/// list of enable states [index, statename]  (not readed from datamanager)
		/// </summary>
		public string[,] simulationEnabledList;
		
		/// <summary>
		/// list of modes [index, modename] (not readed from datamanager)
		/// </summary>
		public string[,] modeList;
		
		/// <summary>
		/// list of failsafemodes [index, modename] (not readed from datamanager)
		/// </summary>
		public string[,] failSafeModeList;
		
		/// <summary>
		/// number of decimalPoints Out
		/// </summary>
		public int decimalPointsOut;
		
		/// <summary>
		/// number of decimalPoints
		/// </summary>
		public int decimalPoints;

		/// <summary>
		/// initial values of view
		/// </summary>
		public ProfibusAISimulationData initialDataSet;
	}

	/// <summary>
	/// Specific Initialization data for Profibus AO
	/// </summary>
	public struct ProfibusAOSimulationInitializationData
	{
		/// <summary>
		/// list of units [index, unitname]  (not readed from datamanager)
		/// </summary>
		public string[,] unitList;

		/// <summary>
		/// list of qualities [index, qualityname]  (not readed from datamanager)
		/// </summary>
		public string[,] qualityList;

		/// <summary>
		/// list of status [index, statusname]  (not readed from datamanager)
		/// </summary>
		public string[,] statusList;

		/// <summary>
		/// list of modes [index, modename] (not readed from datamanager)
		/// </summary>
		public string[,] modeList;

		/// <summary>
		/// list of failsafemodes [index, modename] (not readed from datamanager)
		/// </summary>
		public string[,] failSafeModeList;

		/// <summary>
		/// list of channels [index, Channelname] (not readed from datamanager)
		/// </summary>
		public string[,] channelList;

		/// <summary>
		/// initial values of view
		/// </summary>
		public ProfibusAOSimulationData initialDataSet;

		/// <summary>
		/// number of decimalPoints
		/// </summary>
		public int decimalPoints;

	}

	/// <summary>
	/// Specific Initialization data for Profibus TOT
	/// </summary>
	public struct ProfibusTOTSimulationInitializationData
	{
		/// <summary>
		/// list of units [index, unitname]  (not readed from datamanager)
		/// </summary>
		public string[,] unitList;

		/// <summary>
		/// list of qualities [index, qualityname]  (not readed from datamanager)
		/// </summary>
		public string[,] qualityList;

		/// <summary>
		/// list of status [index, statusname]  (not readed from datamanager)
		/// </summary>
		public string[,] statusList;

		/// <summary>
		/// list of modes [index, modename] (not readed from datamanager)
		/// </summary>
		public string[,] modeList;

		/// <summary>
		/// list of totalizer functions [index, totalizer function name] (not readed from datamanager)
		/// </summary>
		public string[,] totalizerFunctionList;

		/// <summary>
		/// list of totalizer modes [index, totalizermodename] (not readed from datamanager)
		/// </summary>
		public string[,] totalizerModeList;

		/// <summary>
		/// list of failsafemodes [index, modename] (not readed from datamanager)
		/// </summary>
		public string[,] failSafeModeList;

		/// <summary>
		/// initial values of view
		/// </summary>
		public ProfibusTOTSimulationData initialDataSet;

		/// <summary>
		/// number of decimalPoints
		/// </summary>
		public int decimalPoints;

	}
}
