/*
 * Legal forms and the director's social status, both numbered from 1. EFORME_JURIDIQUE skips 5, so
 * a 5 read from data casts to no named form.
 */
using System.ComponentModel;

namespace TortaTix.Wpf.Model.STATUTREM
{
    public enum EFORME_JURIDIQUE
    {
        SA = 1,
        SAS = 2,
        SASU = 3,
        EURL = 4,
        SELARLU = 6,
        SARL = 7,
        SELARL = 8,
        SELAFA = 9,
        SELAS = 10,
        EI = 11
    }

    public enum ESTATUT_SOCIAL
    {
        [Description("Salarié")]
        SALARIE = 1,
        [Description("TNS")]
        TNS = 2
    }
}
