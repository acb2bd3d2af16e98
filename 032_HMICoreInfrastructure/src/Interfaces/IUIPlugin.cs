namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Represnts an instance of UI plugin
    /// </summary>
    public interface IUIPlugin : IPlugin
    {
        /// <summary>
        /// Gets the plugin view.
        /// </summary>
        IPluginView PluginView { get; }
    }
}
