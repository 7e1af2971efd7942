/*
 * Plain data holder: a label, a numeric amount, and the strings KindData and Icone, with no change
 * notification.
 */
namespace TortaTix.Wpf.Model
{
    public class DecrochagePouvoirAchatModel
    {
        public string Libelle { get; set; }
        public double Montant { get; set; }
        public string KindData { get; set; }
        public string Icone { get; set; }
    }
}
