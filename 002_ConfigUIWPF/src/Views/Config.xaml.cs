using System.Windows.Controls;
using Config.UI.WPF.ViewModels;
using HMI.Core.Infrastructure.Interfaces;

namespace Config.UI.WPF.Views
{
    /// <summary>
    /// The wizard: the current step's page above the Restart, Previous and Next buttons.
    /// </summary>
    public partial class Config : UserControl, IPluginView
    {
        public Config()
        {
            InitializeComponent();
        }

        public void Initialize(ConfigViewModel viewModel)
        {
            DataContext = viewModel;
        }
    }
}
