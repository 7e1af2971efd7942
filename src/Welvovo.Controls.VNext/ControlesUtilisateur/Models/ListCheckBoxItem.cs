/*
 * Data for one checkbox-list entry; items start unchecked and disabled, and later changes raise no
 * notifications.
 */
using CommunityToolkit.Mvvm.ComponentModel;

namespace Welvovo.Controls.VNext.ControlesUtilisateur.Models
{
    public class ListCheckBoxItem
    {
        public bool IsChecked { get; set; } = false;
        public bool IsEnabled { get; set; } = false;
        public string Libelle { get; set; }
        public double Id { get; set; }
        public int? Ordre { get; set; }
    }
}
