using System;

namespace HMI.Core.Infrastructure
{
    /// <summary>
    /// Represents the plugin event arguments.
    /// </summary>
    public class PluginEventArgs : EventArgs
    {
        /// <summary>
        /// Represents the plugin event argument constructor.
        /// </summary>
        /// <param name="pluginId">Plugin Id.</param>
        public PluginEventArgs(string pluginId)
        {
            PluginId = pluginId;
        }

        /// <summary>
        /// Gets Plugin Id.
        /// </summary>
        public string PluginId { get; private set; }

        /// <summary>
        /// Gets and sets the Staged Transactions count.
        /// </summary>
        public int StagedTransactionsCount { get; set; }

        /// <summary>
        /// Gets and sets the transactions written.
        /// </summary>
        public bool TransactionsWritten { get; set; } = true;
    }
}
