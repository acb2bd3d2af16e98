/*
 * Drives the three-step conversion wizard and holds the mode, units and conversion page models in
 * that order. The mode page decides the route: in wet mode the units step is hidden, and the
 * conversion page is told to add an extra point. One notification view model is shared with the
 * units and conversion pages. Device busy changes trigger a refresh, which is marshalled onto the
 * dispatcher captured at construction. Close must be called to detach from the device event and to
 * close each page.
 */
using ConversionPlugin.Business;
using ConversionPlugin.UI.WPF.ViewsModels.Steps;
using HMI.Controls.WPF.Containers.Wizard;
using System.Collections.Generic;
using System.Windows.Threading;

namespace ConversionPlugin.UI.WPF.ViewsModels
{
    public class ConversionWizardModel : WizardViewModel, IConversionWizardModel
    {
        ModeWizardPageModel modePageModel;
        UnitsWizardPageModel unitsPageModel;
        IConversionWizardPageModel conversionPageModel;
        IBusiness business;

        public ConversionWizardModel(ModeWizardPageModel modePageModel, UnitsWizardPageModel unitsPageModel, ConversionWizardPageModel conversionPageModel, IBusiness business)
        {
            this.modePageModel = modePageModel;
            this.unitsPageModel = unitsPageModel;
            this.conversionPageModel = conversionPageModel;

            this.business = business;

            // Captures the dispatcher of the constructing thread, so this model must be created on
            // the UI thread for Update to reach the UI.
            this.UIDispatcher = Dispatcher.CurrentDispatcher;
            
            this.Notification = new NotificationViewModel(business.TextTable);
            this.unitsPageModel.Notification = this.Notification;
            this.conversionPageModel.Notification = this.Notification;

            var pageModels = new LinkedList<IWizardStepViewModel>();
            pageModels.AddLast(this.modePageModel);
            pageModels.AddLast(this.unitsPageModel);
            pageModels.AddLast(this.conversionPageModel);

            this.LoadSteps(pageModels);
            this.InitializeLanguage(business.TextTable);

            this.business.Device.BusyChanged += Device_BusyChanged;
        }

        public void Close()
        {
            // Unsubscribing stops the device from triggering further updates on this model once it
            // is closed.
            business.Device.BusyChanged -= Device_BusyChanged;

            modePageModel.Close();
            unitsPageModel.Close();
            conversionPageModel.Close();
        }

        public Dispatcher UIDispatcher { get; private set; }

        public INotificationViewModel Notification { get; private set; }

        /// <summary>
        /// Works out which page is about to be entered and calls its OnEnter. For example, leaving
        /// the mode page with wet mode selected hides the units step, sets AsAddAdditionalPoint to
        /// true and enters the conversion page directly; otherwise the units page is entered.
        /// Leaving the conversion page enters nothing.
        /// </summary>
        protected override bool OnBeforeMoveNext()
        {
            var base_return = base.OnBeforeMoveNext();

            IWizardPageModel enteringContext = null;
            if (CurrentStep == modePageModel)
            {
                unitsPageModel.IsStepVisibile = (!modePageModel.IsWetModeSelected);

                conversionPageModel.AsAddAdditionalPoint = modePageModel.IsWetModeSelected;

                if (modePageModel.IsWetModeSelected)
                {
                    enteringContext = conversionPageModel;
                }
                else
                {
                    enteringContext = unitsPageModel;
                }
            }
            else if (CurrentStep == unitsPageModel)
            {
                enteringContext = conversionPageModel;
            }

            if (enteringContext != null)
                enteringContext.OnEnter();

            return base_return;
        }
        /// <summary>
        /// The base refresh is queued on the captured dispatcher rather than run inline, so it can
        /// be requested from any thread, but it runs after Update returns.
        /// </summary>
        protected override void Update()
        {
            UIDispatcher.BeginInvoke(new System.Action(() =>
            {
                base.Update();
            }));
        }

        void Device_BusyChanged(bool busy)
        {
            this.Update();
        }
    }
}
