/*
 * Selects the notification icon; each value but None turns on one icon flag in the view model.
 */
namespace HMI.Controls.WPF.Containers.NotificationContainer
{
    public enum eMessageType
    {
        None,
        Information,
        Question,
        Warning,
        Error
    }
}
