/*
 * Step ids numbered from 1, so the default zero names no step.
 */
namespace TortaTix.Wpf.Model.STATUTREM
{
    public enum ESTEP_ID
    {
        PARAMETRES_COT_SIT_ACTU = 1,
        PARAMETRES_COT_SIT_COMP = 2,
        COTISATIONS_FACULTATIVES = 3,
        EPARGNES_SALARIALES = 4
    }
}
