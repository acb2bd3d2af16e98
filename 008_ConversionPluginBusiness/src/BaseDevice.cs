/*
 * Base for a device that runs asynchronous sensor and table operations and reports each result
 * through the callback delegate passed to that call. It forwards the device access connection
 * state as OnlineChanged and answers IsOnline from the live connection state rather than from a
 * stored flag. Subclasses raise BusyChanged through OnBusyChanged and supply the operations and
 * IsBusy.
 */
namespace ConversionPlugin.Business
{
   using HMI.Core.Infrastructure.DeviceAccess;
   using HMI.Core.Infrastructure.Interfaces.DeviceAccess;

   internal abstract class BaseDevice : IDevice
   {
      public BaseDevice(IDeviceAccess deviceAccess)
      {
         this.DeviceAccess = deviceAccess;
         // Subscribed once, in the constructor. Each connection change is passed on as
         // OnlineChanged with the event's Online value.
         this.DeviceAccess.OnlineAccess.ConnectionState.DeviceConnectionStateChaged += this.ConnectionState_DeviceConnectionStateChaged;
      }

      public event OnlineChanged OnlineChanged;

      public event BusyChanged BusyChanged;

      public event ContractUpdated ContractUpdated;

      protected IDeviceAccess DeviceAccess { get; private set; }

      /// <summary>
      /// This raiser is public, while OnOnlineChanged and OnBusyChanged are protected, so code
      /// outside the device can announce that the contract was updated.
      /// </summary>
      public void OnContractUpdated()
      {
         this.ContractUpdated?.Invoke();
      }

      public abstract bool IsBusy();

      public bool IsOnline()
      {
         return this.DeviceAccess.OnlineAccess.ConnectionState.Online;
      }

      protected void OnOnlineChanged(bool online)
      {
         this.OnlineChanged?.Invoke(online);
      }

      protected void OnBusyChanged(bool busy)
      {
         this.BusyChanged?.Invoke(busy);
      }

      public abstract void ReadSensorAsync(ReadSensorCompleted readSensorCompleted);

      public abstract void ReadTableUnitsAsync(ReadTableUnitsCompleted readTableUnitsCompleted, bool readCached);

      public abstract void WriteTableUnitsAsync(ITableUnits units, WriteTableUnitsCompleted writeTableUnitsCompleted);

      public abstract void ReadTableAsync(ReadTableCompleted readTableCompleted, bool readCached);

      public abstract void WriteTableAsync(ITableUnits units, TableEntries entries, bool isTableActive, WriteTableCompleted writeTableCompleted);

      public abstract void DeleteTableAsync(ITableUnits units, bool isTableActive, DeleteTableCompleted deleteTableCompleted);

      private void ConnectionState_DeviceConnectionStateChaged(object sender, DeviceConnectionStateChangedEventArgs e)
      {
         this.OnOnlineChanged(e.Online);
      }
   }
}
