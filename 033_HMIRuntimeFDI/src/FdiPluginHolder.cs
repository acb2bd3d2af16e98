/*
 * Wraps one UI plugin so a host can load, start and close it through IPluginHolder.
 * LoadAndStartPlugin builds a holder, stores the identifier, asks the holder to load and starts
 * the plugin only when loading reports success. Closing is signalled to subscribers through
 * ClosePluginEvent rather than by calling into the plugin.
 */
using HMI.Core;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Runtime.Utils.Infrastructure;
using System;

namespace HMI.Runtime.FDI
{
    public partial class FdiPluginHolder : IPluginHolder
    {
        protected IUIPlugin plugin;

        public IPluginIdentifier PluginIdentifier { get; protected set; }

        /// <summary>
        /// Reads through to the plugin's view, so it needs a loaded plugin; while plugin is still
        /// null the access throws.
        /// </summary>
        public object PluginControl { get { return plugin.PluginView; } }

        protected FdiPluginHolder()
        {
        }

        public static IPluginHolder LoadAndStartPlugin(IPluginIdentifier pluginIdentifier)
        {
            // LoadPlugin (the other part of this class) creates the plugin; a plugin that is not
            // found throws ArgumentException there.
            IPluginHolder pluginHolder = new FdiPluginHolder();
            pluginHolder.Initialize(pluginIdentifier);
            bool loadSuccess = pluginHolder.LoadPlugin();
            if (loadSuccess)
            {
                pluginHolder.StartPlugin();
            }
            else
            {
                // A false return, as opposed to an exception, ends here as an ArgumentException
                // naming interface and assembly, which FdiPluginLoader.LoadPlugin catches and
                // logs.
                throw new ArgumentException("Cannot load HMI plugin with control name " + pluginIdentifier.PluginInterfaceName + " from assembly " + pluginIdentifier.PluginAssemblyName);
            }

            return pluginHolder;
        }

        #region IPluginHolder Members

        public void Initialize(IPluginIdentifier identifier)
        {
            PluginIdentifier = identifier;
        }

        public void StartPlugin()
        {
            if (plugin != null)
            {
                plugin.Start();
            }
        }

        public void StopPlugin()
        {
            // The handler is copied first so that a subscriber removed on another thread between
            // the check and the call cannot leave a null to invoke.
            var handler = this.ClosePluginEvent;
            if (handler != null)
            {
                handler();
            }
        }

        public event ClosePluginEventHandler ClosePluginEvent;

        #endregion

    }
}
