// Stand-in for WPF's PresentationCore: System.Windows.Visibility alone, with WPF's members and values, so that
// Mono can load the model's entities (Client, User, Etude...) that hold it.
namespace System.Windows
{
    public enum Visibility : byte
    {
        Visible = 0,
        Hidden = 1,
        Collapsed = 2
    }
}
