/*
 * Turns host start arguments, or arguments passed on from another plugin, into a plugin
 * identifier: assembly name, view name, contract assembly, consumed-argument count and a runtime
 * context. The first Build overload makes a fresh context from the host environment: a wrapped
 * environment, a DTM device access with a new connection state, and a text table loaded with its
 * assembly's resources. The second overload reuses another plugin's environment, device access,
 * text table and host, so the new plugin shares them. Both return null when the ArgumentsProcessor
 * rejects the arguments.
 */
using System.Collections.Generic;
using System.IO;
using System.Reflection;

using HMI.Core.Infrastructure.Enumerations;
using HMI.Runtime.FDT1.Infrastructure;
using MIDETRA.DTM.PrivateFunctions;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Runtime.FDT1.Services.Communication;
using HMI.Runtime.FDT1.Services.Communication.Offline.Gateway;
using HMI.Runtime.FDT1.Services.Communication.Online;
using HMI.Runtime.FDT1.Services.Environment;
using HMI.Runtime.Utils.Infrastructure;
using HMI.Utils.Common;
using IPluginIdentifier = HMI.Runtime.Utils.Infrastructure.IPluginIdentifier;

namespace HMI.Runtime.FDT1
{
    public static class FdtPluginIdentifierBuilder
    {
        public static IPluginIdentifier Build(IFunctionArgument[] startArguments,
            IAppEnvironment runningEnvironment, HostType host, IDtmDataModelBackend dtmDataModelBackend, bool isFallback = false)
        {
            ArgumentsProcessor argumentsProcessor = new ArgumentsProcessor();
            // isFallback goes only to the argument processor. A rejected argument set ends the
            // build before any environment objects are created.
            if (!argumentsProcessor.Initialize(startArguments, runningEnvironment, isFallback))
            {
                return null;
            }
            IEnvironment environment = new Environment(runningEnvironment);
            // The connection state created here is the one the loader later casts and sets Online
            // on.
            IDeviceAccess deviceAccess = new DtmDeviceAccess(new DtmCommunicationWrapper(runningEnvironment.Communication),
                dtmDataModelBackend, new DtmDeviceConnectionState());
            // The text table is keyed by the value of the first start argument.
            ITextTable textTable = TextTable.BuildTextTable(runningEnvironment, startArguments[0].Value);
            LoadInternationalization(textTable);

            IContext context = new HMI.Runtime.Utils.Infrastructure.Context(argumentsProcessor.PluginArgs, environment, deviceAccess, textTable, host, argumentsProcessor.BusType);
            return CreatePluginIdentifier(argumentsProcessor.ConsumedArgumentCount, argumentsProcessor.AssemblyName, argumentsProcessor.ViewName, argumentsProcessor.HmiContractAssemblyName, context);
        }

        private static IPluginIdentifier CreatePluginIdentifier(int consumedArgumentsCount, string assemblyName, string interfaceName, string hmiContractAssemblyName,
            IContext runningContext)
        {
            PluginIdentifier pluginIdentifier = new PluginIdentifier();
            pluginIdentifier.ConsumedArgumentCount = consumedArgumentsCount;
            pluginIdentifier.PluginAssemblyName = assemblyName;
            pluginIdentifier.PluginInterfaceName = interfaceName;
            pluginIdentifier.HmiContractAssemblyName = hmiContractAssemblyName;
            pluginIdentifier.Context = runningContext;
            return pluginIdentifier;
        }

        /// <summary>
        /// Unlike the host overload, this one creates no new device access or text table and loads
        /// no internationalization resources. The caller's context objects are shared as they are.
        /// </summary>
        public static IPluginIdentifier Build(IContext anotherPluginContext, IArgument[] arguments)
        {
            ArgumentsProcessor argumentsProcessor = new ArgumentsProcessor();
            if (!argumentsProcessor.Initialize(arguments, false))
            {
                return null;
            }
            IContext runningContext = new HMI.Runtime.Utils.Infrastructure.Context(argumentsProcessor.PluginArgs, anotherPluginContext.Environment,
                anotherPluginContext.DeviceAccess, anotherPluginContext.TextTable, anotherPluginContext.RunningHost, argumentsProcessor.BusType);
            return CreatePluginIdentifier(argumentsProcessor.ConsumedArgumentCount, argumentsProcessor.AssemblyName, argumentsProcessor.ViewName, argumentsProcessor.HmiContractAssemblyName, runningContext);
        }

        private static List<Stream> GetAssemblyStreamResources(string assemblyName)
        {
            return AssemblyResourcesResolver.GetAssemblyStreamResources(assemblyName);
        }

        /// <summary>
        /// Collects stream resources from the assembly that defines the text table's runtime type
        /// and loads them all in one LoadFromResources call.
        /// </summary>
        private static void LoadInternationalization(ITextTable textTable)
        {
            List<Stream> textTableAssemblyResources = new List<Stream>();

            textTableAssemblyResources.AddRange(GetAssemblyStreamResources(textTable.GetType().Assembly.GetName().Name));
            textTable.LoadFromResources(textTableAssemblyResources.ToArray());
        }
    }
}
