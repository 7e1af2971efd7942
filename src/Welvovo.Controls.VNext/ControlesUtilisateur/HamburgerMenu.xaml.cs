/*
 * Implements a side navigation control whose page buttons run commands supplied by the host
 * through dependency properties, and whose selection highlight follows either a clicked button's
 * Tag or the CurrentPageName the host sets. Text and icon buttons for the four pages are gathered
 * into one list at construction, and ColorSelectedBtn restyles that whole list so that only
 * buttons with the matching Tag look selected. A selected mission and a page highlight exclude
 * each other: picking a page resets MissionSelectionnee to Indetermine, and choosing a mission
 * clears the page highlight. The layout folds to the icon column or unfolds to the label column,
 * based on the screen width, read at construction and again when it changes, or on the fold and
 * unfold buttons.
 */
using Welvovo.Controls.VNext.Helpers;
using Welvovo.Model.Entity;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour HamburgerMenu.xaml
    /// </summary>
    public partial class HamburgerMenu : UserControl, INotifyPropertyChanged
    {
        #region DependencyProperty
        /// <summary>
        /// The registered name "ButtonTextClickCommand" is the name XAML and bindings use. The CLR
        /// wrapper below reads this same field, so the wrapper and the registration stay tied even
        /// though the field name differs. The value defaults to null.
        /// </summary>
        public static readonly DependencyProperty ButtonTextClickCommanddProperty =
         DependencyProperty.Register("ButtonTextClickCommand", typeof(ICommand), typeof(HamburgerMenu),
             new UIPropertyMetadata());

        public static readonly DependencyProperty ButtonTextOutilsClickCommandProperty =
        DependencyProperty.Register("ButtonTextOutilsClickCommand", typeof(ICommand), typeof(HamburgerMenu),
            new UIPropertyMetadata());

        /// <summary>
        /// When the host sets nothing, the menu text size is 13 device-independent units.
        /// </summary>
        public static readonly DependencyProperty FontSizeMenuProperty =
            DependencyProperty.Register("FontSizeMenu", typeof(double), typeof(HamburgerMenu),
                new UIPropertyMetadata(13D));

        /// <summary>
        /// Every IsEnabled flag defaults to true, so an entry stays usable unless the host sets or
        /// binds false. This code-behind never reads these flags.
        /// </summary>
        public static readonly DependencyProperty IsEnabledHamburgerMenuProperty =
        DependencyProperty.Register("IsEnabledHamburgerMenu", typeof(bool), typeof(HamburgerMenu), new UIPropertyMetadata(true));

        public static readonly DependencyProperty IsEnabledStrategieRetraiteProperty =
            DependencyProperty.Register("IsEnabledStrategieRetraite", typeof(bool), typeof(HamburgerMenu), new UIPropertyMetadata(true));


        public static readonly DependencyProperty IsEnabledAuditPrevoyanceProperty =
            DependencyProperty.Register("IsEnabledAuditPrevoyance", typeof(bool), typeof(HamburgerMenu), new UIPropertyMetadata(true));


        public static readonly DependencyProperty IsEnabledSRemProperty =
            DependencyProperty.Register("IsEnabledSRem", typeof(bool), typeof(HamburgerMenu), new UIPropertyMetadata(true));

        public static readonly DependencyProperty IsEnabledArgusCoProperty =
            DependencyProperty.Register("IsEnabledArgusCo", typeof(bool), typeof(HamburgerMenu), new UIPropertyMetadata(true));

        public static readonly DependencyProperty IsEnabledKitsCoProperty =
            DependencyProperty.Register("IsEnabledKitsCo", typeof(bool), typeof(HamburgerMenu), new UIPropertyMetadata(true));

        public static readonly DependencyProperty IsEnabledKitReunionProperty =
            DependencyProperty.Register("IsEnabledKitReunion", typeof(bool), typeof(HamburgerMenu), new UIPropertyMetadata(true));

        public static readonly DependencyProperty IsEnabledStrategieDeRemunerationProperty =
            DependencyProperty.Register("IsEnabledStrategieDeRemuneration", typeof(bool), typeof(HamburgerMenu), new UIPropertyMetadata(true));

        public static readonly DependencyProperty IsEnabledStatutSocialDirigeantProperty =
            DependencyProperty.Register("IsEnabledStatutSocialDirigeant", typeof(bool), typeof(HamburgerMenu), new UIPropertyMetadata(true));

        public static readonly DependencyProperty IsEnabledStatutDuConjointProperty =
            DependencyProperty.Register("IsEnabledStatutDuConjoint", typeof(bool), typeof(HamburgerMenu), new UIPropertyMetadata(true));

        public static readonly DependencyProperty IsEnabledGpsProperty =
            DependencyProperty.Register("IsEnabledGps", typeof(bool), typeof(HamburgerMenu), new UIPropertyMetadata(true));

        public static readonly DependencyProperty IsEnabledEREProperty =
            DependencyProperty.Register("IsEnabledERE", typeof(bool), typeof(HamburgerMenu), new UIPropertyMetadata(true));

        public static readonly DependencyProperty IsEnabledBonusDuDirigeantProperty =
            DependencyProperty.Register("IsEnabledBonusDuDirigeant", typeof(bool), typeof(HamburgerMenu), new UIPropertyMetadata(true));

        /// <summary>
        /// Tooltips start hidden (false) until the host turns them on.
        /// </summary>
        public static readonly DependencyProperty ToolTipHamburgerMenuVisibilityProperty =
            DependencyProperty.Register("ToolTipHamburgerMenuVisibility", typeof(bool), typeof(HamburgerMenu), new UIPropertyMetadata(false));

        /// <summary>
        /// The navigation commands default to null. Button_Click invokes them with a null check, so
        /// a click on a page with no command still moves the highlight.
        /// </summary>
        public static readonly DependencyProperty AccueilRelayCommandProperty =
        DependencyProperty.Register("AccueilRelayCommand", typeof(ICommand), typeof(HamburgerMenu),
        new UIPropertyMetadata());

        public static readonly DependencyProperty ClientsRelayCommandProperty =
        DependencyProperty.Register("ClientsRelayCommand", typeof(ICommand), typeof(HamburgerMenu),
        new UIPropertyMetadata());

        public static readonly DependencyProperty EtudesRelayCommandProperty =
        DependencyProperty.Register("EtudesRelayCommand", typeof(ICommand), typeof(HamburgerMenu),
        new UIPropertyMetadata());

        public static readonly DependencyProperty ParametresRelayCommandProperty =
        DependencyProperty.Register("ParametresRelayCommand", typeof(ICommand), typeof(HamburgerMenu),
        new UIPropertyMetadata(null));

        /// <summary>
        /// The default is null, not false, so a consumer can tell "no value given" apart from an
        /// explicit false.
        /// </summary>
        public static readonly DependencyProperty IsDarkModeProperty =
            DependencyProperty.Register("IsDarkMode", typeof(Nullable<bool>), typeof(HamburgerMenu),
            new UIPropertyMetadata(null));



        /// <summary>
        /// This event carries change notifications only for the plain CLR properties
        /// (IsVisibleBoutonsMissions, IsVisibleBoutonsOutils, IsAnyMissionSelected). The dependency
        /// properties notify through the WPF property system.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;
        #endregion



        #region Commande
        /// <summary>
        /// Like every wrapper here, this only forwards to GetValue and SetValue. XAML and bindings
        /// set the dependency property directly and skip this setter, so logic added to it would
        /// not run for bound values.
        /// </summary>
        public ICommand ButtonTextClickCommand
        {
            get { return (ICommand)GetValue(ButtonTextClickCommanddProperty); }
            set { SetValue(ButtonTextClickCommanddProperty, value); }
        }

        public ICommand ButtonTextOutilsClickCommand
        {
            get { return (ICommand)GetValue(ButtonTextOutilsClickCommandProperty); }
            set { SetValue(ButtonTextOutilsClickCommandProperty, value); }
        }
        #endregion



        /// <summary>
        /// These constants must match the property names exactly, because they are the strings
        /// carried in PropertyChanged.
        /// </summary>
        public const string ButtonTextClickCommandPropertyName = "ButtonTextClickCommand";
        public const string ButtonTextOutilsClickCommandPropertyName = "ButtonTextOutilsClickCommand";
        public const string IsVisibleBoutonsMissionsPropertyName = "IsVisibleBoutonsMissions";
        /// <summary>
        /// The mission sub-list flag starts false and changes only through its setter, which raises
        /// the notification.
        /// </summary>
        private bool _isVisibleBoutonsMissions;
        public bool IsVisibleBoutonsMissions
        {
            get => _isVisibleBoutonsMissions;

            set
            {
                // The equality guard means assigning the value the property already holds raises
                // no event.
                if (_isVisibleBoutonsMissions == value) return;
                _isVisibleBoutonsMissions = value;
                RaisePropertyChanged(IsVisibleBoutonsMissionsPropertyName);
            }
        }




        public const string IsVisibleBoutonsOutilsPropertyName = "IsVisibleBoutonsOutils";
        private bool _IsVisibleBoutonsOutils;
        public bool IsVisibleBoutonsOutils
        {
            get => _IsVisibleBoutonsOutils;

            set
            {
                // Same guard as the missions flag: one notification per real change.
                if (_IsVisibleBoutonsOutils == value) return;
                _IsVisibleBoutonsOutils = value;
                RaisePropertyChanged(IsVisibleBoutonsOutilsPropertyName);
            }
        }

        public const string IsDarkModePropertyName = "IsDarkMode";

        public Nullable<bool> IsDarkMode
        {
            // Casting to bool? unboxes the stored null default without throwing, which a cast to
            // bool would not.
            get => (bool?)GetValue(IsDarkModeProperty);

            set => SetValue(IsDarkModeProperty, value);
        }

        /// <summary>
        /// The taille de la police du menu for
        /// FontSizeMenu property.
        /// </summary>
        public const string FontSizeMenuPropertyName = "FontSizeMenu";

        public double FontSizeMenu
        {
            get
            {
                return (double)GetValue(FontSizeMenuProperty);
            }

            set
            {
                SetValue(FontSizeMenuProperty, value);
            }
        }

        /// <summary>
        /// The est actif du hamburger menu 
        /// </summary>
        public const string IsEnabledHamburgerMenuPropertyName = "IsEnabledHamburgerMenu";

        public bool IsEnabledHamburgerMenu
        {
            get
            {
                return (bool)GetValue(IsEnabledHamburgerMenuProperty);
            }

            set
            {
                SetValue(IsEnabledHamburgerMenuProperty, value);

            }
        }

        /// <summary>
        /// The yst actif for strategie retraite
        /// </summary>
        public const string IsEnabledStrategieRetraitePropertyName = "IsEnabledStrategieRetraite";

        public bool IsEnabledStrategieRetraite
        {
            get
            {
                return (bool)GetValue(IsEnabledStrategieRetraiteProperty);
            }

            set
            {
                SetValue(IsEnabledStrategieRetraiteProperty, value);

            }
        }


        /// <summary>
        /// The yst actif for audit prévoyance
        /// </summary>
        public const string IsEnabledAuditPrevoyancePropertyName = "IsEnabledAuditPrevoyance";

        public bool IsEnabledAuditPrevoyance
        {
            get
            {
                return (bool)GetValue(IsEnabledAuditPrevoyanceProperty);
            }

            set
            {
                SetValue(IsEnabledAuditPrevoyanceProperty, value);

            }
        }


        /// <summary>
        /// The yst actif for simulation rém
        /// </summary>
        public const string IsEnabledSRemPropertyName = "IsEnabledSRem";

        public bool IsEnabledSRem
        {
            get
            {
                return (bool)GetValue(IsEnabledSRemProperty);
            }

            set
            {
                SetValue(IsEnabledSRemProperty, value);

            }
        }

        /// <summary>
        /// The yst actif for argus co
        /// </summary>
        public const string IsEnabledArgusCoPropertyName = "IsEnabledArgusCo";

        public bool IsEnabledArgusCo
        {
            get
            {
                return (bool)GetValue(IsEnabledArgusCoProperty);
            }

            set
            {
                SetValue(IsEnabledArgusCoProperty, value);

            }
        }

        /// <summary>
        /// The yst actif for Kits
        /// </summary>
        public const string IsEnabledKitsCoPropertyName = "IsEnabledKitsCo";

        public bool IsEnabledKitsCo
        {
            get
            {
                return (bool)GetValue(IsEnabledKitsCoProperty);
            }

            set
            {
                SetValue(IsEnabledKitsCoProperty, value);

            }
        }

        /// <summary>
        /// The yst actif for kit réunion
        /// </summary>
        public const string IsEnabledKitReunionPropertyName = "IsEnabledKitReunion";

        public bool IsEnabledKitReunion
        {
            get
            {
                return (bool)GetValue(IsEnabledKitReunionProperty);
            }

            set
            {
                SetValue(IsEnabledKitReunionProperty, value);

            }
        }

        /// <summary>
        /// The yst actif for strategie de rémunération
        /// </summary>
        public const string IsEnabledStrategieDeRemunerationPropertyName = "IsEnabledStrategieDeRemuneration";

        public bool IsEnabledStrategieDeRemuneration
        {
            get
            {
                return (bool)GetValue(IsEnabledStrategieDeRemunerationProperty);
            }

            set
            {
                SetValue(IsEnabledStrategieDeRemunerationProperty, value);

            }
        }

        /// <summary>
        /// The yst actif for statut social dirigeant
        /// </summary>
        public const string IsEnabledStatutSocialDirigeantPropertyName = "IsEnabledStatutSocialDirigeant";

        public bool IsEnabledStatutSocialDirigeant
        {
            get
            {
                return (bool)GetValue(IsEnabledStatutSocialDirigeantProperty);
            }

            set
            {
                SetValue(IsEnabledStatutSocialDirigeantProperty, value);

            }
        }

        /// <summary>
        /// The yst actif for statut du conjoint
        /// </summary>
        public const string IsEnabledStatutDuConjointPropertyName = "IsEnabledStatutDuConjoint";

        public bool IsEnabledStatutDuConjoint
        {
            get
            {
                return (bool)GetValue(IsEnabledStatutDuConjointProperty);
            }

            set
            {
                SetValue(IsEnabledStatutDuConjointProperty, value);

            }
        }

        /// <summary>
        /// The yst actif for g.p.s
        /// </summary>
        public const string IsEnabledGpsPropertyName = "IsEnabledGps";

        public bool IsEnabledGps
        {
            get
            {
                return (bool)GetValue(IsEnabledGpsProperty);
            }

            set
            {
                SetValue(IsEnabledGpsProperty, value);

            }
        }

        /// <summary>
        /// The yst actif for e.r.e
        /// </summary>
        public const string IsEnabledEREPropertyName = "IsEnabledERE";

        public bool IsEnabledERE
        {
            get
            {
                return (bool)GetValue(IsEnabledEREProperty);
            }

            set
            {
                SetValue(IsEnabledEREProperty, value);

            }
        }

        /// <summary>
        /// The yst actif for bonus du dirigeant
        /// </summary>
        public const string IsEnabledBonusDuDirigeantPropertyName = "IsEnabledBonusDuDirigeant";

        public bool IsEnabledBonusDuDirigeant
        {
            get
            {
                return (bool)GetValue(IsEnabledBonusDuDirigeantProperty);
            }

            set
            {
                SetValue(IsEnabledBonusDuDirigeantProperty, value);

            }
        }

        /// <summary>
        /// The tool tip visibility for all buttons
        /// </summary>
        public const string ToolTipHamburgerMenuVisibilityPropertyName = "ToolTipHamburgerMenuVisibility";

        public bool ToolTipHamburgerMenuVisibility
        {
            get
            {
                return (bool)GetValue(ToolTipHamburgerMenuVisibilityProperty);
            }

            set
            {
                SetValue(ToolTipHamburgerMenuVisibilityProperty, value);

            }
        }

        /// <summary>
        /// The accueil relay command 
        /// </summary>
        public const string AccueilRelayCommandPropertyName = "AccueilRelayCommand";

        public ICommand AccueilRelayCommand
        {
            get
            {
                return (ICommand)GetValue(AccueilRelayCommandProperty);
            }

            set
            {
                SetValue(AccueilRelayCommandProperty, value);

            }
        }

        /// <summary>
        /// The clients relay command 
        /// </summary>
        public const string ClientsRelayCommandPropertyName = "ClientsRelayCommand";

        public ICommand ClientsRelayCommand
        {
            get
            {
                return (ICommand)GetValue(ClientsRelayCommandProperty);
            }

            set
            {
                SetValue(ClientsRelayCommandProperty, value);

            }
        }

        /// <summary>
        /// The etudes relay command 
        /// </summary>
        public const string EtudesRelayCommandPropertyName = "EtudesRelayCommand";

        public ICommand EtudesRelayCommand
        {
            get
            {
                return (ICommand)GetValue(EtudesRelayCommandProperty);
            }

            set
            {
                SetValue(EtudesRelayCommandProperty, value);

            }
        }

        /// <summary>
        /// The parametres relay command 
        /// </summary>
        public const string ParametresRelayCommandPropertyName = "ParametresRelayCommand";

        public ICommand ParametresRelayCommand
        {
            get
            {
                return (ICommand)GetValue(ParametresRelayCommandProperty);
            }

            set
            {
                SetValue(ParametresRelayCommandProperty, value);

            }
        }

        #region NotifyProprerty
        /// <summary>
        /// CallerMemberName fills in the caller's member name when the argument is omitted. The
        /// setters above pass their constant explicitly, so the name sent is the same from any
        /// caller.
        /// </summary>
        public void RaisePropertyChanged([CallerMemberName] string propertyName = "")
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
        #endregion


        /// <summary>
        /// The list holds only the text and icon buttons of the four pages. Mission and tool
        /// buttons are never restyled by ColorSelectedBtn.
        /// </summary>
        private List<Button> ButtonsList = new List<Button>();

        public HamburgerMenu()
        {
            // This call must come first: the named buttons are assigned here, and adding them
            // earlier would put nulls into the list, making ColorSelectedBtn fail when it sets
            // Style.
            InitializeComponent();



            #region On ajoute les boutons à notre liste
            ButtonsList.Add(btnEtudes);
            ButtonsList.Add(btnEtudesIcon);

            ButtonsList.Add(btnClients);
            ButtonsList.Add(btnClientsIcon);
            ButtonsList.Add(btnAccueil);

            ButtonsList.Add(btnAccueilIcon);
            ButtonsList.Add(btnParametres);
            ButtonsList.Add(btnParametresIcon);


            #endregion

            _screenWidth = ScreenSizeHelper.GetWidth();
            HamburgerMenuResize();
            // A system parameter change re-runs the resize only when the screen width has changed,
            // so a manual fold or unfold is otherwise kept.
            SystemParameters.StaticPropertyChanged += SystemParameters_StaticPropertyChanged;
            Unloaded += (s, e) => SystemParameters.StaticPropertyChanged -= SystemParameters_StaticPropertyChanged;
            Loaded += (s, e) =>
            {
                SystemParameters.StaticPropertyChanged -= SystemParameters_StaticPropertyChanged;
                SystemParameters.StaticPropertyChanged += SystemParameters_StaticPropertyChanged;
                SystemParameters_StaticPropertyChanged(this, null);
            };

        }

        /// <summary>
        /// This handler fires for every static SystemParameters property, whichever one changed,
        /// because PropertyName is not inspected; it resizes only when the screen width differs
        /// from the stored one.
        /// </summary>
        private void SystemParameters_StaticPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            double width = ScreenSizeHelper.GetWidth();
            if (width == _screenWidth) return;
            _screenWidth = width;
            HamburgerMenuResize();
        }

        private void HamburgerMenuResize()
        {
            // The threshold is inclusive. A stored width of 1040 folds to icons; 1041 shows
            // labels.
            if (_screenWidth <= 1040)
            {
                Replier();
            }
            else
            {
                Deplier();
            }
        }

        private void Replier()
        {
            // Replier and Deplier always set the two columns to opposite visibilities, so exactly
            // one of them shows.
            GridLabelColumn.Visibility = Visibility.Collapsed;
            GridIconColumn.Visibility = Visibility.Visible;
        }

        void Button_Click(object sender, RoutedEventArgs e)
        {

            // A sender that is not a Button becomes null and the click is ignored, with no command
            // run and no restyling.
            Button clickedBtn = sender as Button;
            if (clickedBtn == null) return;



            // A Tag that is not a string becomes null. It matches no case, so no command runs, and
            // it falls through to the mission reset and the restyle.
            string tag = clickedBtn.Tag as string;
            switch (tag)
            {
                // For example, a button tagged "Clients" lands on the second case and executes
                // ClientsRelayCommand with a null parameter, if the host supplied one.
                case "Accueil":
                    AccueilRelayCommand?.Execute(null);
                    break;
                case "Clients":
                    ClientsRelayCommand?.Execute(null);
                    break;
                case "Etudes":
                    EtudesRelayCommand?.Execute(null);
                    break;
                case "Parametres":
                    ParametresRelayCommand?.Execute(null);
                    break;
                // "Missions" and any unknown tag arrive here and run no navigation command.
                default:
                    break;
            }

            // SetCurrentValue changes the value without replacing a binding the host may have on
            // MissionSelectionnee, which SetValue would do. For example, a click on "Clients" sets
            // Indetermine, the change callback raises IsAnyMissionSelected as false, and no page
            // highlight is cleared.
            if (tag != "Missions")
                SetCurrentValue(MissionSelectionneeProperty, EMission.Indetermine);
            // The highlight follows the tag whether or not a command ran.
            ColorSelectedBtn(tag);
        }

        private void ColorSelectedBtn(string tag)
        {
            // FindResource looks through the element tree and application resources and throws if
            // a key is missing, so both styles must be reachable from this control.
            var selectedTrouvé = (Style)FindResource("ButtonSelectedStyle");
            var nonSelectedTrouvé = (Style)FindResource("ButtonNonSelectedStyle");



            foreach (var button in ButtonsList)
            {
                // Each listed button whose string Tag equals tag gets the selected style, and all
                // others get the non-selected one. Passing null clears the highlight as long as
                // every listed button carries a string Tag.
                button.Style = button.Tag as string == tag ? selectedTrouvé : nonSelectedTrouvé;
            }

        }

        
        public string CurrentPageName
        {
            get { return (string)GetValue(CurrentPageNameProperty); }
            set { SetValue(CurrentPageNameProperty, value); }
        }
        /// <summary>
        /// WPF calls the change callback only when the effective value changes. Setting the same
        /// page name twice does nothing, so a highlight moved by a click stays until a different
        /// name arrives.
        /// </summary>
        public static readonly DependencyProperty CurrentPageNameProperty =
    DependencyProperty.Register(
        "CurrentPageName",
        typeof(string),
        typeof(HamburgerMenu),
        new PropertyMetadata(null, OnCurrentPageChanged));

        private static void OnCurrentPageChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            // The cast holds because the property is registered with HamburgerMenu as its owner
            // type.
            var hamburger = (HamburgerMenu)d;
            hamburger.UpdateSelectedButton(e.NewValue as string);
        }

        private void UpdateSelectedButton(string pageName)
        {
            // A null, empty or blank page name clears every highlight instead of matching.
            if (string.IsNullOrWhiteSpace(pageName))
            {
                ColorSelectedBtn(null);
                return;
            }

            // Lowercasing makes the match case-insensitive: "ClientsView" becomes "clientsview",
            // which contains "client" and selects Clients. An accented "Études" lowers to
            // "études", contains no "etudes", and clears the highlight.
            var lower = pageName.ToLowerInvariant();

            // The first substring that matches wins. "ParametresClient" selects Clients, because
            // "client" is tested before "param".
            if (lower.Contains("accueil")) ColorSelectedBtn("Accueil");
            else if (lower.Contains("client")) ColorSelectedBtn("Clients");
            else if (lower.Contains("etudes")) ColorSelectedBtn("Etudes");
            else if (lower.Contains("param")) ColorSelectedBtn("Parametres");
            else
                ColorSelectedBtn(null);
        }


        public EMission MissionSelectionnee
        {
            get { return (EMission)GetValue(MissionSelectionneeProperty); }
            set { SetValue(MissionSelectionneeProperty, value); }
        }

        /// <summary>
        /// This value has no storage of its own and is computed each time. It is true only for
        /// these four missions; Indetermine and every other value give false.
        /// </summary>
        public bool IsAnyMissionSelected
        {
            get
            {
                return MissionSelectionnee == EMission.AP ||
                       MissionSelectionnee == EMission.SuperRem ||
                       MissionSelectionnee == EMission.ArgusCosociétaire ||
                       MissionSelectionnee == EMission.KitRéunion;
            }
        }
        /// <summary>
        /// nameof keeps the registered name in step with the CLR property if it is renamed.
        /// </summary>
        public static readonly DependencyProperty MissionSelectionneeProperty =
    DependencyProperty.Register(
        nameof(MissionSelectionnee),
        typeof(EMission),
        typeof(HamburgerMenu),
        new PropertyMetadata(default(EMission), OnMissionSelectionChanged));

        /// <summary>
        /// The pattern check ignores any other owner object instead of throwing on a cast.
        /// </summary>
        private static void OnMissionSelectionChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is HamburgerMenu hamburger)
            {
                // Because IsAnyMissionSelected has no setter, this is its only change
                // notification, and it is raised on every mission change, including a change back
                // to Indetermine.
                hamburger.OnPropertyChanged(nameof(IsAnyMissionSelected));
                //desélectionne les autres boutons si un truc a été selectionné dans les missions
                if (hamburger.IsAnyMissionSelected)
                    hamburger.ColorSelectedBtn(null);
            }

        }

        /// <summary>
        /// This does the same as RaisePropertyChanged, except the name must be passed explicitly,
        /// which a static callback needs.
        /// </summary>
        protected void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }


        private void BtnMissions_Click(object sender, RoutedEventArgs e)
        {
           

            // Each click flips the sub-list flag, and the setter raises exactly one notification
            // per click.
            IsVisibleBoutonsMissions = !IsVisibleBoutonsMissions;
           
        }

        private void btnOutils_Click(object sender, RoutedEventArgs e)
        {
            // Same toggle as the missions button, but for the tools sub-list.
            IsVisibleBoutonsOutils = !IsVisibleBoutonsOutils;

        }



        private void BtnReplier_Click(object sender, RoutedEventArgs e)
        {
             // A manual fold lasts until Deplier runs or a change of screen width re-applies the
             // width rule.
             Replier();
        }

        private void BtnDeplier_Click(object sender, RoutedEventArgs e)
        {
            Deplier();

        }

        private void Deplier()
        {
            // This mirrors Replier: labels are shown and the icon column is collapsed.
            GridLabelColumn.Visibility = Visibility.Visible;
            GridIconColumn.Visibility = Visibility.Collapsed;
        }


        /// <summary>
        /// Assigned in the constructor and again when the screen width changes.
        /// </summary>
        private double _screenWidth;
    }
}
