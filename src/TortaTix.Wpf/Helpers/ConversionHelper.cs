/*
 * Extension methods that turn entered text into numbers and dates, and turn nullable numbers,
 * visibilities and booleans into display or numeric values. The numeric parsers try the current
 * culture, then the application culture, then the invariant culture, and keep the first that
 * succeeds. They return 0 when none succeeds. The last method flattens a document tree node into
 * check-box items.
 */
using Welvovo.Controls.VNext.ControlesUtilisateur.Models;
using Welvovo.Model.DocumentModels;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;

namespace TortaTix.Wpf.Helpers
{
    public static class ConversionHelper
    {
        /// <summary>
        /// Returns 0 for text that does not parse; a null value throws because ToString is called
        /// on it. Convert.ToInt32 rounds halves to even, so "2,5" read with a comma decimal gives 2
        /// and "3,5" gives 4. Values outside the int range throw OverflowException.
        /// </summary>
        public static int ConvertStringToInt(this string value)
        {
            double _valueDouble;

            // Order matters: with NumberStyles.Any, a culture that uses a comma as group
            // separator, such as the invariant one, reads "2,5" as 25. The result therefore
            // depends on which culture accepts the text first.
            if (Double.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.CurrentCulture, out _valueDouble) || Double.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, App.AppCulture, out _valueDouble) || Double.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out _valueDouble))
            {
                return Convert.ToInt32(_valueDouble);
            }

            return 0;
        }
        /// <summary>
        /// Follows the same rules as ConvertStringToInt, with a 64-bit result and range.
        /// </summary>
        public static long ConvertStringToLong(this string value)
        {
            double _valueDouble;

            if (Double.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.CurrentCulture, out _valueDouble) || Double.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, App.AppCulture, out _valueDouble) || Double.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out _valueDouble))
            {
                return Convert.ToInt64(_valueDouble);
            }

            return 0;
        }
        /// <summary>
        /// Unlike the integer versions, a null value returns 0 instead of throwing.
        /// </summary>
        public static double ConvertStringToDouble(this string value)
        {
            if (value != null)
            {
                Double _valueDouble;
                if (Double.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.CurrentCulture, out _valueDouble) || Double.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, App.AppCulture, out _valueDouble) || Double.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out _valueDouble))
                {
                    return Convert.ToDouble(_valueDouble);
                }

            }

            return 0;
        }
        /// <summary>
        /// Parses directly to decimal, so no double rounding is involved; a null value throws as in
        /// the integer versions.
        /// </summary>
        public static decimal ConvertStringToDec(this string value)
        {
            Decimal _valueDec;

            if (Decimal.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.CurrentCulture, out _valueDec) || Decimal.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, App.AppCulture, out _valueDec) || Decimal.TryParse(value.ToString(), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out _valueDec))
            {
                return Convert.ToDecimal(_valueDec);
            }

            return 0;
        }
        /// <summary>
        /// Uses only the current culture. Unparsable or null text gives DateTime.MinValue.
        /// </summary>
        public static DateTime ConvertStringToDate(this string value)
        {

            if (!DateTime.TryParse(value, out DateTime _valueDateTime))
                return default(DateTime);

            return Convert.ToDateTime(_valueDateTime);

        }
        /// <summary>
        /// Null gives an empty string; otherwise the format is applied with the current culture.
        /// </summary>
        public static String ConvertDoubleToString(this Double? nullableDouble, String format)
        {
            if (nullableDouble != null)
            {
                return nullableDouble.Value.ToString(format);
            }
            else
            {
                return String.Empty;
            }
        }
        /// <summary>
        /// Null maps to 0.
        /// </summary>
        public static Double ConvertDoubleNullableToDouble(this double? nullableDouble)
        {
            if (nullableDouble != null)
            {
                return Convert.ToDouble(nullableDouble);
            }
            else
            {
                return 0;
            }
        }
        /// <summary>
        /// Only Visible maps to true; Hidden and Collapsed both give false.
        /// </summary>
        public static Boolean ConvertVisibilityToBoolean(this Visibility visibility)
        {
            if (visibility == Visibility.Collapsed || visibility == Visibility.Hidden)
            {
                return false;
            }
            else
            {
                return true;
            }
        }
        /// <summary>
        /// Uses the same mapping as ConvertVisibilityToBoolean, expressed as 1 or 0.
        /// </summary>
        public static Double ConvertVisibilityToBinary(this Visibility visibility)
        {
            if (visibility == Visibility.Collapsed || visibility == Visibility.Hidden)
            {
                return 0;
            }
            else
            {
                return 1;
            }
        }
        public static Double ConvertBoolToBinary(this bool boolean)
        {
            if (boolean)
            {
                return 1;
            }
            else
            {
                return 0;
            }
        }
        /// <summary>
        /// A node with sub-items yields one entry per sub-item and leaves itself out; a node
        /// without sub-items yields a single entry for itself. In both cases Header becomes Libelle
        /// and the other fields copy across unchanged.
        /// </summary>
        public static List<ListCheckBoxItem> ConvertToListCheckBoxItems(this ItemTreeViewGenerationDocument item)
        {
            if (item.SubItems.Count > 0)
            {
                List<ListCheckBoxItem> list = new List<ListCheckBoxItem>();
                foreach (var subitem in item.SubItems)
                {
                    list.Add(new ListCheckBoxItem
                    {
                        Id = subitem.Id,
                        IsChecked = subitem.IsChecked,
                        IsEnabled = subitem.IsEnabled,
                        Libelle = subitem.Header,
                        Ordre = subitem.Ordre

                    });
                }
                return list;
            }
            return new List<ListCheckBoxItem>
            {
                    new ListCheckBoxItem
                    {
                        Id = item.Id,
                        IsChecked = item.IsChecked,
                        IsEnabled = item.IsEnabled,
                        Libelle = item.Header,
                        Ordre = item.Ordre

                    }
                };
        }

    }
}
