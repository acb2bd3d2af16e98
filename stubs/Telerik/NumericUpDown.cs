// Stand-in for Telerik UI for WPF's RadNumericUpDown, built on a WPF TextBox: the members that 031's
// HmiRadNumericControl calls.
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace Telerik.Windows.Controls
{
    /// <summary>
    /// A number in a text box: the typed text becomes the Value on Enter or when the box loses focus (empty text
    /// clears it, text that is no number is put back to the Value); Up and Down add or take one.
    /// </summary>
    public class RadNumericUpDown : UserControl
    {
        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register(
            nameof(Value), typeof(double?), typeof(RadNumericUpDown),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                (d, e) => ((RadNumericUpDown)d).OnValueChanged(new RadRangeBaseValueChangedEventArgs((double?)e.OldValue, (double?)e.NewValue))));

        private readonly TextBox textBox = new TextBox();

        public RadNumericUpDown()
        {
            Content = textBox;
            textBox.LostFocus += (s, e) => CommitText();
            textBox.PreviewKeyDown += OnTextBoxKeyDown;
        }

        public double? Value
        {
            get { return (double?)GetValue(ValueProperty); }
            set { SetValue(ValueProperty, value); }
        }

        /// <summary>The text that the box shows.</summary>
        public string ContentText
        {
            get { return textBox.Text; }
        }

        /// <summary>Adds delta to the Value and shows the result.</summary>
        public void ChangeValue(double delta)
        {
            if (Value.HasValue)
                Value = Value.Value + delta;
            textBox.Text = Convert.ToString(Value, CultureInfo.CurrentCulture);
        }

        protected virtual void OnValueChanged(RadRangeBaseValueChangedEventArgs e)
        {
            textBox.Text = Convert.ToString(e.NewValue, CultureInfo.CurrentCulture);
        }

        private void CommitText()
        {
            double number;
            if (textBox.Text.Trim().Length == 0)
                Value = null;
            else if (double.TryParse(textBox.Text, NumberStyles.Float, CultureInfo.CurrentCulture, out number))
                Value = number;
            else
                textBox.Text = Convert.ToString(Value, CultureInfo.CurrentCulture);
        }

        private void OnTextBoxKeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Enter)
                CommitText();
            else if (e.Key == Key.Up)
                ChangeValue(1.0);
            else if (e.Key == Key.Down)
                ChangeValue(-1.0);
        }
    }

    public class RadRangeBaseValueChangedEventArgs : EventArgs
    {
        public RadRangeBaseValueChangedEventArgs(double? oldValue, double? newValue)
        {
            OldValue = oldValue;
            NewValue = newValue;
        }

        public double? OldValue { get; }

        public double? NewValue { get; }
    }
}
