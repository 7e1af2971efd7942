/*
 * Code-behind for the sign-in form that gives the identification view model access to fields it
 * cannot bind. On request it copies the login, licence and password text into the current user and
 * moves focus to the login or password box. It also clears the login and password boxes. In every
 * handler the message text is ignored and only its token picks the action.
 */
using System.Windows;
using System.Windows.Controls;
using GalaSoft.MvvmLight.Messaging;
using TelviVel.ViewModels;

namespace TelviVel.Views.UserControls
{
    /// <summary>
    /// Logique d'interaction pour LoginUc.xaml
    /// </summary>
    public partial class LoginUc : UserControl
    {
        /// <summary>
        /// Read from DataContext once in the constructor; the Get handlers write through its
        /// UtilisateurCourant.
        /// </summary>
        IdentificationViewModel identificationVM;
        /// <summary>
        /// Constructeur
        /// </summary>
        public LoginUc()
        {
           InitializeComponent();
               
            this.identificationVM = this.DataContext as IdentificationViewModel;
            Messenger.Default.Register<string>(this, "clearLoginBox", ClearLoginBox);
            Messenger.Default.Register<string>(this, "clearPasswordBox", ClearPasswordBox);
            Messenger.Default.Register<string>(this, "getPassword", GetPassword);
            Messenger.Default.Register<string>(this, "getLogin", GetLogin);
            Messenger.Default.Register<string>(this, "getLicence", GetLicence);
            Messenger.Default.Register<string>(this, "getPasswordBoxFocus", GetPasswordBoxFocus);
            Messenger.Default.Register<string>(this, "getLoginBoxFocus", GetLoginBoxFocus);
        }

        /// <summary>
        /// Copies the typed login into the current user only when that user object exists.
        /// </summary>
        private void GetLogin(string obj)
        {
            if (this.identificationVM.UtilisateurCourant.unUtilisateur != null)
            {
                this.identificationVM.UtilisateurCourant.unUtilisateur.Login = tbLogin.Text;
            }
        }

        /// <summary>
        /// Copies the licence box text as-is into the user's Licences, with no splitting or
        /// validation here.
        /// </summary>
        private void GetLicence(string obj)
        {
            if (this.identificationVM.UtilisateurCourant.unUtilisateur != null)
            {
                identificationVM.UtilisateurCourant.unUtilisateur.Licences = this.tbLicence.Text;
            }
        }

        private void GetLoginBoxFocus(string msg)
        {
            this.tbLogin.Focus();
        }

        private void GetPasswordBoxFocus(string msg)
        {
            this.tbPassword.Focus();
        }

        /// <summary>
        /// Récupère et stocke le mot de passe au cas où
        /// </summary>
        /// <param name="msg"></param>
        private void GetPassword(string msg)
        {
            // The password is copied only when asked for by message because PasswordBox content
            // cannot be bound.
            if(this.identificationVM.UtilisateurCourant != null && this.identificationVM.UtilisateurCourant.unUtilisateur != null)
            {
                identificationVM.UtilisateurCourant.unUtilisateur.Mdp = tbPassword.Password;
            }
        }

        /// <summary>
        /// Sets the box to an empty string rather than null, so the view model reads empty text
        /// afterwards.
        /// </summary>
        private void ClearLoginBox(string msg)
        {
            this.tbLogin.Text = string.Empty;
        }

        private void ClearPasswordBox(string msg)
        {
            this.tbPassword.Password = string.Empty;
        }
    }
}
