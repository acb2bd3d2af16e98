using HMI.Core.Infrastructure.Interfaces;

namespace ConversionPlugin.Contract.HART
{
    /// <summary>
    /// The header of a window of value pairs written to the device (units and count), and the
    /// argument whose read makes the device apply the written table (null when it has none).
    /// </summary>
    public interface IWriteTableEntries
    {
        IArgument SensorUnitInfo { get; }

        IArgument OutputInfoUnit { get; }

        IArgument EntryCountInfo { get; }

        IArgument Refresh { get; }
    }
}
