/*
 * Palette of colours as #RRGGBB hex strings, each name ending in its own hex value. The Opacity40,
 * Opacity32 and Opacity14 shades are precomputed solid colours with no alpha digits, so they stay
 * opaque on any background. As const strings they can be used in attributes and switch cases.
 */
using System.Windows;

namespace TortaTix.Wpf.Helpers
{
    public static class ColorHelper
    {
        public const string bleuVert_11B1A9 = "#11B1A9";
        public const string bleuVertOpacity40_9FE0DC = "#9FE0DC";
        public const string orange_FA7555 = "#FA7555";
        public const string orangeOpacity40_FDC8BB = "#FDC8BB";
        public const string grisMauve_B5CDF4 = "#B5CDF4";
        public const string grisMauveOpacity40_E1EBFB = "#E1EBFB";
        public const string grisMauveOpacity32_CECEE4 = "#CECEE4";
        public const string grisMauveOpacity14_E9E9F3 = "#E9E9F3";
        public const string grisJaune_F5F5F1 = "#F5F5F1";
        public const string bleuTresFonce_1A2026 = "#1A2026";
    }
}
