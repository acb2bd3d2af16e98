/*
 * Hosts the detailed NE107 status view as a plugin. It reports which HMI contract type each
 * communication bus needs, and all setup happens in Start. Start checks the contract, initializes
 * the payload, builds and initializes the status configuration, and stops its clock. It then wraps
 * a detailed status view in a detachable container and starts the state machine in the background,
 * but only if the device is online. Closing and language changes are passed on to the detachable
 * view model.
 */
using System;
using System.Threading.Tasks;
using HMI.Core.Components;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Controls.WPF.Containers.Detachable;

using NE107.Business.Bus;
using NE107.Business.Configuration;
using NE107.Business.Payload;
using NE107StatusPlugin.UI.WPF.Views;
using NE107.Contract;
using NE107StatusPlugin.UI.WPF.ViewModels.Status;


namespace NE107StatusPlugin.UI.WPF
{
    public class EntryPointDetails : UIPluginBase
    {
        private readonly DetailedStatus view = new DetailedStatus();

        public override IPluginView PluginView { get { return view; } }

        /// <summary>
        /// For each expected COMMUNICATION BUS, we add the appropriate required type of the HMI contract
        /// </summary>
        public override Type GetRequiredContractType(BusType bus)
        {
            // Foundation Fieldbus and HART each map to their own contract interface, and any other
            // bus gets null.
            if (bus == BusType.FoundationFieldbus)
            {
                return typeof(IFFNE107Contract);
            }

            if (bus == BusType.HART)
            {
                return typeof(IHARTNE107Contract);
            }

            return null;
        }

        protected override bool OnInitialize()
        {
            // Nothing is prepared here, because the contract is only checked and used later in
            // Start.
            return true;
        }

        public override void Start()
        {
            // The is test is false for null, so a missing contract throws just as a contract of
            // the wrong type does.
            if (!(PluginContext.HmiContract is INE107Contract))
            {
                throw new Exception("The provided HMI Contract is not of the required INE107Contract type!");
            }

            INE107Contract contract = PluginContext.HmiContract as INE107Contract;

            // The same StatusInfo instance goes through PayloadInitializer first and is then
            // handed to statusConfig.Initialize, so the payload is set up before the configuration
            // uses it.
            StatusInfo info = new StatusInfo(PluginContext.CommunicationBus, false, contract.IsCompressionEnabled);
            PayloadInitializer.Initialize(info, contract.Config, PluginContext.Environment);

            NE107Config statusConfig = ConfigFactory.CreateStatusConfig(PluginContext.CommunicationBus);
            statusConfig.Initialize(PluginId, PluginContext, info);
            statusConfig.Clock.Stop();

            DetailedStatusView detailedView = new DetailedStatusView();
            detailedView.DataContext = new StatusViewModel(statusConfig);

            // OnClosing and OnLanguageChanged find this wrapper by casting DataContext, and their
            // ?. makes them do nothing if Start never ran.
            view.DataContext = new DetachableViewModel(detailedView);
            (view.DataContext as DetachableViewModel)?.InitializeLanguage(PluginContext.TextTable);

            // The online check and StateMachine.Run run on a thread pool thread, so Start returns
            // at once; if the device is offline at that moment, this method never starts the state
            // machine.
            Task.Run(() =>  {
                if (statusConfig.DeviceAccess.OnlineAccess.ConnectionState.Online)
                { 
                    statusConfig.StateMachine.Run();
                }
            });
        }

        protected override bool OnClosing()
        {
            (view.DataContext as DetachableViewModel)?.CloseDetached();
            return true;
        }

        protected override void OnLanguageChanged()
        {
            (view.DataContext as DetachableViewModel)?.OnLanguageChanged();
        }
    }
}
