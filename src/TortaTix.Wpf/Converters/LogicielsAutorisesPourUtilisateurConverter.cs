/*
 * Tells whether a product (parameter: its key) may be given to the user, from the map of
 * authorised products; a product missing from the map is not authorised.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Data;

namespace TortaTix.Wpf.Converters
{
    public class LogicielsAutorisesPourUtilisateurConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return value is Dictionary<string, bool> logicielsAutorises
                && parameter != null
                && logicielsAutorises.TryGetValue(parameter.ToString(), out bool autorise)
                && autorise;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
