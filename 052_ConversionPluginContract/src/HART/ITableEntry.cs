using HMI.Core.Infrastructure.Interfaces;

namespace ConversionPlugin.Contract.HART
{
    /// <summary>
    /// One value pair of the table: the sensor value and the output value it is converted to.
    /// </summary>
    public interface ITableEntry
    {
        IArgument SensorValue { get; }

        IArgument OutputValue { get; }
    }
}
