/*
 * Code-behind for the wizard control: whenever its DataContext changes, the new value is passed on
 * to the inner element named conversionWizard, which gets null if the value is not a
 * ConversionWizardModel.
 */
using ConversionPlugin.UI.WPF.ViewsModels;
using System.Windows;
using System.Windows.Controls;

namespace ConversionPlugin.UI.WPF.Views
{
    /// <summary>
    /// Interaction logic for ConversionWizard.xaml
    /// </summary>
    public partial class ConversionWizard : UserControl
    {
        public ConversionWizard()
        {
            InitializeComponent();
            DataContextChanged += ConversionWizard_DataContextChanged;
        }

        private void ConversionWizard_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            var viewModel = e.NewValue as ConversionWizardModel;

            this.conversionWizard.DataContext = viewModel;
        }
    }
}
