/*
 * Self-employed pension funds. AUCUN is the zero default, and CNBF's value of 21 falls between
 * CAVEC and CAVAMAC even though it is declared last.
 */
using System.ComponentModel;
namespace TortaTix.Wpf.Model.STATUTREM
{
    public enum ECAISSE_RETRAITE_TNS
    {
        [Description("AUCUN")]
        AUCUN = 0,
        [Description("CAVEC")]
        CAVEC = 5,
        [Description("CAVAMAC")]
        CAVAMAC = 26,
        [Description("CNBF")]
        CNBF = 21
    }
}
