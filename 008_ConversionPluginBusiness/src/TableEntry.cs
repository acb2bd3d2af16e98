/*
 * One table point: a sensor value paired with an output value, both doubles.
 */
namespace ConversionPlugin.Business
{
   public class TableEntry : ITableEntry
   {
      public double SensorValue { get; set; }

      public double OutputValue { get; set; }
   }
}
