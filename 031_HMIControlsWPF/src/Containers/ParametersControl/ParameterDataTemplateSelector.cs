/*
 * Picks the XAML data template for a parameter row according to its ParamType. The templates are
 * looked up by resource key from the container element, so those keys must be reachable from where
 * the container sits.
 */
using System.Windows;
using System.Windows.Controls;

namespace HMI.Controls.WPF.Containers.ParametersControl
{
    public class ParameterDataTemplateSelector : DataTemplateSelector
    {
        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            FrameworkElement elem = container as FrameworkElement;
            // Returns null when the container is not a FrameworkElement or the item is not an
            // IHmiParameterControl, and the ItemsControl then falls back to its default template.
            if (elem != null && item != null && item is Interfaces.IHmiParameterControl)
            {
                Interfaces.IHmiParameterControl param = item as Interfaces.IHmiParameterControl;

                if (param.ParamType == Interfaces.ParameterType.Textbox)
                {
                    // FindResource throws when the key cannot be resolved, so each of these keys
                    // must be defined.
                    return elem.FindResource("textbox_template") as DataTemplate;
                }
                else if (param.ParamType == Interfaces.ParameterType.Numeric)
                {
                    return elem.FindResource("numerictextbox_template") as DataTemplate;
                }
                else if (param.ParamType == Interfaces.ParameterType.Combobox)
                {
                    return elem.FindResource("combobox_template") as DataTemplate;
                }
                else if (param.ParamType == Interfaces.ParameterType.Listbox)
                {
                    return elem.FindResource("bitlistbox_template") as DataTemplate;
                }
                else if (param.ParamType == Interfaces.ParameterType.Separator)
                {
                    return elem.FindResource("separator_template") as DataTemplate;
                }
                else
                {
                    // Any ParamType not matched above, including values added later, falls through
                    // to the header template.
                    return elem.FindResource("header_template") as DataTemplate;
                }
            }

            return null;
        }

    }

}
