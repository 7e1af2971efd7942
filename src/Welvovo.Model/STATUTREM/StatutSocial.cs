/*
 * Lists social statuses labelled through ComponentModel Description rather than Display; AUCUN is
 * 0 and the default.
 */
using System.ComponentModel;

namespace Welvovo.Model.STATUTREM
{
    public enum StatutSocial
    {
        // Pas encore renseigné
        [Description("Non défini")]
        AUCUN = 0,

        [Description("Salarié")]
        Salarie = 1,

        [Description("TNS")]
        TNS = 2,
    }
}
