/*
 * Keeps the app-wide navigation state that the main window binds to. It swaps the displayed page,
 * keeps a history of page types, and exposes titles, banner and button visibilities, toolbar
 * settings, the signed-in user, and the current client and mission. Navigate and its variants
 * first check that the outgoing page's view model allows leaving and push the history. SetContent
 * then builds a fresh page from its type and passes the parameter to the new view model through
 * OnNavigateTo. Replacing Content always unloads the previous page's view model and clears its
 * DataContext. The role-based shortcuts need SetUser to have run first, and ShowPopupVNext opens
 * the modal client record popup while the main window is dimmed.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels;
using TortaTix.Wpf.Views.Pages;
using TortaTix.Wpf.Views.UserControls;
using Welvovo.Controls.Base.ToolBar;
using Welvovo.Controls.VNext.ControlesUtilisateur;
using Welvovo.Controls.VNext.ControlesUtilisateur.Models;
using Welvovo.Model.Entity;
using Microsoft.ApplicationInsights.DataContracts;
using System.Diagnostics;
using static Welvovo.Model.Entity.User;
using System.Windows.Media;

namespace TortaTix.Wpf.Navigation
{
    /// <summary>
    /// Singleton reached through Instance, so every view and view model shares the same history and
    /// display state.
    /// </summary>
    public sealed class NavigationService : INotifyPropertyChanged
    {
        // Instance de la classe en volatile pour les applications
        // multithreads.
        private static volatile NavigationService instance;

        // Déclaration d'un objet object qui est utilisé pour créer un verrou afin de supprimer un message d'avertissement
        // sur la mutation de l'instance.
        private static readonly object syncRoot = new Object();

        #region Navigation Propeties

        public const string BackButtonVisibilityPropertyName = "BackButtonVisibility";
        private bool _backButtonVisibility = true;
        /// <summary>
        /// Every setter here follows the same pattern: it returns early when the value is
        /// unchanged, so bindings are notified only on a real change.
        /// </summary>
        public bool BackButtonVisibility { get => _backButtonVisibility; set { if (_backButtonVisibility == value) return; _backButtonVisibility = value; RaisePropertyChanged(BackButtonVisibilityPropertyName); } }

        /// <summary>
        /// L'implémentation de INotifyPropertyChanged.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <remarks>
        /// Usine à gaz utile pour informer la vue des changements.
        /// Permet de faire remonter les changements de propriete dans <see cref="PropertyChanged"/>.
        /// </remarks>
        /// <param name="propertyName">Nom de la propriété concernée.</param>
        private void RaisePropertyChanged(string propertyName)
        {
            // The handler is read once into a local, so a handler removed between the null test
            // and the call cannot cause a null invocation.
            var eh = PropertyChanged;
            if (eh != null)
            {
                var e = new PropertyChangedEventArgs(propertyName);
                eh.Invoke(this, e);
            }
        }

        /// <summary>
        /// Private, so Instance is the only way the object gets created.
        /// </summary>
        private NavigationService() { }

        /// <summary>
        /// Holds page types, not page instances, so going back always builds a new page through
        /// SetContent. Stack enumeration starts at the most recently pushed entry, so
        /// FirstOrDefault on it returns the same element as Peek.
        /// </summary>
        private readonly Stack<Type> _stack = new Stack<Type>();

        private EMission _mission;

        private Type _defaultType;

        public Type ContentType { get; set; }

        public const string VisibilityErrorConnexionPropertyName = "VisibilityErrorConnexion";
        private Visibility _visibilityErrorConnexion = Visibility.Collapsed;
        public Visibility VisibilityErrorConnexion
        {
            get => _visibilityErrorConnexion;
            set
            {
                if (_visibilityErrorConnexion == value)
                    return;
                _visibilityErrorConnexion = value;
                RaisePropertyChanged(VisibilityErrorConnexionPropertyName);
            }
        }

        public const string UtilisateurPropertyName = "Utilisateur";
        private User _user;
        public User Utilisateur
        {
            get => _user;
            set
            {
                if (_user == value)
                    return;
                _user = value;
                RaisePropertyChanged(UtilisateurPropertyName);
            }
        }


        private FrameworkElement _content;

        public FrameworkElement Content
        {
            get => _content;
            // The outgoing element is cleaned before the field is replaced, so its view model is
            // unloaded while it is still reachable. The new page's type name then goes into
            // CurrentContentNameType: a Clients page sets it to "Clients". A null value cannot be
            // taken, because GetType is called on the new Content.
            set
            {
                if (_content == value)
                    return;

                // Nous supprimons dynamiquement le DataContext de l'ancien Content
                Clean(_content);

                _content = value;

                // Récupération du type de la page actuellement ouverte
                var typeContent = Content.GetType();
                //Récupération du nom de cette page
                var nameTypeContent = typeContent.Name;

                // On affecte le nom de la page active et informe les bindings sur le nom de la page en cours
                CurrentContentNameType = nameTypeContent;

                RaisePropertyChanged("Content");
            }
        }

        public const string CurrentContentNameTypePropertyName = "CurrentContentNameType";
        private string _CurrentContentNameType = string.Empty;

        public string CurrentContentNameType
        {
            get => _CurrentContentNameType;
            set
            {
                if (_CurrentContentNameType == value)
                    return;
                _CurrentContentNameType = value;
                RaisePropertyChanged(CurrentContentNameTypePropertyName);
            }
        }

        /// <summary>
        /// True while at least one page type is stored. This property has no setter, so code that
        /// changes _stack raises CanGoBack itself.
        /// </summary>
        public bool CanGoBack => _stack.Count > 0;

        private string _title = string.Empty;
        public string Title
        {
            get => _title;
            set
            {
                if (_title == value)
                    return;
                _title = value;
                RaisePropertyChanged("Title");
            }
        }

        public const string NomClientPropertyName = "NomClient";
        private string _nomClient = string.Empty;
        public string NomClient
        {
            get => _nomClient;
            set
            {
                if (_nomClient == value)
                    return;
                _nomClient = value;
                RaisePropertyChanged(NomClientPropertyName);
            }
        }

        private string _complementaryTitle = string.Empty;
        public const string ClientEnCoursPropertyName = "ClientEnCours";
        private Client _clientEnCours;
        public Client ClientEnCours
        {
            get => _clientEnCours;
            set
            {
                if (_clientEnCours == value)
                    return;
                _clientEnCours = value;
                RaisePropertyChanged(ClientEnCoursPropertyName);
            }
        }

        public const string ComplementaryTitlePropertyName = "ComplementaryTitle";
        /// <summary>
        /// Shown after Title. Navigate fills it from a Client parameter, and UpdateTitle overwrites
        /// it.
        /// </summary>
        public string ComplementaryTitle
        {
            get => _complementaryTitle;
            set
            {
                if (_complementaryTitle == value)
                    return;
                _complementaryTitle = value;
                RaisePropertyChanged(ComplementaryTitlePropertyName);
            }
        }

        private string _subTitle = string.Empty;
        public string SubTitle
        {
            get => _subTitle;
            set
            {
                if (_subTitle == value)
                    return;
                _subTitle = value;
                RaisePropertyChanged("SubTitle");
            }
        }

        public const string BandeauDroitVisibilityPropertyName = "BandeauDroitVisibility";
        private Visibility _bandeauDroitVisibility = Visibility.Collapsed;
        public Visibility BandeauDroitVisibility
        {
            get => _bandeauDroitVisibility;
            set
            {
                if (_bandeauDroitVisibility == value)
                    return;

                _bandeauDroitVisibility = value;
                RaisePropertyChanged(BandeauDroitVisibilityPropertyName);
            }
        }

        public const string ButtonNewClientVisibilityPropertyName = "ButtonNewClientVisibility";
        private Visibility _buttonNewClientVisibility = Visibility.Collapsed;

        public Visibility ButtonNewClientVisibility
        {
            get => _buttonNewClientVisibility;
            set
            {
                if (_buttonNewClientVisibility == value)
                    return;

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
                if (_buttonRecupClientVisibility == value)
                    return;

                _buttonRecupClientVisibility = value;
                RaisePropertyChanged(ButtonRecupClientVisibilityPropertyName);
            }
        }

        public const string VisibilityBienvenuePropertyName = "VisibilityBienvenue";
        private Visibility _visibilityBienvenue = Visibility.Collapsed;
        public Visibility VisibilityBienvenue
        {
            get => _visibilityBienvenue;
            set
            {
                if (_visibilityBienvenue == value)
                    return;

                _visibilityBienvenue = value;
                RaisePropertyChanged(VisibilityBienvenuePropertyName);
            }
        }

        public const string TextBoxSearchVisibilityPropertyName = "TextBoxSearchVisibility";
        private Visibility _textBoxSearchVisibility = Visibility.Collapsed;
        public Visibility TextBoxSearchVisibility
        {
            get => _textBoxSearchVisibility;
            set
            {
                if (_textBoxSearchVisibility == value)
                    return;

                _textBoxSearchVisibility = value;
                RaisePropertyChanged(TextBoxSearchVisibilityPropertyName);
            }
        }

        public const string VersionZoomVisibilityPropertyName = "VersionZoomVisibility";
        private Visibility _versionZoomVisibility = Visibility.Collapsed;
        public Visibility VersionZoomVisibility
        {
            get => _versionZoomVisibility;
            set
            {
                if (_versionZoomVisibility == value)
                    return;

                _versionZoomVisibility = value;
                RaisePropertyChanged(VersionZoomVisibilityPropertyName);
            }
        }

        public const string TuileFicheClientVisibilityPropertyName = "TuileFicheClientVisibility";
        private Visibility _TuileFicheClientVisibility = Visibility.Collapsed;
        public Visibility TuileFicheClientVisibility
        {
            get => _TuileFicheClientVisibility;
            set
            {
                if (_TuileFicheClientVisibility == value)
                    return;

                _TuileFicheClientVisibility = value;
                RaisePropertyChanged(TuileFicheClientVisibilityPropertyName);
            }
        }

        public const string TuileFicheClientBandeauTitreCommandPropertyName = "TuileFicheClientBandeauTitreCommand";
        private System.Windows.Input.ICommand _TuileFicheClientBandeauTitreCommand;

        public System.Windows.Input.ICommand TuileFicheClientBandeauTitreCommand
        {
            get => _TuileFicheClientBandeauTitreCommand;
            set
            {
                if (_TuileFicheClientBandeauTitreCommand == value)
                    return;

                _TuileFicheClientBandeauTitreCommand = value;
                RaisePropertyChanged(TuileFicheClientBandeauTitreCommandPropertyName);
            }
        }

        public const string SousTitreForegroundPropertyName = "SousTitreForeground";
        /// <summary>
        /// Resolved once, when the singleton is built. It uses the application brush resource when
        /// an Application exists and red otherwise.
        /// </summary>
        Brush _SousTitreForeground = Application.Current != null ?
            (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenGrisTresFonce"]
            : Brushes.Red;

        public Brush SousTitreForeground
        {
            get => _SousTitreForeground;
            set
            {
                if (_SousTitreForeground == value)
                    return;

                _SousTitreForeground = value;
                RaisePropertyChanged(SousTitreForegroundPropertyName);
            }
        }

        public const string ErrorMsgPropertyName = "ErrorMsg";
        private string _errorMsg = string.Empty;
        public string ErrorMsg
        {
            get => _errorMsg;
            set
            {
                if (_errorMsg == value)
                    return;
                _errorMsg = value;
                RaisePropertyChanged(ErrorMsgPropertyName);
            }
        }

        public const string ToolBarActionsPropertyName = "ToolBarActions";
        private List<ActionBaseType> _toolbarActions = new List<ActionBaseType>();
        public List<ActionBaseType> ToolBarActions
        {
            get => _toolbarActions;
            set
            {
                if (_toolbarActions == value)
                    return;

                _toolbarActions = value;
                RaisePropertyChanged(ToolBarActionsPropertyName);
            }
        }

        public const string ToolBarActionsVisibilityPropertyName = "ToolBarActionsVisibility";
        private int _toolBarActionsVisibility = 1;

        public int ToolBarActionsVisibility
        {
            get => _toolBarActionsVisibility;
            set
            {
                if (_toolBarActionsVisibility == value)
                    return;

                _toolBarActionsVisibility = value;
                RaisePropertyChanged(ToolBarActionsVisibilityPropertyName);
            }
        }

        public const string ToolBarBrushPropertyName = "ToolBarBrush";
        private Brush _toolBarBrush = Brushes.Black;

        public Brush ToolBarBrush
        {
            get => _toolBarBrush;
            set
            {
                if (_toolBarBrush == value)
                    return;

                _toolBarBrush = value;
                RaisePropertyChanged(ToolBarBrushPropertyName);
            }
        }

        public const string ToolBarFontSizePropertyName = "ToolBarFontSize";
        private double _toolbarFontSize = 20;
        public double ToolBarFontSize
        {
            get => _toolbarFontSize;
            set
            {
                if (_toolbarFontSize == value)
                    return;

                _toolbarFontSize = value;
                RaisePropertyChanged(ToolBarFontSizePropertyName);
            }
        }
        #endregion

        /// <summary>
        /// Type used by GoDefault, and by Navigate when it is given a null type.
        /// </summary>
        public void SetDefault(Type defaultType)
        {
            _defaultType = defaultType;
        }

        /// <summary>
        /// Must run before GoHome, GoClients, GoEtudes or GoSettings, which read _user.Role without
        /// a null check.
        /// </summary>
        public void SetUser(User user)
        {
            Utilisateur = user;
        }

        public User GetUser()
        {
            return _user;
        }

        public const string MissionCourantePropertyName = "MissionCourante";

        /// <summary>
        /// Mission pour les requetes en base de données et l'affichage dynamique des pages
        /// </summary>
        public EMission MissionCourante
        {
            get => _mission;
            set
            {
                if (_mission != value)
                {
                    _mission = value;
                    RaisePropertyChanged(MissionCourantePropertyName);
                    RaisePropertyChanged(MissionCourantePropertyName);
                }
            }
        }

        #region Methods Popup

        /// <summary>
        /// Prepares each tab's view model before the window exists. Client-frame view models
        /// receive Item (the client passed in) and then NavigateLoaded. User-frame view models only
        /// get NavigateLoaded. Any other data context is left as it is.
        /// </summary>
        public void ShowPopupVNext(string titlePopup, List<ListPopupVNextItem> itemsContent, double? withWindow, double? heightWindow, bool isOngletsVisible = true, Client Item = null)
        {
            foreach (var item in itemsContent)
            {
                if (item.DataContextForContent is NavigationFrameViewModel<Client> viewContextClient)
                {
                    viewContextClient.Item = Item;
                    viewContextClient.NavigateLoaded();
                }
                if (item.DataContextForContent is NavigationFrameViewModel<User> viewContextUser)
                {
                    viewContextUser.NavigateLoaded();
                }
            }


            PopupVNext popupGestionUtilisateur = new PopupVNext(isOngletsVisible);
            // Width and height are applied only when supplied; otherwise PopupVNext keeps its own
            // sizes.
            if (withWindow != null)
                popupGestionUtilisateur.WidthContent = (double)withWindow;
            if (heightWindow != null)
                popupGestionUtilisateur.HeightContent = (double)heightWindow;
            // Dims the main window. PopupVNext_Closed restores it, which is why the Closed handler
            // is attached before ShowDialog.
            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
            popupGestionUtilisateur.ItemsSource = itemsContent;
            popupGestionUtilisateur.TitlePopup = titlePopup;
            popupGestionUtilisateur.Closed += PopupVNext_Closed;
            popupGestionUtilisateur.Activate();
            // ShowDialog blocks until the popup closes, so the caller resumes only after the user
            // is done with it.
            popupGestionUtilisateur.ShowDialog();
        }

        /// <summary>
        /// Runs when a popup opened by ShowPopupVNext closes. It restores the main window's
        /// opacity, sets the spinner text for later use and clears the busy state.
        /// </summary>
        private void PopupVNext_Closed(object sender, EventArgs e)
        {
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
            ViewModelLocator.MainWindowVM.SpinnerText = "Modification en cours...";
            ViewModelLocator.MainWindowVM.IsBusy = false;

        }
        #endregion

        #region Title methods

        /// <summary>
        /// complementaryTitle defaults to null, so UpdateTitle("x") also clears a client name that
        /// Navigate placed in ComplementaryTitle.
        /// </summary>
        public void UpdateTitle(string title, string complementaryTitle = null)
        {
            SetTitle(title, complementaryTitle);
        }

        public void UpdateSubTitle(string subTitle)
        {
            SetSubTitle(subTitle);
        }

        public void UpdateBandeauDroitVisibility(Visibility bandeauDroitVisibility)
        {
            SetBandeauDroitVisibility(bandeauDroitVisibility);
        }

        #endregion Title methods

        /// <summary>
        /// Asks the current page's view model whether leaving is allowed. A DataContext that is
        /// null or not a NavigationViewModel yields false and blocks navigation. Content must be
        /// non-null here, which Navigate checks before calling.
        /// </summary>
        public bool CanNavigate()
        {
            return Content.DataContext is NavigationViewModel vm && vm.CanNavigate();
        }

        /// <summary>
        /// Closes the first open window of type T and does nothing when none is open.
        /// </summary>
        public void CloseWindow<T>() where T : Window
        {
            var Windows = Application.Current.Windows.OfType<T>();

            if (Windows == null)
                return;

            var window = (Window)Windows.FirstOrDefault();

            if (window == null)
                return;

            window.Close();
        }

        public void CloseParentWindow(UserControl userControl)
        {
            // GetWindow returns null for a control that is not hosted in a window, and then
            // nothing is closed.
            var win = Window.GetWindow(userControl);
            win?.Close();
        }
        /// <summary>
        /// Shows contentType and hands param to the new view model. When stack is true, the current
        /// page is recorded for GoBack and the outgoing view model is kept alive; when stack is
        /// false, SetContent may dispose it. Returns false only when the current page refuses to be
        /// left.
        /// </summary>
        public bool Navigate(Type contentType, object param, bool stack = true, bool isNewHypothese = false)
        {
            // These header updates run before the CanNavigate check. A null param clears
            // ComplementaryTitle. A Client sets it to a space plus first and last name, so Prenom
            // "A" and Nom "B" give " A B". An Etude sets MissionCourante from its MissionId.
            if (param == null) ComplementaryTitle = string.Empty;

            if (param is Client client)
                ComplementaryTitle = " " + client.Prenom + " " + client.Nom;

            if (param is Etude etude)
                Instance.MissionCourante = etude.MissionId;

            // Only a page that is already shown can refuse, so the first navigation always
            // proceeds.
            if (Content != null && !CanNavigate())
                return false;

            ContentType = contentType;

            // The right banner is shown only on AccueilVNext, and the back button is hidden on
            // AccueilVNext and ResultatEtude.
            if (ContentType == typeof(AccueilVNext))
                BandeauDroitVisibility = Visibility.Visible;
            else
                BandeauDroitVisibility = Visibility.Collapsed;

            if (ContentType == typeof(AccueilVNext) || ContentType == typeof(ResultatEtude))
                BackButtonVisibility = false;
            else
                BackButtonVisibility = true;

            // The current page type is pushed only when the target is not already in the history.
            // For example, with history [Clients] and Etudes on screen, navigating to Clients with
            // stack true pushes nothing.
            if (stack && Content != null && !_stack.Contains(contentType))
            {
                _stack.Push(Content.GetType());
                RaisePropertyChanged("CanGoBack");
            }

            // A null type falls back to the default from SetDefault. If that is also null, no
            // content is set but true is still returned.
            if (contentType == null)
                contentType = _defaultType;

            if (contentType != null)
                SetContent(contentType, param, !stack, isNewHypothese);

            return true;
        }

        /// <summary>
        /// Works like Navigate but skips the CanNavigate check and the parameter-driven title and
        /// mission updates. It always hides the right banner and the back button.
        /// </summary>
        public bool NavigateRapportAP(Type contentType, Etude param, bool stack, bool isNewHypothese)
        {
            BandeauDroitVisibility = Visibility.Collapsed;
            BackButtonVisibility = false;

            if (stack && Content != null && !_stack.Contains(contentType))
            {
                _stack.Push(Content.GetType());
                RaisePropertyChanged("CanGoBack");
            }

            if (contentType == null)
                contentType = _defaultType;

            if (contentType != null)
                SetContent(contentType, param, !stack, isNewHypothese);

            return true;
        }

        public void GoBackFromRapportAP(Etude param)
        {
            // Navigates to the most recent history entry without stacking. The entry is popped
            // only after navigation succeeds, so a refused navigation leaves the history intact.
            var contentType = _stack.FirstOrDefault();

            if (Navigate(contentType, param, false) && _stack.Count > 0)
            {
                _stack.Pop();
                RaisePropertyChanged("CanGoBack");
            }
        }

        /// <summary>
        /// Only administrators and simple users are sent home; other roles stay where they are.
        /// Home is shown without recording the current page.
        /// </summary>
        public void GoHome()
        {
            if (_user.Role == ERole.Admin || _user.Role == ERole.User) //Administrateur ou Collaborateur
                Navigate(typeof(AccueilVNext), null, false);
        }

        #region GoClientFileXLarge

        /// <summary>
        /// Opens the client record popup with civil status, documents and studies tabs.
        /// ClientEnCours takes this client only when none is set yet, so an earlier current client
        /// is kept.
        /// </summary>
        public void GoFicheClient(IDataService dataService, bool IsReadOnly, Client client)
        {
            try
            {
                var timer = Stopwatch.StartNew();
                Mouse.OverrideCursor = Cursors.Wait;

                if (ClientEnCours == null)
                    ClientEnCours = client;

                if (client != null)
                {
                    List<ListPopupVNextItem> itemsContent = new List<ListPopupVNextItem>();

                    itemsContent.Add(new ListPopupVNextItem() { ContentToDisplayLabel = "État civil", ContentToDisplay = new ucEtatCivil(), DataContextForContent = ViewModelLocator.EtatCivilVM });
                    itemsContent.Add(new ListPopupVNextItem() { ContentToDisplayLabel = "Document", ContentToDisplay = new ucClientDocuments(), DataContextForContent = ViewModelLocator.ClientDocumentsVM });
                    itemsContent.Add(new ListPopupVNextItem() { ContentToDisplayLabel = "Etudes", ContentToDisplay = new ucListeEtude(), DataContextForContent = ViewModelLocator.ListeEtudeVM });


                    // The wait cursor is reset before the modal popup opens, and again in finally,
                    // so it is never left on after an exception.
                    Mouse.OverrideCursor = Cursors.Arrow;
                    // Tells the studies list it is hosted in the popup before the popup loads its
                    // view models.
                    ViewModelLocator.ListeEtudeVM.Context = ETypeContext.Popup;
                    Instance.ShowPopupVNext("Données signalétiques et familiales", itemsContent, 955, 750, Item: client);
                }
                timer.Stop();
                // ShowPopupVNext blocks until the popup closes, so the elapsed seconds recorded
                // here include the time the user spends in it.
                App.InsightHelper.TrackEvent(new EventTelemetry($"NavigationService/GoFicheClient"), timer.Elapsed.TotalSeconds);
            }
            catch (Exception ex)
            {
                // Failures are recorded as non-fatal and not rethrown, so the caller never sees
                // them.
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
            finally
            {
                Mouse.OverrideCursor = Cursors.Arrow;
            }

        }
        #endregion GoClientFileXLarge

        /// <summary>
        /// param is handed to the Clients page's view model, and the current page is kept in
        /// history.
        /// </summary>
        public void GoClients(string param)
        {
            if (_user.Role == ERole.User || _user.Role == ERole.Admin) //Collaborateur ou Administrateur
                Navigate(typeof(Clients), param, true);
        }
        public void GoEtudes()
        {
            if (_user.Role == ERole.User || _user.Role == ERole.Admin) //Collaborateur ou Administrateur
                Navigate(typeof(Etudes), null, true);
        }
        /// <summary>
        /// Administrators, visitors and undefined roles open Settings without history. A simple
        /// user opens it with history, and the user-management view model then opens that user's
        /// own record, wrapped in a ContentItem. Any other role does nothing.
        /// </summary>
        public async Task GoSettings()
        {
            if (_user.Role == ERole.Admin || _user.Role == ERole.Visiteur || _user.Role == ERole.NonDefini)
                Navigate(typeof(Settings), _user, false);
            if (_user.Role == ERole.User)
            {
                Navigate(typeof(Settings), _user, true);
                var user = Instance.GetUser();
                await ViewModelLocator.GestionUtilisateurVM.ExecuteClickCommand(new Welvovo.Model.CustomListView.ContentItem() { AttachedObject = user });
            }
        }

        /// <summary>
        /// Goes through GoSettings when the default page is Settings, so the role rules apply
        /// there. Any other default is shown with no parameter and no history.
        /// </summary>
        public async Task GoDefault()
        {
            if (_defaultType == typeof(Settings))
                await GoSettings();
            else
                Navigate(_defaultType, null, false);
        }

        /// <summary>
        /// Does nothing on an empty history; otherwise it follows the same navigate-then-pop order
        /// as GoBackFromRapportAP.
        /// </summary>
        public void GoBack()
        {
            if (_stack.Count <= 0) return;

            var contentType = _stack.FirstOrDefault();

            if (Navigate(contentType, null, false))
            {
                _stack.Pop();
                RaisePropertyChanged("CanGoBack");
            }
        }

        /// <summary>
        /// Empties the history and raises CanGoBack, so bindings see the empty history.
        /// </summary>
        public void ClearHistory()
        {
            _stack.Clear();
            RaisePropertyChanged("CanGoBack");
        }

        /// <summary>
        /// Démarre la navigation d'un Content
        /// </summary>
        /// <param name="type"></param>
        /// <param name="parameter"></param>
        /// <param name="disposeViewModel"></param>
        /// <param name="isNewHypothese"></param>
        private void SetContent(Type type, object parameter, bool disposeViewModel, bool isNewHypothese = false)
        {
            // Always builds a new instance through the type's parameterless constructor, even when
            // the same type is already shown. The type must derive from FrameworkElement, or the
            // cast throws.
            var previousType = Content?.GetType();

            if (previousType != null)
            {
                if (previousType != type)
                {
                    // This early Clean runs only when the outgoing page is being disposed and the
                    // new type is not in history. The Content setter also cleans the outgoing
                    // element; after a call here it finds a null DataContext and returns.
                    if (!_stack.Contains(type) & disposeViewModel)
                        Clean(Content);

                    Content = (FrameworkElement)Activator.CreateInstance(type);
                }
                else
                    Content = (FrameworkElement)Activator.CreateInstance(type);
            }
            else
                Content = (FrameworkElement)Activator.CreateInstance(type);

            // The new view model is told the previous page type, the parameter and the
            // new-hypothesis flag. A page whose DataContext is not a NavigationViewModel gets no
            // notification.
            if (isNewHypothese)
                (Content?.DataContext as NavigationViewModel)?.OnNavigateTo(new NavigationEventArgs(previousType, parameter, isNewHypothese));
            else
                (Content?.DataContext as NavigationViewModel)?.OnNavigateTo(new NavigationEventArgs(previousType, parameter, false));
        }


        private void SetTitle(string newTitle, string newComplementaryTitle)
        {
            Title = newTitle;
            ComplementaryTitle = newComplementaryTitle;
        }

        private void SetSubTitle(string newSubTitle)
        {
            SubTitle = newSubTitle;
        }

        private void SetBandeauDroitVisibility(Visibility newBandeauDroitVisibility)
        {
            BandeauDroitVisibility = newBandeauDroitVisibility;
        }

        /// <summary>
        /// Skips null elements and elements without a DataContext. Any other DataContext must be a
        /// NavigationViewModel, or the cast throws.
        /// </summary>
        private void Clean(FrameworkElement element)
        {
            if (element?.DataContext == null)
                return;

            // Effacement du ViewModel de la vue précédente
            ((NavigationViewModel)element.DataContext).Unload();
            // Effacement du DataContext
            element.DataContext = null;
        }

        #region Visibility Actions

        public const string VisibilityIconSRemPropertyName = "VisibilityIconSRem";
        private Visibility _visibilityIconSRem = Visibility.Collapsed;


        public Visibility VisibilityIconSRem
        {
            get => _visibilityIconSRem;
            set
            {
                if (_visibilityIconSRem == value)
                    return;

                _visibilityIconSRem = value;
                RaisePropertyChanged(VisibilityIconSRemPropertyName);
            }
        }

        /// <summary>
        /// Title colour changes go through this reference and are ignored while it is unset.
        /// </summary>
        public MainViewModel MainViewModelInstance { get; set; }

        public void UpdateTitleForeground(Brush color)
        {
            if (MainViewModelInstance != null)
                MainViewModelInstance.TitleForeground = color;
        }

        /// <summary>
        /// Puts back the textPrimary brush from the application resources.
        /// </summary>
        public void ResetTitleForeground()
        {
            if (MainViewModelInstance != null)
                MainViewModelInstance.TitleForeground = (System.Windows.Media.SolidColorBrush)Application.Current.Resources["textPrimary"];
        }

        private string _titleIcon;

        public string TitleIcon
        {
            get => _titleIcon;
            set
            {
                if (_titleIcon != value)
                {
                    _titleIcon = value;
                    RaisePropertyChanged("TitleIcon");
                }
            }
        }

        private Thickness _titreMarginLeft;

        public Thickness TitreMarginLeft
        {
            get => _titreMarginLeft;
            set
            {
                if (_titreMarginLeft != value)
                {
                    _titreMarginLeft = value;
                    RaisePropertyChanged("TitreMarginLeft");
                }
            }
        }

        public const string AddNewCommandPropertyName = "AddNewCommand";
        private System.Windows.Input.ICommand _addNewCommand;

        public System.Windows.Input.ICommand AddNewCommand
        {
            get => _addNewCommand;
            set
            {
                if (_addNewCommand == value)
                    return;

                _addNewCommand = value;
                RaisePropertyChanged(AddNewCommandPropertyName);
            }
        }

        #endregion

        public string BaseErrorMessage { get; internal set; }

        #region Instance

        /// <summary>
        /// Instance de la classe en volatile pour les applications multithreads.
        /// </summary>
        public static NavigationService Instance
        {
            get
            {
                // Double-checked locking. The outer test avoids taking the lock once the instance
                // exists. The inner test stops two threads that both passed the outer test from
                // creating two instances. The volatile field makes the published reference visible
                // to other threads.
                if (instance == null)
                {
                    lock (syncRoot)
                    {
                        if (instance == null)
                        {
                            instance = new NavigationService();
                        }
                    }
                }
                return instance;
            }
        }

        #endregion Instance

    }
}
