/*
 * Simulation options: the express variants use 1 to 3 and the complete variants 6 to 8, each
 * complete value being its express value plus 5 (for example, 2 gives 7).
 */
namespace TortaTix.Wpf.Model.STATUTREM
{
    public enum EID_OPTION_SIMULATION
    {
        OPTION_EXPRESS_DIVIDENDES_CONJOINTS = 1,
        OPTION_EXPRESS_COTISATIONS_FACULTATIVES = 2,
        OPTION_EXPRESS_EPARGNE_SALARIALE = 3,
        OPTION_COMPLETE_DIVIDENDES_CONJOINTS = 6,
        OPTION_COMPLETE_COTISATIONS_FACULTATIVES = 7,
        OPTION_COMPLETE_EPARGNE_SALARIALE = 8
    }
}
