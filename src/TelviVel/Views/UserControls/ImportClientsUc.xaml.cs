/*
 * Code-behind for the client-import screen that lets its view model change the screen's mouse
 * cursor, for example to show a wait cursor, through the "changeCursorImport" message.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using TelviVel.Model;
using TelviVel.ViewModels;
using System.Windows.Threading;
using GalaSoft.MvvmLight.Messaging;

namespace TelviVel.Views.UserControls
{
    public partial class ImportClientsUc : UserControl
    {
        #region ---------------------Methodes---------------------
        public ImportClientsUc()
        {
	        // Required to initialize variables
	        InitializeComponent();


            // The token is specific to this screen, so cursor messages meant for other screens
            // leave this one unchanged.
            Messenger.Default.Register<Cursor>(this, "changeCursorImport", ChangeCursor);
        }

        private void ChangeCursor(Cursor aCursor)
        {
            this.Cursor = aCursor;
        }
        #endregion
    }
}
