/*
 * The search box of the title band: a text box whose width and visibility the band sets.
 */
using System.Windows.Controls;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    public class TextBoxSearch : TextBox
    {
    }
}
