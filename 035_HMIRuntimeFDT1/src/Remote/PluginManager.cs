/*
 * Runs plugins on request from a remote controller. Initialize starts a remoting slave on a
 * channel and subscribes to its start, stop and lock requests. A start request finds the plugin
 * type and builds a proxied context on the calling thread, then on the UI dispatcher creates the
 * plugin, attaches its contract, shows it in a new MainWindow, reports the window handle back,
 * starts it and records it in activePlugins. Stop and lock requests run synchronously on the UI
 * dispatcher and look the plugin up in that same table.
 */
using HMI.Core;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Runtime.FDT1.Infrastructure;
using HMI.Runtime.FDT1.Remoting;
using HMI.Runtime.FDT1.Services;
using HMI.Runtime.FDT1.Services.Communication;
using HMI.Runtime.FDT1.Services.Communication.Offline.Gateway;
using HMI.Runtime.FDT1.Services.Communication.Online;
using HMI.Runtime.Utils;
using HMI.Runtime.Utils.Infrastructure;
using System;
using System.Collections;
using System.Diagnostics;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Interop;
using System.Windows.Threading;
using Context = HMI.Runtime.Utils.Infrastructure.Context;

namespace HMI.Runtime.FDT1.Remote
{
#pragma warning disable CA1001
    class PluginManager
#pragma warning restore CA1001
    {
        const int StartPluginDelay = 1000;

        /// <summary>
        /// Maps each started IPluginIdentifier to its plugin; lookups depend on the identifier's
        /// equality, and Add throws if the same identifier is added twice.
        /// </summary>
        private Hashtable activePlugins = new Hashtable();
        private RemoteCommunicationSlave remoteCommunicationSlaveHandler = null;
        private Dispatcher uiDispatcher;
        private string channelName;

        public PluginManager(Dispatcher uiDispatcher)
        {
            this.uiDispatcher = uiDispatcher;
        }
        public void Initialize(string channelName)
        {
            this.channelName = channelName;
            // A second call only updates channelName; the first slave stays in use, and if its
            // Start failed no handlers are ever subscribed.
            if (remoteCommunicationSlaveHandler != null)
            {
                return;
            }

            remoteCommunicationSlaveHandler = new RemoteCommunicationSlave();
            if (remoteCommunicationSlaveHandler.Start(channelName, "RemoteControlObject.rem"))
            {
                remoteCommunicationSlaveHandler.RemoteControl.PluginStartRequestEvent +=
                    new PluginStartRequestEventHandler(PluginStartRequestEventHandler);
                remoteCommunicationSlaveHandler.RemoteControl.PluginStopRequestEvent +=
                    new PluginStopRequestEventHandler(PluginStopRequestEventHandler);
                remoteCommunicationSlaveHandler.RemoteControl.PluginLockRequestEvent +=
                    new PluginLockRequestEventHandler((LockRequestEventHandler));
            }
        }

        void PluginStartRequestEventHandler(IPluginIdentifier pluginIdentifier)
        {
            Stopwatch watch = Stopwatch.StartNew();
            // Type lookup and context creation run on the thread that raised the request, before
            // the UI thread is entered.
            var pluginType = PluginFinder.FindPluginInterface(pluginIdentifier);
            watch.Stop();
            Core.Logger.Info($"FindPluginInterface took: {watch.ElapsedMilliseconds} ms");

            watch = Stopwatch.StartNew();
            HMI.Core.Infrastructure.Interfaces.IContext context = CreatePluginContext(pluginIdentifier);
            watch.Stop();
            Core.Logger.Info($"CreatePluginContext took: {watch.ElapsedMilliseconds} ms");

            // Invoke blocks this request until the whole start sequence below has finished on the
            // UI thread.
            uiDispatcher.Invoke(() =>
            {
                IUIPlugin plugin = null;

                SafeCall.Execute(() =>
                {
                    watch = Stopwatch.StartNew();
                    plugin = PluginFinder.CreatePluginControl(pluginType);
                    watch.Stop();
                    Core.Logger.Info($"CreatePluginControl took: {watch.ElapsedMilliseconds} ms");

                    // When CreatePluginControl gives back null, nothing is shown or recorded and
                    // no error is logged.
                    if (plugin != null)
                    {
                        watch = Stopwatch.StartNew();
                        // The plugin names the contract type it needs, so the contract can only be
                        // built after the control exists.
                        IHmiContract hmiContract =
                            CreatePluginContract(context, plugin, pluginIdentifier.HmiContractAssemblyName);
                        watch.Stop();
                        Core.Logger.Info($"CreatePluginContract took: {watch.ElapsedMilliseconds} ms");

                        // Set before Initialize so the plugin finds its contract in the context it
                        // receives.
                        context.HmiContract = hmiContract;

                        watch = Stopwatch.StartNew();
                        plugin.Initialize(context);
                        watch.Stop();
                        Core.Logger.Info($"Initialize took: {watch.ElapsedMilliseconds} ms");

                        watch = Stopwatch.StartNew();
                        MainWindow w = new MainWindow();
                        w.ShowWindow(plugin);
                        watch.Stop();
                        Core.Logger.Info($"ShowWindow took: {watch.ElapsedMilliseconds} ms");

                        watch = Stopwatch.StartNew();
                        // This already runs on the UI thread, so the handle report is only queued
                        // and goes out after Start and the table entry below.
                        NotifyWindowCreated(w);
                        watch.Stop();
                        Core.Logger.Info($"NotifyWindowCreated took: {watch.ElapsedMilliseconds} ms");

                        watch = Stopwatch.StartNew();
                        plugin.Start();
                        watch.Stop();
                        Core.Logger.Info($"Start took: {watch.ElapsedMilliseconds} ms");

                        // Recorded last, so a plugin whose Initialize, ShowWindow or Start throws
                        // is never found by stop or lock requests.
                        activePlugins.Add(pluginIdentifier, plugin);
                    }
                }, nameof(PluginStartRequestEventHandler), "Fatal. Cannot start plugin!");
            });
        }

        bool PluginStopRequestEventHandler(IPluginIdentifier pluginIdentifier)
        {
            // Invoke runs StopPlugin synchronously on the UI thread and overwrites this before it
            // is returned.
            bool result = true;

            uiDispatcher.Invoke(()
                =>
            { result = StopPlugin(pluginIdentifier); });

            return result;
        }

        bool LockRequestEventHandler(IPluginIdentifier pluginIdentifier, bool lockPlugin)
        {
            // Overwritten by LockPlugin's result in the same synchronous way.
            bool result = true;

            uiDispatcher.Invoke(()
                =>
            { result = LockPlugin(pluginIdentifier, lockPlugin); });

            return result;
        }

        private void NotifyWindowCreated(Window w)
        {
            uiDispatcher.BeginInvoke(new Action(() =>
            {
                // Handle is IntPtr.Zero when the window has no Win32 handle yet; then nothing is
                // reported to the remote side.
                WindowInteropHelper wih = new WindowInteropHelper(w);
                IntPtr hwnd = wih.Handle;

                if (hwnd != IntPtr.Zero)
                {
                    remoteCommunicationSlaveHandler.RemoteControl.PluginWindowHandleCreated(hwnd);
                }
            }));
        }

        private IHmiContract CreatePluginContract(IContext context, IPlugin plugin, string hmiContractAssemblyName)
        {
            Core.Logger.Info("---> CreatePluginContract");

            // Now create IHmiContract
            Type requiredHmiContractType = plugin.GetRequiredContractType(context.CommunicationBus);
            // The contract type chosen by the plugin for this communication bus, plus the named
            // assembly, decide what GetContract builds from this context.
            IHmiContractContext contractContext = new HmiContractContext
                (context.Arguments, context.Environment, context.TextTable);

            var hmiContract = new HmiContractProvider()
                .GetContract(requiredHmiContractType, contractContext, hmiContractAssemblyName);

            Core.Logger.Info("CreatePluginContract --->");

            return hmiContract;
        }

        private IContext CreatePluginContext(IPluginIdentifier pluginIdentifier)
        {
            Core.Logger.Info("---> CreatePluginContext");

            // The cast throws InvalidCastException if the device access is not a DtmDeviceAccess;
            // its backend, communication wrapper and connection state are wrapped below.
            var session = (DtmDeviceAccess)pluginIdentifier.Context.DeviceAccess;
            var box = new DtmDataModelBackendProxy(session.DtmDataModelBackend, uiDispatcher);
            // Registering the proxy as listener lets backend data model changes reach the plugin
            // through the proxy, which posts them to the UI dispatcher.
            session.DtmDataModelBackend.AddListener(box);
            
            // The plugin gets a new context where arguments, device access parts and the text
            // table are wrapped, while environment, running host and communication bus pass as
            // they are.
            Context context = new Context
                (CreateBoxArguments(pluginIdentifier.Context.Arguments), pluginIdentifier.Context.Environment, new DtmDeviceAccess(new DtmCommunicationWrapperProxy(session.DtmCommunicationWrapper), box, new DtmDeviceConnectionStateProxy(session.OnlineAccess.ConnectionState)), new TextTableProxy(pluginIdentifier.Context.TextTable), pluginIdentifier.Context.RunningHost, pluginIdentifier.Context.CommunicationBus);
            context.Navigation = new NavigationProxy(pluginIdentifier.Context.Navigation);

            Core.Logger.Info("CreatePluginContext --->");

            return context;
        }

        private static IArgument[] CreateBoxArguments(IArgument[] arguments)
        {
            // One box per argument in the same order, e.g. three arguments give a three-element
            // array; an empty array gives an empty one.
            var newArguments = new IArgument[arguments.Length];

            for (int i = 0; i < arguments.Length; i++)
            {
                newArguments[i] = new ArgumentBox(arguments[i]);
            }

            return newArguments;
        }

        private bool StopPlugin(IPluginIdentifier pluginIdentifier)
        {
            string assemblyName = SafeCall.GetValue(() =>
            {
                return pluginIdentifier.PluginAssemblyName;
            }, nameof(IPluginIdentifier.PluginAssemblyName), "");

            Core.Logger.Debug($"StopPlugin: {assemblyName}, activePlugins count: {activePlugins.Count}");

            bool result = true;

            // The Hashtable indexer returns null for an unknown identifier, so stopping a plugin
            // never started, or already stopped, succeeds at once without detaching communication.
            var activePlugin = activePlugins[pluginIdentifier] as IPlugin;
            if (activePlugin == null)
            {
               return true;
            }

            try
            {
                if (activePlugin != null)
                {
                    // A plugin that refuses to close stays in the table and reports false; the
                    // finally block then skips the detach.
                    if (activePlugin.Close() == false)
                    {
                        result = false;
                        return result;
                    }

                    activePlugins.Remove(pluginIdentifier);
                }
            }
            finally
            {
                try
                {
                    // Communication is detached only after a successful close, and a failure there
                    // is logged without changing the true result.
                    if (result)
                    {
                        (pluginIdentifier?.Context?.DeviceAccess as DtmDeviceAccess)?.DtmCommunicationWrapper.DetachCommunication();
                    }
                }
                catch (Exception communicationEx)
                {
                    Core.Logger.Error($"Failed to detach communication: {communicationEx.StackTrace}", null);
                }
            }

            return result;
        }

        private bool LockPlugin(IPluginIdentifier pluginIdentifier, bool shouldLock)
        {
            string assemblyName = SafeCall.GetValue(() =>
            {
                return pluginIdentifier.PluginAssemblyName;
            }, "", "");

            Core.Logger.Debug($"LockPlugin: {assemblyName}, activePlugins count: {activePlugins.Count}");

            // A missing entry or a plugin without a view yields false; otherwise IsEnabled becomes
            // the opposite of shouldLock, e.g. shouldLock true disables the view.
            var activePlugin = activePlugins[pluginIdentifier] as IUIPlugin;
            if (activePlugin == null || activePlugin.PluginView == null)
            {
                return false;
            }

            activePlugin.PluginView.IsEnabled = !shouldLock;

            return true;
        }

        /// <summary>
        /// Waits the given milliseconds off the UI thread, then starts the plugin through a
        /// synchronous dispatcher call; a null plugin is skipped.
        /// </summary>
        private async void PluginStartupSequenceDelayed(IPlugin pluginAdapter, int miliseconds)
		{
            await Task.Delay(miliseconds);

            uiDispatcher.Invoke(() =>
            {
                if (pluginAdapter != null)
                {
                    pluginAdapter.Start();
                }
            });
        }
    }
}
