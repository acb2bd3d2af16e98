using ConversionPlugin.UI.WPF.ViewsModels.Steps;
using HMI.Controls.WPF.Containers.Wizard;

namespace ConversionPlugin.UI.WPF.ViewsModels
{
    /// <summary>
    /// The Mode, Units and Conversion wizard with the notification that its pages share.
    /// </summary>
    public interface IConversionWizardModel : IWizardViewModel
    {
        INotificationViewModel Notification { get; }

        void Close();
    }
}
