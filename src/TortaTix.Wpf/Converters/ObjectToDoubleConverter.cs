/*
 * Reads a number from a value of any type (number or text in the current or invariant culture);
 * what is not a number gives 0.
 */
using System;
using System.Globalization;
using System.Windows.Data;

namespace TortaTix.Wpf.Converters
{
    public class ObjectToDoubleConverter : IValueConverter
    {
        public static double TryConvertToDouble(object value)
        {
            if (value == null)
                return 0;
            if (value is IConvertible && !(value is string))
                return System.Convert.ToDouble(value, CultureInfo.InvariantCulture);

            string texte = value.ToString().Replace(" ", string.Empty).Replace("\u00A0", string.Empty).Replace("€", string.Empty);
            if (double.TryParse(texte, NumberStyles.Any, CultureInfo.CurrentCulture, out double resultat)
                || double.TryParse(texte, NumberStyles.Any, CultureInfo.InvariantCulture, out resultat))
                return resultat;

            return 0;
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return TryConvertToDouble(value);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return value;
        }
    }
}
