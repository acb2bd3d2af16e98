/*
 * One table row: a sensor value and its output value, both read-only doubles.
 */
namespace ConversionPlugin.Business
{
    public interface ITableEntry
    {
        double SensorValue { get; }
        double OutputValue { get; }
    }
}
