/*
 * Synthesis page ids and chart ids; the values are fixed and have gaps, so they cannot be used as
 * list positions.
 */
namespace TortaTix.Wpf.Model.STATUTREM
{
    public enum PAGES_SYNTHESE
    {
        RESUME = 1,
        REVENU = 2,
        GRAPHIQUES = 8,
        RAPPORTS = 15
    }

    public enum GRAPHIQUES_SYNTHESE
    {
        REVENU_DISPONIBLE = 2,
        PRESTATIONS_RETRAITE = 3,
        INDEMNITES_JOURNALIERES = 4,
        INVALIDITE = 5,
        CAPITAL_DECES = 6,
        NB_CREDITS_INVEST = 7,
        ENCOURS = 8,
        TAUX_REMPLACEMENT = 9,
        TAUX_SURCOMPLEMENTATION = 10,
        AIDE_RACHAT = 11,
    }
}
