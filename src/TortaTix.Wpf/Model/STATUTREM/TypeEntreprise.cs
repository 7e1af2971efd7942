/*
 * Company legal forms paired with their tax regime, each carrying a French display label in its
 * Description attribute. The numbers are fixed ids rather than positions, and EI_IR and EI_IS
 * equal ID_EI_IR_16 and ID_EI_IS_17 in StatutRemConstants.
 */
using System.ComponentModel;

namespace TortaTix.Wpf.Model.STATUTREM
{
    /// <summary>
    /// Casting a stored int gives a named value only for these exact numbers: 16 yields EI_IR,
    /// while 3 yields an unnamed TypeEntreprise.
    /// </summary>
    public enum TypeEntreprise
    {
        [Description("EURL à l'IS")]
        EURL_IS = 2,
        [Description("SELARL à l'IS")]
        SELARL_IS = 7,
        [Description("EI à l'IR")]
        EI_IR = 16,
        [Description("EI à l'IS")]
        EI_IS = 17,
        [Description("SELAFA à l'IS")]
        SELAFA_IS = 19,
        [Description("EURL à l'IR")]
        EURL_IR = 21,
        [Description("SELAS à l'IS")]
        SELAS_IS = 44,
        [Description("SELARLU à l'IS")]
        SELARLU_IS = 59,
        [Description("SELARLU à l'IR")]
        SELARLU_IR = 74,
        [Description("SARL à l'IS")]
        SARL_IS = 78,
        [Description("SA à l'IS")]
        SA_IS = 79,
        [Description("SAS à l'IS")]
        SAS_IS = 80,
        [Description("SASU à l'IS")]
        SASU_IS = 81,
        [Description("SCEA à l'IS")]
        SCEA_IS = 84,
        [Description("EARL à l'IS")]
        EARL_IS = 85,
        [Description("SCEA à l'IR")]
        SCEA_IR = 86,
        [Description("EARL à l'IR")]
        EARL_IR = 87,
        [Description("GAEC à l'IS")]
        GAEC_IS = 88,
        [Description("GAEC à l'IR")]
        GAEC_IR = 89,
        [Description("GFA")]
        GFA = 90
    }
}
