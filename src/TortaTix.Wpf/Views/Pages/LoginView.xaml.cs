/*
 * Login tab of the connection page; its DataContext is the LoginViewModel shown by the Connexion
 * page. The password box cannot be bound, so its text is handed to the view model on each change.
 */
using System.Windows;
using System.Windows.Controls;
using TortaTix.Wpf.ViewModels;

namespace TortaTix.Wpf.Views.Pages
{
    public partial class LoginView : UserControl
    {
        public LoginView()
        {
            InitializeComponent();
        }

        private void pbMotDePasse_PasswordChanged(object sender, RoutedEventArgs e)
        {
            if (DataContext is LoginViewModel loginViewModel)
                loginViewModel.MotDePasse = pbMotDePasse.Password;
        }
    }
}
