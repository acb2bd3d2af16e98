/*
 * Code-behind of the Intro step view; it only loads its XAML.
 */
using System.Windows.Controls;

namespace Config.UI.WPF.Views.Steps
{
    public partial class Intro : UserControl
    {
        public Intro()
        {
            InitializeComponent();
        }
    }
}
