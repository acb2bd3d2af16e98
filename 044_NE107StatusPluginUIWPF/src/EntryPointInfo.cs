/*
 * Hosts the compact info status view, and does its setup in OnInitialize rather than Start. It
 * checks the contract, sets the view background when running in a Process host, and initializes
 * the payload with true as the second StatusInfo argument. It then builds the status
 * configuration, binds an InfoStatusViewModel directly to the view with no detachable wrapper, and
 * starts the state machine in the background when the device is online. Closing and language
 * changes need no work here.
 */
using HMI.Core.Components;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Core.Infrastructure.Interfaces;

using NE107.Contract;
using NE107.Business.Bus;
using NE107.Business.Configuration;
using NE107.Business.Payload;
using NE107StatusPlugin.UI.WPF.ViewModels.InfoStatus;
using NE107StatusPlugin.UI.WPF.Views;
using HMI.Controls.WPF.Utils;
using System;
using System.Threading.Tasks;


namespace NE107StatusPlugin.UI.WPF
{
    public class EntryPointInfo :UIPluginBase
    {
        private readonly NE107StatusPlugin.UI.WPF.Views.InfoStatus view = new NE107StatusPlugin.UI.WPF.Views.InfoStatus();

        public override IPluginView PluginView { get { return view; } }

        /// <summary>
        /// For each expected COMMUNICATION BUS, we add the appropriate required type of the HMI contract
        /// </summary>
        public override Type GetRequiredContractType(BusType bus)
        {
            if (bus == BusType.FoundationFieldbus)
            {
                return typeof(IFFNE107Contract);
            }

            if (bus == BusType.HART)
            {
                return typeof(IHARTNE107Contract);
            }

            // Any bus other than Foundation Fieldbus or HART has no contract type and gets null.
            return null;
        }

        protected override bool OnInitialize()
        {
            // A null contract fails the is test too and throws.
            if (!(PluginContext.HmiContract is INE107Contract))
            {
                throw new Exception("The provided HMI Contract is not of the required INE107Contract type!");
            }

            INE107Contract contract = PluginContext.HmiContract as INE107Contract;

            // The background color comes from the application path, and it is only applied in a
            // Process host.
            if (this.PluginContext.RunningHost == HostType.Process)
            {
                this.view.SetBackgroundColor(this.PluginContext.Environment.AppPath);
            }

            StatusInfo info = new StatusInfo(PluginContext.CommunicationBus, true, contract.IsCompressionEnabled);
            PayloadInitializer.Initialize(info, contract.Config, PluginContext.Environment);

            NE107Config statusConfig = ConfigFactory.CreateStatusConfig(PluginContext.CommunicationBus);
            statusConfig.Initialize(PluginId, PluginContext, info);

            this.view.DataContext = new InfoStatusViewModel(statusConfig);

            // OnInitialize returns true without waiting for this task; an offline device leaves
            // the state machine idle.
            Task.Run(() =>
            {
                if (statusConfig.DeviceAccess.OnlineAccess.ConnectionState.Online)
                { 
                    statusConfig.StateMachine.Run();
                }
            });
            return true;
        }

        protected override bool OnClosing()
        {
            return true;
        }

        protected override void OnLanguageChanged()
        {
        }
    }
}
