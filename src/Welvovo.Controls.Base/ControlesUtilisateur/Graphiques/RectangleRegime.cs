/*
 * Holds one rectangle shape for a timeline, together with the career period and regime it stands
 * for, its start and end years, and its height and width.
 */
using System.Windows.Shapes;
using Welvovo.Model.Entity;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Graphiques
{
    public class RectangleRegime
    {
        public Rectangle RectangleDuRegime { get; set; }
        public int AnneeDebut { get; set; }
        public int AnneeFin { get; set; }
        public CarrierePeriode Periode { get; set; }
        public Regime RegimeEnCours { get; set; }
        public double Hauteur { get; set; }
        public double Largeur { get; set; }
    }
}
