/*
 * Tax regimes, whose values match ID_REGIME_FISCAL_IS_1 and ID_REGIME_FISCAL_IR_2.
 */
namespace TortaTix.Wpf.Model.STATUTREM
{
    public enum EREGIME_FISCAUX
    {
        IS = 1,
        IR = 2
    }
}
