/*
 * Reason passed to ClosedAction: Yes, No and Cancel come from the buttons and Timeout from the
 * hide timer; none of these paths passes None.
 */
namespace HMI.Controls.WPF.Containers.NotificationContainer
{
    public enum eHideState
    {
        None,
        Yes,
        No,
        Cancel,
        Timeout
    }
}
