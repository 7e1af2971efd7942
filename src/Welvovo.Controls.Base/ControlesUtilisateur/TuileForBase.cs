/*
 * Holds one tile's settings as plain auto-properties with no change notification: a DevExpress
 * tile size, a visibility, a persistence identifier and one of four content kinds.
 */
using System.Windows;
using Welvovo.Model.Entity;

namespace Welvovo.Controls.Base.ControlesUtilisateur
{
    public class TuileForBase
    {
        public DevExpress.Xpf.LayoutControl.TileSize Size { get; set; }

        public Visibility Visibility { get; set; }

        public string PersistID { get; set; }



        public ETypeContent Content { get; set; }
        public enum ETypeContent { ListeDernieresEtudes, ListeClients, Image, StrategieRetraite }

    }
}
