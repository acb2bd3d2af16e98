/*
 * Payload types the state machines carry: table units for a units read, a whole table for table
 * reads and deletes, and sensor value and unit strings for a sensor read.
 */
namespace ConversionPlugin.Business
{
   using HMI.Core.Infrastructure.Interfaces.StateMachine.Data;

   internal class TableUnitsPayload : IPayload
   {
      public ITableUnits Units { get; set; }
   }

   internal class TablePayload : IPayload
   {
      public ITable Table { get; set; }
   }

   internal class SensorPayload : IPayload
   {
      public string SensorValue { get; set; }
      public string SensorUnit { get; set; }
   }
}
