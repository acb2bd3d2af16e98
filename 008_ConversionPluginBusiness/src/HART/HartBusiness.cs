/*
 * Builds the HART business object. It seeds the shared table from the contract and then creates a
 * HartDevice around that same table instance, so whatever the device writes into it is what the
 * Table property returns.
 */
namespace ConversionPlugin.Business.HART
{
   using HMI.Core.Infrastructure.Interfaces.StateMachine;
   using HMI.Core.Infrastructure.Interfaces;

   using Contract = Contract.HART;
   using IContract = Contract.HART.IHartHmiContract;

   internal class HartBusiness : BaseBusiness
   {
      private IContract contract;
      private HartDevice device;

      public HartBusiness(IContext context, IContract contract) : base(context, contract)
      {
         this.contract = contract;

         this.table.MaxEntryCount = this.contract.Table.MaxEntryCount;
         // The sensor unit takes the contract's default value, while the output unit takes its
         // current value.
         this.table.Units.SensorValue = this.contract.Table.SensorUnit.DefaultValue;
         this.table.Units.OutputValue = this.contract.Table.OutputUnit.Value;
         this.device = new HartDevice(this.context.DeviceAccess, this.contract, this.table);
      }

      public override IDevice Device
      {
         get { return this.device; }
      }
   }
}
