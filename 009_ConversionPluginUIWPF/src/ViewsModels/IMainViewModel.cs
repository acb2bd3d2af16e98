using HMI.Controls.WPF.Containers.Detachable;

namespace ConversionPlugin.UI.WPF.ViewsModels
{
    /// <summary>
    /// The plug-in's main view: the detachable wizard, closed with the plug-in.
    /// </summary>
    public interface IMainViewModel : IDetachableViewModel
    {
        void Close();

        void ShowDeviceBusyNotification();
    }
}
