using HMI.Controls.WPF.Containers.NotificationContainer;

namespace ConversionPlugin.UI.WPF.ViewsModels.Steps
{
    /// <summary>
    /// The wizard's notice: a device condition or a message of its own, hidden after a timeout.
    /// </summary>
    public interface INotificationViewModel
    {
        void Show(NotificationType notificationType);

        void ShowMessageWithTimeout(string title, string message, eMessageType messageType);
    }
}
