/*
 * Builds the state behind the home screen and the commands it exposes. The constructor loads the
 * data service's clients into ListeClients and derives the content tiles from them. It also builds
 * two notification lists, one by computed departure date and one by age in multiples of five, then
 * starts a background fetch of the birth-month table and applies the user's saved palette. Search
 * text reaches TriListe through the SearchText setter and replaces ListeClients. The DarkMode and
 * LightMode setters route through GetStyle, which rewrites application brush resources and saves
 * the choice. Commands delegate to the NavigationService singleton and to view models from
 * ViewModelLocator, and most report their elapsed time to Application Insights.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Collections.ObjectModel;
using MvvmDialogs;
using System.Windows.Media;
using GalaSoft.MvvmLight;
using CommunityToolkit.Mvvm.Input;
using CommunityToolkit.Mvvm.Messaging;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Controls.VNext.ControlesUtilisateur.Models;
using Welvovo.Model.Entity;
using Client = Welvovo.Model.Entity.Client;
using System.Diagnostics;
using Welvovo.Model.CustomListView;
using System.Windows.Input;
using TortaTix.Wpf.Views.UserControls.ucAP;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Datas.Core;
using Welvovo.FontWelvovo;

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// This class contains properties that the main View can data bind to.
    /// <para>
    /// Use the <strong>mvvminpc</strong> snippet to add bindable properties to this ViewModel.
    /// </para>
    /// <para>
    /// You can also use Blend to data bind with the tool's support.
    /// </para>
    /// <para>
    /// See http://www.galasoft.ch/mvvm
    /// </para>
    /// </summary>
    public class MainViewModel : ViewModelBase
    {
        #region Fields
        private List<Client> FilteredListeClients;
        /// <summary>
        /// Source of all client data used here: ListeClientsWithEtudes feeds ListeClients, TriListe
        /// and RefreshClientsAction, GetClients feeds the RIS/EIG list, GetClient reloads one
        /// client for ExecuteClientCommand, and the same service persists the theme choice and the
        /// last-connection stamp.
        /// </summary>
        private readonly IDataService _dataService;
        private readonly IDialogService _dialogService;
        private string linkTwitter = @"https://alerts.example/Alertes/TwitterPageDark.html";
        #endregion
        #region Properties

        /// <summary>
        /// Set once by the constructor and read only by GetDonneesFromWebApi, which fetches the
        /// birth-month table that GetDateDepartLegal looks up.
        /// </summary>
        protected IWebDataService WebdataService { get; set; }

        /// <summary>
        /// Permet de récupérer le nombre de mois pour un client dont il faudra prendre en compte pour son départ à la retraite légale  
        /// clé Tuple<int,int,int> -> Année de naissance,Mois de Naissance,Année départ en retraite
        /// valeur -> Nombre de mois en rapport avec la réforme de 2021
        /// </summary>
        public Dictionary<Tuple<int, int, int>, int> NombresMoisDepartRetraiteLegale { get; set; }

        /// <summary>
        /// The <see cref="SpinnerText" /> property's name.
        /// </summary>
        public const string SpinnerTextPropertyName = "SpinnerText";
        /// <summary>
        /// The <see cref="ListeClientRIG" /> property's name.
        /// </summary>
        public const string ListeClientRIGPropertyName = "ListeClientRIG";
        /// <summary>
        /// The <see cref="WidthTextBoxSearch" /> property's name.
        /// </summary>
        public const string WidthTextBoxSearchPropertyName = "WidthTextBoxSearch";
        /// <summary>
        /// The <see cref="WidthWindow" /> property's name.
        /// </summary>
        public const string WidthWindowPropertyName = "WidthWindow";
        /// <summary>
        /// The <see cref="HeightWindow" /> property's name.
        /// </summary>
        public const string HeightWindowPropertyName = "HeightWindow";
        /// <summary>
        /// The <see cref="WidthBandeauDroitNotification" /> property's name.
        /// </summary>
        public const string WidthBandeauDroitNotificationPropertyName = "WidthBandeauDroitNotification";
        /// <summary>
        /// The <see cref="IsBusy" /> property's name.
        /// </summary>
        public const string IsBusyPropertyName = "IsBusy";
        /// <summary>
        /// The <see cref="ListeClientsBientotRetraite" /> property's name.
        /// </summary>
        public const string ListeClientsBientotRetraitePropertyName = "ListeClientsBientotRetraite";
        /// <summary>
        /// The <see cref="SearchText" /> property's name.
        /// </summary>
        public const string SearchTextPropertyName = "SearchText";
        /// <summary>
        /// The <see cref="WindowOpacity" /> property's name.
        /// </summary>
        public const string WindowOpacityPropertyName = "WindowOpacity";
        /// <summary>
        /// The <see cref="WindowHeight" /> property's name.
        /// </summary>
        public const string WindowHeightPropertyName = "WindowHeight";
        /// <summary>
        /// The <see cref="WindowWidth" /> property's name.
        /// </summary>
        public const string WindowWidthPropertyName = "WindowWidth";
        /// <summary>
        /// The <see cref="TextOfTextBoxSearch" /> property's name.
        /// </summary>
        public const string TextOfTextBoxSearchPropertyName = "TextOfTextBoxSearch";
        /// <summary>
        /// The <see cref="Filter" /> property's name.
        /// </summary>
        public const string FilterPropertyName = "Filter";
        /// <summary>
        /// The <see cref="ListeClients" /> property's name.
        /// </summary>
        public const string ListeClientsPropertyName = "ListeClients";
        /// <summary>
        /// The <see cref="ListeContentItems" /> property's name.
        /// </summary>
        public const string ListeContentItemsPropertyName = "ListeContentItems";
        /// <summary>
        /// The <see cref="LightMode" /> property's name.
        /// </summary>
        public const string LightModePropertyName = "LightMode";
        /// <summary>
        /// The <see cref="DarkMode" /> property's name.
        /// </summary>
        public const string DarkModePropertyName = "DarkMode";
        /// <summary>
        /// The initial value is the loading message shown before anything replaces it.
        /// CreerClientCommand writes SpinnerText through ViewModelLocator.MainWindowVM rather than
        /// through this reference.
        /// </summary>
        private string _spinnerText = "Chargement de la liste de clients...";

        /// <summary>
        /// Sets and gets the SpinnerText property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public string SpinnerText
        {
            get
            {
                return _spinnerText;
            }

            set
            {
                // Every setter in this class uses the same equality guard. Assigning the current
                // value raises nothing and skips any side effect after it, so writing the same
                // SearchText does not filter again and writing the same DarkMode does not reapply
                // or resave the palette.
                if (_spinnerText == value)
                {
                    return;
                }

                _spinnerText = value;

                // Update bindings, no broadcast
                RaisePropertyChanged(SpinnerTextPropertyName);
            }
        }

        /// <summary>
        /// Holds the result of GetClientForRIS_EIG: RIS entries first, then EIG entries. Each
        /// carries the client Id in IdObject, which ExecuteClickTuileNotificationItemCommand casts
        /// back to int when a tile is clicked.
        /// </summary>
        private List<ListViewItem> _listeClientRIG;
        /// <summary>
        /// Sets and gets the ListeClientRIG property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public List<ListViewItem> ListeClientRIG
        {
            get
            {
                return _listeClientRIG;
            }

            set
            {
                // For the list properties this guard compares references. A freshly built list
                // therefore always replaces the old one and raises PropertyChanged, even when it
                // holds the same clients in the same order.
                if (_listeClientRIG == value)
                {
                    return;
                }

                _listeClientRIG = value;

                // Update bindings, no broadcast
                RaisePropertyChanged(ListeClientRIGPropertyName);
            }
        }

        private double _widthTextBoxSearch;

        /// <summary>
        /// PropertyChanged event.
        /// </summary>
        public double WidthTextBoxSearch
        {
            get
            {
                return _widthTextBoxSearch;
            }

            set
            {
                if (_widthTextBoxSearch == value)
                {
                    return;
                }

                _widthTextBoxSearch = value;

                // Update bindings, no broadcast
                RaisePropertyChanged(WidthTextBoxSearchPropertyName);
            }
        }
        /// <summary>
        /// The last width written by the view. The theme methods pass this field to
        /// ResponsiveHelper after swapping brushes. During construction it is still 0 when
        /// GestSelectedMode applies the first palette, so that first resize runs with a width of 0.
        /// </summary>
        private double _widthWindow;
        /// <summary>
        /// PropertyChanged event.
        /// </summary>
        public double WidthWindow
        {
            get
            {
                return _widthWindow;
            }

            set
            {
                if (_widthWindow == value)
                {
                    return;
                }

                _widthWindow = value;

                // The field is stored before propagation so the synthesis view model,
                // ResponsiveHelper and this getter all agree on the width. PropertyChanged is
                // raised last, after the dependent elements have already been resized for the new
                // value.
                GetNewWidthForAllVM(value);

                // Update bindings, no broadcast
                ResponsiveHelper.ResizeWidthElements(value);

                RaisePropertyChanged(WidthWindowPropertyName);
            }
        }

        /// <summary>
        /// Forwards the width to the synthesis view model obtained from ViewModelLocator, so that
        /// view model's own WidthWindow setter runs with the same value each time this one changes.
        /// </summary>
        private void GetNewWidthForAllVM(double value)
        {
            ViewModelLocator.APSyntheseVM.WidthWindow = value;
        }

        /// <summary>
        /// Only stored and raised. Unlike WidthWindow, a height change triggers no resizing and is
        /// not forwarded to any other view model.
        /// </summary>
        private double _heightWindow;
        /// <summary>
        /// PropertyChanged event.
        /// </summary>
        public double HeightWindow
        {
            get
            {
                return _heightWindow;
            }

            set
            {
                if (_heightWindow == value)
                {
                    return;
                }

                _heightWindow = value;

                // Update bindings, no broadcast
                RaisePropertyChanged(HeightWindowPropertyName);
            }
        }

        private double _widthBandeauDroitNotification;
        /// <summary>
        /// PropertyChanged event.
        /// </summary>
        public double WidthBandeauDroitNotification
        {
            get
            {
                return _widthBandeauDroitNotification;
            }
            set
            {
                if (_widthBandeauDroitNotification == value)
                {
                    return;
                }
                _widthBandeauDroitNotification = value;
                RaisePropertyChanged(WidthBandeauDroitNotificationPropertyName);
            }
        }

        /// <summary>
        /// Drives the busy spinner. CreerClientCommand sets it to true through
        /// ViewModelLocator.MainWindowVM and does not set it back.
        /// </summary>
        private bool _isBusy;
        /// <summary>
        /// PropertyChanged event.
        /// </summary>
        public bool IsBusy
        {
            get
            {
                return _isBusy;
            }

            set
            {
                if (_isBusy == value)
                {
                    return;
                }

                _isBusy = value;

                // Update bindings, no broadcast
                RaisePropertyChanged(IsBusyPropertyName);
            }
        }

        /// <summary>
        /// Starts as an empty list so the binding has a non-null source before the constructor
        /// fills it with GetClientForDepart(18).
        /// </summary>
        private List<ListViewItem> _listeClientsBientotRetraite = new List<ListViewItem>();
        /// <summary>
        /// Sets and gets the ListeClientsBientotRetraite property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public List<ListViewItem> ListeClientsBientotRetraite {
            get
            {
                return _listeClientsBientotRetraite;
            }

            set
            {
                if (_listeClientsBientotRetraite == value)
                {
                    return;
                }

                _listeClientsBientotRetraite = value;

                // Update bindings, no broadcast
                RaisePropertyChanged(ListeClientsBientotRetraitePropertyName);
            }
        }

        /// <summary>
        /// Starts empty so that RemplirListe, called before any typing, shows every client.
        /// TriListe treats null, empty text and text of up to two characters in the same way.
        /// </summary>
        private string _searchText = "";

        /// <summary>
        /// Sets and gets the SearchText property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public string SearchText
        {
            get
            {
                return _searchText;
            }

            set
            {
                if (_searchText == value)
                {
                    return;
                }

                _searchText = value;

                // Update bindings, no broadcast
                RaisePropertyChanged(SearchTextPropertyName);

                // Filtering runs synchronously after bindings are notified. Each new value
                // rebuilds ListeClients from the data service's full list, not from the previous
                // result, so narrowing and widening a search follow the same path.
                TriListe(SearchText);
            }
        }

        /// <summary>
        /// A value of 1 is fully opaque. ChangeWindowOpacity dims the window to 0.5 while a slow
        /// step runs, and ResetWindowOpacity restores it.
        /// </summary>
        private double _WindowOpacity = 1;
        /// <summary>
        /// Sets and gets the WindowOpacity property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public double WindowOpacity
        {
            get
            {
                return _WindowOpacity;
            }
            set
            {
                if (_WindowOpacity == value)
                {
                    return;
                }
                _WindowOpacity = value;
                RaisePropertyChanged(WindowOpacityPropertyName);
            }
        }
        public void ResetWindowOpacity()
        {
            WindowOpacity = 1;
        }
        /// <summary>
        /// CreerClientCommand calls this through ViewModelLocator.MainWindowVM and resets the
        /// opacity after navigating. A caller that dims without calling ResetWindowOpacity leaves
        /// the window at half opacity.
        /// </summary>
        public void ChangeWindowOpacity()
        {
            WindowOpacity = 0.5;
        }
        /// <summary>
        /// Default size before any binding writes it. This pair is separate from HeightWindow and
        /// WidthWindow, and only WidthWindow drives the responsive resize.
        /// </summary>
        private double _windowHeight = 1080;
        /// <summary>
        /// Sets and gets the WindowHeight property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public double WindowHeight
        {
            get
            {
                return _windowHeight;
            }
            set
            {
                if (_windowHeight == value)
                {
                    return;
                }
                _windowHeight = value;
                RaisePropertyChanged(WindowHeightPropertyName);
            }
        }
        private double _windowWidth = 1920;
        /// <summary>
        /// Sets and gets the WindowWidth property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public double WindowWidth
        {
            get
            {
                return _windowWidth;
            }
            set
            {
                if (_windowWidth == value)
                {
                    return;
                }
                _windowWidth = value;
                RaisePropertyChanged(WindowWidthPropertyName);
            }
        }

        /// <summary>
        /// Unlike SearchText, this setter only raises PropertyChanged. Writing it never calls
        /// TriListe, so the client list is left as it is.
        /// </summary>
        private string _textOfTextBoxSearch;
        /// <summary>
        /// Sets and gets the TextOfTextBoxSearch property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public string TextOfTextBoxSearch
        {
            get
            {
                return _textOfTextBoxSearch;
            }

            set
            {
                if (_textOfTextBoxSearch == value)
                {
                    return;
                }

                _textOfTextBoxSearch = value;

                // Update bindings, no broadcast
                RaisePropertyChanged(TextOfTextBoxSearchPropertyName);
            }
        }

        /// <summary>
        /// Readonly and assigned once in the constructor from TextBoxSearchHelper.FilterFunc.
        /// Filter exposes it without a setter, so the view receives the same delegate for the life
        /// of the object.
        /// </summary>
        private readonly Func<string, object, bool> _filter;

        public Func<string, object, bool> Filter
        {
            get
            {
                return _filter;
            }
        }

        /// <summary>
        /// Replaced as a whole by the constructor, RefreshListes, RefreshClientsAction and
        /// TriListe, never edited in place. After a search it holds only the matching clients, so
        /// GetClientForDepart called without a prior reset sees only those clients.
        /// </summary>
        private ObservableCollection<Client> _listeClient;

        public ObservableCollection<Client> ListeClients
        {
            get
            {
                return _listeClient;
            }

            set
            {
                if (_listeClient == value)
                {
                    return;
                }

                _listeClient = value;

                // Update bindings, no broadcast
                RaisePropertyChanged(ListeClientsPropertyName);
            }
        }

        /// <summary>
        /// Tiles derived from ListeClients by ConvertToListContentItem. Only the constructor and
        /// RefreshListes rebuild them, so after TriListe or RefreshClientsAction the tiles still
        /// show the earlier client set.
        /// </summary>
        List<ContentItem> _listContentItems = new List<ContentItem>();

        public List<ContentItem> ListeContentItems
        {
            get
            {
                return _listContentItems;
            }

            set
            {
                if (_listContentItems == value)
                {
                    return;
                }

                _listContentItems = value;

                // Update bindings, no broadcast
                RaisePropertyChanged(ListeContentItemsPropertyName);
            }
        }

        /// <summary>
        /// Captured from NavigationService.Instance in the constructor. The rest of the class uses
        /// this property and NavigationService.Instance interchangeably for the same object.
        /// </summary>
        public NavigationService Service { get; }

        /// <summary>
        /// LightMode and DarkMode are two flags for one choice. The DarkMode setter keeps them
        /// opposite, but the LightMode setter never touches DarkMode, so setting LightMode to true
        /// directly leaves DarkMode as it was.
        /// </summary>
        bool _lightMode;
        public bool LightMode
        {
            get
            {
                return _lightMode;
            }

            set
            {
                if (_lightMode == value)
                {
                    return;
                }

                _lightMode = value;

                // Update bindings, no broadcast
                RaisePropertyChanged(LightModePropertyName);
                // Only the change to true applies and saves the light palette. A change to false
                // does nothing here, because the dark branch of DarkMode clears this flag and then
                // applies its own palette.
                if (LightMode == true)
                {
                    GetStyle(LightModePropertyName);
                    // Set after GetStyle returns, so SuperAdmin and Codeclient users, whose
                    // palette GetStyle leaves untouched, still get the light logo.
                    LogoSource = "/TortaTix;component/images/logo-welvovo-2022-monogramme-40x40.png";
                }
            }
        }

        bool _darkMode;
        public bool DarkMode
        {
            get
            {
                return _darkMode;
            }

            set
            {
                if (_darkMode == value)
                {
                    return;
                }

                _darkMode = value;
                // The static event fires before bindings are notified and before any palette is
                // applied. Handlers that read application brushes at this point therefore still
                // see the previous theme's values.
                DarkModeChangedEvent?.Invoke(_darkMode);

                // Update bindings, no broadcast
                RaisePropertyChanged(DarkModePropertyName);
                // False hands over to LightMode, whose setter applies and saves the light palette.
                // If LightMode is already true, its guard returns early and no palette is
                // reapplied.
                if (DarkMode == false)
                {
                    LightMode = true;
                }
                else
                {
                    // Clearing LightMode hits its false branch, which does nothing. Only the
                    // GetStyle call below applies and saves the dark palette, after the white logo
                    // has been set.
                    LightMode = false;
                    LogoSource = "/TortaTix;component/images/logo-welvovo-2022-monogramme-blanc-40x40.png";
                    GetStyle(DarkModePropertyName);
                }
            }
        }
        /// <summary>
        /// PropertyChanged
        /// </summary>
        string _logoSource;
        /// <summary>
        /// Component resource path of the logo image, set by the two theme setters. It is raised by
        /// literal name, so the string must match the property name for the binding to refresh.
        /// </summary>
        public string LogoSource
        {
            get
            {
                return _logoSource;
            }
            set
            {
                if (_logoSource != value)
                {
                    _logoSource = value;
                    RaisePropertyChanged("LogoSource");
                }
            }
        }
        /// <summary>
        /// Handlers receive true after a switch to dark and false after a switch back to light
        /// through DarkMode.
        /// </summary>
        public delegate void DarkModeChangedDelegate(bool isDarkMode);
        /// <summary>
        /// Static, so one event serves every MainViewModel instance. A subscribed handler stays
        /// referenced by the class until it unsubscribes.
        /// </summary>
        public static event DarkModeChangedDelegate DarkModeChangedEvent;

        public const string IsEnabledHamburgerMenuPropertyName = "IsEnabledHamburgerMenu";
        /// <summary>
        /// Enabled by default. Only GererHamburgerMenuPourAdminCodeClient turns it off, and nothing
        /// in this class turns it back on.
        /// </summary>
        private bool _isEnabledHamburgerMenu = true;
        public bool IsEnabledHamburgerMenu
        {
            get
            {
                return _isEnabledHamburgerMenu;
            }

            set
            {
                if (_isEnabledHamburgerMenu == value)
                {
                    return;
                }

                _isEnabledHamburgerMenu = value;

                // Update bindings, no broadcast
                RaisePropertyChanged(IsEnabledHamburgerMenuPropertyName);
            }
        }

        public const string ToolTipHamburgerMenuVisibilityPropertyName = "ToolTipHamburgerMenuVisibility";
        /// <summary>
        /// Hidden by default. Set to true only in the same step that disables the hamburger menu
        /// for Codeclient users.
        /// </summary>
        private bool _toolTipHamburgerMenuVisibility = false;
        public bool ToolTipHamburgerMenuVisibility
        {
            get
            {
                return _toolTipHamburgerMenuVisibility;
            }

            set
            {
                if (_toolTipHamburgerMenuVisibility == value)
                {
                    return;
                }

                _toolTipHamburgerMenuVisibility = value;

                // Update bindings, no broadcast
                RaisePropertyChanged(ToolTipHamburgerMenuVisibilityPropertyName);
            }
        }

        /// <summary>
        /// Initializes a new instance of the MainViewModel class.
        /// </summary>
        public MainViewModel(IDataService dataService, IWebDataService webDataService, IDialogService dialogService)
        {
            _dialogService = dialogService;
            // Must be assigned before the navigation calls at the end of the constructor. Commands
            // later reach the same singleton through either spelling.
            Service = NavigationService.Instance;
            // Exposes the shared home view model. The tool and mission commands call
            // ViewModelLocator.AccueilVM directly instead of reading this property.
            AccueilVNextVM = ViewModelLocator.AccueilVM;
            _dataService = dataService;
            WebdataService = webDataService;
            // ListeClientsWithEtudes is enumerated as key/value pairs and only the values are
            // kept. The collection therefore follows the data service's enumeration order, with no
            // sort applied here.
            ListeClients = new ObservableCollection<Client>(dataService.ListeClientsWithEtudes.Select(cl => cl.Value));
            _filter = TextBoxSearchHelper.FilterFunc;
            // Any string message sent on the default WeakReferenceMessenger channel reloads
            // ListeClients, whatever its text. The messenger holds this recipient weakly, so the
            // registration alone does not keep the view model alive.
            WeakReferenceMessenger.Default.Register<string>(this, RefreshClientsAction);

            // Tiles are derived here from the unfiltered list, before any search can shrink
            // ListeClients.
            ListeContentItems = ConvertToListContentItem(ListeClients);
            // Fire-and-forget: the fetch runs on the thread pool and the constructor carries on at
            // once. The lists built on the next line are therefore likely to see a null table and
            // the 744-month fallback. Only a later RefreshListes recomputes them with the fetched
            // table.
            Task.Run(async () =>
            {
                try
                {
                    await GetDonneesFromWebApi();
                }
                catch (Exception ex)
                {
                    LogHelper.MessageError(ex);
                }
            });
            // Builds both notification lists from the ListeClients assigned just above.
            TrierParDateDepartRetraite();
            // Applies the saved palette. Through GetStyle this also writes the same preference
            // back to the data service and runs ResponsiveHelper with WidthWindow, which is still
            // 0 here.
            GestSelectedMode();
            GererHamburgerMenuPourAdminCodeClient();
            // Resets shared navigation state for this screen: it hides the client-file tile and
            // the icon, restores the title colour and left margin, and stores this instance in
            // MainViewModelInstance.
            NavigationService.Instance.TuileFicheClientVisibility = Visibility.Collapsed;
            Service.VisibilityIconSRem = Visibility.Collapsed;
            NavigationService.Instance.ResetTitleForeground();
            NavigationService.Instance.MainViewModelInstance = this;

            NavigationService.Instance.TitreMarginLeft = new Thickness(0, 0, 0, 0);
        }

        /// <summary>
        /// With no signed-in user, the defaults stay: menu enabled, tooltip hidden. Only the
        /// Codeclient role is restricted here, and SuperAdmin keeps the menu.
        /// </summary>
        private void GererHamburgerMenuPourAdminCodeClient()
        {
            var user = NavigationService.Instance.GetUser();
            if (user != null && user.Role == User.ERole.AdminCodeClient)
            {
                IsEnabledHamburgerMenu = false;
                ToolTipHamburgerMenuVisibility = true;
            }
        }

        /// <summary>
        /// Reads the persisted preference from the signed-in user. With a null user neither flag is
        /// set, so no palette is applied and both flags stay false. Because both setters go through
        /// GetStyle, this startup call also saves the same preference again.
        /// </summary>
        private void GestSelectedMode()
        {
            var user = NavigationService.Instance.GetUser();
            if (user != null)
            {
                if (user.IsDarkMode)
                {
                    DarkMode = true;
                }
                else
                {
                    LightMode = true;
                }
            }
        }
        /// <summary>
        /// Rebuilds everything derived from the data service, in dependency order. ListeClients
        /// comes first because both ConvertToListContentItem and GetClientForDepart read it. This
        /// also drops any active search filter and applies the birth-month table if the background
        /// fetch has finished.
        /// </summary>
        public void RefreshListes()
        {
            ListeClients = new ObservableCollection<Client>(_dataService.ListeClientsWithEtudes.Select(cl => cl.Value));
            ListeContentItems = ConvertToListContentItem(ListeClients);
            ListeClientsBientotRetraite = GetClientForDepart(18);
            ListeClientRIG = GetClientForRIS_EIG();
        }
        /// <summary>
        /// Builds the same two lists as the end of RefreshListes without reloading ListeClients. It
        /// assumes ListeClients has already been assigned.
        /// </summary>
        private void TrierParDateDepartRetraite()
        {
            //Génération de la première ListeClient à partir du dossier en cours 
            //Tri des clients depuis la date du jour afin de récupérer ceux concernés en 18 mois
            ListeClientsBientotRetraite = GetClientForDepart(18);

            //FAIRE LA LISTE DES CLIENTS QUI DOIVENT FAIRE UN RIS OU EIG
            ListeClientRIG = GetClientForRIS_EIG();
        }

        /// <summary>
        /// Reads clients from _dataService.GetClients(), not from ListeClients, so a search never
        /// narrows this list. Age is the current calendar year minus the birth year, ignoring month
        /// and day. A client whose birthday is still months away already counts as 40 from January
        /// of that year.
        /// </summary>
        private List<ListViewItem> GetClientForRIS_EIG()
        {
            List<Client> listclientRIS = new List<Client>();
            List<Client> listclientEIG = new List<Client>();

            // The display fields below are written on every client GetClients returns, before any
            // age test. Clients left out of both lists still get BigTitre, SousTitre1 and the icon
            // changed.
            foreach (var item in _dataService.GetClients())
            {
                // A null Nom adds nothing after the space, because concatenating null yields an
                // empty string. The title then reads as the first name followed by a space.
                item.BigTitre = item.Prenom + " " + item.Nom?.ToUpper();
                if (item.Genre == EGenre.Femme)
                {
                    // The null-conditional call turns a missing birth date into an empty date text
                    // here. Such a client is skipped before the age line below, which reads
                    // DateDeNaissance.Value.
                    item.SousTitre1 = "née le : " + item.DateDeNaissance?.ToShortDateString();
                }
                else
                {
                    item.SousTitre1 = "né le : " + item.DateDeNaissance?.ToShortDateString();
                }
                item.FontWelvovoIcon = FontWelvovoIconEnum.FontWelvovo_RIS;
                if (!item.DateDeNaissance.HasValue)
                {
                    continue;
                }
                int year = DateTime.Now.Year;
                var age = year - item.DateDeNaissance.Value.Year;
                // Only multiples of five qualify. An age of 45 gives 45 % 5 == 0 and the client
                // enters RIS; 47 gives 2 and the client is skipped; 30 passes this test but
                // matches neither range below.
                if (age % 5 == 0)//modulo = 5
                {
                    //Filtre pour récupérer les ris
                    if (age >= 35 && age < 50)
                    {
                        // The two ranges, 35 to 49 and 50 upward, do not overlap. Each client
                        // therefore lands in at most one list, and SousTitre2 and its tooltip are
                        // written once.
                        item.SousTitre2 = "RIS";
                        item.ToolTipSousTitre2 = item.SousTitre2;
                        listclientRIS.Add(item);
                    }
                    // Filtre pour récupérer les eig
                    if (age >= 50)
                    {
                        item.SousTitre2 = "EIG";
                        item.ToolTipSousTitre2 = item.SousTitre2;
                        listclientEIG.Add(item);
                    }
                }
            }
            List<ListViewItem> listToBind = new List<ListViewItem>();
            // Concat keeps all RIS clients before all EIG clients, each group in GetClients order.
            // The item shows the surname before the first name, unlike BigTitre above, and carries
            // only the Id.
            foreach (var client in listclientRIS.Concat(listclientEIG).ToList())
            {
                listToBind.Add(new ListViewItem() { IdObject = client.Id, TextLeft = client.Nom + " " + client.Prenom });
            }
            return listToBind;
        }

        /// <summary>
        /// Public so a caller can ask for another horizon, given in months. A client is kept when
        /// the computed departure is strictly after now and strictly before now plus that many
        /// months. With 18, a departure 10 months away is listed, while one 18 months and a day
        /// away or one yesterday is not. The method iterates ListeClients, so an active search
        /// limits the result.
        /// </summary>
        public List<ListViewItem> GetClientForDepart(int echeanceDeDepart)
        {
            //Génération de la première ListeClient à partir du dossier en cours 
            List<ListViewItem> listToBind = new List<ListViewItem>();
            foreach (var client in ListeClients)
            {
                if (!client.DateDeNaissance.HasValue)
                {
                    continue;
                }
                // GetDateDeDepart keeps the birth day, so the departure date falls on that day of
                // the computed month.
                var dateDeDepart = GetDateDeDepart(client);

                if (DateTime.Now < dateDeDepart)
                {
                    if (dateDeDepart < DateTime.Now.AddMonths(echeanceDeDepart))
                    {
                        // The age comes from RetraiteHelper.CalculerAge at today's date, and only
                        // its Annee part is displayed. A null birth date cannot reach this line,
                        // because such clients are skipped at the top of the loop.
                        var age = RetraiteHelper.CalculerAge(client.DateDeNaissance.Value, DateTime.Now);

                        // TextLeft shows the surname and the age, and TextMiddle shows the
                        // relative delay from GetTimeOfDepart. IdObject and TypeObject let a tile
                        // click resolve the client as a Client object.
                        listToBind.Add(new ListViewItem() { TextLeft = client.Nom + " (" + age.Annee.ToString() + " ans) ", TextMiddle = GetTimeOfDepart(dateDeDepart), IdObject = client.Id, TypeObject = EtypeObject.Client });
                    }
                }
            }
            return listToBind;
        }

        /// <summary>
        /// Lists clients born after the fixed cutoff date, oldest first because of the OrderBy on
        /// birth date. It writes the same display fields as GetClientForRIS_EIG, but only on the
        /// clients it keeps.
        /// </summary>
        private List<ListViewItem> GetClientsConcernésParLaRéforme2023()
        {
            //Génération de la première ListeClient à partir du dossier en cours 
            List<ListViewItem> listToBind = new List<ListViewItem>();
            foreach (var client in ListeClients.OrderBy(cl => cl.DateDeNaissance))
            {
                // A null birth date compared with a DateTime yields false, so clients without one
                // are skipped here, before the .Value read further down.
                if (client.DateDeNaissance > new DateTime(1961, 8, 31))
                {
                    client.BigTitre = client.Prenom + " " + client.Nom?.ToUpper();
                    if (client.Genre == EGenre.Femme)
                    {
                        client.SousTitre1 = "née le : " + client.DateDeNaissance?.ToShortDateString();
                    }
                    else
                    {
                        client.SousTitre1 = "né le : " + client.DateDeNaissance?.ToShortDateString();
                    }
                    client.FontWelvovoIcon = FontWelvovoIconEnum.FontWelvovo_RIS;
                    var age = RetraiteHelper.CalculerAge(client.DateDeNaissance.Value, DateTime.Now);
                    // Unlike GetClientForDepart, TextLeft puts the first name after the surname,
                    // and TextMiddle repeats SousTitre1, the birth-date line, instead of a delay.
                    listToBind.Add(new ListViewItem() { TextLeft = client.Nom + " " + client.Prenom + " (" + age.Annee.ToString() + " ans) ", TextMiddle = client.SousTitre1, IdObject = client.Id, TypeObject = EtypeObject.Client });
                }
            }
            return listToBind;
        }

        /// <summary>
        /// Counts calendar months from year and month only, ignoring days. The absolute value makes
        /// a past date read the same as a future one. Eight months gives "dans 8 mois"; 12 to 23
        /// months give "dans 1 an" with the extra months dropped; 30 months gives "dans 2 ans et 6
        /// mois". A departure later in the current month gives "dans 0 mois".
        /// </summary>
        string GetTimeOfDepart(DateTime dateDepart)
        {
            // Worked case: now is month 11 and the departure is month 4 of the next year. The sum
            // is 11 - 4 + 12 × (-1) = -5, and Math.Abs turns it into 5 months.
            var nombreDeMois = Math.Abs(DateTime.Now.Month - dateDepart.Month + 12 * (DateTime.Now.Year - dateDepart.Year));

            var nombreAnnee = nombreDeMois / 12;
            // Below one year this holds the full count; from one year up it holds the remainder
            // after whole years. The "dans 1 an" branch does not show it.
            var nombreMois = nombreAnnee < 1 ? nombreDeMois : nombreDeMois % 12;
            if (nombreAnnee == 1)
            {
                return "dans 1 an";
            }
            else if (nombreAnnee > 1)
            {
                return "dans " + nombreAnnee.ToString() + " ans et " + nombreMois.ToString() + " mois";
            }
            else if (nombreAnnee < 1)
            {
                return "dans " + nombreMois.ToString() + " mois";
            }
            return string.Empty;
        }
        /// <summary>
        /// The month count is added to the birth date as is: 744 months gives the 62nd birthday,
        /// and a table value of 747 gives 62 years and 3 months.
        /// </summary>
        private DateTime GetDateDeDepart(Client client)
        {
            int nombreMoisDepart = GetDateDepartLegal(client);
            return client.DateDeNaissance.Value.AddMonths(nombreMoisDepart);
        }

        /// <summary>
        /// Looks up the table by birth year and birth month only; the third key component is never
        /// compared. When several entries share year and month, First returns whichever the
        /// dictionary enumerates first. Each call scans the dictionary up to twice, once for Any
        /// and once for First.
        /// </summary>
        private int GetDateDepartLegal(Client client)
        {
            var dateDeNaissanceMoisEtAnnee = new Tuple<int, int>(client.DateDeNaissance.Value.Year, client.DateDeNaissance.Value.Month);
            // A null table, because the fetch has not finished or has failed, falls back to 744
            // months. So does a birth year and month missing from the table.
            if (NombresMoisDepartRetraiteLegale != null && NombresMoisDepartRetraiteLegale.Any(obj => obj.Key.Item1 == dateDeNaissanceMoisEtAnnee.Item1 && obj.Key.Item2 == dateDeNaissanceMoisEtAnnee.Item2))
            {
                return NombresMoisDepartRetraiteLegale.First(obj => obj.Key.Item1 == dateDeNaissanceMoisEtAnnee.Item1 && obj.Key.Item2 == dateDeNaissanceMoisEtAnnee.Item2).Value;
            }
            else
            {
                // Through GetDateDeDepart, 744 months becomes 62 whole years added to the birth
                // date.
                return 744;// date de départ plus tardive valeure min -> 720 
            }
        }

        /// <summary>
        /// Public and awaitable, but the constructor starts it through Task.Run without awaiting.
        /// If the web call fails, the exception stays in that discarded task and
        /// NombresMoisDepartRetraiteLegale keeps its previous value, null at first, so the
        /// 744-month fallback stays in force.
        /// </summary>
        public async Task GetDonneesFromWebApi()
        {
            //Récupération des informations avec un appel asynchrone sur la WebAPI
            Task<Dictionary<Tuple<int, int, int>, int>>[] tasks = new Task<Dictionary<Tuple<int, int, int>, int>>[] {
                WebdataService.GetNombreDeMoisRetraiteLegaleParAnneeNaissanceAsync() };
            // WhenAll over a one-element array returns a one-element result array, and result[0]
            // is that call's dictionary. Adding another call means extending the array and reading
            // each result by its position.
            var result = await Task.WhenAll(tasks);

            // Assigned on whatever thread resumes after the await. The auto-property raises no
            // PropertyChanged, so no list is recomputed here; RefreshListes is what applies the
            // new table.
            NombresMoisDepartRetraiteLegale = result[0];
        }

        /// <summary>
        /// Ignores both the recipient and the message text. Only ListeClients is replaced, which
        /// discards any active search. The tiles and both notification lists keep their earlier
        /// content until RefreshListes runs.
        /// </summary>
        private void RefreshClientsAction(object recipient, string message)
        {
            ListeClients = new ObservableCollection<Client>(_dataService.ListeClientsWithEtudes.Select(cl => cl.Value));
        }

        /// <summary>
        /// Both theme setters route here. SuperAdmin and Codeclient users return before anything
        /// happens: no palette change, no saved preference and no telemetry, although the caller
        /// has already flipped the flags and sets the logo. GetUser must return a user, since a
        /// null one throws NullReferenceException on user.Role.
        /// </summary>
        private void GetStyle(string styleMode)
        {
            var stopwatch = Stopwatch.StartNew();
            var user = NavigationService.Instance.GetUser();
            if (user.Role == User.ERole.SuperAdmin || user.Role == User.ERole.AdminCodeClient)
            {
                return;
            }
            switch (styleMode)
            {
                // The case labels reuse the property-name constants, which is why those constants
                // must stay const: a switch label needs a compile-time constant. Any other string
                // applies nothing, yet is still timed and tracked below.
                case DarkModePropertyName:
                    ApplicatedStyleDark();
                    // The palette is applied before the preference is saved. If the save throws,
                    // the new colours stay on screen without having been persisted.
                    _dataService.SaveIsDarkModeForUser(user, true);
                    break;
                case LightModePropertyName:
                    ApplicatedStyleLight();
                    _dataService.SaveIsDarkModeForUser(user, false);
                    break;
            }
            stopwatch.Stop();
            // The event name ends with the mode string, giving "MainViewModel/GetStyle/DarkMode"
            // or "MainViewModel/GetStyle/LightMode". The tracked value is the elapsed time in
            // seconds.
            App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry("MainViewModel/GetStyle/" + styleMode), stopwatch.Elapsed.TotalSeconds);
        }

        /// <summary>
        /// Generic only in its signature: the as-cast succeeds only when T is Client, and any other
        /// collection yields an empty list rather than an error. Each tile takes the surname as
        /// BigTitre1, the first name as BigTitre2 and the client Id as IdItem, which
        /// ExecuteClientCommand later uses to reload the client.
        /// </summary>
        private List<ContentItem> ConvertToListContentItem<T>(ObservableCollection<T> listeClients)
        {
            List<ContentItem> listeContentItems = new List<ContentItem>();
            var clients = listeClients as ObservableCollection<Client>;
            if (clients != null)
            {
                foreach (var client in clients)
                {
                    listeContentItems.Add(new ContentItem() { BigTitre1 = client.Nom, BigTitre2 = client.Prenom, IdItem = client.Id, TypeObject = EtypeObject.Client });
                }
            }
            return listeContentItems;
        }

        public AccueilViewModel AccueilVNextVM { get; }

        #region Commands

        private RelayCommand _etudesRelayCommand;
        public RelayCommand EtudesRelayCommand
        {
            get
            {
                // Each command is created on its first read and cached in its field through ??, so
                // bindings always receive the same instance. The other command properties in this
                // region follow the same pattern.
                return _etudesRelayCommand ?? (_etudesRelayCommand = new RelayCommand(() =>
                {
                    var stopwatch = Stopwatch.StartNew();
                    NavigationService.Instance.MissionCourante = EMission.Etudes; //type de mission pour retour arrière de FC directement sur l'écran des études
                    Service.GoEtudes();
                    stopwatch.Stop();
                    // Elapsed is read after Stop, so the tracked seconds cover setting the mission
                    // and the GoEtudes call.
                    App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry($"MainViewModel/EtudesRelayCommand"), stopwatch.Elapsed.TotalSeconds);
                }));
            }
        }

        /// <summary>
        /// Permet d'afficher l'ecran d'accueil
        /// </summary>
        private RelayCommand _accueilRelayCommand;
        public RelayCommand AccueilRelayCommand
        {
            get
            {
                return _accueilRelayCommand ?? (_accueilRelayCommand = new RelayCommand(() =>
                {
                    var stopwatch = Stopwatch.StartNew();
                    // Same timing pattern as EtudesRelayCommand, but MissionCourante is left
                    // unchanged.
                    Service.GoHome();
                    stopwatch.Stop();
                    App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry($"MainViewModel/AccueilRelayCommand"), stopwatch.Elapsed.TotalSeconds);
                }));
            }
        }

        private RelayCommand _resultatsRelayCommand;
        public RelayCommand ResultatsRelayCommand
        {
            get
            {
                return _resultatsRelayCommand ?? (_resultatsRelayCommand = new RelayCommand(() =>
                {
                    // Navigates by view type with a null parameter. This command records no
                    // telemetry.
                    Service.Navigate(typeof(ucAPSynthese), null, false, false);
                }));
            }
        }

        /// <summary>
        /// Permet d'afficher la Page Paramètres
        /// </summary>
        private RelayCommand _parametresRelayCommand;
        public RelayCommand ParametresRelayCommand
        {
            get
            {
                return _parametresRelayCommand ?? (_parametresRelayCommand = new RelayCommand(() =>
                {
                    var stopwatch = Stopwatch.StartNew();
                    // Same timing pattern as the other navigation commands; the tracked seconds
                    // cover only GoSettings.
                    Service.GoSettings();
                    stopwatch.Stop();
                    App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry($"MainViewModel/ParametresRelayCommand"), stopwatch.Elapsed.TotalSeconds);
                }));
            }
        }

        private RelayCommand<string> _clientsRelayCommand;
        public RelayCommand<string> ClientsRelayCommand
        {
            get
            {
                // The lambda is marked async but awaits nothing, so it runs synchronously. The
                // parameter is forwarded to GoClients as it comes, null included. The stopwatch is
                // never stopped; Elapsed read while it runs still returns the time up to that
                // moment.
                return _clientsRelayCommand ?? (_clientsRelayCommand = new RelayCommand<string>(async (string param) =>
                {
                    var stopwatch = Stopwatch.StartNew();
                    Service.GoClients(param);
                    App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry($"MainViewModel/ClientsRelayCommand"), stopwatch.Elapsed.TotalSeconds);
                }));
            }
        }

        private RelayCommand<string> _boutonsOutilsRelayCommand;

        public RelayCommand<string> BoutonsOutilsRelayCommand
        {
            get
            {
                // The parameter comes from the view as a string key that ExecuteOutilsCommand
                // matches.
                return _boutonsOutilsRelayCommand ?? (_boutonsOutilsRelayCommand = new RelayCommand<string>(ExecuteOutilsCommand));
            }
        }

        /// <summary>
        /// Keys are compared exactly and case-sensitively, accents included, as in "Prévissima". An
        /// unknown or null key falls to default and does nothing. Every action is delegated to the
        /// shared home view model from ViewModelLocator rather than handled in this class.
        /// </summary>
        private void ExecuteOutilsCommand(string stringOutil)
        {
            switch (stringOutil)
            {
                case "ClubExpert":
                    ViewModelLocator.AccueilVM.ExecuteLancementClubExpert();
                    break;
                case "GPS":
                    ViewModelLocator.AccueilVM.ExecuteLancementGPS();
                    break;
                case "ChiffreClef":
                    ViewModelLocator.AccueilVM.ExecuteLancementChiffreClef();
                    break;
                case "Argus":
                    ViewModelLocator.AccueilVM.ExecuteChoixArgusCommand();
                    break;
                case "Animation":
                    ViewModelLocator.AccueilVM.ExecuteChoixKitsAnimationCommand();
                    break;
                case "Prévissima":
                    ViewModelLocator.AccueilVM.ExecuteLancementPrevissima();
                    break;
                case "Optimiseurs":
                    ViewModelLocator.AccueilVM.ExecuteChoixLancementOptimiseursCommand();
                    break;
                default:
                    break;
            }
        }

        private RelayCommand<EMission> _boutonsMissionsRelayCommand;

        public RelayCommand<EMission> BoutonsMissionsRelayCommand
        {
            get
            {
                // Takes an EMission value from the view; ExecuteMissonsCommand decides whether a
                // client must be chosen first.
                return _boutonsMissionsRelayCommand ?? (_boutonsMissionsRelayCommand = new RelayCommand<EMission>(ExecuteMissonsCommand));
            }
        }

        /// <summary>
        /// EtudesCS, AS and CrossCheck open the client list for that mission, so a client is chosen
        /// before anything starts. Every other EMission value falls to default and launches its
        /// dordabexn directly, including any value added to the enum later.
        /// </summary>
        private void ExecuteMissonsCommand(EMission mission)
        {
            // CS :                         AS :                                    PC :
            // Etudes Retraite              Seance collective Retraite              Preparation retraite
            // Etudes Epargne retraite      DocIntercalaire Epargne retraite            
            // Etudes Synthese retraite                                             Etudes Comparatif Global Expert
            // CER :                        Etudes CROSSCHECK:                      Conseil à distance
            // DocIntercalaire CER          Bouton Gestion des Cross-check         
            // Etudes CER                                                          YG:
            // AS3 Diagnostic : P2            TC :                                  Synthese YG Strategic
            // AS4 Profil client : G1         Traitement fiscal                   T4:
            // ADAAR                                                                 Outil déductibilité intérêts emprunt
            // Comptes rendus Cross-check             ,
            // Rencontre Financière
            switch (mission)
            {
                case EMission.EtudesCS:
                case EMission.AS:
                case EMission.CrossCheck:
                    ViewModelLocator.AccueilVM.ExecuteListClientsCommand(mission);
                    break;

                default:
                    ViewModelLocator.AccueilVM.ExecuteLancementDordabexnCommand(mission);
                    break;
            }
        }

        private RelayCommand _creerClientCommand;

        public RelayCommand CreerClientCommand
        {
            get
            {
                return _creerClientCommand ?? (_creerClientCommand = new RelayCommand(() =>
                {
                    NavigationService.Instance.MissionCourante = EMission.Indetermine; //Mission Rien car accueil
                    var stopwatch = Stopwatch.StartNew();
                    // The spinner text, busy flag and dimming are set on the instance from
                    // ViewModelLocator.MainWindowVM before the synchronous navigation call below.
                    ViewModelLocator.MainWindowVM.SpinnerText = "Modification en cours...";
                    ViewModelLocator.MainWindowVM.IsBusy = true;
                    ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

                    // This first Stop ends the measured interval, so the recorded time covers only
                    // the mission and busy-state steps. The second Stop further down has no effect
                    // on a Stopwatch that is already stopped.
                    stopwatch.Stop();
                    // A new, unsaved Client with needToLoadData set to false opens the client file
                    // on an empty client without loading any data.
                    Client client = new Client();
                    bool needToLoadData = false;
                    NavigationService.Instance.GoFicheClient(_dataService, needToLoadData, client);
                    // Opacity is restored once GoFicheClient returns. IsBusy and SpinnerText, set
                    // above, are not reset by this command.
                    ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                    stopwatch.Stop();
                    App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry($"AccueilViewModel/CreerClientCommand"), stopwatch.Elapsed.TotalSeconds);
                }));
            }
        }

        private RelayCommand _recupererClientTransfereCommand;

        public RelayCommand RecupererClientTransfereCommand
        {
            get
            {
                // RelayCommand takes an Action, so this async lambda runs as async void. Control
                // returns to the caller at the first await, and an exception thrown after it is
                // raised on the captured context instead of reaching the command.
                return _recupererClientTransfereCommand ?? (_recupererClientTransfereCommand = new RelayCommand(async () =>
                {
                    await ExecuteRecupererClientTransfereCommandAsync();
                }));
            }
        }

        /// <summary>
        /// The list refresh waits for the transfer to complete, so RemplirListe reads the data
        /// service as it stands after the transfer.
        /// </summary>
        private async Task ExecuteRecupererClientTransfereCommandAsync()
        {
            await ViewModelLocator.OutilsVM.ExecuteRecupererClientTransfereCommand();
            RemplirListe();
        }

        /// <summary>
        /// Re-applies the current SearchText to fresh data from the data service. With no search
        /// active, this shows every client.
        /// </summary>
        public void RemplirListe()
        {
            TriListe(SearchText);
        }

        /// <summary>
        /// Always starts from the data service's full list, so searches never compound. Matching is
        /// case-insensitive through ToUpper with the current culture. Nom and Prenom match anywhere
        /// in the value (Contains); RaisonSociale, postal code and commune match only at the start
        /// (StartsWith).
        /// </summary>
        public void TriListe(string searchText)
        {
            IEnumerable<Client> listeClients = _dataService.ListeClientsWithEtudes.Select(cl => cl.Value);
            // Filtering needs at least three characters: "75" leaves every client listed, while
            // "750" filters. ToCharArray().Count() equals the string's Length.
            if (!String.IsNullOrEmpty(searchText) && searchText.ToCharArray().Count() > 2)
            {
                // A client with a null or empty Nom never matches, even when its RaisonSociale or
                // an address would.
                List<Client> filteredListeClients = listeClients.Where(obj => {
                    if (!String.IsNullOrEmpty(obj.Nom))
                    {
                        // For postal code and commune only the search text is upper-cased; the
                        // stored value is compared as it is. "par" therefore finds a commune only
                        // if its stored text begins with "PAR". Digits in postal codes are
                        // unaffected by case.
                        if (obj.Nom.ToUpper().Contains(searchText.ToUpper()) ||
                        (!String.IsNullOrEmpty(obj.Prenom) && obj.Prenom.ToUpper().Contains(searchText.ToUpper())) ||
                        (!String.IsNullOrEmpty(obj.RaisonSociale) && obj.RaisonSociale.ToUpper().StartsWith(searchText.ToUpper())) ||
                        (obj.AdresseClient != null && obj.AdresseClient.Any(adresseClient => adresseClient.Ville != null && adresseClient.Ville.ViCodepostal != null && adresseClient.Ville.ViCodepostal.ToString().StartsWith(searchText.ToUpper()))) ||
                        (obj.AdresseClient != null && obj.AdresseClient.Any(adresseClient => adresseClient.Ville != null && adresseClient.Ville.ViCommune != null && adresseClient.Ville.ViCommune.ToString().StartsWith(searchText.ToUpper())))
                        )
                            return true;
                        else
                            return false;
                    }
                    else
                        return false;
                }).ToList();
                // ListeClients is replaced, not filtered in place, so bound views receive one
                // PropertyChanged per search. Tiles and notification lists are left untouched.
                ListeClients = new ObservableCollection<Client>(filteredListeClients);
            }
            else
                ListeClients = new ObservableCollection<Client>(listeClients);

            FilteredListeClients = new List<Client>(listeClients);
        }

        private RelayCommand<ListViewItem> _clickTuileNotificationItemCommand;
        public RelayCommand<ListViewItem> ClickTuileNotificationItemCommand
        {
            get
            {
                return _clickTuileNotificationItemCommand ?? (_clickTuileNotificationItemCommand = new RelayCommand<ListViewItem>(ExecuteClickTuileNotificationItemCommand));
            }
        }

        /// <summary>
        /// Opens a new, unsaved study for the client behind the clicked tile. Mission is fixed at 1
        /// whichever list the tile came from, the client comes from IdObject, and the study is
        /// dated now and attributed to the signed-in user.
        /// </summary>
        private void ExecuteClickTuileNotificationItemCommand(ListViewItem listViewItem)
        {
            // IdObject must hold a boxed int, because the explicit cast throws
            // InvalidCastException for any other type. GetUser must return a user, or reading Id
            // throws.
            Etude etude = new Etude()
            {
                Mission = 1,
                IdClient = (int)listViewItem.IdObject,
                DateModification = DateTime.Now,
                IdUtilisateur = NavigationService.Instance.GetUser().Id
            };

            // The target view type comes from TypeHelper.GetTypeEtude using the study's MissionId,
            // and the study itself is passed as the navigation parameter.
            NavigationService.Instance.Navigate(
                TypeHelper.GetTypeEtude(etude.MissionId),
                etude,
                true
            ); ;
        }

        private RelayCommand<ContentItem> _clientCommand;
        public RelayCommand<ContentItem> ClientCommand
        {
            get
            {
                return _clientCommand ?? (_clientCommand = new RelayCommand<ContentItem>(ExecuteClientCommand));
            }
        }
        /// <summary>
        /// A null ContentItem opens the client file on a new Client. Otherwise the client is
        /// reloaded from the data service by IdItem, so the tile only needs to carry the Id.
        /// GoFicheClient receives false for its loading flag in both cases.
        /// </summary>
        private void ExecuteClientCommand(ContentItem contentItem)
        {
            Client client = null;
            if (contentItem != null)
            {
                client = _dataService.GetClient(contentItem.IdItem);
            }
            else
            {
                client = new Client();
            }
            NavigationService.Instance.GoFicheClient(_dataService, false, client);
        }

        private RelayCommand _goFicheClientCommand;
        public RelayCommand GoFicheClientCommand
        {
            get
            {
                return _goFicheClientCommand ?? (_goFicheClientCommand = new RelayCommand(() =>
                {
                    // Uses the NavigationService overload that takes only the data service; this
                    // command passes no client.
                    Service.GoFicheClient(_dataService, false, new Client());
                }));
            }
        }

        private RelayCommand _goBackCommand;
        public RelayCommand GoBackCommand
        {
            get
            {
                return _goBackCommand ?? (_goBackCommand = new RelayCommand(
                    () =>
                    {
                        // Timed like the other navigation commands; the tracked seconds cover the
                        // GoBack call.
                        var stopwatch = Stopwatch.StartNew();
                        Service.GoBack();
                        stopwatch.Stop();
                        App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry($"MainViewModel/GoBackCommand"), stopwatch.Elapsed.TotalSeconds);
                    },
                    () =>
                    {
                        // The CanExecute delegate also sends a telemetry event each time it is
                        // evaluated. Its duration is near zero, because the stopwatch is stopped
                        // at once.
                        var stopwatch = Stopwatch.StartNew();

                        stopwatch.Stop();
                        App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry($"MainViewModel/GoBackCommand"), stopwatch.Elapsed.TotalSeconds);
                        // On the user-management page inside Settings, going back is always
                        // allowed, even with an empty history. Everywhere else it follows
                        // Service.CanGoBack.
                        if (DisplayIsGestionUtilisateurVM())
                        {
                            return true;
                        }
                        else
                        {
                            return Service.CanGoBack;
                        }
                    }));
            }
        }

        /// <summary>
        /// Compares type names as strings. The content type must be named exactly "Settings" and
        /// the settings content's runtime type "GestionUtilisateurViewModel", so renaming either
        /// class changes the result without a compile error. CurrentContent must not be null, or
        /// GetType throws.
        /// </summary>
        private bool DisplayIsGestionUtilisateurVM()
        {
            return Service.ContentType.Name == "Settings" && ViewModelLocator.SettingsVM.CurrentContent.GetType().Name == "GestionUtilisateurViewModel";
        }


        #endregion Commands

        /// <summary>
        /// This is a local margin property. The constructor writes
        /// NavigationService.Instance.TitreMarginLeft instead, so this property keeps its default
        /// Thickness unless a binding or another caller sets it.
        /// </summary>
        Thickness _titreMarginLeft;
        /// <summary>
        /// Marge dynamique de la Titre 
        /// </summary>
        public Thickness TitreMarginLeft
        {
            get
            {
                return _titreMarginLeft;
            }
            set
            {
                // Thickness is a struct with value equality, so assigning an equal margin raises
                // nothing.
                if (_titreMarginLeft != value)
                {
                    _titreMarginLeft = value;
                    RaisePropertyChanged("TitreMarginLeft");
                }
            }
        }

        #endregion Properties

        #region WPF
        /// <summary>
        /// Starts white. The theme methods reset the navigation service's title colour, not this
        /// property.
        /// </summary>
        private System.Windows.Media.Brush _titleForeground = System.Windows.Media.Brushes.White;
        public System.Windows.Media.Brush TitleForeground
        {
            get { return _titleForeground; }
            set
            {
                if (_titleForeground != value)
                {
                    _titleForeground = value;
                    RaisePropertyChanged("TitleForeground");
                }
            }
        }

        #endregion WPF
        /// <summary>
        /// Runs two steps in order: undo any open database transaction, then stamp the user's last
        /// connection. The UnitOfWork is disposed when the using block ends, right after the
        /// rollback check.
        /// </summary>
        public void CloseWindow()
        {
            using (UnitOfWork unit = new UnitOfWork())
            {
                //Permet de rollback la BDD Welvovo.sqlite sur la transaction en cours !
                if (unit.User.basewelvovoContext.Database.CurrentTransaction != null)
                {
                    // Rolls back only when the context reached through this UnitOfWork reports a
                    // current transaction; with none open, nothing happens.
                    unit.User.basewelvovoContext.Database.RollbackTransaction();
                }
            }
            // SuperAdmin sessions skip the save, so their last-connection date is not updated
            // here. For other sessions, a null user also skips it.
            if (ViewModelLocator.LoginVM.SuperAdmin == false)
            {
                var user = NavigationService.Instance.GetUser();
                if (user != null)
                {
                    user.DateDerniereConnexion = DateTime.Now;
                    // Saves the user with the new DateDerniereConnexion; the two false arguments
                    // are passed unchanged.
                    _dataService.SauvegarderUser(user,false,false); 
                }
            }
            
        }


        /// <summary>
        /// Replaces the brushes stored in Application.Current.Resources, key by key, with new
        /// SolidColorBrush objects built from named Color resources. Elements that use these keys
        /// through DynamicResource pick up the new brushes, while StaticResource lookups keep the
        /// brush resolved at load time. Every source key must exist and hold a Color. Unboxing a
        /// missing resource throws NullReferenceException and a non-Color value throws
        /// InvalidCastException, stopping midway with a mixed palette.
        /// </summary>
        private void ApplicatedStyleDark()
        {
            // Does nothing when no WPF Application object exists, leaving every resource as it
            // was.
            if (System.Windows.Application.Current != null)
            {
                // This first group mirrors the light method. buttonPrimary uses Green500 in both
                // themes, and textPrimary becomes Blanc here where the light method uses
                // DarkGrey900.
                System.Windows.Application.Current.Resources["buttonPrimary"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["Green500"]);
                System.Windows.Application.Current.Resources["textPrimary"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["Blanc"]);
                System.Windows.Application.Current.Resources["iconPrimaryPositive"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["Green500"]);
                System.Windows.Application.Current.Resources["iconPrimaryNegative"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["Magenta400"]);
                System.Windows.Application.Current.Resources["textPrimaryNegatif"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["Magenta400"]);
                // The hover brush uses Green300 here and Green700 in the light method, so the
                // hover colour is lighter than the base in this theme.
                System.Windows.Application.Current.Resources["buttonPrimaryHover"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["Green300"]);//Non existant en dark 
                System.Windows.Application.Current.Resources["textPrimaryGreen"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["Green500"]);

                // Background keys: bgPrimary is DarkGrey1800 here versus BlancF6F9FA in light,
                // bgSecondary DarkGrey900 versus Blanc, and bgTertiary further down DarkGrey1700
                // versus LightGrey100.
                System.Windows.Application.Current.Resources["bgPrimary"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["DarkGrey1800"]);
                System.Windows.Application.Current.Resources["textBlanc"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["Blanc"]);
                // textInvert uses DarkGrey500 here and DarkGrey300 in light. borderColor a few
                // lines below uses DarkGrey600 here and DarkGrey200 in light.
                System.Windows.Application.Current.Resources["textInvert"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["DarkGrey500"]);
                System.Windows.Application.Current.Resources["switchOn"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["Green200"]);
                System.Windows.Application.Current.Resources["bgSecondary"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["DarkGrey900"]);
                System.Windows.Application.Current.Resources["lienGreen300"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["Green300"]);
                System.Windows.Application.Current.Resources["bgButtonSimpleActive"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["DarkGrey1700"]);
                System.Windows.Application.Current.Resources["BorderSelectionHover"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["Blanc"]);
                System.Windows.Application.Current.Resources["borderColor"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["DarkGrey600"]);

                // Both scrollbar brushes use DarkGrey500 and DarkGrey100 in both themes, so
                // switching theme replaces them with identical colours.
                System.Windows.Application.Current.Resources["bgScrollbar"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["DarkGrey500"]);
                System.Windows.Application.Current.Resources["sliderScrollbar"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["DarkGrey100"]);
                System.Windows.Application.Current.Resources["bgTertiary"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["DarkGrey1700"]);
                // The 40-percent variants come from the Dark-suffixed colour keys here and from
                // the Light-suffixed ones in the light method, so each theme needs its own pair
                // defined.
                System.Windows.Application.Current.Resources["buttonPrimaryOpa40"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["Green500DarkOpa40"]);
                System.Windows.Application.Current.Resources["textPrimaryOpa40"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["BlancDarkOpa40"]);

                // The main background uses ColorTorverenPresqueNoir here and ColorTorverenBlanc in
                // light. The main foreground below is built from ColorTorverenBlanc, while light
                // assigns the predefined Brushes.Black.
                System.Windows.Application.Current.Resources["ColorBrushBackgroundPrincipal"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir"]);
                System.Windows.Application.Current.Resources["ColorBrushForegroundPrincipal"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBrushBackgroundSecondaire"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisTresFonce"]);
                System.Windows.Application.Current.Resources["ColorBrushBackgroundSecondaireFonce"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisTresTresFonce"]);
                // ColorBrushForegroundSecondaire is written only by this method. After a switch to
                // light it keeps this dark brush, as does any key that appears in only one of the
                // two methods.
                System.Windows.Application.Current.Resources["ColorBrushForegroundSecondaire"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenTextGris"]);
                System.Windows.Application.Current.Resources["ColorBrushCouleurDominante"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorBrushHoverTuilesMissions"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert400"]);
                System.Windows.Application.Current.Resources["ColorBrushBackgroundTuilesOutils"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir"]);
                System.Windows.Application.Current.Resources["ColorBrushForegroundTuilesOutils"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBrushHoverTuilesOutils"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorBrushGrisFonceABlanc"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisFonce"]);
                System.Windows.Application.Current.Resources["ColorBrushBackgroundPnoirAGrisFonce"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir"]);
                // Transparent and Black are assigned as the predefined frozen Brushes instead of
                // new SolidColorBrush objects. The light method builds new brushes from colour
                // keys for both of these entries.
                System.Windows.Application.Current.Resources["ColorBrushTransparentAGrisClair"] = Brushes.Transparent;
                System.Windows.Application.Current.Resources["ColorBackgroundTuileResultat"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorGrisMoyenClair"]);
                System.Windows.Application.Current.Resources["ColorBackgroundTitreGraphResultat"] = Brushes.Black;
                System.Windows.Application.Current.Resources["ColorBrushTuileResultatSelected"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisMarronFonce"]);
                System.Windows.Application.Current.Resources["ColorBrushTuileResultatUnSelected"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisFonce"]);
                System.Windows.Application.Current.Resources["ColorBrushTorverenTraitSeparatorQ"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBrushForegroundCdFNextVm"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlancOpacity05"]);
                // The zoom background and hover swap between themes: here the background is
                // Jaune500 and the hover Jaune400, and the light method uses the reverse.
                System.Windows.Application.Current.Resources["ColorBrushBackgroundZoomRIS"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune500"]);
                System.Windows.Application.Current.Resources["ColorBrushHoverZoomRIS"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune400"]);
                System.Windows.Application.Current.Resources["ColorBrushBackgroundOnglet"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir"]);
                System.Windows.Application.Current.Resources["ColorBrushBackgroundOngletInactif"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris293036"]);
                System.Windows.Application.Current.Resources["ColorBrushTextTuileActivite"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenTextGris"]);
                System.Windows.Application.Current.Resources["ColorBrushHeaderTuileActivite"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorBrushHoverRowTuileActivite"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren2D3640"]);
                // The add-client button uses JauneFFEB85 with a Jaune400 hover here. Light uses
                // Jaune400 with a Jaune500 hover.
                System.Windows.Application.Current.Resources["ColorBrushBackgroundBtAjouterClient"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneFFEB85"]);
                System.Windows.Application.Current.Resources["ColorBrushHoverBtAjouterClient"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune400"]);
                System.Windows.Application.Current.Resources["ColorBrushBackgroundBoutonRetour"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris516375"]);
                System.Windows.Application.Current.Resources["ColorBrushTorverenBleuVertTitleRachat"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorBrushTorverenIncidenceRachatSouligne"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune500"]);
                System.Windows.Application.Current.Resources["ColorBrushBackgroundCarriere"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisTresTresFonce"]);
                System.Windows.Application.Current.Resources["ColorBrushHoverForegroundLabelFacultatif"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBeigeD6CFBF"]);
                System.Windows.Application.Current.Resources["ColorBrushHeaderReleve"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorBrushLabelPoints"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune500"]);
                System.Windows.Application.Current.Resources["ColorBrushBackgroundAddNewRow"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);
                System.Windows.Application.Current.Resources["ColorBrushForegroundAddNewRow"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBrushForegroundIconAddNewRow"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorBrushBorderBrushAddNewRow"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorBrushHoverAddNewRow"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorBleuAddNewRowRdc404F5D"]);
                System.Windows.Application.Current.Resources["ColorBrushForegroundRdc"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBrushBackgroundRdc"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);
                System.Windows.Application.Current.Resources["ColorBrushBackgroundTypePointsSurvol"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorBleu516375"]);
                // This key reuses an existing brush resource, cast to SolidColorBrush, rather than
                // building a new one, so that resource must be stored as a SolidColorBrush. The
                // light method reuses the Opacity28 brush in the same way.
                System.Windows.Application.Current.Resources["ColorBrushBackgroundTypePointsIsSelected"] = (SolidColorBrush)System.Windows.Application.Current.Resources["ColorBrushTorverenBleuVertOpacity40"];
                // Regime column brushes read the _Dark colour keys here and the matching _Light
                // keys in the light method, so each regime needs both colours defined.
                System.Windows.Application.Current.Resources["ColorBrushColonneRegime_RG"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorColonneRegime_RG_Dark"]);
                System.Windows.Application.Current.Resources["ColorBrushColonneRegime_SSI"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorColonneRegime_SSI_Dark"]);
                System.Windows.Application.Current.Resources["ColorBrushColonneRegime_MSA"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorColonneRegime_MSA_Dark"]);
                System.Windows.Application.Current.Resources["ColorBrushColonneRegime_RegSpeEtranger"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorColonneRegime_RegSpeEtranger_Dark"]);
                System.Windows.Application.Current.Resources["ColorBrushColonneRegime_Rachat"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorColonneRegime_Rachat_Dark"]);
                System.Windows.Application.Current.Resources["ColorBrushColonneRegime_AutresSitu"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorColonneRegime_AutresSitu_Dark"]);
                System.Windows.Application.Current.Resources["ColorBrushColonneRegime_CARCD_CIPAV"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorColonneRegime_CARCD_CIPAV_Dark"]);
                System.Windows.Application.Current.Resources["ColorBrushColonneRegime_PL_SANS_CIPAV"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorColonneRegime_PL_SANS_CIPAV_Dark"]);
                System.Windows.Application.Current.Resources["ColorBrushPointsCalcules"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune500"]);
                System.Windows.Application.Current.Resources["ColorBrushForegroundSynthese"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBrushBackgroundIconTuile"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorDark1A2026"]);
                System.Windows.Application.Current.Resources["ColorBrushBarMontantBase"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBeigeD6CFBF"]);
                // TiretSeparation and, two lines below, BorderBrushPremierElementGrid read the
                // same colour keys in both themes, so a switch leaves their colours as they were.
                System.Windows.Application.Current.Resources["TiretSeparation"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren90A5BB"]);
                System.Windows.Application.Current.Resources["TiretSeparationJaune"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneF5DF77"]);
                System.Windows.Application.Current.Resources["BackgroundPremierElementGrid"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren4A545F"]);
                System.Windows.Application.Current.Resources["BorderBrushPremierElementGrid"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert35DBD3"]);
                // The new-hypothesis border uses Jaune500 here and ColorTorverenBleuVert in light.
                // BackgroundBoutonNouvelleHypotheseHover is written only by the light method, so
                // in this theme it keeps whatever brush it had before.
                System.Windows.Application.Current.Resources["BorderBrushBoutonNouvelleHypothese"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune500"]);
                System.Windows.Application.Current.Resources["BackgroundBoutonNouvelleHypothese"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune500"]);
                System.Windows.Application.Current.Resources["ForegroundBoutonNouvelleHypotheseHover"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren282A40"]);
                // The hypothesis button uses Mauve505193 with Jaune500 text here, and Mauve400
                // with Blanc text in light.
                System.Windows.Application.Current.Resources["BackgroundBoutonHypothese"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenMauve505193"]);
                System.Windows.Application.Current.Resources["ForegroundBoutonHypothese"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune500"]);
                System.Windows.Application.Current.Resources["BackgroundBoutonOPTIMISER"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune4D4E3C"]);
                System.Windows.Application.Current.Resources["BackgroundBoutonOPTIMISERHover"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune5E5C42"]);
                System.Windows.Application.Current.Resources["ForegroundTextBlockCasActuel"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                // The text brushes for the two rate states keep the same colours in both themes,
                // ColorTorverenOrange500 and ColorTorverenBleuVert. Only their backgrounds change. The
                // light method writes these four keys in a different order, which has no effect.
                System.Windows.Application.Current.Resources["BackgroundBorderBrushTauxInferieur50"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenRouge675A5D"]);
                System.Windows.Application.Current.Resources["TextBrushTauxInferieur50"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenOrange500"]);
                System.Windows.Application.Current.Resources["BackgroundBorderBrushTauxEgale50"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert2A4E55"]);
                System.Windows.Application.Current.Resources["TextBrushTauxEgale50"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["BorderBrushLoupeDetail"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBeigeD6CFBF"]);
                System.Windows.Application.Current.Resources["TextBlockLoupeDetail"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);
                System.Windows.Application.Current.Resources["BorderBarreBlancheMontantAnnuel"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["BackgroundBorderDroitRetraite"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune50554D"]);
                System.Windows.Application.Current.Resources["TextForegroundDroitRetraite"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune500"]);
                System.Windows.Application.Current.Resources["BorderBarreMauveMontantTotal"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenMauve400"]);
                System.Windows.Application.Current.Resources["ForegroundLabelMauveMontantTotal"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenMauve400"]);
                System.Windows.Application.Current.Resources["BackgroundElementEcrans"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);
                System.Windows.Application.Current.Resources["ColorBrushMontantCotFutures"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ForegroundHeaderGrid5Annee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenTextGris"]);
                System.Windows.Application.Current.Resources["ColorBrushBtOptimiser"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune500"]);
                System.Windows.Application.Current.Resources["ColorBrushLargeurMontantSupplementaire"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                // The TNS cartouche uses Vert253C1F with Vert90F21D text here, and VertDDFBB9 with
                // Vert66AC15 text in light. The cartouche border is ColorTorverenBleuVert in both
                // themes.
                System.Windows.Application.Current.Resources["ColorBackGroundCartoucheStatutSocialTNS"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenVert253C1F"]);
                System.Windows.Application.Current.Resources["ColorForegroundCartoucheStatutSocialTNS"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenVert90F21D"]);
                System.Windows.Application.Current.Resources["ColorBorderBrushCartouche"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorForegroundCartouche"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenB3CADB"]);
                System.Windows.Application.Current.Resources["ColorBackGroundCartoucheDesactiver"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisTresFonce"]);
                System.Windows.Application.Current.Resources["ColorBackGroundCartouche"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren2A5C5E"]);
                System.Windows.Application.Current.Resources["ColorForegroundCartoucheDesactiver"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris546881"]);
                System.Windows.Application.Current.Resources["ColorBrushLabelTitreSynthese"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorBrushComboBoxHover"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorBleuAddNewRowRdc404F5D"]);
                System.Windows.Application.Current.Resources["ColorBrushComboBoxBackground"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);
                System.Windows.Application.Current.Resources["ColorBrushComboBoxForeground"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                // ColorBrushForegroundHamburgerMenuDark is built from
                // ColorForegroundHamburgerMenuDark in both themes, despite the suffix. Only the
                // menu background changes, from ColorTorverenPresqueNoir here to ColorTorverenBlanc in
                // light.
                System.Windows.Application.Current.Resources["ColorBrushFondHamburgerMenu"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir"]);
                System.Windows.Application.Current.Resources["ColorBrushForegroundHamburgerMenuDark"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorForegroundHamburgerMenuDark"]);
                // The signaletique group is written here in full.
                // ColorBrushFicheSignaletiqueHoverCheckBoxChecked appears only in this method, so
                // the light method leaves it with this brush.
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueForeground"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueBackground"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueSeparator"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorGrisMoyenClair"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueBackgroundOngletChecked"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueForegroundOnglet"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueBorderBrushOnglet"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorGrisMoyenClair"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueBorderBrushCheckBoxChecked"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueBorderBrushCheckBoxNotChecked"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenTextGris"]);
                // ColorTorverenTransparent is unboxed as a Color and wrapped in a new brush. It must
                // therefore be stored as a Color resource, not as a Brush.
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueBackgroundCheckBoxNotChecked"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenTransparent"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueForegroundCheckBoxNotChecked"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenTextGris"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueForegroundCheckBoxChecked"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueBackgroundCheckBoxChecked"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueHoverCheckBoxNotChecked"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueHoverCheckBoxChecked"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenTransparent"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueBackgroundFields"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir"]);
                // The start-study button uses Jaune500 here and Mauve400 in light. The
                // add-document button uses Orange500 here and ColorBleu516375 in light.
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueBackgroundBtCommencerEtude"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune500"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueBorderBrushDropDown"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueBackgroundBtAjouterDocument"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenOrange500"]);
                System.Windows.Application.Current.Resources["ColorBrushTuileClientBackground"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir"]);
                System.Windows.Application.Current.Resources["ColorBrushTuileClientForeground"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorBrushForegroundTexteHautNotation"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune500"]);
                System.Windows.Application.Current.Resources["ColorBrushHoverBoutonEnvoyer"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert29EAE1"]);
                System.Windows.Application.Current.Resources["ColorBrushFoEtoileNotation"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune500"]);
                // Unselected rating stars use ColorTorverenNoir here and ColorGrisC3CCD5 in light.
                // Selected stars use Jaune500 here and JauneFFD81E in light.
                System.Windows.Application.Current.Resources["ColorBrushFoEtoileNonSelectionneeNotation"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenNoir"]);
                System.Windows.Application.Current.Resources["ColorBrushBackgroundCommentaire"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris515A63"]);
                System.Windows.Application.Current.Resources["ColorBrushBackgroundDisabledButton"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren252E36"]);
                System.Windows.Application.Current.Resources["ColorBrushTextCommentaire"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisB9BDC0"]);
                System.Windows.Application.Current.Resources["ColorTextClientDocument"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenTextGris"]);
                System.Windows.Application.Current.Resources["ColorRowHoverClientDocument"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorBleuAddNewRowRdc404F5D"]);
                System.Windows.Application.Current.Resources["ColorIconClientDocument"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert400"]);
                System.Windows.Application.Current.Resources["IconCroixRougeClientDocument"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenOrange500"]);
                System.Windows.Application.Current.Resources["ColorTextRowHoverDocument"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBackGroundDocument"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenTransparent"]);
                // The generic choice popup uses JauneFFEB85 buttons with PresqueNoir text here.
                // Light uses JauneD7C732 buttons with Blanc text.
                System.Windows.Application.Current.Resources["ColorBackgroundBouttonPopupChoixGenerique"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneFFEB85"]);
                System.Windows.Application.Current.Resources["ColorTextBouttonPopupChoixGenerique"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir"]);
                System.Windows.Application.Current.Resources["ColorTextBlockPopupChoixGenerique"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBorderBackgroundPopupChoixGenerique"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir"]);
                System.Windows.Application.Current.Resources["ColorBackgroundBouttonPopupQuestionArbreSimplifie"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneFFEB85"]);
                System.Windows.Application.Current.Resources["ColorTextBlockPopupQuestionArbreSimplifie"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBackgroundPopupQuestionArbreSimplifie"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisTresTresFonce"]);
                System.Windows.Application.Current.Resources["ColorBackgroundBouttonSurvolePopupQuestionArbreSimplifie"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune400"]);
                // The skip-button hover keeps ColorTorverenBrun4C4E3E in both themes, and the
                // decision-tree popup background two lines below keeps ColorTorverenPresqueNoir in
                // both.
                System.Windows.Application.Current.Resources["ColorBackgroundBouttonPasserSurvolePopupQuestionArbreSimplifie"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBrun4C4E3E"]);
                System.Windows.Application.Current.Resources["ColorTextBouttonPopupQuestionArbreSimplifie"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisTresTresFonce"]);
                System.Windows.Application.Current.Resources["ColorBackgroundPopupArbreDeDecisionSimplifie"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir"]);
                System.Windows.Application.Current.Resources["ColorTextBouttonPopupArbreDeDecisionSimplifie"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisTresTresFonce"]);
                System.Windows.Application.Current.Resources["ColorBackgroundBouttonPopupArbreDeDecisionSimplifie"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneFFEB85"]);
                System.Windows.Application.Current.Resources["ColorBackgroundBouttonSurvolePopupArbreDeDecisionSimplifie"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune400"]);

                // The envelope-reconstruction group is written here and in light with the same
                // keys. Only the colour keys read for each entry differ.
                System.Windows.Application.Current.Resources["ColorTextJauneReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneFFEB85"]);
                System.Windows.Application.Current.Resources["ColorBackgroundTextStatutRemReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir12191F"]);
                System.Windows.Application.Current.Resources["ColorBackgroundPopupReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir"]);
                System.Windows.Application.Current.Resources["ColorTextBouttonPopupReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBackgroundBouttonPopupReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorBackgroundBouttonSurvolePopupReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren60CBC5"]);
                System.Windows.Application.Current.Resources["ColorForegroundTitrePopupReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorForegroundTitreDeuxPopupReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneFFEB85"]);
                System.Windows.Application.Current.Resources["ColorForegroundTextePopupReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorForegroundTitreQuestionReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneFFEB85"]);
                System.Windows.Application.Current.Resources["ColorForegroundTexteStatutRemReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBorderBackgroundRapReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren09615D"]);
                System.Windows.Application.Current.Resources["ColorBackgroundPanneauStatutActuelouProjetee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisTresTresFonce"]);
                System.Windows.Application.Current.Resources["ColorForegroundTextPanneauStatutActuelouProjetee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorForegroundLibelleStatutPanneauStatutActuelouProjetee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorBorderLignePanneauStatutActuelouProjetee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                // The comparison-choice button uses Blanc text on ColorTorverenBleuVert here, and
                // PresqueNoir text on ColorTorveren92DBD7 in light.
                System.Windows.Application.Current.Resources["ColorForegroundBoutonChoixComparaison"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBackgroundBoutonChoixComparaison"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorForegroundBoutonPrecedentStatutActuelouProjetee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorBorderBoutonPrecedentStatutActuelouProjetee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorBorderOverBoutonPrecedentStatutActuelouProjetee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren91895C"]);
                System.Windows.Application.Current.Resources["ColorBackgroundOverBoutonPrecedentStatutActuelouProjetee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorForegroundBoutonSuivantStatutActuelouProjetee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBackgroundOverBoutonSuivantStatutActuelouProjetee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren60CBC5"]);
                System.Windows.Application.Current.Resources["ColorForgroundOverBoutonPrecedentStatutActuelouProjetee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                // ColorBackgroundBlockOptimiserDefaut is assigned again two lines below, and the
                // later ColorBleuGris596D82 brush is the one that remains. The light method writes
                // this key once, from ColorTorveren6B8299.
                System.Windows.Application.Current.Resources["ColorBackgroundBlockOptimiserDefaut"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);
                // The disabled optimisation background is written here, but its foreground
                // counterpart is written only by the light method.
                System.Windows.Application.Current.Resources["ColorBackgroundBoutonOptimisationDesactive"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);
                System.Windows.Application.Current.Resources["ColorBackgroundBlockOptimiserDefaut"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorBleuGris596D82"]);
                System.Windows.Application.Current.Resources["CarreTableauSynthesePlusClair"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris3A4450"]);
                System.Windows.Application.Current.Resources["CarreTableauSynthesePlusClairOver"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris444E5B"]);
                System.Windows.Application.Current.Resources["CarreTableauSynthesePlusFonce"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir232C36"]);
                // ColorBorderComboboxQuestion is written again three lines below with the same
                // colour key, in both themes. The second write only replaces the brush with an
                // identical one.
                System.Windows.Application.Current.Resources["ColorBorderComboboxQuestion"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["BackgroundComboboxQuestion"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren3C4A58"]);
                System.Windows.Application.Current.Resources["LabelForegroundComboboxQuestion"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorBorderComboboxQuestion"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorForegroundQuestionOption"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBorderBrushQuestionOption"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren526162"]);
                System.Windows.Application.Current.Resources["ColorBorderBrushIsEnabledQuestionOption"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren526162"]);
                System.Windows.Application.Current.Resources["BackgroundIsCheckedQuestionOption"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren3C4A58"]);
                System.Windows.Application.Current.Resources["BorderBrushIsCheckedQuestionOption"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ForegroundTextBlockasteriskQuestionOption"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenD88599"]);
                // The mouse-over border uses ColorTorverenBlanc here and ColorTorverenPresqueNoir in
                // light. The question-value border below uses Blanc here and ColorTorveren6B8299 in
                // light.
                System.Windows.Application.Current.Resources["BorderBrushMouseOver"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["BorderBrushValueQuestion"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["BackgroundRadioBoutonNotEnabled"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir12191F"]);
                System.Windows.Application.Current.Resources["JauneStatutRem"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneFFEB85"]);
                System.Windows.Application.Current.Resources["EntrepriseEtFiscaliteOnOff"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris3C4A5C"]);
                System.Windows.Application.Current.Resources["TexteNoirToBlanc"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                // Active and inactive variants share one colour in each text and background pair,
                // in both themes. The distinction exists only in the keys, so views bound to
                // either key show the same colour.
                System.Windows.Application.Current.Resources["TNSInactifTexte"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenVert90F21D"]);
                System.Windows.Application.Current.Resources["TNSActifTexte"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenVert90F21D"]);
                System.Windows.Application.Current.Resources["SalarieInactifTexte"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleu78B7D3"]);
                System.Windows.Application.Current.Resources["SalarieActifTexte"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleu78B7D3"]);
                System.Windows.Application.Current.Resources["TNSInactifFond"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenVert3C660C"]);
                System.Windows.Application.Current.Resources["TNSActifFond"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenVert3C660C"]);
                System.Windows.Application.Current.Resources["SalarieActifFond"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleu1D5169"]);
                System.Windows.Application.Current.Resources["SalarieInactifFond"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleu1D5169"]);
                System.Windows.Application.Current.Resources["ColorMenuTableauSynthèse"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir232C36"]);
                System.Windows.Application.Current.Resources["ForegroundTextMenuSynthese"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ForegroundTextMenuSyntheseHover"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["FondTresTresFonceToBlanc"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisTresTresFonce"]);
                System.Windows.Application.Current.Resources["FondNoirToBlanc"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir11191F"]);
                System.Windows.Application.Current.Resources["TableauSyntheseLibelleTop"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris485462"]);
                // Both check-mark backgrounds share ColorTorveren2A5C5E here and ColorTorverenGrisE7EFF4
                // in light.
                System.Windows.Application.Current.Resources["CocheVVertFond"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren2A5C5E"]);
                System.Windows.Application.Current.Resources["CocheCroixRougeFond"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren2A5C5E"]);
                System.Windows.Application.Current.Resources["SwitchEntrepriseEtFiscalite"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris3F4C59"]);
                System.Windows.Application.Current.Resources["BorderBrushCaseBoutonResume"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris3A4450"]);
                System.Windows.Application.Current.Resources["BackgroundCaseBoutonResume"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris3A4450"]); ;
                System.Windows.Application.Current.Resources["CouleurBorderCaseBouton"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);
                // The advantage and drawback panels use ColorTorveren074A47 and ColorTorveren683424
                // here, and ColorTorverenE7F7F6 and ColorTorverenFEF2EE in light.
                System.Windows.Application.Current.Resources["BackgroundBorderAvantagesPopUpChoixStatut"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren074A47"]);
                System.Windows.Application.Current.Resources["BackgroundBorderInconvenientsPopUpChoixStatut"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren683424"]);
                System.Windows.Application.Current.Resources["ColorWhiteToTorverenPresqueNoir"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["BackgroundColorTextSELAS_SELAFA"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren484979"]);
                System.Windows.Application.Current.Resources["ForegroundColorTextSELAS_SELAFA"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["BackgroundLibelleTitrePopUp"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren3C4A58"]);
                System.Windows.Application.Current.Resources["ColorBrushBackgroundTuileChoixTypeMission"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorBleu516375"]);
                System.Windows.Application.Current.Resources["ColorBrushTitresEcran2"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenB3CADB"]);
                System.Windows.Application.Current.Resources["ColorBrushOngletGrisGraphs"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren3C4A58"]);
                System.Windows.Application.Current.Resources["BackgroundPopup"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);
                System.Windows.Application.Current.Resources["ForegroundTitrePopup"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["SeparateurPopup"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorBleu516375"]);
                System.Windows.Application.Current.Resources["TitreCategorie"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenB3CADB"]);
                // Tooltip colours invert between themes. Here the background is ColorTorverenDCE7EE
                // with ColorTorverenPresqueNoir text; in light it is ColorTorveren7F8F9B with
                // ColorTorverenBlanc text.
                System.Windows.Application.Current.Resources["BackgroundToolTip"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenDCE7EE"]);
                System.Windows.Application.Current.Resources["ForegroundToolTip"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir"]);
                System.Windows.Application.Current.Resources["CouleurTexteComparaisonOptimise"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren97D4D9"]);
                // These four keys match the light method exactly and are paired crosswise. A
                // positive benefit and a negative cost share ColorTorverenBleuVert; a negative
                // benefit and a positive cost share ColorTorverenD3778D.
                System.Windows.Application.Current.Resources["CouleurTexteInfoCaseBeneficePositif"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["CouleurTexteInfoCaseBeneficeNegatif"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenD3778D"]);
                System.Windows.Application.Current.Resources["CouleurTexteInfoCaseCoutPositif"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenD3778D"]);
                System.Windows.Application.Current.Resources["CouleurTexteInfoCaseCoutNegatif"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                // The disabled-case backgrounds use ColorTorveren1E252C and ColorTorveren2F3841 here.
                // Light uses ColorTorverenEBF2F6 and ColorTorverenF0F5F8.
                System.Windows.Application.Current.Resources["CouleurBackgroudCaseDesactive"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren1E252C"]);
                System.Windows.Application.Current.Resources["CouleurBackgroundCaseTitreDesactive"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren2F3841"]);
                System.Windows.Application.Current.Resources["CouleurBackgroundPopupSimulation"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris394046"]);
                System.Windows.Application.Current.Resources["ColorBorderTextBoxSRem"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorBleuGris596D82"]);
                System.Windows.Application.Current.Resources["ColorBackgroundBasculeRadioBouton"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren3C4A58"]);
                // After every brush is replaced, the title colour is reset through the navigation
                // service and the responsive sizing runs again with the stored WidthWindow. That
                // width is 0 during the constructor's first palette pass.
                NavigationService.Instance.ResetTitleForeground();
                ResponsiveHelper.ResizeWidthElements(WidthWindow);
            }
        }
        /// <summary>
        /// Light counterpart of ApplicatedStyleDark, with the same preconditions: each named Color
        /// resource must exist, and elements pick up the new brushes only through DynamicResource.
        /// Its key set differs slightly from the dark method, so a key written by only one of them
        /// keeps the other theme's brush after a switch.
        /// </summary>
        private void ApplicatedStyleLight()
        {
            // Does nothing when no WPF Application object exists, leaving every resource as it
            // was.
            if (System.Windows.Application.Current != null)
            {
                #region Light Theme
                // The first group mirrors the dark method key for key. buttonPrimary, the two icon
                // brushes, textPrimaryNegatif and textPrimaryGreen read the same colour keys in
                // both themes.
                System.Windows.Application.Current.Resources["buttonPrimary"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["Green500"]);
                System.Windows.Application.Current.Resources["textPrimary"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["DarkGrey900"]);
                System.Windows.Application.Current.Resources["iconPrimaryPositive"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["Green500"]);
                System.Windows.Application.Current.Resources["iconPrimaryNegative"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["Magenta400"]);
                System.Windows.Application.Current.Resources["textPrimaryNegatif"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["Magenta400"]);
                // The hover brush uses Green700 here and Green300 in dark.
                System.Windows.Application.Current.Resources["buttonPrimaryHover"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["Green700"]);
                System.Windows.Application.Current.Resources["textPrimaryGreen"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["Green500"]);

                // bgPrimary uses BlancF6F9FA and bgSecondary Blanc here. Dark uses DarkGrey1800
                // and DarkGrey900.
                System.Windows.Application.Current.Resources["bgPrimary"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["BlancF6F9FA"]);
                System.Windows.Application.Current.Resources["bgSecondary"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["Blanc"]);
                System.Windows.Application.Current.Resources["textBlanc"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["Blanc"]);
                System.Windows.Application.Current.Resources["lienGreen300"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["Green300"]);
                System.Windows.Application.Current.Resources["bgButtonSimpleActive"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["LightGrey200"]);
                System.Windows.Application.Current.Resources["BorderSelectionHover"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["DarkGrey900"]);
                System.Windows.Application.Current.Resources["borderColor"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["DarkGrey200"]);
                // textInvert uses DarkGrey300 here and DarkGrey500 in dark. switchOn keeps
                // Green200 in both themes.
                System.Windows.Application.Current.Resources["textInvert"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["DarkGrey300"]);
                System.Windows.Application.Current.Resources["switchOn"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["Green200"]);

                System.Windows.Application.Current.Resources["bgScrollbar"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["DarkGrey500"]);
                System.Windows.Application.Current.Resources["sliderScrollbar"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["DarkGrey100"]);
                System.Windows.Application.Current.Resources["bgTertiary"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["LightGrey100"]);
                // Light-suffixed 40-percent variants replace the Dark-suffixed ones written by the
                // dark method.
                System.Windows.Application.Current.Resources["buttonPrimaryOpa40"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["Green500LightOpa40"]);
                System.Windows.Application.Current.Resources["textPrimaryOpa40"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["BlancLightOpa40"]);
                /* Palette blanche & mauve */
                System.Windows.Application.Current.Resources["ColorBrushBackgroundPrincipal"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]); //Background pr?incipal Dark: ColorTorverenPresqueNoir
                // The main foreground gets the predefined frozen Brushes.Black, whereas the dark
                // method builds a new brush from ColorTorverenBlanc.
                System.Windows.Application.Current.Resources["ColorBrushForegroundPrincipal"] = System.Windows.Media.Brushes.Black;//Anciennement White 
                System.Windows.Application.Current.Resources["ColorBrushBackgroundSecondaire"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisTresTresClair"]);
                System.Windows.Application.Current.Resources["ColorBrushBackgroundSecondaireFonce"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBrushCouleurDominante"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]); // Idem Dark 29EAE1
                System.Windows.Application.Current.Resources["ColorBrushHoverTuilesMissions"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert400"]);// Idem Dark 12c2b9
                // The tool-tile background reads ColorGrisDBE0E6 here. Both the tool-tile
                // foreground and hover read ColorTorverenGris400, so hovering changes no colour in
                // this theme.
                System.Windows.Application.Current.Resources["ColorBrushBackgroundTuilesOutils"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorGrisDBE0E6"]); // Fond bg tuile outils dark: ColorTorverenPresqueNoir (photoshop)
                System.Windows.Application.Current.Resources["ColorBrushForegroundTuilesOutils"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]); //texte foreground tuile outils
                System.Windows.Application.Current.Resources["ColorBrushHoverTuilesOutils"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);   //Dark: 29EAE1 Bleu vert fluo (photoshop)
                System.Windows.Application.Current.Resources["ColorBrushGrisFonceABlanc"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]); //Gris Fonce -> Blanc (use with Raw fo PLTOD & and a few oters Utilities colors)
                System.Windows.Application.Current.Resources["ColorBrushBackgroundPnoirAGrisFonce"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorGrisDBE0E6"]); //Presque noir to gris fonce //Dark : PresqueNoir
                System.Windows.Application.Current.Resources["ColorBrushTransparentAGrisClair"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisClair"]); //Transparent to gris clair -Menu btn 
                // The result-tile background and the graph-title background both read
                // ColorTorverenGrisTresClair here. Dark uses ColorGrisMoyenClair and the predefined
                // Brushes.Black.
                System.Windows.Application.Current.Resources["ColorBackgroundTuileResultat"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisTresClair"]); //Background tuile resultat
                System.Windows.Application.Current.Resources["ColorBackgroundTitreGraphResultat"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisTresClair"]);
                System.Windows.Application.Current.Resources["ColorBrushTuileResultatSelected"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);  //Tuile resultat selection 
                System.Windows.Application.Current.Resources["ColorBrushTuileResultatUnSelected"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisTresClair"]); //Tuile resultat unSelection   
                System.Windows.Application.Current.Resources["ColorBrushTorverenTraitSeparatorQ"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorGrisMoyenClair"]);//Trait de séparation Q
                System.Windows.Application.Current.Resources["ColorBrushForegroundCdFNextVm"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]); //Texte foreground de cprecedente utilisé
                // The zoom background and hover swap between themes: Jaune400 with a Jaune500
                // hover here, and the reverse in dark.
                System.Windows.Application.Current.Resources["ColorBrushBackgroundZoomRIS"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune400"]); //Background RIS dark 
                System.Windows.Application.Current.Resources["ColorBrushHoverZoomRIS"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune500"]);  //Hover 
                System.Windows.Application.Current.Resources["ColorBrushBackgroundOnglet"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorGrisDBE0E6"]); //Background onglet -> onglet actif idem menu
                System.Windows.Application.Current.Resources["ColorBrushBackgroundOngletInactif"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisEDEFF2"]); //Background onglet inactif
                System.Windows.Application.Current.Resources["ColorBrushTextTuileActivite"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris636C75"]); //Texte Tuile activité ex: RIG
                System.Windows.Application.Current.Resources["ColorBrushHeaderTuileActivite"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]); //Texte Tuile activité Header
                System.Windows.Application.Current.Resources["ColorBrushHoverRowTuileActivite"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenABB7C4"]);////Texte Tuile activité Hover row
                // The add-client button uses Jaune400 with a Jaune500 hover here. Dark uses
                // JauneFFEB85 with a Jaune400 hover.
                System.Windows.Application.Current.Resources["ColorBrushBackgroundBtAjouterClient"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune400"]); //Bouton ajouter un client background
                System.Windows.Application.Current.Resources["ColorBrushHoverBtAjouterClient"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune500"]); //Bouton ajouter un client background
                System.Windows.Application.Current.Resources["ColorBrushBackgroundBoutonRetour"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris6B8299"]); //Bouton retour
                System.Windows.Application.Current.Resources["ColorBrushTorverenBleuVertTitleRachat"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorBleu516375"]); //Titre de colonne rachat SRBC c'est pas clair
                System.Windows.Application.Current.Resources["ColorBrushTorverenIncidenceRachatSouligne"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenOrange500"]); //Fonce est jaune photoshop
                System.Windows.Application.Current.Resources["ColorBrushBackgroundCarriere"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]); //Fond des tuiles de carriere
                System.Windows.Application.Current.Resources["ColorBrushHoverForegroundLabelFacultatif"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]); //Fond texte feocus & label facultatif
                System.Windows.Application.Current.Resources["ColorBrushHeaderReleve"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorBleu516375"]); //Fond table relevé Header //Dark: bleuvert
                System.Windows.Application.Current.Resources["ColorBrushLabelPoints"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]); //Texte label RawData itemclient
                // The add-new-row group uses ColorBleuVertCDE9E9 for the background and
                // ColorBleu516375 for text, icon and border here. Dark uses ColorTorverenGris400,
                // ColorTorverenBlanc and ColorTorverenBleuVert.
                System.Windows.Application.Current.Resources["ColorBrushBackgroundAddNewRow"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorBleuVertCDE9E9"]);
                System.Windows.Application.Current.Resources["ColorBrushForegroundAddNewRow"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorBleu516375"]);  //Text label
                System.Windows.Application.Current.Resources["ColorBrushForegroundIconAddNewRow"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorBleu516375"]);
                System.Windows.Application.Current.Resources["ColorBrushBorderBrushAddNewRow"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorBleu516375"]);
                System.Windows.Application.Current.Resources["ColorBrushHoverAddNewRow"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorBleuVert9CE4E6"]);
                System.Windows.Application.Current.Resources["ColorBrushForegroundRdc"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorBleu516375"]);                   //Texte /icone  label RDC textofge 
                System.Windows.Application.Current.Resources["ColorBrushBackgroundRdc"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]); //Background label RDC Blanc
                System.Windows.Application.Current.Resources["ColorBrushBackgroundTypePointsSurvol"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorGrisC3CCD5"]);//Trait menu
                // Reuses the Opacity28 brush resource by cast, so that resource must be stored as
                // a SolidColorBrush. The dark method reuses the Opacity40 brush instead.
                System.Windows.Application.Current.Resources["ColorBrushBackgroundTypePointsIsSelected"] = (SolidColorBrush)System.Windows.Application.Current.Resources["ColorBrushTorverenBleuVertOpacity28"];//Tiret menu
                // Each regime column reads its _Light colour key here. A regime added to one
                // method also needs its matching key in the other, or it keeps the last theme's
                // brush.
                System.Windows.Application.Current.Resources["ColorBrushColonneRegime_RG"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorColonneRegime_RG_Light"]); //Border Le fond. Foncé KView
                System.Windows.Application.Current.Resources["ColorBrushColonneRegime_SSI"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorColonneRegime_SSI_Light"]); //Border Le fond. Foncé KView
                System.Windows.Application.Current.Resources["ColorBrushColonneRegime_MSA"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorColonneRegime_MSA_Light"]); //Border Le fond. Foncé KView
                System.Windows.Application.Current.Resources["ColorBrushColonneRegime_RegSpeEtranger"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorColonneRegime_RegSpeEtranger_Light"]); //Border Le fond. Foncé KView
                System.Windows.Application.Current.Resources["ColorBrushColonneRegime_Rachat"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorColonneRegime_Rachat_Light"]); //Border Le fond. Foncé KView
                System.Windows.Application.Current.Resources["ColorBrushColonneRegime_AutresSitu"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorColonneRegime_AutresSitu_Light"]); //Border Le fond. Foncé KView
                System.Windows.Application.Current.Resources["ColorBrushColonneRegime_CARCD_CIPAV"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorColonneRegime_CARCD_CIPAV_Light"]); //Border Le fond. Foncé KView
                System.Windows.Application.Current.Resources["ColorBrushColonneRegime_PL_SANS_CIPAV"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorColonneRegime_PL_SANS_CIPAV_Light"]); //Border Le fond. Foncé KView
                // Calculated points use ColorTorverenMauve400 here and ColorTorverenJaune500 in dark.
                System.Windows.Application.Current.Resources["ColorBrushPointsCalcules"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenMauve400"]);  //Jaune photoshop ForegroundCelluleLight
                System.Windows.Application.Current.Resources["ColorBrushForegroundSynthese"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]); //Du Texte tableau sythese
                System.Windows.Application.Current.Resources["ColorBrushBackgroundIconTuile"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorGrisDBE0E6"]);//Le fondd de l'icon de la tuile . Background icone //Dark: ColorDark1A2026
                System.Windows.Application.Current.Resources["ColorBrushBarMontantBase"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorGrisC3CCD5"]);
                // TiretSeparation keeps ColorTorveren90A5BB in both themes. The yellow variant
                // changes, from JauneF5DF77 in dark to JauneD0B11D here.
                System.Windows.Application.Current.Resources["TiretSeparation"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren90A5BB"]);
                System.Windows.Application.Current.Resources["TiretSeparationJaune"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneD0B11D"]);
                System.Windows.Application.Current.Resources["BackgroundPremierElementGrid"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorBleuE6E9EB"]);
                System.Windows.Application.Current.Resources["BorderBrushPremierElementGrid"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert35DBD3"]);
                // The new-hypothesis border uses ColorTorverenBleuVert here and Jaune500 in dark. The
                // background and hover text colours match the dark method.
                System.Windows.Application.Current.Resources["BorderBrushBoutonNouvelleHypothese"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);  //(Query Bouton nouvelle hypothèse
                System.Windows.Application.Current.Resources["BackgroundBoutonNouvelleHypothese"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune500"]);  //(Query Bouton nouvelle hypothèse
                System.Windows.Application.Current.Resources["ForegroundBoutonNouvelleHypotheseHover"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren282A40"]);  //(Query Bouton nouvelle hypothèse
                // Written only by this method; after a switch to dark, this hover brush keeps the
                // value set here.
                System.Windows.Application.Current.Resources["BackgroundBoutonNouvelleHypotheseHover"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);  //(Query Bouton nouvelle hypothèse
                System.Windows.Application.Current.Resources["BackgroundBoutonHypothese"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenMauve400"]);
                System.Windows.Application.Current.Resources["ForegroundBoutonHypothese"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                // Both OPTIMISER button colours are read from their own keys here. These keys must
                // exist as Color resources, like every other key in this method.
                System.Windows.Application.Current.Resources["BackgroundBoutonOPTIMISER"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneFF7D1"]);
                System.Windows.Application.Current.Resources["BackgroundBoutonOPTIMISERHover"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneFFF5BE"]);
                System.Windows.Application.Current.Resources["ForegroundTextBlockCasActuel"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                // The rate brushes are written in a different order than in the dark method, which
                // has no effect. The two text brushes keep ColorTorverenOrange500 and
                // ColorTorverenBleuVert in both themes.
                System.Windows.Application.Current.Resources["BackgroundBorderBrushTauxInferieur50"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenRougeE7D2CD"]);
                System.Windows.Application.Current.Resources["BackgroundBorderBrushTauxEgale50"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVertD0ECEA"]);
                System.Windows.Application.Current.Resources["TextBrushTauxInferieur50"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenOrange500"]);
                System.Windows.Application.Current.Resources["TextBrushTauxEgale50"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                // The detail-magnifier border uses ColorTorverenGrisB6BEC6 here. Its text keeps
                // ColorTorverenGris400, as in dark.
                System.Windows.Application.Current.Resources["BorderBrushLoupeDetail"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisB6BEC6"]);   //Light & Dark --.Fond FacoBeige.JEU de fond de tuile détaillée //Dark: beigeD6CFBF
                System.Windows.Application.Current.Resources["TextBlockLoupeDetail"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);   //Light & Dark --.Fond FacoBeige.JEU de fond de tuile détaillée
                System.Windows.Application.Current.Resources["BorderBarreBlancheMontantAnnuel"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);   //Light & Dark  //Dark: Blanc
                System.Windows.Application.Current.Resources["BackgroundBorderDroitRetraite"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneF4EDC7"]);   //Light & Dark
                System.Windows.Application.Current.Resources["TextForegroundDroitRetraite"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneD0B11D"]);   //Light & Dark
                System.Windows.Application.Current.Resources["BorderBarreMauveMontantTotal"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenMauve400"]);   //Light & Dark
                System.Windows.Application.Current.Resources["ForegroundLabelMauveMontantTotal"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenMauve400"]);   //Light & Dark
                // BackgroundElementEcrans uses ColorGrisF5F6F7 here and ColorTorverenGris400 in dark.
                System.Windows.Application.Current.Resources["BackgroundElementEcrans"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorGrisF5F6F7"]); //Light & Dark // --> Gris clair pas très foncé . NEw photoshop
                System.Windows.Application.Current.Resources["ColorBrushMontantCotFutures"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);   //Light & Dark //Dark: Blanc
                System.Windows.Application.Current.Resources["ForegroundHeaderGrid5Annee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren8F9BA7"]);    //Light & Dark // --> Gris clair pas très foncé .
                System.Windows.Application.Current.Resources["ColorBrushBtOptimiser"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneD0B11D"]);   //Light & Dark
                System.Windows.Application.Current.Resources["ColorBrushLargeurMontantSupplementaire"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert6BCCC7"]);   //Light & Dark

                // ColorForegroundBoutonOptimisationDesactive is written only here. Background and
                // foreground of the disabled optimisation button both read ColorTorverenGrisE7EFF4 in
                // this theme.
                System.Windows.Application.Current.Resources["ColorBackgroundBoutonOptimisationDesactive"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisE7EFF4"]);
                System.Windows.Application.Current.Resources["ColorForegroundBoutonOptimisationDesactive"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisE7EFF4"]);
                // The resume-case border and background both read ColorTorverenC2D5E2 here, and
                // ColorTorverenGris3A4450 in dark.
                System.Windows.Application.Current.Resources["CouleurBorderCaseBouton"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenDCE7EE"]);      // Background fields light
                System.Windows.Application.Current.Resources["BorderBrushCaseBoutonResume"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenC2D5E2"]); // Resume textox contouur
                System.Windows.Application.Current.Resources["BackgroundCaseBoutonResume"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenC2D5E2"]); // Resume textox contouur
                System.Windows.Application.Current.Resources["ColorBackGroundCartoucheStatutSocialTNS"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenVertDDFBB9"]);
                System.Windows.Application.Current.Resources["ColorForegroundCartoucheStatutSocialTNS"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenVert66AC15"]);
                System.Windows.Application.Current.Resources["ColorBorderBrushCartouche"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                // ColorTorverenToolTip is read as a Color here and again for ColorBrushTitresEcran2
                // and TitreCategorie further down. It must therefore hold a Color, not a Brush.
                System.Windows.Application.Current.Resources["ColorForegroundCartouche"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenToolTip"]);
                System.Windows.Application.Current.Resources["ColorBackGroundCartoucheDesactiver"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisF7FAFB"]);
                System.Windows.Application.Current.Resources["ColorBackGroundCartouche"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorF6F9FA"]);
                System.Windows.Application.Current.Resources["ColorForegroundCartoucheDesactiver"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisB0BAC5"]);
                System.Windows.Application.Current.Resources["ColorBrushLabelTitreSynthese"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorBleu516375"]);

                //Hambugerbutton Light
                System.Windows.Application.Current.Resources["ColorBrushComboBoxHover"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorGrisDBE0E6"]);
                // The combo box uses a ColorTorverenBlanc background and ColorTorverenGris400 text here,
                // and ColorTorverenGris400 with ColorTorverenBlanc in dark. Background and text colours
                // swap between themes.
                System.Windows.Application.Current.Resources["ColorBrushComboBoxBackground"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBrushComboBoxForeground"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);
                System.Windows.Application.Current.Resources["ColorBrushFondHamburgerMenu"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBrushForegroundHamburgerMenuDark"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorForegroundHamburgerMenuDark"]);
                //Ajout des couleurs de la fiche signalétique Light
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueForeground"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);
                // The signaletique group mirrors the dark method but omits the checked-hover key,
                // which keeps the dark method's brush once dark has run.
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueBackground"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueSeparator"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueBackgroundOngletChecked"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorBleu516375"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueForegroundOnglet"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenF3F5F7"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueBorderBrushOnglet"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueBorderBrushCheckBoxChecked"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueBorderBrushCheckBoxNotChecked"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueBackgroundCheckBoxNotChecked"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueForegroundCheckBoxNotChecked"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueForegroundCheckBoxChecked"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueBackgroundCheckBoxChecked"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                // Only the unchecked-box hover is written here, from ColorTorverenTextGris. Dark
                // writes ColorTorverenBlanc for this key.
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueHoverCheckBoxNotChecked"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenTextGris"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueBackgroundFields"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorGrisDBE0E6"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueBackgroundBtCommencerEtude"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenMauve400"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueBorderBrushDropDown"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorGrisDBE0E6"]);
                System.Windows.Application.Current.Resources["ColorBrushFicheSignaletiqueBackgroundBtAjouterDocument"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorBleu516375"]);
                // The client tile swaps background and text roles: ColorTorverenBleuVert background
                // with ColorTorverenBlanc text here, ColorTorverenPresqueNoir background with
                // ColorTorverenBleuVert text in dark.
                System.Windows.Application.Current.Resources["ColorBrushTuileClientBackground"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorBrushTuileClientForeground"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBrushForegroundTexteHautNotation"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert0D8781"]);
                System.Windows.Application.Current.Resources["ColorBrushHoverBoutonEnvoyer"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert0D8781"]);
                // Selected rating stars read ColorTorverenJauneFFD81E here; unselected stars on the
                // next line read ColorGrisC3CCD5.
                System.Windows.Application.Current.Resources["ColorBrushFoEtoileNotation"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneFFD81E"]);
                System.Windows.Application.Current.Resources["ColorBrushFoEtoileNonSelectionneeNotation"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorGrisC3CCD5"]);
                System.Windows.Application.Current.Resources["ColorBrushBackgroundCommentaire"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisE5E8EC"]);
                System.Windows.Application.Current.Resources["ColorBrushTextCommentaire"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris636B75"]);
                System.Windows.Application.Current.Resources["ColorBrushBackgroundDisabledButton"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenABB7C4"]);
                System.Windows.Application.Current.Resources["ColorTextClientDocument"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);
                System.Windows.Application.Current.Resources["ColorRowHoverClientDocument"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorGrisDBE0E6"]);
                System.Windows.Application.Current.Resources["ColorIconClientDocument"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);
                System.Windows.Application.Current.Resources["IconCroixRougeClientDocument"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);
                System.Windows.Application.Current.Resources["ColorTextRowHoverDocument"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);
                System.Windows.Application.Current.Resources["ColorBackGroundDocument"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenF4F5F7"]);
                // The generic choice popup uses JauneD7C732 buttons with ColorTorverenBlanc text
                // here, and JauneFFEB85 buttons with ColorTorverenPresqueNoir text in dark.
                System.Windows.Application.Current.Resources["ColorBackgroundBouttonPopupChoixGenerique"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneD7C732"]);
                System.Windows.Application.Current.Resources["ColorTextBouttonPopupChoixGenerique"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorTextBlockPopupChoixGenerique"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris400"]);
                System.Windows.Application.Current.Resources["ColorBorderBackgroundPopupChoixGenerique"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBackgroundBouttonPopupQuestionArbreSimplifie"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneD7C732"]);
                System.Windows.Application.Current.Resources["ColorTextBlockPopupQuestionArbreSimplifie"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBackgroundPopupQuestionArbreSimplifie"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBackgroundBouttonSurvolePopupQuestionArbreSimplifie"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune400"]);
                System.Windows.Application.Current.Resources["ColorBackgroundBouttonPasserSurvolePopupQuestionArbreSimplifie"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBrun4C4E3E"]);
                System.Windows.Application.Current.Resources["ColorTextBouttonPopupQuestionArbreSimplifie"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                // The decision-tree popup background keeps ColorTorverenPresqueNoir in both themes.
                System.Windows.Application.Current.Resources["ColorBackgroundPopupArbreDeDecisionSimplifie"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir"]);
                System.Windows.Application.Current.Resources["ColorTextBouttonPopupArbreDeDecisionSimplifie"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBackgroundBouttonPopupArbreDeDecisionSimplifie"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneD7C732"]);
                System.Windows.Application.Current.Resources["ColorBackgroundBouttonSurvolePopupArbreDeDecisionSimplifie"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJaune400"]);

                // The envelope-reconstruction yellow text uses JauneD7C732 here and JauneFFEB85 in
                // dark. The popup background becomes ColorTorverenBlanc.
                System.Windows.Application.Current.Resources["ColorTextJauneReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneD7C732"]);
                System.Windows.Application.Current.Resources["ColorBackgroundTextStatutRemReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBackgroundPopupReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorTextBouttonPopupReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisTresTresFonce"]);
                System.Windows.Application.Current.Resources["ColorBackgroundBouttonPopupReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorBackgroundBouttonSurvolePopupReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert0C7E8"]);
                System.Windows.Application.Current.Resources["ColorForegroundTitrePopupReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorForegroundTitreDeuxPopupReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneD7C732"]);
                System.Windows.Application.Current.Resources["ColorForegroundTextePopupReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir"]);
                System.Windows.Application.Current.Resources["ColorForegroundTitreQuestionReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneD7C732"]);
                System.Windows.Application.Current.Resources["ColorForegroundTexteStatutRemReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenNoir"]);
                System.Windows.Application.Current.Resources["ColorBorderBackgroundRapReconstitutionEnveloppe"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenE7F7F6"]);
                // The status panel uses a ColorTorverenBlanc background with ColorTorverenPresqueNoir
                // text here, and the reverse pairing of dark and white keys in dark.
                System.Windows.Application.Current.Resources["ColorBackgroundPanneauStatutActuelouProjetee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorForegroundTextPanneauStatutActuelouProjetee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir"]);
                System.Windows.Application.Current.Resources["ColorForegroundLibelleStatutPanneauStatutActuelouProjetee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorBorderLignePanneauStatutActuelouProjetee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorForegroundBoutonChoixComparaison"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir"]);
                System.Windows.Application.Current.Resources["ColorBackgroundBoutonChoixComparaison"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren92DBD7"]);
                System.Windows.Application.Current.Resources["ColorForegroundBoutonPrecedentStatutActuelouProjetee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorBorderBoutonPrecedentStatutActuelouProjetee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorBorderOverBoutonPrecedentStatutActuelouProjetee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneD7C732"]);
                System.Windows.Application.Current.Resources["ColorBackgroundOverBoutonPrecedentStatutActuelouProjetee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorForegroundBoutonSuivantStatutActuelouProjetee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBackgroundOverBoutonSuivantStatutActuelouProjetee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert0C7E8"]);
                System.Windows.Application.Current.Resources["ColorForgroundOverBoutonPrecedentStatutActuelouProjetee"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                // Written once here from ColorTorveren6B8299; in dark the same key is written twice
                // and the later value wins.
                System.Windows.Application.Current.Resources["ColorBackgroundBlockOptimiserDefaut"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren6B8299"]);
                System.Windows.Application.Current.Resources["CarreTableauSynthesePlusClair"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisF7FAFB"]);
                System.Windows.Application.Current.Resources["CarreTableauSynthesePlusClairOver"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisE9F1F3"]);
                System.Windows.Application.Current.Resources["CarreTableauSynthesePlusFonce"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisF1F1F1"]);
                // Written again three lines below with the same colour key, as in the dark method.
                // The second write only replaces the brush with an identical one.
                System.Windows.Application.Current.Resources["ColorBorderComboboxQuestion"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["BackgroundComboboxQuestion"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenDCE7EE"]);
                System.Windows.Application.Current.Resources["LabelForegroundComboboxQuestion"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ColorBorderComboboxQuestion"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                // The question option text and both option borders keep ColorTorverenBlanc and
                // ColorTorveren526162 in both themes.
                System.Windows.Application.Current.Resources["ColorForegroundQuestionOption"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ColorBorderBrushQuestionOption"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren526162"]);
                System.Windows.Application.Current.Resources["ColorBorderBrushIsEnabledQuestionOption"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren526162"]);
                System.Windows.Application.Current.Resources["BackgroundIsCheckedQuestionOption"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenDCE7EE"]);
                System.Windows.Application.Current.Resources["BorderBrushIsCheckedQuestionOption"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["ForegroundTextBlockasteriskQuestionOption"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenD88599"]);
                System.Windows.Application.Current.Resources["BorderBrushMouseOver"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir"]);
                System.Windows.Application.Current.Resources["BorderBrushValueQuestion"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren6B8299"]);
                // The disabled radio background reads ColorEEF0F2 here and
                // ColorTorverenPresqueNoir12191F in dark.
                System.Windows.Application.Current.Resources["BackgroundRadioBoutonNotEnabled"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorEEF0F2"]);
                System.Windows.Application.Current.Resources["JauneStatutRem"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenJauneD7C732"]);
                System.Windows.Application.Current.Resources["EntrepriseEtFiscaliteOnOff"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisE7EFF4"]);
                // TexteNoirToBlanc reads ColorTorverenPresqueNoir232C36 here and ColorTorverenBlanc in
                // dark.
                System.Windows.Application.Current.Resources["TexteNoirToBlanc"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir232C36"]);
                System.Windows.Application.Current.Resources["ColorMenuTableauSynthèse"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["ForegroundTextMenuSynthese"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir232C36"]);
                System.Windows.Application.Current.Resources["ForegroundTextMenuSyntheseHover"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["FondTresTresFonceToBlanc"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["FondNoirToBlanc"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);
                System.Windows.Application.Current.Resources["TableauSyntheseLibelleTop"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisE7EFF4"]);
                System.Windows.Application.Current.Resources["SwitchEntrepriseEtFiscalite"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGris8C9AAB"]);
                System.Windows.Application.Current.Resources["BackgroundLibelleTitrePopUp"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisE7EFF4"]);
                System.Windows.Application.Current.Resources["ColorBrushBackgroundTuileChoixTypeMission"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisE7EFF4"]);
                System.Windows.Application.Current.Resources["ColorBrushTitresEcran2"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenToolTip"]);
                System.Windows.Application.Current.Resources["ColorBrushOngletGrisGraphs"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisE7EFF4"]);


                // Active and inactive variants share one colour in each pair, as in the dark
                // method: Vert66AC15 and Bleu3087AD for text, VertDDFBB9 and BleuEBF4F9 for
                // backgrounds.
                System.Windows.Application.Current.Resources["TNSActifTexte"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenVert66AC15"]);
                System.Windows.Application.Current.Resources["TNSInactifTexte"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenVert66AC15"]);
                System.Windows.Application.Current.Resources["SalarieActifTexte"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleu3087AD"]);
                System.Windows.Application.Current.Resources["SalarieInactifTexte"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleu3087AD"]);
                System.Windows.Application.Current.Resources["TNSInactifFond"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenVertDDFBB9"]);
                System.Windows.Application.Current.Resources["TNSActifFond"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenVertDDFBB9"]);
                System.Windows.Application.Current.Resources["SalarieActifFond"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuEBF4F9"]);
                System.Windows.Application.Current.Resources["SalarieInactifFond"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuEBF4F9"]);


                // Both check-mark backgrounds share ColorTorverenGrisE7EFF4 here, matching the
                // pairing the dark method uses with ColorTorveren2A5C5E.
                System.Windows.Application.Current.Resources["CocheVVertFond"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisE7EFF4"]);
                System.Windows.Application.Current.Resources["CocheCroixRougeFond"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisE7EFF4"]);


                // The advantage and drawback panels use ColorTorverenE7F7F6 and ColorTorverenFEF2EE
                // here.
                System.Windows.Application.Current.Resources["BackgroundBorderAvantagesPopUpChoixStatut"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenE7F7F6"]);
                System.Windows.Application.Current.Resources["BackgroundBorderInconvenientsPopUpChoixStatut"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenFEF2EE"]);
                System.Windows.Application.Current.Resources["ColorWhiteToTorverenPresqueNoir"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir"]);
                System.Windows.Application.Current.Resources["BackgroundColorTextSELAS_SELAFA"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenD0D0E5"]);
                System.Windows.Application.Current.Resources["ForegroundColorTextSELAS_SELAFA"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenNoir"]);
                // The popup background reads ColorF6F9FA here and ColorTorverenGris400 in dark.
                System.Windows.Application.Current.Resources["BackgroundPopup"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorF6F9FA"]);
                System.Windows.Application.Current.Resources["ForegroundTitrePopup"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenPresqueNoir"]);
                System.Windows.Application.Current.Resources["SeparateurPopup"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenB3CADB"]);
                System.Windows.Application.Current.Resources["TitreCategorie"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenToolTip"]);
                // The tooltip colours are the reverse pairing of the dark method: ColorTorveren7F8F9B
                // background with ColorTorverenBlanc text.
                System.Windows.Application.Current.Resources["BackgroundToolTip"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren7F8F9B"]);
                System.Windows.Application.Current.Resources["ForegroundToolTip"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBlanc"]);



                // These five keys read the same colours as in the dark method, so a theme switch
                // replaces them with identical brushes.
                System.Windows.Application.Current.Resources["CouleurTexteComparaisonOptimise"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren97D4D9"]);
                System.Windows.Application.Current.Resources["CouleurTexteInfoCaseBeneficePositif"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                System.Windows.Application.Current.Resources["CouleurTexteInfoCaseBeneficeNegatif"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenD3778D"]);
                System.Windows.Application.Current.Resources["CouleurTexteInfoCaseCoutPositif"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenD3778D"]);
                System.Windows.Application.Current.Resources["CouleurTexteInfoCaseCoutNegatif"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenBleuVert"]);
                // The disabled-case backgrounds read ColorTorverenEBF2F6 and ColorTorverenF0F5F8 here.
                // Dark uses ColorTorveren1E252C and ColorTorveren2F3841.
                System.Windows.Application.Current.Resources["CouleurBackgroudCaseDesactive"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenEBF2F6"]);
                System.Windows.Application.Current.Resources["CouleurBackgroundCaseTitreDesactive"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenF0F5F8"]);
                System.Windows.Application.Current.Resources["CouleurBackgroundPopupSimulation"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenGrisE7EFF4"]);
                System.Windows.Application.Current.Resources["ColorBorderTextBoxSRem"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorveren6B8299"]);

                // The toggle radio background reads ColorTorverenDCE7EE here and ColorTorveren3C4A58 in
                // dark.
                System.Windows.Application.Current.Resources["ColorBackgroundBasculeRadioBouton"] = new SolidColorBrush((System.Windows.Media.Color)System.Windows.Application.Current.Resources["ColorTorverenDCE7EE"]);
                #endregion
                linkTwitter = @"https://alerts.example/Alertes/TwitterPage.html";
                
                // Same closing steps as the dark method: the title colour is reset, then the
                // responsive sizing runs again with the stored WidthWindow.
                NavigationService.Instance.ResetTitleForeground();
                ResponsiveHelper.ResizeWidthElements(WidthWindow);
            }
        }

    }
}
