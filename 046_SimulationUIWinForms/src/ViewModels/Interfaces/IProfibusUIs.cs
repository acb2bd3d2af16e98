using Simulation.Business.Interfaces;
using HMI.Core.Infrastructure.Interfaces;

namespace Simulation.UI.WinForms.ViewModels.Interfaces
{
	/// <summary>
	/// Interface of a Profibus AI UI
	/// </summary>
	public interface IProfibusAIUI
	{
		/// <summary>
		/// Initialize the interface with default values
		/// </summary>
		/// <param name="business">present business logic instance</param>
		/// <param name="initData">default values</param>
		/// <param name="textTable">textTable</param>
		/// <param name="env">environment</param>
		void Initialize(IProfibusBL business, ProfibusAISimulationInitializationData initData, ITextTable textTable, IEnvironment env);
	}

	/// <summary>
	/// Interface of a Profibus AO UI
	/// </summary>
	public interface IProfibusAOUI
	{
		/// <summary>
		/// Initialize the interface with default values
		/// </summary>
		/// <param name="business">present business logic instance</param>
		/// <param name="initData">default values</param>
		/// <param name="textTable">textTable</param>
		/// <param name="env">environment</param>
		void Initialize(IProfibusBL business, ProfibusAOSimulationInitializationData initData, ITextTable textTable, IEnvironment env);
	}

	/// <summary>
	/// Interface of a TOT UI
	/// </summary>
	public interface IProfibusTOTUI
	{
		/// <summary>
		/// Initialize the interface with default values
		/// </summary>
		/// <param name="business">present business logic instance</param>
		/// <param name="initData">default values</param>
		/// <param name="textTable">textTable</param>
		/// <param name="env">environment</param>
		void Initialize(IProfibusBL business, ProfibusTOTSimulationInitializationData initData, ITextTable textTable, IEnvironment env);
	}
}
