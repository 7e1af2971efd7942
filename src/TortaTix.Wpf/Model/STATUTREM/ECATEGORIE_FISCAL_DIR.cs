/*
 * Tax-parameter categories for the director, with fixed ids running from 60 to 64.
 */
namespace TortaTix.Wpf.Model.STATUTREM
{
    public enum ECATEGORIE_FISCAL_DIR
    {
        PARAMETRES_FISCAUX = 60,
        AUTRES_REVENUS_PRO_FOYER = 61,
        AUTRES_REVENUS_NONPRO_FOYER = 62,
        PARAMETRES_IMPOTS = 63,
        REVENUS_EXCEPTIONNELS = 64
    }
}
