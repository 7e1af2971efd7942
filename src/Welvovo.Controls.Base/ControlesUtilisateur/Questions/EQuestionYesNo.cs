/*
 * The two answers to a yes-or-no question, Oui first, then Non.
 */
namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
    public enum EQuestionYesNo
    {
        Oui,
        Non
    }
}
