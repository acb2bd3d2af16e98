using System;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces.StateMachine;
using NE107.Business.Bus;
using NE107.Business.Mapping;
using NE107.Business.Payload;
using NE107.Contract;

namespace NE107.Business.Configuration
{
    /// <summary>
    /// What the mapping plug-in works with: its arguments, the transmission of the mapping, and the
    /// rules of the bus for editing it.
    /// </summary>
    public class MappingConfig
    {
        public MappingConfig(bool isMultiCategorySelection)
        {
            this.IsMultiCategorySelection = isMultiCategorySelection;
        }

        /// <summary> Raised when the mapping was read, written, changed or set to default, or a transfer started or failed.</summary>
        public event EventHandler<MappingEventArgs> MappingUpdated;

        public string PluginId { get; private set; }

        public IEnvironment Environment { get; private set; }

        public IDeviceAccess DeviceAccess { get; private set; }

        public ITextTable TextTable { get; private set; }

        public IArgumentGroups Arguments { get; private set; }

        public IMappingTransmission MappingTransmission { get; private set; }

        public StatusInfo StatusInfo { get; private set; }

        /// <summary> True when a group may be mapped to several categories.</summary>
        public bool IsMultiCategorySelection { get; private set; }

        /// <summary> Only events with an extended bit have an enable bit, and they are shown only with compression.</summary>
        public bool IsEventMaskable => this.IsCompressionEnabled;

        public bool IsCompressionEnabled => this.StatusInfo.IsCompressionEnabled;

        public void Initialize(string pluginId, IContext context, StatusInfo statusInfo)
        {
            this.PluginId = pluginId;
            this.Environment = context.Environment;
            this.DeviceAccess = context.DeviceAccess;
            this.TextTable = context.TextTable;
            this.StatusInfo = statusInfo;
            this.Arguments = new NE107Args(((INE107MappingContract)context.HmiContract).Config);
            this.MappingTransmission = new MappingTransmission(this);
        }

        internal void OnMappingUpdated(MappingState state)
        {
            this.MappingUpdated?.Invoke(this, new MappingEventArgs(state));
        }
    }
}
