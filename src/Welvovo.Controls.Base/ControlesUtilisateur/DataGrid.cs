/*
 * Declares two display enums; the internal one numbers its named cases from 1 and uses 0 for
 * Default.
 */
using Syncfusion.UI.Xaml.Grid;

namespace Welvovo.Controls.Base.ControlesUtilisateur
{
    internal enum EForcedTypeAffichage
    {
        MissionName = 1,
        ClientName = 2,
        Default = 0,
    }

    public enum ETypeResult
    {
        Valeur,
        Libelle,
    }
}
