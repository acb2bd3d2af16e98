/*
 * Carries the proposed text of a PreviewTextChanged routed event, with the matching handler
 * delegate.
 */
using System.Windows;

namespace HMI.Controls.WPF.Controls
{
    public delegate void PreviewTextChangedEventHandler(object sender, PreviewTextChangedEventArgs e);

    public class PreviewTextChangedEventArgs : RoutedEventArgs
    {
        public PreviewTextChangedEventArgs(RoutedEvent routedEvent, string text)
            : base(routedEvent)
        {
            this.Text = text;
        }

        public PreviewTextChangedEventArgs(RoutedEvent routedEvent, object source, string text)
            : base(routedEvent, source)
        {
            this.Text = text;
        }

        /// <summary>
        /// Set only by the constructors. It holds the whole text as it would read after the edit.
        /// </summary>
        public string Text { get; private set; }
    }
}
