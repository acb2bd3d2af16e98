/*
 * Starts device plugins (DTMs) for a host environment and, when they can't load in-process, starts
 * a separate remote communication process for each IPC channel and loads the plugin through it.
 * LoadPluginInternal runs under one static lock. It prunes loaders whose channel is gone, gets or
 * creates the loader for the environment's SystemTag, builds the plugin identifier and sets the
 * online flag. It then tries a direct load, then a remote load with one restart of the remote
 * service, and optionally a fallback identifier. The static channel map keeps one
 * RemoteCommunicationMaster per channel alive across calls, and Dispose stops it.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Remoting.Channels;

using HMI.Core;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Runtime.FDT1.Remoting;
using HMI.Runtime.FDT1.Services.Communication.Online;
using MIDETRA.DTM.PrivateFunctions;
using Microsoft.Win32;
using IPluginIdentifier = HMI.Runtime.Utils.Infrastructure.IPluginIdentifier;

namespace HMI.Runtime.FDT1
{
    public class Fdt1PluginLoader : IDisposable
    {
        /// <summary>
        /// Object URI handed to every RemoteCommunicationMaster this class creates.
        /// </summary>
        public const string MarshalObjectUri = "RemoteControlObject.rem";

        private const int NetFrameworkVersionMajorNumber = 4;
        private const int NetFrameworkVersionMinorNumber = 6;

        /// <summary>
        /// One loader per IPC channel name (the environment's SystemTag), shared by all calls for
        /// that channel; read and changed only inside locker.
        /// </summary>
        private static IDictionary<string, Fdt1PluginLoader> ChannelToLoaderMap = new Dictionary<string, Fdt1PluginLoader>();
        private static readonly object locker = new object();

        /// <summary>
        /// Null until StartLoader runs and again after StopCommunicationService, so
        /// GetRemoteCommunicationService can hand out null.
        /// </summary>
        private RemoteCommunicationMaster remoteCommunicationMasterHandler;

        /// <summary>
        /// Protected, so outside subclasses only LoadPluginInternal creates loaders, one per map
        /// entry.
        /// </summary>
        protected Fdt1PluginLoader()
        {
        }

        public static IExternGUIControl LoadPlugin(IFunctionArgument[] args, IAppEnvironment env)
        {
            return LoadPluginInternal(args, env, false);
        }

        public static IExternGUIControl LoadPluginWithFallback(IFunctionArgument[] args, IAppEnvironment env)
        {
            return LoadPluginInternal(args, env, true);
        }

        /// <summary>
        /// hasFallback allows one last attempt with an identifier built in fallback mode. A
        /// non-null result can still be a holder whose load failed, because the final isLoaded
        /// value is not checked.
        /// </summary>
        private static IExternGUIControl LoadPluginInternal(IFunctionArgument[] args, IAppEnvironment env, bool hasFallback)
        {
            lock (locker)
            {
                // Disposes and drops loaders whose channel has gone before the lookup below, so a
                // dead channel gets a fresh loader that is started again.
                CloseUnusedRemotes();
                string channelName = env.SystemTag;
                bool isNewLoader = false;
                if (!ChannelToLoaderMap.ContainsKey(channelName))
                {
                    isNewLoader = true;
                    ChannelToLoaderMap.Add(channelName, new Fdt1PluginLoader());
                }
                Fdt1PluginLoader loader = ChannelToLoaderMap[channelName];
                bool isRequiredFrameworkInstalled = IsRequiredNetFrameworkVersionInstalled();
                string appDataPath = env.AppDataPath;
                Fdt1PluginHolder pluginHolder = new Fdt1PluginHolder(isRequiredFrameworkInstalled, appDataPath);
                IPluginIdentifier pluginIdentifier = FdtPluginIdentifierBuilder.Build(args, env, HostType.FDT1, pluginHolder.DataModelBackend, false);
                pluginHolder.SetCommunication(env.Communication);
                if (pluginIdentifier == null)
                {
                    return null;
                }

                // The builder creates the device access with a DtmDeviceConnectionState, so this
                // cast normally succeeds; any other state type is left untouched.
                DtmDeviceConnectionState connectionState = pluginIdentifier.Context.DeviceAccess.OnlineAccess.ConnectionState as DtmDeviceConnectionState;
                if (connectionState != null)
                {
                    // Online only when a communication object exists and reports CMNSTATUS_ACTIVE;
                    // a null Communication counts as offline.
                    if (env.Communication != null && env.Communication.DeviceCommunicationStatus == TDeviceConnectionStatus.CMNSTATUS_ACTIVE)
                    {
                        connectionState.Online = true;
                    }
                    else
                    {
                        connectionState.Online = false;
                    }
                }

                pluginHolder.Initialize(pluginIdentifier);
                // A plugin that loads in-process needs no remote process, so the loader is not
                // started on this path.
                if (pluginHolder.LoadPluginDirectly())
                {
                    pluginHolder.StartPlugin();
                    return pluginHolder;
                }

                // Only a loader created in this call is started here; an existing loader keeps its
                // running handler. The non-short-circuit & evaluates both flags, with the same
                // result as &&.
                if (isRequiredFrameworkInstalled & isNewLoader)
                {
                    loader.StartLoader(env);
                }
                pluginHolder.SetCommunicationPeer(loader.GetRemoteCommunicationService());

                bool isLoaded = true;
                // Because & does not short-circuit, LoadPlugin runs even without the required
                // framework. If it fails and the framework is present, the remote service is
                // stopped, started once more and the load is retried.
                if (!pluginHolder.LoadPlugin() & isRequiredFrameworkInstalled)
                {
                    loader.StopCommunicationService();
                    loader.StartLoader(env);
                    pluginHolder.SetCommunicationPeer(loader.GetRemoteCommunicationService());
                    isLoaded = pluginHolder.LoadPlugin();
                }

                // Fallback rebuilds the identifier with isFallback true and reinitializes the same
                // holder against the current remote peer. A null identifier here returns null.
                if (!isLoaded & hasFallback)
                {
                    pluginIdentifier = FdtPluginIdentifierBuilder.Build(args, env, HostType.FDT1, pluginHolder.DataModelBackend, true);
                    if (pluginIdentifier == null)
                    {
                        return null;
                    }
                    pluginHolder.Initialize(pluginIdentifier);
                    pluginHolder.SetCommunicationPeer(loader.GetRemoteCommunicationService());
                    isLoaded = pluginHolder.LoadPlugin();
                }
                return pluginHolder;
            }
        }

        private static void CloseUnusedRemotes()
        {
            // Iterates over a copy of the keys because entries are removed inside the loop, which
            // would break enumeration of the live dictionary.
            foreach (string channelName in new List<string>(ChannelToLoaderMap.Keys))
            {
                // ChannelServices.GetChannel returns null when no channel with that name is
                // registered, which is taken to mean the remote process has closed.
                if (ChannelServices.GetChannel(channelName) == null)
                {
                    ChannelToLoaderMap[channelName].Dispose();
                    ChannelToLoaderMap.Remove(channelName);
                    Logger.Info("Remote process closed for IPC channel " + channelName);
                }
            }
        }

        public ICommunicationPeer GetRemoteCommunicationService()
        {
            return remoteCommunicationMasterHandler;
        }

        /// <summary>
        /// Stops the handler and clears the field, so a second call, or Dispose after it, does
        /// nothing.
        /// </summary>
        private void StopCommunicationService()
        {
            if (remoteCommunicationMasterHandler == null)
            {
                return;
            }
            remoteCommunicationMasterHandler.Stop();
            remoteCommunicationMasterHandler = null;
        }

        private void StartLoader(IAppEnvironment env)
        {
            Initialize(env);
        }

        private static bool IsRequiredNetFrameworkVersionInstalled()
        {
            return IsNetFramework461OrLaterInstalled();
        }

        private static bool IsNetFramework461OrLaterInstalled()
        {
            // Reads the framework setup keys under HKLM. If the key is missing, the framework is
            // treated as absent.
            using (RegistryKey ndpKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\NET Framework Setup\\NDP\\"))
            {
                if (ndpKey == null)
                {
                    return false;
                }
                foreach (string versionKeyName in ndpKey.GetSubKeyNames())
                {
                    int majorVersion = 0;
                    // Subkey names are expected to look like "v4": Substring(1) gives "4". Names
                    // such as "v3.5" or "v4.0" fail int parsing and are skipped.
                    if (!int.TryParse(versionKeyName.Substring(1), out majorVersion))
                    {
                        continue;
                    }
                    Console.WriteLine(".NET Major version " + majorVersion + " found");
                    if (majorVersion < NetFrameworkVersionMajorNumber)
                    {
                        continue;
                    }
                    if (majorVersion > NetFrameworkVersionMajorNumber)
                    {
                        return true;
                    }

                    // Major 4 needs the Full subkey. For example, Version "4.7.x" splits to minor
                    // 7, which is greater than 6, so the result is true. Minor 6 defers to the
                    // Release check.
                    RegistryKey versionKey = ndpKey.OpenSubKey(versionKeyName);
                    if (versionKey == null)
                    {
                        continue;
                    }
                    RegistryKey fullKey = versionKey.OpenSubKey("Full");
                    if (fullKey == null)
                    {
                        continue;
                    }

                    // The "0.0" default gives minor 0, so a Full key without Version is skipped.
                    string[] versionParts = ((string)fullKey.GetValue("Version", "0.0")).Split('.');
                    int minorVersion = 0;
                    if (!int.TryParse(versionParts[1], out minorVersion))
                    {
                        continue;
                    }
                    Console.WriteLine(".NET Minor version " + minorVersion + " found");
                    if (minorVersion < NetFrameworkVersionMinorNumber)
                    {
                        continue;
                    }
                    if (minorVersion > NetFrameworkVersionMinorNumber)
                    {
                        return true;
                    }
                    if ((int)fullKey.GetValue("Release", 0) >= 394254)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        private void Initialize(IAppEnvironment dtmEnvironment)
        {
            // Builds the master from the app and data paths, the channel name and the object URI,
            // and starts it right away.
            remoteCommunicationMasterHandler = new RemoteCommunicationMaster(dtmEnvironment.AppPath, dtmEnvironment.AppDataPath, dtmEnvironment.SystemTag, MarshalObjectUri);
            remoteCommunicationMasterHandler.Start();
        }

        public void Dispose()
        {
            StopCommunicationService();
        }
    }
}
