namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Represents the plugin view.
    /// </summary>
    public interface IPluginView
    {
        /// <summary>
        /// Gets or sets a value indicating whether the current plugin view is enabled.
        /// </summary>
        bool IsEnabled { get; set; }
    }
}
