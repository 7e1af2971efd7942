/*
 * Code-behind for the user-management screen that lets its view model drive the form through the
 * messaging hub. It shows warnings, moves focus to a field, and copies the password between the
 * PasswordBox and the selected user. The password goes by message because a PasswordBox's Password
 * cannot be data-bound.
 */
using System.Windows;
using System.Windows.Controls;
using TelviVel.Model;
using TelviVel.ViewModels;
using GalaSoft.MvvmLight.Messaging;
using ZendaTro;
using System.Web;
using System.Windows.Threading;

namespace TelviVel.Views.UserControls
{
    public partial class GestionUtilisateurUc : UserControl
    {
        /// <summary>
        /// Read once from DataContext in the constructor; GetPasswordBox writes to the user it
        /// exposes.
        /// </summary>
        private GestionUtilisateurViewModel gestionUtilVM;

        public GestionUtilisateurUc()
        {
            // Required to initialize variables
            InitializeComponent();
            this.gestionUtilVM = this.DataContext as GestionUtilisateurViewModel;
            Messenger.Default.Register<string>(this, "showMsg", ShowMsg);
            Messenger.Default.Register<string>(this, "GiveFocus", GiveFocus);
            Messenger.Default.Register<string>(this, "fillPasswordBox", FillPasswordBox);
            Messenger.Default.Register<string>(this, "getPasswordBox", GetPasswordBox);
            
        }

        /// <summary>
        /// The message text is ignored and only triggers the copy; when no user is selected,
        /// nothing is written.
        /// </summary>
        private void GetPasswordBox(string msg)
        {
            if(this.gestionUtilVM.aUser != null)
            {
                this.gestionUtilVM.aUser.Mdp = this.tbMdp.Password;
            }
        }

        /// <summary>
        /// Here the message text is the password itself, shown as masked characters.
        /// </summary>
        private void FillPasswordBox(string msg)
        {
            this.tbMdp.Password = msg;
        }

        private void GiveFocus(string msg)
        {
            // Only the exact strings "Nom", "Login" and "Mdp" move focus; any other value does
            // nothing.
            if (msg == "Nom")
            {
                this.tbNom.Focus();
            }
            else if (msg == "Login")
            {
                this.tbLogin.Focus();
            }
            else if (msg == "Mdp")
            {
                this.tbMdp.Focus();
            }
        }

        private void ShowMsg(string msg)
        {
            MessageBox.Show(msg, "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Exclamation);
        }


        
    }
}
