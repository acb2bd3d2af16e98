using System;
using HMI.Runtime.Utils.Infrastructure;

namespace HMI.Runtime.FDT1.Remoting
{
    public delegate void PluginStartRequestEventHandler(IPluginIdentifier pluginIdentifier);

    public delegate bool PluginStopRequestEventHandler(IPluginIdentifier pluginIdentifier);

    public delegate bool PluginLockRequestEventHandler(IPluginIdentifier pluginIdentifier, bool lockPlugin);

    public delegate void PluginWindowHandleCreatedEventHandler(IntPtr handle);

    /// <summary>
    /// The object that the helper process publishes on its IPC channel. The DTM's process asks it
    /// to open, close and lock plug-ins; the helper answers through the request events and reports
    /// the window of an opened plug-in back through PluginWindowHandleCreatedEvent.
    /// </summary>
    public class RemoteControl : MarshalByRefObject
    {
        public event PluginStartRequestEventHandler PluginStartRequestEvent;
        public event PluginStopRequestEventHandler PluginStopRequestEvent;
        public event PluginLockRequestEventHandler PluginLockRequestEvent;
        public event PluginWindowHandleCreatedEventHandler PluginWindowHandleCreatedEvent;

        public void OpenRemotePlugin(IPluginIdentifier pluginIdentifier)
        {
            PluginStartRequestEvent?.Invoke(pluginIdentifier);
        }

        /// <summary>
        /// True when nobody serves the request: a plug-in that is not there counts as closed.
        /// </summary>
        public bool CloseRemotePlugin(IPluginIdentifier pluginIdentifier)
        {
            PluginStopRequestEventHandler handler = PluginStopRequestEvent;
            return handler == null || handler(pluginIdentifier);
        }

        public bool LockRemotePlugin(IPluginIdentifier pluginIdentifier, bool lockPlugin)
        {
            PluginLockRequestEventHandler handler = PluginLockRequestEvent;
            return handler != null && handler(pluginIdentifier, lockPlugin);
        }

        public void PluginWindowHandleCreated(IntPtr handle)
        {
            PluginWindowHandleCreatedEvent?.Invoke(handle);
        }

        public override object InitializeLifetimeService()
        {
            return null;
        }
    }
}
