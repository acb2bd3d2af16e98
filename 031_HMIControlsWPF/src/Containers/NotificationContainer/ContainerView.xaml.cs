using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;



namespace HMI.Controls.WPF.Containers.NotificationContainer
{
    /// <summary>
    /// Interaction logic for ContainerView.xaml
    /// </summary>
    public partial class ContainerView : UserControl
    {
        public ContainerView ()
        {
            InitializeComponent();
        }

        private void OnVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // Hiding or showing the view can change the icon and button layout, so the measure
            // pass is rerun to size it again.
            this.InvalidateMeasure();
        }

        private void OnPreviewMouseUp(object sender, MouseButtonEventArgs e)
        {
            // Any mouse release on the view, including on a button, hides a timeout notification;
            // other data contexts are ignored.
            if (this.DataContext is HMI.Controls.WPF.Containers.NotificationContainer.NotificationContainerViewModel viewModel)
            {
                viewModel.HideTimeoutView();
            }
        }
    }
}
