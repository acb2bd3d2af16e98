/*
 * Top-level view model for the detachable main view. It wraps the wizard control and forwards
 * close requests, text lookup and busy notifications to the wizard model and the business layer.
 */
using ConversionPlugin.Business;
using ConversionPlugin.UI.WPF.ViewsModels.Steps;
using HMI.Controls.WPF.Containers.Detachable;
using HMI.Core.Components;
using HMI.Core.Infrastructure.Interfaces;
using HMI.UI.Utils;
using System.Windows;
using System.Windows.Controls;

namespace ConversionPlugin.UI.WPF.ViewsModels
{
    public class MainViewModel : DetachableViewModel, IMainViewModel
    {
        IConversionWizardModel wizardViewModel;
        IBusiness business;

        public MainViewModel(UserControl content, IConversionWizardModel wizardViewModel, IBusiness business)
            : base(content)
        {
            this.wizardViewModel = wizardViewModel;
            this.business = business;

            this.InitializeLanguage(this.business.TextTable);
        }

        /// <summary>
        /// Closes the wizard first, which unsubscribes from the device and closes its pages, and
        /// then closes any detached window.
        /// </summary>
        public void Close()
        {
            wizardViewModel.Close();
            this.CloseDetached();
        }

        public override ITextTable TextTable
        {
            get { return this.business.TextTable; }
        }
        public void ShowDeviceBusyNotification()
        {
            // Uses the notification view model that the wizard shares with its pages; the
            // null-conditional only guards the wizard reference.
            wizardViewModel?.Notification.Show(NotificationType.DeviceBusy);
        }
    }
}
