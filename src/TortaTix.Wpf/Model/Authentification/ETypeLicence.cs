/*
 * Licence kinds; Inconnu is declared first, so it is the default zero value.
 */
namespace TortaTix.Wpf.Model.Authentification
{
    public enum ETypeLicence
    {
        Inconnu,
        VNext,
        Api
    }
}
