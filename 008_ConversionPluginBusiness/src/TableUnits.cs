/*
 * Sensor and output unit values are kept as strings. Reset sets both to "0" rather than to null or
 * empty.
 */
namespace ConversionPlugin.Business
{
   public class TableUnits : ITableUnits
   {
      public string SensorValue { get; set; }

      public string OutputValue { get; set; }

      public void Reset()
      {
         this.SensorValue = 0.ToString();
         this.OutputValue = 0.ToString();
      }
   }
}
