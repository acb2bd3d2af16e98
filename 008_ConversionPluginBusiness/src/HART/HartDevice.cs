/*
 * Runs each HART operation as a command object against the device access, sharing one table
 * instance that results are written into. Every public method first resets the relevant part of
 * that table and loads any values the caller supplied. It then builds a command and starts it. The
 * command's start and end events drive the busy flag, the BusyChanged notifications and a
 * stopwatch whose elapsed time is logged at debug level.
 */
namespace ConversionPlugin.Business.HART
{
   using System.Diagnostics;
   using HMI.Core;
   using HMI.Core.Infrastructure.DeviceAccess;
   using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
   using Contract = Contract.HART;
   using IContract = Contract.HART.IHartHmiContract;

   internal class HartDevice : BaseDevice
   {
      private IContract contract;
      private ITable table;
      private bool isBusy;
      private Stopwatch stopWatch;

      public HartDevice(IDeviceAccess deviceAccess, IContract contract, ITable table) : base(deviceAccess)
      {
         this.contract = contract;
         this.table = table;
      }

      public override bool IsBusy()
      {
         return this.isBusy;
      }

      public override void ReadSensorAsync(ReadSensorCompleted readSensorCompleted)
      {
         this.ExecuteComand(new Commands.ReadSensorCommand(this.contract, this.DeviceAccess, readSensorCompleted));
      }

      public override void ReadTableUnitsAsync(ReadTableUnitsCompleted readTableUnitsCompleted, bool readCached)
      {
         // The units are reset to "0" first, and the shared table.Units object is passed, so the
         // command writes into that shared object.
         this.table.Units.Reset();
         this.ExecuteComand(new Commands.ReadTableUnitsCommand(this.contract, this.DeviceAccess, this.table.Units, readTableUnitsCompleted, readCached));
      }

      public override void WriteTableUnitsAsync(ITableUnits units, WriteTableUnitsCompleted writeTableUnitsCompleted)
      {
         // The shared units are reset and overwritten with the caller's values, but the command
         // itself is given the caller's units object.
         this.table.Units.Reset();
         this.table.Units.SensorValue = units.SensorValue;
         this.table.Units.OutputValue = units.OutputValue;
         this.ExecuteComand(new Commands.WriteTableUnitsCommand(this.contract, this.DeviceAccess, units, writeTableUnitsCompleted));
      }

      public override void ReadTableAsync(ReadTableCompleted readTableCompleted, bool readCached)
      {
         // Reset clears the units and entries but leaves IsActive, IsValid and MaxEntryCount as
         // they were before the read fills the table.
         this.table.Reset();
         this.ExecuteComand(new Commands.ReadTableCommand(this.contract, this.DeviceAccess, this.table, readTableCompleted, readCached));
      }

      public override void WriteTableAsync(ITableUnits units, TableEntries entries, bool isTableActive, WriteTableCompleted writeTableCompleted)
      {
         // The shared table becomes the data to write: it is reset, loaded with the given units,
         // entries and active flag, and passed whole to the command.
         this.table.Reset();
         this.table.Units.SensorValue = units.SensorValue;
         this.table.Units.OutputValue = units.OutputValue;
         this.table.Entries.AddRange(entries);
         this.table.IsActive = isTableActive;
         this.ExecuteComand(new Commands.WriteTableCommand(this.contract, this.DeviceAccess, this.table, writeTableCompleted));
      }

      public override void DeleteTableAsync(ITableUnits units, bool isTableActive, DeleteTableCompleted deleteTableCompleted)
      {
         // Same preparation as for writing, minus the entries, so the command receives the table
         // with an empty entry list.
         this.table.Reset();
         this.table.Units.SensorValue = units.SensorValue;
         this.table.Units.OutputValue = units.OutputValue;
         this.table.IsActive = isTableActive;
         this.ExecuteComand(new Commands.DeleteTableCommand(this.contract, this.DeviceAccess, this.table, deleteTableCompleted));
      }

      /// <summary>
      /// Handlers are attached before Execute, so a start or end event raised during Execute still
      /// updates the busy state.
      /// </summary>
      private void ExecuteComand(Commands.BaseCommand cmd)
      {
         cmd.ExecutionStarted += this.Cmd_ExecutionStarted;
         cmd.ExecutionEnded += this.Cmd_ExecutionEnded;

         cmd.Execute();
      }

      private void Cmd_ExecutionStarted()
      {
         Logger.Debug(string.Format("{0}.{1}()", typeof(HartDevice).Name, "Cmd_ExecutionStarted"));

         this.stopWatch = Stopwatch.StartNew();

         this.isBusy = true;
         this.OnBusyChanged(this.isBusy);
      }

      private void Cmd_ExecutionEnded()
      {
         // The stopwatch is null only if no command has started yet. In that case timing is
         // skipped, but busy is still cleared and announced.
         if (this.stopWatch != null)
         {
            this.stopWatch.Stop();
            Logger.Debug(string.Format("{0}.{1}(): elapsedTime={2}ms", typeof(HartDevice).Name, "Cmd_ExecutionEnded", this.stopWatch.ElapsedMilliseconds));
         }

         this.isBusy = false;
         this.OnBusyChanged(this.isBusy);
      }
   }
}
