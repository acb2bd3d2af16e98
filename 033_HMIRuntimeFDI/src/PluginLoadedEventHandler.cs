using HMI.Runtime.Utils.Infrastructure;

namespace HMI.Runtime.FDI
{
    /// <summary>
    /// Raised by the UIP after a plugin has been loaded, started and shown.
    /// </summary>
    public delegate void PluginLoadedEventHandler(IPluginHolder pluginHolder);
}
