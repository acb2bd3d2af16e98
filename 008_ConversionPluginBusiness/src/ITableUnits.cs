/*
 * Sensor and output unit strings written as-is into the device's unit arguments.
 */
namespace ConversionPlugin.Business
{
    public interface ITableUnits
    {
        string SensorValue { get; set; }
        string OutputValue { get; set; }
        void Reset();
    }
}
