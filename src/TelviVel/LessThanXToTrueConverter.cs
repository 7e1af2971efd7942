/*
 * Turns a numeric binding value into true when it is below the X set on the converter in XAML; for
 * example, with X = 500, 320 gives true.
 */
using System;
using System.Globalization;
using System.Windows.Data;

namespace TelviVel
{

    public class LessThanXToTrueConverter : IValueConverter
    {
        public double X { get; set; }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Unboxes to double, so the bound value must be a boxed double.
            return (double) value < X;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
