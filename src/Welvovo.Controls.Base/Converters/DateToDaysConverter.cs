/*
 * Turns a date into a whole number of days counted from DateTime.MinValue, and back, so that a
 * slider can move over dates.
 */
using System;
using System.Globalization;
using System.Windows.Data;

namespace Welvovo.Controls.Base.Converters
{
    public class DateToDaysConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return (int)(((DateTime)value).Date - DateTime.MinValue).TotalDays;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return DateTime.MinValue.AddDays(System.Convert.ToDouble(value));
        }
    }
}
