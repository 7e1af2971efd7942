/*
 * Counts full years from startDate to endDate, one fewer if endDate precedes that year's
 * anniversary.
 */
using System;

namespace TortaTix.Wpf.Helpers
{
    public static class DatetimeHelper
    {
        public static int CalculerAge(this DateTime startDate, DateTime endDate)
        {
            int age = endDate.Year - startDate.Year;
            if (startDate.Date > endDate.AddYears(-age)) age--;
            return age;
        }
    }
}
