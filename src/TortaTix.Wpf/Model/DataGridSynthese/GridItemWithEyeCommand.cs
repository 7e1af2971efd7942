/*
 * Grid row with a label, an eye command with its parameter, and a colour choice mapped to a brush
 * from the application resources.
 */
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;

namespace TortaTix.Wpf.Model.DataGridSynthese
{
    public class GridItemWithEyeCommand
    {
        public enum ITEM_COLOR
        {
            BLANC,
            VERT,
            ORANGE
        }

        public string Libelle { get; set; }

        public object EyeCommandParameter { get; set; }

        public ICommand EyeCommand {get; set;}

        public ITEM_COLOR Item_Color { get; set; }

        public Brush ItemColorBrush
        {
            get
            {
                // Computed on each read with no change notification, so setting Item_Color after
                // binding does not refresh the view. VERT and ORANGE use the resource indexer,
                // which yields null for a missing key, while other values use FindResource, which
                // throws.
                switch (Item_Color)
                {
                    case ITEM_COLOR.VERT:
                        return (Brush)Application.Current.Resources["ColorBrushCouleurDominante"];
                    case ITEM_COLOR.ORANGE:
                        return (Brush)Application.Current.Resources["ColorBrushTorverenOrange500"];
                    case ITEM_COLOR.BLANC:
                    default:                        
                        return (Brush)Application.Current.FindResource("ColorBrushForegroundSynthese");                        
                }
            }
        }
    }
}
