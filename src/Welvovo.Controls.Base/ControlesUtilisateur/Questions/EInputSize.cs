/*
 * Input widths ordered from smallest to largest, each case carrying a value from 50 to 415.
 */
namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
    public enum EInputSize
    {
        Small=50,
        Medium=75,
        Large=100,
        ExtraLarge=150,
        XTraLarge=200,
        XXTraLarge=230,
        XXXTraLarge=415
    }
}
