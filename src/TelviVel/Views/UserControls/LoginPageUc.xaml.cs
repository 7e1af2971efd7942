/*
 * Code-behind for the login page that answers two hub messages. One changes the page's mouse
 * cursor and the other shows a warning box with the application title and an exclamation icon.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;
using GalaSoft.MvvmLight.Messaging;
using TelviVel.ViewModels;
using System.Windows.Threading;

namespace TelviVel.Views.UserControls
{
    public partial class LoginPageUc : UserControl
    {
        #region ---Methodes ---

        public LoginPageUc()
        {
            InitializeComponent();

            // The token "changeCursor" is separate from the import and transfer screens' tokens,
            // so each screen's cursor is changed independently.
            Messenger.Default.Register<System.Windows.Input.Cursor>(this, "changeCursor", ChangeCursor);
            Messenger.Default.Register<string>(this, "displayMessageBoxWarning", DisplayMessageBoxWarning);
        }

        private void DisplayMessageBoxWarning(string msg)
        {
            System.Windows.MessageBox.Show(msg, "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Exclamation);
        }

        private void ChangeCursor(System.Windows.Input.Cursor aCursor)
        {
            this.Cursor = aCursor;
        }
        #endregion
    }
}
