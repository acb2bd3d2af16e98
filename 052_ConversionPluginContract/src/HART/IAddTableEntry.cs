using HMI.Core.Infrastructure.Interfaces;

namespace ConversionPlugin.Contract.HART
{
    /// <summary>
    /// Adds one value pair at Index.
    /// </summary>
    public interface IAddTableEntry
    {
        IArgument Index { get; }

        ITableEntry Entry { get; }
    }
}
