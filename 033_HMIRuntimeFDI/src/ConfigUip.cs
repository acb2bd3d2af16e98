using HMI.Core.Infrastructure.Enumerations;

namespace HMI.Runtime.FDI
{
    /// <summary>
    /// The UIP that an FDI frame activates for a HART device: it shows the configuration wizard plugin
    /// (Config.UI.WPF), which needs neither arguments nor an HMI contract.
    /// </summary>
    public class ConfigUip : FdiPluginLoader
    {
        protected override BusType GetCommunicationBus()
        {
            return BusType.HART;
        }

        protected override string GetAssemblyName()
        {
            return "Config.UI.WPF";
        }

        protected override string GetHmiContractAssemblyName()
        {
            return string.Empty;
        }

        protected override string[] GetPluginNames()
        {
            return new[] { "Config.UI.WPF.EntryPoint" };
        }
    }
}
