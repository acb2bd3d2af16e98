using System.Collections.Generic;

namespace Conversion.Business.Interfaces
{
	/// <summary>
	/// Return true if table was read successfully
	/// </summary>
	public delegate void ReadCompleted(IConversionTable table, bool success);

	/// <summary>
	/// Return true if table could be written successfully
	/// </summary>
	public delegate void WriteCompleted(IConversionTable table, bool success);

	/// <summary>
	/// Return true if table could be deleted successfully
	/// </summary>
	public delegate void DeleteCompleted(bool success);

	/// <summary>
	/// Signature for delivering a conversion table with a success flag.
	/// </summary>
	public delegate void TableAvailable(IConversionTable table, bool success);

	/// <summary>
	/// Contains the operation type 
	/// </summary>
	public enum eOperationType
	{
		/// <summary>
		/// The numbering starts at zero and follows declaration order, so reordering the members
		/// changes their values.
		/// </summary>
		WriteTableType = 0,
		WriteTableSensors,
		ReadDeviceLenghtUnit,
		AddAditionalPoint,
		ReadTable,
		WriteTable,
		DeleteTable
	}

	/// <summary>
	/// Interface of Generic Conversion Business
	/// </summary>
	public interface IConversionBusiness
	{
		/// <summary>
		/// Instance of the communication class for the conversion
		/// </summary>
		IConversionDeviceCommunication DeviceCommunication { get; }

		/// <summary>
		/// The maximum number of table supported mx3000: 10; bm35:20
		/// </summary>
		/// <returns>The maximum number of sensors the table supports</returns>
		int GetMaxTableRowCount();
	}

	/// <summary>
	/// Operations a conversion device offers; each one reports its result through its callback.
	/// </summary>
	public interface IConversionDeviceCommunication
	{
		bool IsDeviceOnline { get; set; }
		/// <summary>
		/// Read-only here; only the implementing class sets it.
		/// </summary>
		bool IsBusy { get; }

		bool CanReadTable { get; }
		bool CanWriteTable { get; }
		bool CanDeleteTable { get; }

		void ReadTable(ReadCompleted readCompleted);
		void WriteTable(IConversionTable table, WriteCompleted writeCompleted);
		void DeleteTable(DeleteCompleted delCompleted);
		void AddAdditionalPoint(double point);

		TableAvailable OnTableAvailable { get; set; }
	}

	/// <summary>
	/// Conversion table
	/// </summary>
	public interface IConversionTable
	{
        Contract.IConversionInfo Conversion { get; set; }

	    bool IsValid { get; set; }
		List<IConversionTableRow> Entries { get; set; }
		Components.Contract.IMeasurementUnit InputUnit { get; set; }
		Components.Contract.IMeasurementUnit OutputUnit { get; set; }
		int TableSize { get; set; }
	}

	/// <summary>
	/// Conversion entry
	/// </summary>
	public interface IConversionTableRow
	{
		/// <summary>
		/// Sensor value for a given unit: the last column(unit) in the table
		/// </summary>
		double? InputValue { get; set; }
		/// <summary>
		/// Output value for a given unit: the first column in the table
		/// </summary>
		double? OutputValue { get; set; }
	}
}
