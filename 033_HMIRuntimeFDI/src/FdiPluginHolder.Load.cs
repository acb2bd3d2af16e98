using HMI.Core.Infrastructure.Interfaces;
using HMI.Runtime.Utils;
using HMI.Runtime.Utils.Infrastructure;

namespace HMI.Runtime.FDI
{
    public partial class FdiPluginHolder
    {
        /// <summary>
        /// Creates the plugin that the identifier names, hands its context the HMI contract that the plugin requires
        /// for the bus and initializes it; the UIP then shows PluginControl. StopPlugin asks the plugin to close.
        /// A plugin type that is not found throws ArgumentException.
        /// </summary>
        public bool LoadPlugin()
        {
            IContext context = PluginIdentifier.Context;
            plugin = PluginFinder.CreatePluginControl(PluginFinder.FindPluginInterface(PluginIdentifier));
            if (plugin == null)
            {
                return false;
            }

            context.HmiContract = new HmiContractProvider().GetContract(plugin.GetRequiredContractType(context.CommunicationBus),
                new HmiContractContext(context.Arguments, context.Environment, context.TextTable), PluginIdentifier.HmiContractAssemblyName);
            ClosePluginEvent += plugin.Close;
            return plugin.Initialize(context);
        }
    }
}
