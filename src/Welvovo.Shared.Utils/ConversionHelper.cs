/*
 * Extension methods that parse text into whole or decimal numbers by trying three cultures in
 * turn: current, French with a plain-space group separator, then invariant. The first culture that
 * parses wins. Also converts text to a date and nullable doubles to text or a plain double.
 */
using System;
using System.Globalization;

namespace Welvovo.Shared.Utils
{
 static public class ConversionHelper
 {
  public static int ConvertStringToInt(this string value)
  {
   var localCulture = CultureInfo.CreateSpecificCulture("fr-FR");
   // Replacing the group separator with a plain space lets input such as "1 234,5" parse under the
   // French culture.
   localCulture.NumberFormat.NumberGroupSeparator = " ";
   // Order matters: the current culture goes first, so under an English culture "1,5" reads the
   // comma as a group separator and yields 15. Convert.ToInt32 rounds half to even (2.5 gives 2)
   // and throws above int range. A null value throws on ToString.
   if (double.TryParse(value.ToString(), NumberStyles.Any, CultureInfo.CurrentCulture, out var i) || double.TryParse(value.ToString(), NumberStyles.Any, localCulture, out i)
                                                                                                  || double.TryParse(value.ToString(), NumberStyles.Any, CultureInfo.InvariantCulture, out i))
    return Convert.ToInt32(i);
   return 0;
  }

  public static long ConvertStringToLong(this string value)
  {
   var localCulture = CultureInfo.CreateSpecificCulture("fr-FR");
   localCulture.NumberFormat.NumberGroupSeparator = " ";
   if (double.TryParse(value.ToString(), NumberStyles.Any, CultureInfo.CurrentCulture, out var i) || double.TryParse(value.ToString(), NumberStyles.Any, localCulture, out i)
                                                                                                  || double.TryParse(value.ToString(), NumberStyles.Any, CultureInfo.InvariantCulture, out i))
    return Convert.ToInt64(i);
   return 0;
  }
  public static double ConvertStringToDouble(this string value)
  {
   var localCulture = CultureInfo.CreateSpecificCulture("fr-FR");
   localCulture.NumberFormat.NumberGroupSeparator = " ";
   if (double.TryParse(value.ToString(), NumberStyles.Any, CultureInfo.CurrentCulture, out var i) || double.TryParse(value.ToString(), NumberStyles.Any, localCulture, out i) 
                                                                                                  || double.TryParse(value.ToString(), NumberStyles.Any, CultureInfo.InvariantCulture, out i))
    return i;
   return 0;
  }

  public static decimal ConvertStringToDec(this string value)
  {
   var localCulture = CultureInfo.CreateSpecificCulture("fr-FR");
   localCulture.NumberFormat.NumberGroupSeparator = " ";
   // Text beyond decimal range fails all three parses and returns 0.
   if (decimal.TryParse(value.ToString(), NumberStyles.Any, CultureInfo.CurrentCulture, out var i) || decimal.TryParse(value.ToString(), NumberStyles.Any, localCulture, out i)
                                                                                              || decimal.TryParse(value.ToString(), NumberStyles.Any, CultureInfo.InvariantCulture, out i))
    return i;
   return 0;
  }

  public static DateTime ConvertStringToDate(this string value)
  => Convert.ToDateTime(value);

  public static string ConvertDoubleToString(this double? nullableDouble, string format)
  {
   if (nullableDouble != null)
    return nullableDouble.Value.ToString(format);
   return string.Empty;
  }

  public static double ConvertDoubleNullableToDouble(this double? nullableDouble)
  {
   if (nullableDouble != null)
    return Convert.ToDouble(nullableDouble);
   return 0;
  }
 }
}
