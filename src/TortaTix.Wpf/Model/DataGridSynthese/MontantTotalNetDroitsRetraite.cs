/*
 * Holds pension amounts for the synthesis grid and a bar width scaled from the supplementary
 * amount.
 */
namespace TortaTix.Wpf.Model.DataGridSynthese
{
    public class MontantTotalNetDroitsRetraite
    {
        /// <summary>
        /// MontantPension is not part of this sum.
        /// </summary>
        public double MontantTotal { get { return MontantBase + MontantSupplementaire; } }

        public double MontantPension { get; set; }

        public double MontantBase { get; set; }

        public double MontantSupplementaire { get; set; }

        public double LargeurMontantSupplementaire
        {
            get
            {
                double result = 0;
                if (MontantSupplementaire > 0)
                {
                    int LargeurMaximum = 50; // Largeur max des colonnes =50
                    int montantMaximum = 5000; // montant max total pension
                    // Width is 50 × amount / 5000. An amount of 1000 is 20 percent, giving 10;
                    // 7500 gives 75; zero or a negative amount gives 0.
                    double MontantPourcent = MontantSupplementaire * 100 / montantMaximum; // Montant en pourcent
                    result = LargeurMaximum * (MontantPourcent / 100); // Nb pixels correspondant
                }
                return result;
            }
        }
    }
}
