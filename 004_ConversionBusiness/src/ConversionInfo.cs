using Conversion.Contract;

namespace Conversion.Business
{
	/// <summary>
	/// Implementation of the Conversion Info interface
	/// </summary>
	public class ConversionInfo : IConversionInfo
	{
		#region IConversionInfo

		/// <summary>
		/// The name of the info type.
		/// </summary>
		public string Name { get; set; }
		/// <summary>
		/// The value of the info type.
		/// </summary>
		public string Value { get; set; }
		#endregion
	}
}
