namespace ConversionPlugin.UI.WPF.ViewsModels.Steps
{
    /// <summary>
    /// The device conditions and outcomes that the wizard reports in its notification.
    /// </summary>
    public enum NotificationType
    {
        None,
        DeviceOffline,
        DeviceError,
        DeviceBusy,
        DeviceWriteCompleted,
        DeviceDeleteCompleted
    }
}
