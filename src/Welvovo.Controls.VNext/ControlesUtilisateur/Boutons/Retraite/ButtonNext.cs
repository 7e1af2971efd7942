/*
 * A "next" button of the title band, beside ButtonClose and ButtonCta.
 */
using System.Windows.Controls;

namespace Welvovo.Controls.VNext.ControlesUtilisateur.Boutons.Retraite
{
    public class ButtonNext : Button
    {
    }
}
