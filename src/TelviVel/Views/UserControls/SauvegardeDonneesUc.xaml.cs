/*
 * Code-behind for the backup screen that moves the backup password through the messaging hub.
 * "fillPasswordSauvegarde" puts a value into the PasswordBox, and "getPasswordBoxSauvegarde"
 * pushes the typed value into the view model obtained from ViewModelLocator.
 */
using System.Windows.Controls;
using GalaSoft.MvvmLight.Messaging;
using TelviVel.ViewModels;
using System.Windows;
using System.Windows.Threading;

namespace TelviVel.Views.UserControls
{
    /// <summary>
    /// Interaction logic for SauvegardeDonnees.xaml
    /// </summary>
    public partial class SauvegardeDonneesUc : UserControl
    {
        #region Public methods
        /// <summary>
        /// Constructeur
        /// </summary>
        public SauvegardeDonneesUc()
        {
            InitializeComponent();
        
            Messenger.Default.Register<string>(this, "fillPasswordSauvegarde", FillPasswordSauvegarde);
            Messenger.Default.Register<string>(this, "getPasswordBoxSauvegarde", GetPasswordBoxSauvegarde);
        }

        

        private void FillPasswordSauvegarde(string msg)
        {
            // The message text itself becomes the displayed password.
            this.passwordBox.Password = msg;
        }

        private void GetPasswordBoxSauvegarde(string msg)
        {
            // The message text is ignored; only the PasswordBox content is stored.
            ViewModelLocator.SauvegardeDonneesVM.Password = this.passwordBox.Password;
        }
        #endregion

    }
}
