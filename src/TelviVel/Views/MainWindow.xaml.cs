/*
 * Hosts the main window and swaps the page shown in pageHost according to string messages received
 * through MVVM Light's Messenger. The constructor subscribes this window to its tokens. Pages are
 * built on first request and then kept for reuse. The window also relays cursor changes, warning
 * boxes, the link dialog and the news notification flag to the UI or MainViewModel.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using GalaSoft.MvvmLight.Messaging;
using TelviVel.ViewModels;
using TelviVel.Views.UserControls;

namespace TelviVel.Views
{
    /// <summary>
    /// Fenêtre principale : page de connexion puis accueil ; les pages Administration, Alertes Actualités et Club
    /// s'affichent par-dessus sur le message "showUC" (chaîne vide : retour à l'accueil).
    /// </summary>
    public partial class MainWindow : Window
    {
        /// <summary>
        /// Each page is created only once, the first time it is requested, and the same instance is
        /// reused on later switches.
        /// </summary>
        private AdminPageUc _adminPage;
        private AlerteActu _alerteActuPage;
        private ClubPageUc _clubPage;

        public MainWindow()
        {
            InitializeComponent();
            Messenger.Default.Register<string>(this, "showUC", ShowUC);
            Messenger.Default.Register<Cursor>(this, "changeCursor", aCursor => Cursor = aCursor);
            Messenger.Default.Register<string>(this, "showMsgMainWindow", msg => MessageBox.Show(this, msg, "TortaTix", MessageBoxButton.OK, MessageBoxImage.Exclamation));
            Messenger.Default.Register<string>(this, "loadMsgBoxLinkView", msg => new MsgBoxLink { Owner = this }.ShowDialog());
            Messenger.Default.Register<bool>(this, "showAlerteActuNotif", visible => ViewModelLocator.MainVM.IsNotifActuVisible = visible);
            // Disables the whole window while the club popup reports that it is open, and enables
            // it again when it reports that it is closed.
            ClubViewModel._popUpOpened += ouvert => IsEnabled = !ouvert;
        }

        private void ShowUC(string page)
        {
            switch (page)
            {
                case "AdminPage":
                    pageHost.Content = _adminPage ?? (_adminPage = new AdminPageUc());
                    _adminPage.Visibility = Visibility.Visible;
                    // The admin page is made visible again on every switch, and then an empty
                    // message is sent so its own panels can react.
                    Messenger.Default.Send(string.Empty, "showUCAdmin");
                    break;
                case "AlerteActuPage":
                    pageHost.Content = _alerteActuPage ?? (_alerteActuPage = new AlerteActu());
                    // InitActus runs on every switch to this page, not only the first, so the news
                    // data is loaded again each time.
                    ViewModelLocator.AlerteActusVM.InitActus();
                    break;
                case "ClubPage":
                    pageHost.Content = _clubPage ?? (_clubPage = new ClubPageUc());
                    break;
                default:
                    // Any other value, the empty string included, clears the host, leaving the
                    // home screen underneath.
                    pageHost.Content = null;
                    break;
            }
        }
    }
}
