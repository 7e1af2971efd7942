/*
 * Base class for every navigable screen, holding header texts, visibility switches for banners,
 * buttons and the search box, an error message, and a validity flag that the screen sets itself.
 * Navigation code calls OnNavigateTo with the arguments of a move, and OnNavigateFrom, directly or
 * through Unload, when a screen is left; both are empty hooks here. CanNavigate combines the
 * validity flag with the current connection state and, on each call, shows or hides the shared
 * connection-error indicator on the navigation service.
 */
using CommonServiceLocator;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight;
using System.Windows;
using TortaTix.Wpf.Views.UserControls;

namespace TortaTix.Wpf.ViewModels
{
    public abstract class NavigationViewModel : ViewModelBase
    {
        #region Attributs

        private string _title = string.Empty;
        private bool _isValid = true;
        /// <summary>
        /// Full opacity by default; the setter compares doubles exactly, so only an identical value
        /// skips the notification.
        /// </summary>
        private double _controlOpacity = 1;
        private string _subTitle = string.Empty;
        private string _complementaryTitle = string.Empty;
        /// <summary>
        /// The banner, welcome and client-tile areas start collapsed, while the new-client,
        /// client-retrieval and search-box fields keep the enum default, which is
        /// Visibility.Visible.
        /// </summary>
        private Visibility _bandeauDroitVisibility = Visibility.Collapsed;
        private Visibility _visibilityBienvenue = Visibility.Collapsed;
        private Visibility _TuileFicheClientVisibility = Visibility.Collapsed;
        #endregion

        #region Propriétés
        public const string ControlOpacityPropertyName = "ControlOpacity";

        /// <summary>
        /// Opacité des contrôles se trouvant sur la page avec un background
        /// </summary>
        public double ControlOpacity
        {
            get => _controlOpacity;
            set
            {
                if (_controlOpacity == value)
                {
                    return;
                }
                _controlOpacity = value;
                RaisePropertyChanged(ControlOpacityPropertyName);
            }
        }

        public string Title
        {
            get => _title;
            set
            {
                if (_title == value)
                {
                    return;
                }
                _title = value;
                // Title, SubTitle, ComplementaryTitle and ErrorMsg raise with literal strings
                // instead of name constants, so renaming one of these properties needs the
                // matching string changed too.
                RaisePropertyChanged("Title");
            }
        }

        public string SubTitle
        {
            get => _subTitle;
            set
            {
                if (_subTitle == value)
                {
                    return;
                }
                _subTitle = value;
                RaisePropertyChanged("SubTitle");
            }
        }

        public string ComplementaryTitle
        {
            get => _complementaryTitle;
            set
            {
                if (_complementaryTitle == value)
                {
                    return;
                }
                _complementaryTitle = value;
                RaisePropertyChanged("ComplementaryTitle");
            }
        }

        public const string BandeauDroitVisibilityPropertyName = "BandeauDroitVisibility";

        public Visibility BandeauDroitVisibility
        {
            get => _bandeauDroitVisibility;
            set
            {
                if (_bandeauDroitVisibility == value) return;
                _bandeauDroitVisibility = value;
                RaisePropertyChanged(BandeauDroitVisibilityPropertyName);
            }
        }
        public const string ButtonNewClientVisibilityPropertyName = "ButtonNewClientVisibility";

        private Visibility _buttonNewClientVisibility;

        public Visibility ButtonNewClientVisibility
        {
            get => _buttonNewClientVisibility;
            set
            {
                if (_buttonNewClientVisibility == value) return;
                _buttonNewClientVisibility = value;
                RaisePropertyChanged(ButtonNewClientVisibilityPropertyName);
            }
        }
        public const string ButtonRecupClientVisibilityPropertyName = "ButtonRecupClientVisibility";

        private Visibility _buttonRecupClientVisibility;

        public Visibility ButtonRecupClientVisibility
        {
            get => _buttonRecupClientVisibility;
            set
            {
                if (_buttonRecupClientVisibility == value) return;
                _buttonRecupClientVisibility = value;
                RaisePropertyChanged(ButtonRecupClientVisibilityPropertyName);
            }
        }
        public const string VisibilityBienvenuePropertyName = "VisibilityBienvenue";

        public Visibility VisibilityBienvenue
        {
            get => _visibilityBienvenue;
            set
            {
                if (_visibilityBienvenue == value) return;
                _visibilityBienvenue = value;
                RaisePropertyChanged(VisibilityBienvenuePropertyName);
            }
        }
        public const string TextBoxSearchVisibilityPropertyName = "TextBoxSearchVisibility";

        private Visibility _textBoxSearchVisibility;

        public Visibility TextBoxSearchVisibility
        {
            get => _textBoxSearchVisibility;
            set
            {
                if (_textBoxSearchVisibility == value) return;
                _textBoxSearchVisibility = value;
                RaisePropertyChanged(TextBoxSearchVisibilityPropertyName);
            }
        }
        public const string TuileFicheClientVisibilityPropertyName = "TuileFicheClientVisibility";

        public Visibility TuileFicheClientVisibility
        {
            get => _TuileFicheClientVisibility;
            set
            {
                if (_TuileFicheClientVisibility == value) return;
                _TuileFicheClientVisibility = value;
                RaisePropertyChanged(TuileFicheClientVisibilityPropertyName);
            }
        }
        public string ErrorMsg
        {
            // The backing field is declared further down, under the button members, and starts as
            // an empty string.
            get => _errorMsg;
            set
            {
                if (_errorMsg == value)
                {
                    return;
                }
                _errorMsg = value;
                RaisePropertyChanged("ErrorMsg");
            }
        }

        #endregion

        /// <summary>
        /// Read only by CanNavigate. SetIsValid raises no PropertyChanged, so a new value takes
        /// effect only the next time CanNavigate is evaluated.
        /// </summary>
        private bool GetIsValid()
        {
            return _isValid;
        }

        public void SetIsValid(bool value)
        {
            _isValid = value;
        }
        #region Méthodes

        /// <summary>
        /// Empty hook; screens override it to pick up the arguments of the move that brought them
        /// here.
        /// </summary>
        public virtual void OnNavigateTo(NavigationEventArgs argument)
        {

        }

        public virtual void OnNavigateFrom()
        {

        }
        #endregion

        #region Boutons
        private string _errorMsg = string.Empty;

        /// <summary>
        /// Empty hook for screens that show their own error display.
        /// </summary>
        public virtual void AfficherErreur()
        {

        }
        #endregion


        #region Méthodes

        public virtual bool CanNavigate()
        {

            // The connection state is read twice, once for the indicator and once for the result.
            // Example: valid and offline shows the indicator and returns false; invalid and online
            // hides the indicator but still returns false.
            NavigationService.Instance.VisibilityErrorConnexion = ConnexionHelper.IsConnected ? Visibility.Collapsed : Visibility.Visible;
            return GetIsValid() && ConnexionHelper.IsConnected;
        }

        #endregion
        public void Unload()
        {
            // Lets a view run the leave hook without passing any navigation arguments.
            OnNavigateFrom();
        }
    }
}
