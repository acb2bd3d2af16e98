using System.Collections.Concurrent;
using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Runtime.Utils.Infrastructure
{
    public delegate bool ClosePluginEventHandler();
    public interface IPluginHolder
    {
        /// <summary>
        /// Initializes the specified identifier.
        /// </summary>
        void Initialize(IPluginIdentifier identifier);

        /// <summary>
        /// Loads the plugin.
        /// </summary>
        bool LoadPlugin();

        /// <summary>
        /// Starts object containing plugin.
        /// </summary>
        void StartPlugin();

        /// <summary>
        /// Stopps object containing plugin.
        /// </summary>
        void StopPlugin();

        /// <summary>
        /// Gets control of plugin.
        /// </summary>
        object PluginControl { get; }


        /// <summary>
        /// Event is raised when plugin suggests closing plugin
        /// </summary>
        event ClosePluginEventHandler ClosePluginEvent;
    }

    public interface IPluginIdentifier
    {
        /// <summary>
        /// Gets or sets the number of arguments plugin has consumed.
        /// </summary>
        int ConsumedArgumentCount { get; set; }

        /// <summary>
        /// Gets or sets the assembly name of plugin interface.
        /// </summary>
        string PluginAssemblyName { get; set; }

        /// <summary>
        /// Gets or sets the plugin interface name.
        /// </summary>
        string PluginInterfaceName { get; set; }

        /// <summary>
        /// Gets or sets the HMI contract assembly name.
        /// </summary>
        string HmiContractAssemblyName { get; set; }

        /// <summary>
        /// Gets or sets the context.
        /// </summary>
        IContext Context { get; set; }
    }
}
