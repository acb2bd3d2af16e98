/*
 * Notification modes: Hidden shows nothing, Timeout hides itself after a delay, YesNo shows two
 * buttons and YesNoCancel adds Cancel.
 */
namespace HMI.Controls.WPF.Containers.NotificationContainer
{
    public enum eViewType
    {
        Hidden,
        Timeout,
        YesNo,
        YesNoCancel
    }
}
