using HMI.UI.Utils;
using System.Windows;
using System.Windows.Controls;

namespace HMI.Controls.WPF.Containers.NotificationContainer
{
    /// <summary>
    /// Interaction logic for UserControlDefinedInXAML.xaml
    /// </summary>
    public partial class UserControlDefinedInXAML : UserControl
    {
        /// <summary>
        /// The data context is set before InitializeComponent so the bindings resolve against the
        /// view model immediately.
        /// </summary>
        public UserControlDefinedInXAML(object dataModel)
        {
            this.DataContext = dataModel;
            InitializeComponent();
            this.Loaded += UserControlDefinedInXAML_Loaded;
        }

        private void UserControlDefinedInXAML_Loaded(object sender, RoutedEventArgs e)
        {
            // The wrapped view inherits this control's view model as its data context; it is given
            // back the placeholder's own data context here. A placeholder may wrap no view.
            var notificationPlaceholder = UIUtils.FindAncestor<NotificationContainerPlaceholder>(sender as FrameworkElement);

            if (notificationPlaceholder != null)
            {
                if (notificationPlaceholder.ViewContent?.DataContext is NotificationContainerViewModel)
                {
                    notificationPlaceholder.ViewContent.DataContext = notificationPlaceholder.DataContext;
                }
            }

        }
    }
}
