/*
 * Hides a question control whose display-condition code is in the list of codes whose value means
 * "hide" (EcranQuestionsViewModel.ConditonsAffichage); a control without a code stays visible.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace TortaTix.Wpf.Converters
{
    public class ConditionAffichageToVisibilityConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value is List<int> codesMasques && parameter != null
                && int.TryParse(parameter.ToString(), out int code) && codesMasques.Contains(code))
                return Visibility.Collapsed;

            return Visibility.Visible;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
