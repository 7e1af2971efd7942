/*
 * Logs an exception at error level under this class's log4net logger, with its message as text.
 */
using System;
using log4net;

namespace TelviVelRaldavia.Helper
{
    public static class LogHelper
    {
        private static readonly ILog Log = LogManager.GetLogger(typeof(LogHelper));

        public static void MessageError(Exception e)
        {
            Log.Error(e.Message, e);
        }
    }
}
