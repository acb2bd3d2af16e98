using ConversionChartTable.UI.WPF.ViewModels.Interfaces;

namespace ConversionPlugin.UI.WPF.ViewsModels.Steps
{
    /// <summary>
    /// The conversion page: the table editor, in "additional point" mode for a wet calibration.
    /// </summary>
    public interface IConversionWizardPageModel : IWizardPageModel, ITableCSV
    {
        bool AsAddAdditionalPoint { get; set; }

        INotificationViewModel Notification { get; set; }

        void Close();
    }
}
