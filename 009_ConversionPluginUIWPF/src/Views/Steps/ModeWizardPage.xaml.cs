using System.Windows.Controls;

namespace ConversionPlugin.UI.WPF.Views.Steps
{
    /// <summary>
    /// Interaction logic for ModeWizardPage.xaml
    /// </summary>
    public partial class ModeWizardPage : UserControl
    {
        public ModeWizardPage()
        {
            InitializeComponent();
        }
    }
}
