/*
 * Returns the primary screen width in device-independent units.
 */
using System.Windows;

namespace TortaTix.Wpf.Helpers
{
    public static class ScreenSizeHelper
    {
        public static double GetWidth()
        {
           return SystemParameters.PrimaryScreenWidth;
        }        
    }
}
