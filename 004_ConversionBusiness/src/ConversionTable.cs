/*
 * Settable data holder for a conversion table: its unit pair, rows, size, validity flag and
 * conversion type info, with no checks between them.
 */
using Components.Contract;
using Conversion.Business.Interfaces;
using Conversion.Contract;
using System.Collections.Generic;

namespace Conversion.Business
{
	/// <summary>
	/// IConversionTable Implementation
	/// </summary>
	public class ConversionTable : IConversionTable
	{
		#region IConversionTable

		public bool IsValid { get; set; }
		public List<IConversionTableRow> Entries { get; set; }
		public IMeasurementUnit InputUnit { get; set; }
		public IMeasurementUnit OutputUnit { get; set; }
		/// <summary>
		/// Set apart from Entries, so it need not equal Entries.Count.
		/// </summary>
		public int TableSize { get; set; }
	    public IConversionInfo Conversion { get; set; }

		#endregion
	}
}
