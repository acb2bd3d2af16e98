/*
 * Turns a device notification kind into localized title and message text plus a severity, and
 * publishes them through properties that raise change notifications via SetProperty. Show picks
 * the text-table keys and the severity for the kind, then hands off to ShowMessageWithTimeout.
 * That method writes the three content properties and then flips ViewType from Hidden to Timeout
 * to display the notice. The same route can be called directly with any title, message and
 * severity.
 */
using NotificationContainer = HMI.Controls.WPF.Containers.NotificationContainer;
using HMI.Core.Infrastructure.Interfaces;
using HMI.UI.Utils;

namespace ConversionPlugin.UI.WPF.ViewsModels.Steps
{
    public class NotificationViewModel : NotificationObject, INotificationViewModel
    {
        private NotificationContainer.eViewType viewType;
        private string title;
        private string message;
        private NotificationContainer.eMessageType messageType;

        public NotificationViewModel(ITextTable textTable)
        {
            // The text table is kept only here and used by Show for every lookup, so it must be
            // set for Show to build any text.
            this.TextTable = textTable;
        }

        private ITextTable TextTable { get; set; }

        public NotificationContainer.eViewType ViewType
        {
            get { return this.viewType; }
            set { this.SetProperty(ref this.viewType, value, "ViewType"); }
        }

        public string Title
        {
            get { return this.title; }
            set { this.SetProperty(ref this.title, value, "Title"); }
        }

        public string Message
        {
            get { return this.message; }
            set { this.SetProperty(ref this.message, value, "Message"); }
        }

        public NotificationContainer.eMessageType MessageType
        {
            get { return this.messageType; }
            set { this.SetProperty(ref this.messageType, value, "MessageType"); }
        }

        /// <summary>
        /// Fixed at 5 for every notification; nothing in this class reads it, so its meaning lies
        /// with whatever consumes the interface.
        /// </summary>
        public int ViewTimeOut => 5;

        public void Show(NotificationType notificationType)
        {
            // These defaults remain when notificationType matches no case: the notice is still
            // shown, with an empty title and message at Information severity.
            string title = string.Empty;
            string message = string.Empty;

            NotificationContainer.eMessageType messageType = NotificationContainer.eMessageType.Information;

            // Each case reads one or two keys from the text table and picks a severity; for
            // example DeviceBusy yields a Warning with both a title and a message.
            switch (notificationType)
            {
                case NotificationType.DeviceOffline:
                    title = this.TextTable.GetText("HMI.Controls.WPF.Notification.OnlineFunctionHeader", "");
                    message = this.TextTable.GetText("HMI.Controls.WPF.Notification.OnlineFunction", "");
                    messageType = NotificationContainer.eMessageType.Warning;
                    break;
                case NotificationType.DeviceError:
                    title = this.TextTable.GetText("HMI.Controls.WPF.Notification.Error", "");
                    message = this.TextTable.GetText("ConversionPlugin.View.DeviceErrorMessage", "");
                    messageType = NotificationContainer.eMessageType.Error;
                    break;
                case NotificationType.DeviceBusy:
                    title = this.TextTable.GetText("ConversionPlugin.View.DeviceBusy", "");
                    message = this.TextTable.GetText("ConversionPlugin.View.DeviceBusyMessage", "");
                    messageType = NotificationContainer.eMessageType.Warning;
                    break;
                // Completion notices fill only the title, so Message is shown as an empty string.
                case NotificationType.DeviceWriteCompleted:
                    title = this.TextTable.GetText("ConversionPlugin.View.WriteTableCompletedMessage", "");
                    messageType = NotificationContainer.eMessageType.Information;
                    break;
                case NotificationType.DeviceDeleteCompleted:
                    title = this.TextTable.GetText("ConversionPlugin.View.DeleteTableCompletedMessage", "");
                    messageType = NotificationContainer.eMessageType.Information;
                    break;
            }

            this.ShowMessageWithTimeout(title, message, messageType);
        }

        public void ShowMessageWithTimeout(string title, string message, NotificationContainer.eMessageType messageType)
        {
            // Dropping to Hidden first makes ViewType actually change, so a notice shown while
            // another is still up re-raises the overlay instead of only swapping its text.
            this.ShowView(false);
            // Texts and severity are written while the view is Hidden, so they are already in
            // place when the next call makes the notice visible.
            this.Title = title;
            this.Message = message;
            this.MessageType = messageType;
            this.ShowView(true);
        }

        /// <summary>
        /// Timeout makes the notice visible (it hides itself); Hidden hides it.
        /// </summary>
        private void ShowView(bool visible)
        {
            this.ViewType = visible ? NotificationContainer.eViewType.Timeout : NotificationContainer.eViewType.Hidden;
        }
    }
}
