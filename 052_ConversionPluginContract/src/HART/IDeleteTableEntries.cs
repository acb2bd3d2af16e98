using HMI.Core.Infrastructure.Interfaces;

namespace ConversionPlugin.Contract.HART
{
    /// <summary>
    /// Deletes Count value pairs from StartIndex on in the table of the device variable.
    /// </summary>
    public interface IDeleteTableEntries
    {
        IArgument DeviceVariableCode { get; }

        IArgument StartIndex { get; }

        IArgument Count { get; }
    }
}
