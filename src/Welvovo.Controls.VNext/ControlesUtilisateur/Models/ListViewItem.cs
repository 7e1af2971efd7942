/*
 * Display data for one row of the custom ListView: the object it stands for, three text columns, a
 * middle icon with its fonts, and icon visibilities.
 */
using Welvovo.Model.CustomListView;
using System.Windows;
using System.Windows.Media;

namespace Welvovo.Controls.VNext.ControlesUtilisateur.Models
{
    public class ListViewItem
    {
        public EtypeObject TypeObject { get; set; }
        public FontFamily FontFamilyIcone { get; set; }
        public FontFamily FontFamilyText { get; set; }
        public double IdObject { get; set; }
        public string TextLeft { get; set; }
        public string IconeMiddle { get; set; }
        /// <summary>
        /// With no initializer this takes Visibility's default value, Visible, while the RIS and
        /// Etude icons below start Collapsed.
        /// </summary>
        public Visibility VisibilityIconeMission { get; set; }
        public string TextMiddle { get; set; }
        public string TextRight { get; set; }
        public Visibility VisibilityIconeRIS { get; set; } = Visibility.Collapsed;
        public Visibility VisibilityIconeEtude { get; set; } = Visibility.Collapsed;

    }
}
