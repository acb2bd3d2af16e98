using System.Windows.Controls;
using HMI.Core.Infrastructure.Interfaces;

namespace NE107StatusPlugin.UI.WPF.Views
{
    /// <summary>
    /// Plug-in view that hosts a detachable view model.
    /// </summary>
    public partial class Mapping : UserControl, IPluginView
    {
        public Mapping()
        {
            InitializeComponent();
        }
    }
}
