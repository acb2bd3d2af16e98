/*
 * Event arguments carrying an eHideState value, given at construction and settable afterward.
 */
using System;
namespace HMI.Controls.WPF.Containers.NotificationContainer
{
    public class HideStateArgument : EventArgs
    {
        public HideStateArgument(eHideState st)
        {
            HideState = st;
        }
        public eHideState HideState { get; set; }
    }
}
