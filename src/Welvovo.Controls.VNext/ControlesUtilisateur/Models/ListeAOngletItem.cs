/*
 * Describes one tab of a tabbed list: its name, its kind (ETUDE = 0 or RAPPORT = 1) and the rows
 * it shows.
 */
using System.Collections.Generic;

namespace Welvovo.Controls.VNext.ControlesUtilisateur.Models
{
    public class ListeAOngletItem
    {
        public enum ETypeListObject
        {
            ETUDE = 0,
            RAPPORT = 1
        }

        public string ListName { get; set; }
        public ETypeListObject ListTypeObject { get; set; }
        public List<ListViewItem> ListItems { get; set; }
    }
}
