/*
 * Code-behind for an empty user control that only loads its XAML-defined content when it is
 * constructed.
 */
using System.Diagnostics.Contracts;
using System.Windows;
using System.Windows.Controls;

namespace HMI.Controls.WPF.Controls
{
    /// <summary>
    /// Interaction logic for EmptyPanel.xaml
    /// </summary>
    public partial class EmptyPanel : UserControl
    {
        public EmptyPanel()
        {
            InitializeComponent();
        }
    }
}
