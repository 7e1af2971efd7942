/*
 * Backs the Login tab of the connection page. ConnexionCommand looks the user up by login and
 * password (DataService.GetUserIfExist: BCrypt check of the stored hash); an unknown user or a
 * wrong password gets a message and stays on the page. A known user becomes the session's user,
 * the main window switches to MainViewModel and GoHome opens the home page (administrators and
 * users only). SuperAdmin tells whether the session is a super-administrator's, whose
 * last-connection date is then not saved.
 */
using System.Windows;
using GalaSoft.MvvmLight.CommandWpf;
using MvvmDialogs;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.Views.Pages;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.ViewModels
{
    public class LoginViewModel : NavigationFrameViewModel<User>
    {
        private readonly IDataService _dataService;
        private readonly IDialogService _dialogService;
        private RelayCommand _connexionCommand;
        private string _identifiant = string.Empty;

        public LoginViewModel(IDataService dataService, IDialogService dialogService)
        {
            _dataService = dataService;
            _dialogService = dialogService;
        }

        public const string IdentifiantPropertyName = "Identifiant";

        public string Identifiant
        {
            get => _identifiant;
            set
            {
                if (_identifiant == value)
                    return;
                _identifiant = value;
                RaisePropertyChanged(IdentifiantPropertyName);
            }
        }

        /// <summary>Set by the view from its PasswordBox, which cannot be bound.</summary>
        public string MotDePasse { get; set; } = string.Empty;

        public bool SuperAdmin { get; private set; }

        public RelayCommand ConnexionCommand => _connexionCommand ?? (_connexionCommand = new RelayCommand(ExecuteConnexionCommand));

        private void ExecuteConnexionCommand()
        {
            User user = _dataService.GetUserIfExist(Identifiant, MotDePasse);

            if (user == null)
            {
                _dialogService.ShowMessageBox(this, "Identifiant ou mot de passe incorrect.", "Connexion", MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            SuperAdmin = user.Role == User.ERole.SuperAdmin;
            NavigationService.Instance.SetUser(user);
            NavigationService.Instance.SetDefault(typeof(AccueilVNext));
            Application.Current.MainWindow.DataContext = ViewModelLocator.MainWindowVM;
            NavigationService.Instance.GoHome();
        }
    }
}
