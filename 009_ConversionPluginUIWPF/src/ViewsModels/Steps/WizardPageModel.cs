using System.Windows.Controls;
using System.Windows.Threading;
using ConversionPlugin.Business;
using HMI.Core.Infrastructure.Interfaces;
using HMI.UI.Utils;

namespace ConversionPlugin.UI.WPF.ViewsModels.Steps
{
    /// <summary>
    /// Base of the wizard's pages: the page's view, the business, the two unit selectors shared by
    /// all pages and the wizard's notification. The wizard moves on only while the device is not
    /// busy.
    /// </summary>
    public abstract class WizardPageModel : NotificationObject, IWizardPageModel
    {
        protected IBusiness business;
        private bool isStepVisibile = true;

        protected WizardPageModel(UserControl content, IBusiness business, MeasurementUnitClassesViewModel sensorUnitClasses, MeasurementUnitClassesViewModel outputUnitClasses)
        {
            this.Content = content;
            this.business = business;
            this.SensorUnitClasses = sensorUnitClasses;
            this.OutputUnitClasses = outputUnitClasses;
            // Captured on the UI thread that builds the pages; device answers are marshalled to it.
            this.UIDispatcher = Dispatcher.CurrentDispatcher;
        }

        public UserControl Content { get; private set; }

        public ITextTable TextTable
        {
            get { return this.business.TextTable; }
        }

        public MeasurementUnitClassesViewModel SensorUnitClasses { get; private set; }

        public MeasurementUnitClassesViewModel OutputUnitClasses { get; private set; }

        public INotificationViewModel Notification { get; set; }

        protected Dispatcher UIDispatcher { get; private set; }

        public bool IsStepVisibile
        {
            get { return this.isStepVisibile; }
            set { this.SetProperty(ref this.isStepVisibile, value); }
        }

        public virtual bool CanMoveNext()
        {
            return !this.business.Device.IsBusy();
        }

        public virtual bool CanMovePrevious()
        {
            return !this.business.Device.IsBusy();
        }

        public void OnActivate()
        {
        }

        public virtual void OnEnter()
        {
        }

        public virtual void Close()
        {
        }
    }
}
