/*
 * Hosts the event-to-category mapping editor, which only Foundation Fieldbus supports.
 * OnInitialize checks for a mapping contract and initializes the payload. It then creates a
 * MappingConfig, binds a MappingViewModel to a MappingView, and wraps that view in a detachable
 * container. No state machine is started here. On closing, the mapping view is closed first and
 * then any detached window.
 */
using HMI.Core.Components;
using HMI.Core.Infrastructure;
using HMI.Core.Infrastructure.Enumerations;

using HMI.Core.Infrastructure.Interfaces;
using NE107.Business.Bus;
using NE107.Business.Configuration;

using NE107.Business.Payload;
using NE107.Contract;

using NE107StatusPlugin.UI.WPF.ViewModels.Mapping;
using NE107StatusPlugin.UI.WPF.Views;
using System;
using HMI.Controls.WPF.Containers.Detachable;


namespace NE107StatusPlugin.UI.WPF
{
    public class EntryPointMapping : UIPluginBase
    {
        private readonly Mapping view = new Mapping();

        private MappingView mappingView;

        public override IPluginView PluginView { get { return view; } }

        /// <summary>
        /// For each expected COMMUNICATION BUS, we add the appropriate required type of the HMI contract
        /// </summary>
        public override Type GetRequiredContractType(BusType bus)
        {
            // HART and every other bus get null, so only Foundation Fieldbus can host this plugin.
            if (bus != BusType.FoundationFieldbus)
            {
                return null;
            }

            return typeof(IFFNE107MappingContract);
        }

        protected override bool OnClosing()
        {
            // mappingView is only assigned in OnInitialize, so this needs OnInitialize to have run
            // first.
            this.mappingView.Close();
            (view.DataContext as DetachableViewModel)?.CloseDetached();
            return true;
        }

        protected override bool OnInitialize()
        {
            if (!(PluginContext.HmiContract is INE107MappingContract))
            {
                throw new Exception("The provided HMI Contract is not of the required INE107MappingContract type!");
            }

            INE107MappingContract contract = PluginContext.HmiContract as INE107MappingContract;

            StatusInfo info = new StatusInfo(PluginContext.CommunicationBus, false, contract.IsCompressionEnabled);
            PayloadInitializer.Initialize(info, contract.Config, PluginContext.Environment);
            
            // Unlike the status entry points, this builds a MappingConfig from the bus rather than
            // a status configuration.
            MappingConfig mappingConfig = ConfigFactory.CreateMappingConfig(PluginContext.CommunicationBus);
            mappingConfig.Initialize(PluginId, PluginContext, info);
            
            this.mappingView = new MappingView();
            this.mappingView.SetDataContext(new MappingViewModel(mappingConfig));

            view.DataContext = new DetachableViewModel(mappingView);
            (view.DataContext as DetachableViewModel).InitializeLanguage(PluginContext.TextTable);
            return true;
        }

        protected override void OnLanguageChanged()
        {
            (view.DataContext as DetachableViewModel).OnLanguageChanged();
        }
    }
}
