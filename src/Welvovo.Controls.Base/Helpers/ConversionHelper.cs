/*
 * Turns typed text into numbers without throwing on bad input. Each number parser tries the
 * current culture first, then French formatting with an ordinary space as the thousands separator,
 * then the invariant culture. It returns 0 when none of them accepts the text. The date and
 * nullable-double helpers are thin wrappers over Convert and ToString.
 */
using System;
using System.Globalization;
using System.Linq;

namespace Welvovo.Controls.Base.Helpers
{
    static public class ConversionHelper
    {



        /// <summary>
        /// Converti une chaine de caractere en entier.
        /// </summary>
        /// <param name="value">La chaîne de caractère a convertir</param>
        /// <returns>La valeur en entier</returns>
        static public int ConvertStringToInt(this string value)
        {
            // The French culture is rebuilt on every call and its group separator set to a plain
            // space, so input typed with ordinary spaces, such as "1 234,5", parses as 1234.5.
            var newCulture = CultureInfo.CreateSpecificCulture("fr-FR");
            newCulture.NumberFormat.NumberGroupSeparator = " ";

            // The first culture that accepts the text wins, so the order decides ambiguous input:
            // under an English current culture "1,234" is read as 1234, not as the French 1.234.
            // NumberStyles.Any also accepts currency symbols, parentheses for negatives and
            // exponents.
            if (Double.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, CultureInfo.CurrentCulture, out double valueDouble) ||
                Double.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, newCulture, out valueDouble) ||
                Double.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, CultureInfo.InvariantCulture, out valueDouble)
               )
            {
                // Convert.ToInt32 rounds half to even, so 1234.5 becomes 1234 and 2.5 becomes 2. A
                // value outside the Int32 range throws OverflowException instead of returning 0.
                return Convert.ToInt32(valueDouble);
            }
            else
            {
                // Unreadable text gives 0, the same result as the text "0". A null value throws,
                // because ToString is called on it.
                return 0;
            }
        }


        /// <summary>
        /// Converti une chaine de caractere en Long.
        /// </summary>
        /// <param name="value">La chaîne de caractère a convertir</param>
        /// <returns>La valeur en Long</returns>
        static public long ConvertStringToLong(this string value)
        {
            var newCulture = CultureInfo.CreateSpecificCulture("fr-FR");
            newCulture.NumberFormat.NumberGroupSeparator = " ";

            if (Double.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, CultureInfo.CurrentCulture, out double valueDouble) ||
                Double.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, newCulture, out valueDouble) ||
                Double.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, CultureInfo.InvariantCulture, out valueDouble)
               )
            {
                // Rounds half to even like the int version; values beyond the Int64 range throw
                // OverflowException.
                return Convert.ToInt64(valueDouble);
            }
            else
            {
                return 0;
            }
        }


        /// <summary>
        /// Converti une chaine de caractere en Double.
        /// </summary>
        /// <param name="value">La chaîne de caractère a convertir</param>
        /// <returns>La valeur en Double</returns>
        static public Double ConvertStringToDouble(this string value)
        {
            var newCulture = CultureInfo.CreateSpecificCulture("fr-FR");
            newCulture.NumberFormat.NumberGroupSeparator = " ";

            if (Double.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, CultureInfo.CurrentCulture, out double valueDouble) ||
                Double.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, newCulture, out valueDouble) ||
                Double.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, CultureInfo.InvariantCulture, out valueDouble)
                )
            {
                return valueDouble;
            }
            else
            {
                return 0;
            }
        }


        /// <summary>
        /// Converti une chaine de caractere en Decimal.
        /// </summary>
        /// <param name="value">La chaîne de caractère a convertir</param>
        /// <returns>La valeur en Decimal</returns>
        static public decimal ConvertStringToDec(this string value)
        {
            var newCulture = CultureInfo.CreateSpecificCulture("fr-FR");
            newCulture.NumberFormat.NumberGroupSeparator = " ";

            // The text is parsed straight to decimal, so long amounts keep their digits up to
            // decimal's 28 to 29 significant digits.
            if (decimal.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, CultureInfo.CurrentCulture, out decimal valueDecimal) ||
                decimal.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, newCulture, out valueDecimal) ||
                decimal.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, CultureInfo.InvariantCulture, out valueDecimal)
                )
            {
                return valueDecimal;
            }
            else
            {
                return 0;
            }
        }


        /// <summary>
        /// Converti une chaine de caractere en Date.
        /// </summary>
        /// <param name="value">La chaîne de caractère a convertir</param>
        /// <returns>Le resultat en Date</returns>
        static public DateTime ConvertStringToDate(this string value)
        {
            // Parses with the current culture only. Text it cannot read throws FormatException
            // instead of falling back like the number parsers, and null gives DateTime.MinValue.
            return Convert.ToDateTime(value);
        }


        /// <summary>
        /// The format string is applied with the current culture; null gives an empty string.
        /// </summary>
        static public string ConvertDoubleToString(this double? nullableDouble, string format)
        {
            if (nullableDouble.HasValue)
                return nullableDouble.Value.ToString(format);
            else
                return string.Empty;
        }
        static public double ConvertDoubleNullableToDouble(this double? nullableDouble)
        {
            if (nullableDouble.HasValue)
                return Convert.ToDouble(nullableDouble);
            else
                return 0;
        }
    }
}
