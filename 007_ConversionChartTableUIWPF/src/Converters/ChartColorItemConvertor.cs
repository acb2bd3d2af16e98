using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media;

namespace ConversionChartTable.UI.WPF.Converters
{
    /// <summary>
    /// Colours a chart point by its row's IsSelected flag; the control sets the two brushes.
    /// </summary>
    public class ChartColorItemConvertor : IValueConverter
    {
        public static SolidColorBrush normalBrush = Brushes.SteelBlue;
        public static SolidColorBrush selectedBrush = Brushes.OrangeRed;

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return value is bool isSelected && isSelected ? selectedBrush : normalBrush;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
