using System;
using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Runtime.Utils.Infrastructure
{
    /// <summary>
    /// Names the plug-in to start and its context; it is copied to the plug-in's host process,
    /// while the context (a MarshalByRefObject there) stays a reference to the caller's.
    /// </summary>
    [Serializable]
    public class PluginIdentifier : IPluginIdentifier
    {
        public int ConsumedArgumentCount { get; set; }

        public string PluginAssemblyName { get; set; }

        public string PluginInterfaceName { get; set; }

        public string HmiContractAssemblyName { get; set; }

        public IContext Context { get; set; }
    }
}
