/*
 * Holds one table row as a nullable input/output pair, so either side can be unset.
 */
using Conversion.Business.Interfaces;
using System;

namespace Conversion.Business
{
	/// <summary>
	/// IConversionTableRow Implementation
	/// </summary>
	public class ConversionTableRow : IConversionTableRow
	{
		#region IConversionTableRow

		public Nullable<double> InputValue { get; set; }
		public Nullable<double> OutputValue { get; set; }

		#endregion
	}
}
