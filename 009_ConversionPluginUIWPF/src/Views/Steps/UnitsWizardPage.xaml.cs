using System.Windows.Controls;

namespace ConversionPlugin.UI.WPF.Views.Steps
{
    /// <summary>
    /// Interaction logic for UnitsWizardPage.xaml
    /// </summary>
    public partial class UnitsWizardPage : UserControl
    {
        public UnitsWizardPage()
        {
            InitializeComponent();
        }
    }
}
