/*
 * Code-behind for a view of parameter controls that turns key presses into context-menu commands
 * and sends numeric text to input checking. On a key press it looks for the element under the
 * mouse pointer whose DataContext is an IHmiParameterControl. It then runs the command of the
 * first item in that control's ContextMenuSource whose HotKey equals the pressed key. Text typed
 * into an HmiRadNumericControl is passed to its parameter's CheckInput.
 */
using HMI.Controls.WPF.Containers.ParametersControl.Interfaces;
using HMI.Controls.WPF.Controls;
using HMI.UI.Utils;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using Telerik.Windows.Controls;

namespace HMI.Controls.WPF.Containers.ParametersControl
{
    /// <summary>
    /// Interaction logic for HmiParametersControlView.xaml
    /// </summary>
    public partial class HmiParametersControlView : UserControl
    {
        public HmiParametersControlView()
        {
            InitializeComponent();
        }

        private void OnPreviewKeyDown(object sender, KeyEventArgs e)
        {
            // The parameter is picked by the mouse pointer's position, not by keyboard focus, so a
            // hot key acts on whatever parameter the pointer is over.
            var w = UIUtils.FindVisualAncestor(Mouse.DirectlyOver as DependencyObject, o => {
                if (o is FrameworkElement f && f.DataContext is IHmiParameterControl)
                    return true;
                return false;
            });
            if (w is FrameworkElement c)
                foreach (IHmiParameterControlContextMenuItem i in (c.DataContext as IHmiParameterControl).ContextMenuSource)
                    if (i.HotKey == e.Key)
                    {
                        i.Command.Execute(i);
                        // Only the first item with a matching hot key runs, even if several share
                        // the key.
                        break;
                    }
        }

        private T FindVisualChildByName<T>(DependencyObject parent, string name) where T : DependencyObject
        {
            for (var i = 0; i < VisualTreeHelper.GetChildrenCount(parent); i++)
            {
                DependencyObject child = VisualTreeHelper.GetChild(parent, i);

                // The search is depth-first and stops at the first element with this name; if that
                // element is not a T, the result is null.
                if (child.GetValue(FrameworkElement.NameProperty) as string == name)
                    return child as T;

                var tempChild = FindVisualChildByName<T>(child, name);
                if (tempChild != null)
                    return tempChild;
            }

            return null;
        }

        private void HmiRadNumericControl_PreviewTextChanged(object sender, PreviewTextChangedEventArgs e)
        {
            ((sender as HmiRadNumericControl).DataContext as IHmiParameterControl).CheckInput(e.Text);
        }
    }
}
