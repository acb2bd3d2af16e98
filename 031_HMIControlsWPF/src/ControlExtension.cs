/*
 * Defines an attached Boolean that makes a UserControl show a DisabledAdorner overlay while it is
 * disabled. Setting it to true subscribes to the control's IsEnabledChanged and Loaded events, and
 * setting it to false unsubscribes. Both events route to UpdateControlEnabledState, which adds one
 * overlay when disabled and removes every overlay when enabled.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;

namespace HMI.Controls.WPF
{
    public static class ControlExtension
    {
        /// <summary>
        /// Defaults to false. The callback fires only when the value actually changes, so setting
        /// true twice does not subscribe twice.
        /// </summary>
        public static readonly DependencyProperty CanDisableControlProperty =
          DependencyProperty.RegisterAttached("CanDisableControl",
                                              typeof(Boolean),
                                              typeof(ControlExtension),
                                              new FrameworkPropertyMetadata(false,
                                                  OnCanDisableControlPropertyChanged));

        public static void SetCanDisableControl(UIElement element, Boolean value)
        {
            element.SetValue(CanDisableControlProperty, value);
        }

        public static Boolean GetCanDisableControl(UIElement element)
        {
            return (Boolean)element.GetValue(CanDisableControlProperty);
        }

        private static void OnCanDisableControlPropertyChanged(DependencyObject d,
                                                               DependencyPropertyChangedEventArgs e)
        {
            // The handlers are wired on the result of this cast without a check, so the property
            // is meant for UserControl elements.
            var control = d as UserControl;

            if ((Boolean)(e.NewValue))
            {
                control.IsEnabledChanged += OnControlEnabledChanged;
                control.Loaded += OnControlLoaded;
            }
            else
            {
                control.IsEnabledChanged -= OnControlEnabledChanged;
                control.Loaded -= OnControlLoaded;
            }
        }

        /// <summary>
        /// Applies the state again once loaded, because an adorner layer may not be found before
        /// the control is in a visual tree. Controls without a logical Parent are skipped.
        /// </summary>
        private static void OnControlLoaded(Object sender, RoutedEventArgs e)
        {
            var control = sender as UserControl;

            if (control == null || control.Parent == null)
            {
                return;
            }

            UpdateControlEnabledState(control, control.IsEnabled);
        }

        private static void OnControlEnabledChanged(Object sender, DependencyPropertyChangedEventArgs e)
        {
            var control = sender as UserControl;

            if (control == null)
            {
                return;
            }

            var enabled = (Boolean)e.NewValue;

            UpdateControlEnabledState(control, enabled);
        }

        private static void UpdateControlEnabledState(UserControl control, Boolean isEnabled)
        {
            if (!isEnabled)
            {
                var adornerLayer = AdornerLayer.GetAdornerLayer(control);
                // Adds at most one overlay. When no adorner layer exists above the control,
                // nothing is drawn.
                if (adornerLayer != null && adornerLayer.GetAdorners(control)?.OfType<DisabledAdorner>().Any() != true)
                {
                    adornerLayer.Add(new DisabledAdorner(control));
                }
            }
            else
            {
                var adornerLayer = AdornerLayer.GetAdornerLayer(control);

                // Removes every disabled overlay on the control, leaving other adorners in place.
                var adorners = adornerLayer?.GetAdorners(control)?.OfType<DisabledAdorner>().ToArray();

                if (adorners != null)
                {
                    foreach (var adorner in adorners)
                    {
                        adornerLayer.Remove(adorner);
                    }
                }
            }
        }
    }
}
