using System.Windows.Controls;

namespace NE107StatusPlugin.UI.WPF.Views
{
    /// <summary>
    /// Mapping editor, shown inside the detachable container.
    /// </summary>
    public partial class MappingView : UserControl
    {
        public MappingView()
        {
            InitializeComponent();
        }

        public void SetDataContext(object dataContext)
        {
            DataContext = dataContext;
        }

        /// <summary>
        /// Stops the notification's timer.
        /// </summary>
        public void Close()
        {
            notification.Close();
        }
    }
}
