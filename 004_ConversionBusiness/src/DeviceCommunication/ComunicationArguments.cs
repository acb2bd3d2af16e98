using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.StateMachine;

namespace Conversion.Business.DeviceCommunication
{
	/// <summary>
	/// Conversion arguments group
	/// </summary>
	public class ComunicationArguments : IArgumentGroups
	{
		/// <summary>
		/// Arguments to read
		/// </summary>
		public IArgument[] ReadArguments { get; set; }
		/// <summary>
		/// Argument to write
		/// </summary>
		public IArgument[] WriteArguments { get; set; }
	}
}
