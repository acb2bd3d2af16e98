/*
 * Code-behind of the End step view; it only loads its XAML.
 */
using System.Windows.Controls;

namespace Config.UI.WPF.Views.Steps
{
    public partial class End : UserControl
    {
        public End()
        {
            InitializeComponent();
        }
    }
}
