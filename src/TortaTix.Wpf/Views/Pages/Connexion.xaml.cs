/*
 * Connection page: the Login and Support tabs of ConnexionViewModel; the Login tab shows LoginView.
 */
namespace TortaTix.Wpf.Views.Pages
{
    public partial class Connexion : PageView
    {
        public Connexion()
        {
            InitializeComponent();
        }
    }
}
