/*
 * Pairs a year, Annee, with a whole-number value, Valeur.
 */
namespace Welvovo.Model
{
    public class Pass
    {
        public int Annee { get; set; }
        public int Valeur { get; set; }
    }
}
