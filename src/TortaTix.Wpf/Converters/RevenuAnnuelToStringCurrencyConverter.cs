/*
 * Writes a career year's income with its currency: values are the amount and the year; incomes
 * before 2002 are in francs, except revalorised ones (parameter true), which are in euros.
 */
using System;
using System.Globalization;
using System.Windows.Data;

namespace TortaTix.Wpf.Converters
{
    public class RevenuAnnuelToStringCurrencyConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            if (values == null || values.Length < 2 || values[0] == null || values[1] == null)
                return null;

            double montant = System.Convert.ToDouble(values[0], culture);
            int annee = System.Convert.ToInt32(values[1], culture);
            bool estRevalorise = parameter is bool revalorise && revalorise;
            string devise = annee < 2002 && !estRevalorise ? "F" : "€";

            return string.Format(culture, "{0:N2} {1}", montant, devise);
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
