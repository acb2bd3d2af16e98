/*
 * Window that shows the detached content through InnerControl, which reads and writes the Content
 * of the element named content. Its attach button only closes the window, leaving the restore to
 * whatever handles Closing.
 */
using System.Windows;
using System.Windows.Controls;

namespace HMI.Controls.WPF.Containers.Detachable
{
    /// <summary>
    /// Interaction logic for DetachedWindow.xaml
    /// </summary>
    public partial class DetachedWindow : Window
    {
        public DetachedWindow()
        {
            InitializeComponent();
            attachBtn.Click += OnAttachBtnClick;
        }

        private void OnAttachBtnClick(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        public object InnerControl
        {
            get
            {
                return content.Content;
            }
            set
            {
                content.Content = value;
            }
        }
    }
}
