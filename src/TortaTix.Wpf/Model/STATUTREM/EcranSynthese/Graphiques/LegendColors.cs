/*
 * Maps a small integer index to one of four legend brushes, read once from the application
 * resources; GetBrush returns null for any index outside 0 to 3.
 */
using System.Windows;
using System.Windows.Media;
using System.Collections.Generic;

namespace TortaTix.Wpf.Model.STATUTREM.EcranSynthese.Graphiques
{
    public static class LegendColors
    {
        /// <summary>
        /// Filled during static initialization on first use of the class, so Application.Current
        /// and its resources must already exist; a missing key gives a null entry.
        /// </summary>
        private static readonly List<SolidColorBrush> SolidColorBrushes = new List<SolidColorBrush>()
        {
            (SolidColorBrush) Application.Current.TryFindResource("ColorBrushTorverenBleuVert"),
            (SolidColorBrush) Application.Current.TryFindResource("ColorTorverenBrushFFEF9D"),
            (SolidColorBrush) Application.Current.TryFindResource("ColorBrushTorverenMauve400"),
            (SolidColorBrush) Application.Current.TryFindResource("ColorTorverenBrushED90B8")
        };

        public static SolidColorBrush GetBrush(int index)
        {
            if (index >= 0 && index < SolidColorBrushes.Count)
            {
                return SolidColorBrushes[index];
            }
            else
            {
                return null;
            }
        }
    }
}
