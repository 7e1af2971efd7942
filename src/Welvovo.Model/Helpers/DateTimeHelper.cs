/*
 * Extension methods that convert between DateTime and its tick count, so dates can be kept as long
 * values.
 */
using System;

namespace Welvovo.Model.Helpers
{
	public static class DateTimeHelper
    {
        /// <summary>
        /// A null tick count yields default(DateTime) instead of throwing.
        /// </summary>
        public static DateTime ConvertTicksToDateTime(this long? ticks)
        {
	        return ticks != null ? new DateTime(ticks.Value) : default(DateTime);
        }
        public static DateTime ConvertTicksToDateTime(this long ticks)
        {
	        return new DateTime(ticks);
        }
        public static long ConvertDateTimeToTicks(this DateTime datetime)
        {
	        return datetime.Ticks;
        }
		
	}
}
