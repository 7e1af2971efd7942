/*
 * Code-behind for the restore screen that moves the restore password through the messaging hub.
 * One message fills the PasswordBox, and another copies what was typed into the shared backup view
 * model's Password.
 */
using System.Windows.Controls;
using GalaSoft.MvvmLight.Messaging;
using TelviVel.ViewModels;
using TelviVel.Model;

namespace TelviVel.Views.UserControls
{
    /// <summary>
    /// Logique d'interaction pour RestaurationDonneesUC.xaml
    /// </summary>
    public partial class RestaurationDonneesUC : UserControl
    {
        #region ---Methodes ---
        /// <summary>
        /// Constructeur
        /// </summary>
        public RestaurationDonneesUC()
        {
            // Required to initialize variables
            InitializeComponent();

            Messenger.Default.Register<string>(this, "fillPasswordRestauration", FillPasswordRestauration);
            Messenger.Default.Register<string>(this, "getPasswordBoxRestauration", GetPasswordBoxRestauration);
        }

        private void FillPasswordRestauration(string msg)
        {
            // The message text is the password to display.
            this.passwordBoxReastauration.Password = msg;
        }

        private void GetPasswordBoxRestauration(string msg)
        {
            // The restore password is written to the backup screen's view model, so both screens
            // feed the same Password property and the last copy wins.
            ViewModelLocator.SauvegardeDonneesVM.Password = this.passwordBoxReastauration.Password;
        }
        #endregion
    }
}
