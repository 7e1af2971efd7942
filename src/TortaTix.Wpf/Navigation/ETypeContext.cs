/*
 * Navigation context kinds; Popup is declared first, so it is the default zero value.
 */
namespace TortaTix.Wpf.Navigation
{
    public enum ETypeContext
    {
        Popup,
        MainApp
    }
}
