namespace HMI.Core.Infrastructure.Interfaces
{
    /// <summary>
    /// Handles/Implements language changed notification.
    /// This interface is helpful to refresh the UI elements on notification.
    /// e.g. The text of a label/button etc. can be refreshed.
    /// </summary>
    public interface INotifyLanguageChanged
    {
        /// <summary>
        /// Raise the language changed event.
        /// </summary>
        void OnRaiseLanguageChanged();
    }
}
