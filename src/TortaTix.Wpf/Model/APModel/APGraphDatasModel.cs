/*
 * Data behind the protection-gap charts: a base of five plain amounts, extended by one model per
 * chart that adds a text field, plus MontantLPA for the IJ chart. Amounts are stored as given; no
 * total or gap is computed here.
 */
namespace TortaTix.Wpf.Model.APModel
{
    public class APGraphDatasModel
    {
        /// <summary>
        /// Le montant total de ma couverture Prévoyance
        /// </summary>        
        public double MontantContratSouscrits { get; set; }

        /// <summary>
        /// Le montant de la couverture du Régime Obligatoire
        /// </summary>        
        public double MontantRegimeObligatoire { get; set; }

        /// <summary>
        /// Absence de couverture Prévoyance au regard de mon besoin à protéger
        /// </summary>        
        public double MontantBesoinAGarantir { get; set; }

        /// <summary>
        /// Montant de ma proposition d'amélioration
        /// </summary>        
        public double MontantProposition { get; set; }

        /// <summary>
        /// Montant de la couverture idéale
        /// </summary>        
        public double MontantCouvertureIdeale { get; set; }
    }

    /// <summary>
    /// Adds the Delais text and MontantLPA to the five shared amounts.
    /// </summary>
    public class APGraphIJModel : APGraphDatasModel
    {
        public string Delais { get; set; }

        public double MontantLPA { get; set; }
    }

    /// <summary>
    /// Adds only the Besoin text; APGraphInvalModel likewise adds only TauxInvalidite.
    /// </summary>
    public class APGraphDecesModel : APGraphDatasModel
    {
        public string Besoin { get; set; }       
    }

    public class APGraphInvalModel : APGraphDatasModel
    {
        public string TauxInvalidite { get; set; }        
    }
}
