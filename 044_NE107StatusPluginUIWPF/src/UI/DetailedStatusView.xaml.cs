using System.Windows.Controls;

namespace NE107StatusPlugin.UI.WPF.Views
{
    /// <summary>
    /// Detailed NE107 status, shown inside the detachable container.
    /// </summary>
    public partial class DetailedStatusView : UserControl
    {
        public DetailedStatusView()
        {
            InitializeComponent();
        }
    }
}
