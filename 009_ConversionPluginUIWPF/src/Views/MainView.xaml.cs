using System.Windows.Controls;
using HMI.Core.Infrastructure.Interfaces;

namespace ConversionPlugin.UI.WPF.Views
{
    /// <summary>
    /// Interaction logic for MainView.xaml: the plug-in's view, showing the wizard or, while it is
    /// detached, the buttons that bring it back.
    /// </summary>
    public partial class MainView : UserControl, IPluginView
    {
        public MainView()
        {
            InitializeComponent();
        }
    }
}
