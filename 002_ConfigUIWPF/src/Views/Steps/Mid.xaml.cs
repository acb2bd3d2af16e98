/*
 * Code-behind of the Mid step view; it only loads its XAML.
 */
using System.Windows.Controls;

namespace Config.UI.WPF.Views.Steps
{
    public partial class Mid : UserControl
    {
        public Mid()
        {
            InitializeComponent();
        }
    }
}
