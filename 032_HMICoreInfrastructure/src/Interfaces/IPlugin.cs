using HMI.Core.Infrastructure.Enumerations;
using System;

namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Represents an instance of plugin
    /// </summary>
    public interface IPlugin
    {
        /// <summary>
        /// Gets Plugin id
        /// </summary>
        string PluginId { get; }

        /// <summary>
        /// Gets the contract type required by the plugin for the specified bus type.
        /// </summary>
        /// <param name="bus">The bus for which the contract is required.</param>
        /// <returns>Type of <see cref="IHmiContract"/>.</returns>
        Type GetRequiredContractType(BusType bus);

        /// <summary>
        /// Protocol sets up
        /// </summary>
        /// <param name="context">current scope of execution</param>
        /// <returns>True if the method succeeds, else False.</returns>
        bool Initialize(IContext context);

        /// <summary>
        /// Protocol sets up
        /// </summary>
        /// <param name="pluginContext">current scope of execution / primary context</param>
        /// <param name="otherContext">other context (secondary)</param>
        /// <returns>True if the method succeeds, else False</returns>
        bool InitializeInDifferentContext(IContext pluginContext, IContext otherContext);

        /// <summary>
        /// Refresh the UI values
        /// </summary>
        void Start();

        /// <summary>
        /// Shuts down protocol
        /// </summary>
        /// <returns>True or False</returns>
        bool Close();
    }
}
