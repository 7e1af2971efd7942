/*
 * Writes a number (given as a number or as text) with thousands separators and at most two
 * decimals; text that is no number comes back unchanged.
 */
using System;
using System.Globalization;
using System.Windows.Data;

namespace TortaTix.Wpf.Converters
{
    public class ThousandSeparatorConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value == null)
                return string.Empty;
            if (double.TryParse(value.ToString(), NumberStyles.Any, culture, out double nombre))
                return nombre.ToString("#,##0.##", culture);

            return value.ToString();
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return value;
        }
    }
}
