using System.Collections.Generic;
using HMI.Core.Infrastructure.Interfaces;

namespace ConversionPlugin.Contract.HART
{
    /// <summary>
    /// The arguments of a HART device's conversion table: units, flags and entry counts, the value
    /// pairs (read and written in windows of at most MaxEntryCount) and the add, delete and write
    /// commands.
    /// </summary>
    public interface IHartTable : ITable
    {
        int MaxEntryCount { get; }

        IArgument DeviceVariableCode { get; }

        IArgument SensorUnit { get; }

        IArgument OutputUnit { get; }

        IArgument IsValid { get; }

        IArgument IsActive { get; }

        IArgument ReadingEntryCount { get; }

        IEnumerable<ITableEntry> ReadingEntries { get; }

        IArgument WritingEntryCount { get; }

        /// <summary>
        /// The value written as the entry count of an empty table.
        /// </summary>
        int WritingEntryCount_ZeroValue { get; }

        IEnumerable<ITableEntry> WritingEntries { get; }

        IAddTableEntry AddEntry { get; }

        IDeleteTableEntries DeleteEntries { get; }

        IWriteTableEntries WriteEntries { get; }
    }
}
