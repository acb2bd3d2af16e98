/*
 * Defines the device façade: online and busy notifications plus asynchronous sensor and table
 * operations. Each operation takes a completion delegate whose first argument is the success flag;
 * the commands in this document pass empty strings, null results or just the flag on failure.
 */
namespace ConversionPlugin.Business
{
    public delegate void OnlineChanged(bool online);
    public delegate void BusyChanged(bool busy);
    public delegate void ContractUpdated();
    public delegate void ReadSensorCompleted(bool successfull, string sensorValue, string sensorUnit);
    public delegate void ReadTableUnitsCompleted(bool successfull, ITableUnits units);
    public delegate void WriteTableUnitsCompleted(bool successfull);
    public delegate void ReadTableCompleted(bool successfull, ITable table);
    public delegate void WriteTableCompleted(bool successfull);
    public delegate void DeleteTableCompleted(bool successfull);

    public interface IDevice
    {
        event OnlineChanged OnlineChanged;
        event BusyChanged BusyChanged;
        event ContractUpdated ContractUpdated;

        void OnContractUpdated();

        bool IsOnline();
        bool IsBusy();
        void ReadSensorAsync(ReadSensorCompleted readSensorCompleted);
        void ReadTableUnitsAsync(ReadTableUnitsCompleted readTableUnitsCompleted, bool readCached);
        void WriteTableUnitsAsync(ITableUnits units, WriteTableUnitsCompleted writeTableUnitsCompleted);
        /// <summary>
        /// readCached defaults to false here, while ReadTableUnitsAsync requires the flag
        /// explicitly.
        /// </summary>
        void ReadTableAsync(ReadTableCompleted readTableCompleted, bool readCached = false);
        /// <summary>
        /// Table writes and deletes take units, entries and active flag separately rather than an
        /// ITable.
        /// </summary>
        void WriteTableAsync(ITableUnits units, TableEntries entries, bool isTableActive, WriteTableCompleted writeTableCompleted);
        void DeleteTableAsync(ITableUnits units, bool isTableActive, DeleteTableCompleted deleteTableCompleted);
    }
}
