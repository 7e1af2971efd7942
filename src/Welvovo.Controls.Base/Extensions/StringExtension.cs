/*
 * Text helpers that capitalise the first letter and convert strings to numbers and dates. Unlike
 * ConversionHelper's methods of the same names, these throw on unreadable text instead of
 * returning 0. A file that imports both namespaces gets an ambiguous call.
 */
using System;
using System.Linq;
using System.Globalization;
using System.Threading;

namespace Welvovo.Controls.Base.Extensions
{
    static public class StringExtension
    {
        /// <summary>
        /// Upper-cases the first character and lower-cases the rest with the current culture, so
        /// "hELLO" becomes "Hello"; null or empty input throws ArgumentException.
        /// </summary>
        public static string FirstCharToUpper(this string input)
        {
            if (string.IsNullOrEmpty(input))
                throw new ArgumentException("ARGH!");

            return input.First().ToString().ToUpper() + input.Substring(1).ToLower();
        }
        /// <summary>
        /// Converti une chaine de caractere en entier
        /// </summary>
        /// <param name="value">La chaîne de caractère a convertir</param>
        /// <returns>La valeur en entier</returns>
        static public int ConvertStringToInt(this string value)
        {
            string sep = Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator;
            // The provider starts from invariant defaults and only its decimal separator is
            // changed: it takes the current culture's own separator.
            NumberFormatInfo provider = new NumberFormatInfo();
            if (sep == ".")
                provider.NumberDecimalSeparator = sep;
            else
                provider.NumberDecimalSeparator = sep;
            // Under a French culture "12,5" gives 12.5, then 12 by half-to-even rounding.
            // Unreadable text throws FormatException, and null gives 0.
            return Convert.ToInt32(Convert.ToDouble(value, provider), provider);
        }

        /// <summary>
        /// Converti une chaine de caractere en Decimal
        /// </summary>
        /// <param name="value">La chaîne de caractère a convertir</param>
        /// <returns>La valeur en Decimal</returns>
        static public decimal ConvertStringToDec(this string value)
        {
            string sep = Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator;
            NumberFormatInfo provider = new NumberFormatInfo();
            if (sep == ".")
                provider.NumberDecimalSeparator = sep;
            else
                provider.NumberDecimalSeparator = sep;
            // Going through double keeps only about 15 significant digits before the value becomes
            // decimal.
            return Convert.ToDecimal(Convert.ToDouble(value, provider), provider);
        }

        /// <summary>
        /// Converti une chaine de caractere en Date
        /// </summary>
        /// <param name="value">La chaîne de caractère a convertir</param>
        static public DateTime ConvertStringToDate(this string value)
        {
            return Convert.ToDateTime(Convert.ToDateTime(value));
        }


        static public string ConvertDoubleToString(this double? nullableDouble, string format)
        {
            if (nullableDouble.HasValue)
                return nullableDouble.Value.ToString(format);
            else
                return string.Empty;
        }
    }
}
