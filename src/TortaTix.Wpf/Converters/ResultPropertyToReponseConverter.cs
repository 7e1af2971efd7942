/*
 * Carries an answer's stored value (Reponse.Valeur / ReponseHypothese.Valeur) to a question
 * control's Result and back; both are strings, so the value passes unchanged.
 */
using System;
using System.Globalization;
using System.Windows.Data;

namespace TortaTix.Wpf.Converters
{
    public class ResultPropertyToReponseConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return value?.ToString() ?? string.Empty;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return value?.ToString();
        }
    }
}
