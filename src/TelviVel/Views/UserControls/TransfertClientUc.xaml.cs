/*
 * Code-behind for the client-transfer screen that lets its view model swap the screen's mouse
 * cursor through the "changeCursorTransfert" message, for example while a transfer runs.
 */
using System.Windows.Controls;
using TelviVel.Model;
using TelviVel.ViewModels;
using GalaSoft.MvvmLight.Messaging;
using System.Windows.Input;
using System.Windows.Threading;

namespace TelviVel.Views.UserControls
{
    /// <summary>
    /// Logique d'interaction pour TransfertClientUc.xaml
    /// </summary>
    public partial class TransfertClientUc : UserControl
    {
        #region Public methods

        public TransfertClientUc()
        {
	        // Required to initialize variables
	        InitializeComponent();
            Messenger.Default.Register<Cursor>(this, "changeCursorTransfert", ChangeCursor);
        }

        private void ChangeCursor(Cursor aCursor)
        {
            // Setting the cursor on the control affects only the pointer while it is over this
            // screen.
            this.Cursor = aCursor;
        }
        #endregion
    }
}
