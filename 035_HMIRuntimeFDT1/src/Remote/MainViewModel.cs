/*
 * Backs a host window that shows one plugin: the constructor hooks the window's Loaded and Closing
 * events, the Loaded handler copies the plugin's view and id into ViewContent and ViewTitle, and
 * the Closing handler asks the plugin to close. Both setters raise change notifications, so
 * bindings refresh when the handler assigns them.
 */
using HMI.Core.Infrastructure.Interfaces;
using HMI.UI.Utils;
using System.Windows;
using System.Windows.Controls;

namespace HMI.Runtime.FDT1.Remote
{
    public class MainViewModel : NotificationObject
    {
        Window host;
        IUIPlugin plugin;
        UserControl viewContent;
        string viewTitle;

        /// <summary>
        /// Gets the view content plugin.
        /// </summary>
        public UserControl ViewContent
        {
            get { return viewContent; }
            set
            {
                viewContent = value;
                // The string must match the property name exactly, or bindings on ViewContent will
                // not refresh.
                RaisePropertyChanged("ViewContent");
            }
        }

        /// <summary>
        /// Gets the view title plugin.
        /// </summary>
        public string ViewTitle
        {
            get { return viewTitle; }
            set
            {
                viewTitle = value;
                RaisePropertyChanged("ViewTitle");
            }
        }

        /// <summary>
        /// Initializes new instance of <see cref="MainViewModel"/>.
        /// </summary>
        public MainViewModel(Window host, IUIPlugin pluginAdapter)
        {
            this.host = host;
            this.plugin = pluginAdapter;
            // The view is only taken from the plugin once the window has loaded, so ViewContent
            // stays null until then.
            this.host.Loaded += new RoutedEventHandler(OnHostLoaded);
            this.host.Closing += OnHostClosing;
        }

        private void OnHostLoaded(object sender, RoutedEventArgs e)
        {
            if(this.plugin == null)
            {
                HMI.Core.Logger.Error("Plugin object is null and it shouldn't be.", null);
                return;
            }

            // A view that is not a UserControl leaves ViewContent and ViewTitle unchanged and is
            // only logged.
            UserControl pluginControl = this.plugin.PluginView as UserControl;
            if (pluginControl != null)
            {
                this.ViewContent = pluginControl;
                this.ViewTitle = this.plugin.PluginId;
            }
            else
            {
                HMI.Core.Logger.Error("IPlugin.View is not a UserControl and it should be.", null);
            }
        }        

        private void OnHostClosing(object sender, System.ComponentModel.CancelEventArgs ev)
        {
            if (this.plugin != null)
            {
                // The result of Close is ignored and the event is never cancelled, so the window
                // closes whatever the plugin answers.
                this.plugin.Close();
            }
        }
    }
}
