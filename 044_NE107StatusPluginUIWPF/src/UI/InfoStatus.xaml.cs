/*
 * The constructor only builds the XAML content; the IPluginView interface lets the host show this
 * control as a plug-in view.
 */
using System.Windows.Controls;
using HMI.Core.Infrastructure.Interfaces;

namespace NE107StatusPlugin.UI.WPF.Views
{
    /// <summary>
    /// Compact NE107 status panel.
    /// </summary>
    public partial class InfoStatus : UserControl, IPluginView
    {
        public InfoStatus()
        {
            InitializeComponent();
        }
    }
}
