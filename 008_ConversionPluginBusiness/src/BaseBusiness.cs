/*
 * Holds what every device-specific business object shares: the context, the HMI contract and one
 * Table that derived classes fill and give to their device. It also keeps the text table's
 * language in step with the offline data model. When that model is updated from an external source
 * with a different language, the language is switched and LanguageChanged is raised.
 */
namespace ConversionPlugin.Business
{
   using HMI.Core.Infrastructure.DeviceAccess;
   using HMI.Core.Infrastructure.Interfaces;
   using HMI.Utils.Common;

   public abstract class BaseBusiness : IBusiness
   {
      protected IContext context;
      private string exportFileName = "Export";
      private Contract.IBaseHmiContract contract;
      protected Table table;

      public BaseBusiness(IContext context, Contract.IBaseHmiContract contract)
      {
         this.context = context;
         this.contract = contract;
         // Replaces the "Export" initializer, so GetExportFileName is built from the device tag
         // value passed through FileUtils.MakeValidFileName.
         this.exportFileName = contract.DeviceTag.Value;
         this.table = new Table();

         this.context.DeviceAccess.OfflineAccess.DataModelUpdatedFromExternalSource += this.OfflineAccess_DataModelUpdatedFromExternalSource;
      }

      public event LanguageChangedDelegate LanguageChanged;

      public ITextTable TextTable
      {
         get { return this.context.TextTable; }
      }

      public Contract.IBaseHmiContract Contract
      {
         get { return this.contract; }
      }

      public string GetExportFileName()
      {
         return FileUtils.MakeValidFileName(this.exportFileName);
      }

      public ITable Table
      {
         get { return this.table; }
      }

      public abstract IDevice Device { get; }

      private void OfflineAccess_DataModelUpdatedFromExternalSource(object sender, DataModelUpdatedEventArgs e)
      {
         // An unchanged language raises nothing. The language is set before the event so that
         // handlers read the new value.
         if (this.TextTable.CurrentLanguage != e.CurrentLanguage)
         {
            this.TextTable.CurrentLanguage = e.CurrentLanguage;
            this.OnLanguageChanged();
         }
      }

      protected void OnLanguageChanged()
      {
         this.LanguageChanged?.Invoke();
      }
   }
}
