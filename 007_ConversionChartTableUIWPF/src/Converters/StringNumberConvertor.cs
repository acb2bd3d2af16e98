using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace ConversionChartTable.UI.WPF.Converters
{
    /// <summary>
    /// Shows a table value with FormatNumberPattern and reads the typed text back; empty text is an
    /// empty cell, text that is no number leaves the value as it was.
    /// </summary>
    public class StringNumberConvertor : IValueConverter
    {
        public static string FormatNumberPattern = "0.###";

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return value is double number ? number.ToString(FormatNumberPattern, culture) : string.Empty;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            string text = value as string;
            if (string.IsNullOrWhiteSpace(text))
            {
                return null;
            }

            double number;
            return double.TryParse(text, NumberStyles.Float, culture, out number) ? (object)number : DependencyProperty.UnsetValue;
        }
    }
}
