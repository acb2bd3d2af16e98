/*
 * Code-behind of the conversion wizard page; it only loads its XAML layout.
 */
using System.Windows.Controls;

namespace ConversionPlugin.UI.WPF.Views.Steps
{
    /// <summary>
    /// Interaction logic for ConversionWizardPage.xaml
    /// </summary>
    public partial class ConversionWizardPage : UserControl
    {
        public ConversionWizardPage()
        {
            InitializeComponent();
        }
    }
}
