/*
 * Backs the title banner control with dependency properties that host pages set or bind to choose
 * the titles, subtitle, error text, the client name tile, which buttons and icons show, and the
 * commands that each button, the tile and the search box run. The constructor makes the inner
 * grid's data context the control itself, so the markup's bindings read these properties directly
 * while the control keeps the data context it inherits from its host. Nothing here computes
 * values: each property stores what the host assigns and otherwise falls back to its registered
 * default, which decides what shows before a page acts. The only behaviour is three handlers:
 * entering the version button opens a popup, leaving the popup closes it, and clicking its link
 * hands the URI to the operating system.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using System.Collections;
using System.Windows.Navigation;
using System.Diagnostics;
using Welvovo.Model.CustomListView;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    //Doc : https://wpftutorial.net/DependencyPropertyPropertyChanged.html
    public partial class BandeauTitre
    {
        /// <summary>
        /// Each constant spells the exact name of a property below as a plain literal rather than
        /// through nameof, so renaming a property means changing its constant by hand to keep
        /// string-based references in step; TextVersion has no constant.
        /// </summary>
        public const string WidthTextBoxSearchPropertyName = "WidthTextBoxSearch";
        public const string ButtonClickNewClientCommandPropertyName = "ButtonClickNewClientCommand";
        public const string ButtonClickGoBackCommandPropertyName = "ButtonClickGoBackCommand";
        public const string ButtonClickRecupClientCommandPropertyName = "ButtonClickRecupClientCommand";
        public const string ButtonNewClientVisibilityPropertyName = "ButtonNewClientVisibility";
        public const string ButtonRecupClientVisibilityPropertyName = "ButtonRecupClientVisibility";
        public const string VisibilityBienvenuePropertyName = "VisibilityBienvenue";
        public const string GrandTitreNomClientPropertyName = "GrandTitreNomClient";
        public const string GrandTitrePresentationPropertyName = "GrandTitrePresentation";
        public const string GrandIconPresentationPropertyName = "GrandIconPresentation";
        public const string TitreMarginLeftPropertyName = "TitreMarginLeft";
        public const string VisibilityIconSRemPropertyName = "VisibilityIconSRem";
        public const string BackButtonVisibilityPropertyName = "BackButtonVisibility";
        public const string GoBackCommandPropertyName = "GoBackCommand";
        public const string GoFicheClientCommandPropertyName = "GoFicheClientCommand";
        public const string SousTitrePropertyName = "SousTitre";
        public const string SousTitreForegroundPropertyName = "SousTitreForeground";
        public const string TitreComplementairePropertyName = "TitreComplementaire";
        public const string ErrorMsgPropertyName = "ErrorMsg";
        public const string CurrentContentNamePropertyName = "CurrentContentName";
        public const string VisibilityTuileNomClientPropertyName = "VisibilityTuileNomClient";
        public const string LibelleTuileNomClientPropertyName = "LibelleTuileNomClient";
        public const string TuileNomClientCommandPropertyName = "TuileNomClientCommand";
        public const string ClickItemCommandPropertyName = "ClickItemCommand";
        public const string NoSuggestionTextPropertyName = "NoSuggestionText";
        public const string ListContentItemsPropertyName = "ListContentItems";
        public const string TextBoxSearchTextPropertyName = "TextBoxSearchText";
        public const string TextBoxSearchFilterFunctionPropertyName = "TextBoxSearchFilterFunction";
        public const string TextBoxSearchNewClientCommandPropertyName = "TextBoxSearchNewClientCommand";
        public const string TextBoxSearchCommandPropertyName = "TextBoxSearchCommand";
        public const string TextBoxSearchItemSourcePropertyName = "TextBoxSearchItemSource";
        public const string TextBoxSearchClientCommandPropertyName = "TextBoxSearchClientCommand";
        public const string TextBoxSearchVisibilityPropertyName = "TextBoxSearchVisibility";
        /// <summary>
        /// Keeps the lower-case first letter because it must match the property
        /// bttnVersionZoomVisibility exactly.
        /// </summary>
        public const string bttnVersionZoomVisibilityPropertyName = "bttnVersionZoomVisibility";

        /// <summary>
        /// Builds the visual tree from the markup, then points it at this instance; the order
        /// matters because BandeauVNext is only assigned by InitializeComponent and is null before
        /// it.
        /// </summary>
        public BandeauTitre()
        {
            InitializeComponent();
            // Only the inner grid gets this control as data context, not the UserControl itself:
            // markup bindings such as GoBackCommand or WidthTextBoxSearch resolve against this
            // class, while bindings a host page writes on the control's own properties still
            // resolve against the host's inherited data context.
            BandeauVNext.DataContext = this;
        }

        #region Width du TextBox search 

        /// <summary>
        /// Width in device-independent units handed to the search box through the markup binding;
        /// 250 when no host sets it.
        /// </summary>
        public double WidthTextBoxSearch
        {
            get { return (double)GetValue(WidthTextBoxSearchProperty); }
            set { SetValue(WidthTextBoxSearchProperty, value); }
        }
        public static readonly DependencyProperty WidthTextBoxSearchProperty =
            DependencyProperty.Register(nameof(WidthTextBoxSearch), typeof(double), typeof(BandeauTitre), new UIPropertyMetadata(250.00)
        );

        #endregion


        /// <summary>
        /// Command for the new-client button; null by default, in which case the button has no
        /// command to run.
        /// </summary>
        public ICommand ButtonClickNewClientCommand
        {
            get { return (ICommand)GetValue(ButtonClickNewClientCommandProperty); }
            set { SetValue(ButtonClickNewClientCommandProperty, value); }
        }
        public static readonly DependencyProperty ButtonClickNewClientCommandProperty =
            DependencyProperty.Register(nameof(ButtonClickNewClientCommand), typeof(ICommand), typeof(BandeauTitre), new UIPropertyMetadata(null)
        );

        /// <summary>
        /// Command for the back button of the banner, kept apart from GoBackCommand, which is the
        /// one the markup binds to BackButton.
        /// </summary>
        public ICommand ButtonClickGoBackCommand
        {
            get { return (ICommand)GetValue(ButtonClickGoBackCommandProperty); }
            set { SetValue(ButtonClickGoBackCommandProperty, value); }
        }
        public static readonly DependencyProperty ButtonClickGoBackCommandProperty =
            DependencyProperty.Register(nameof(ButtonClickGoBackCommand), typeof(ICommand), typeof(BandeauTitre), new UIPropertyMetadata(null)
        );

        /// <summary>
        /// Command for the client recovery button, null until a host supplies one.
        /// </summary>
        public ICommand ButtonClickRecupClientCommand
        {
            get { return (ICommand)GetValue(ButtonClickRecupClientCommandProperty); }
            set { SetValue(ButtonClickRecupClientCommandProperty, value); }
        }

        public static readonly DependencyProperty ButtonClickRecupClientCommandProperty =
            DependencyProperty.Register(nameof(ButtonClickRecupClientCommand), typeof(ICommand), typeof(BandeauTitre), new UIPropertyMetadata(null)
        );

        //Gestion de la visibilité du bouton de la page NewCientPage
        public Visibility ButtonNewClientVisibility
        {
            get { return (Visibility)GetValue(ButtonNewClientVisibilityProperty); }
            set { SetValue(ButtonNewClientVisibilityProperty, value); }
        }
        /// <summary>
        /// Defaults to Hidden rather than Collapsed, so the button keeps its layout space while
        /// invisible and neighbouring elements do not shift when a page shows it.
        /// </summary>
        public static readonly DependencyProperty ButtonNewClientVisibilityProperty =
            DependencyProperty.Register(nameof(ButtonNewClientVisibility), typeof(Visibility), typeof(BandeauTitre), new UIPropertyMetadata(Visibility.Hidden)
        );

        //Gestion de la visibilité du bouton de la page RecupClient
        public Visibility ButtonRecupClientVisibility
        {
            get { return (Visibility)GetValue(ButtonRecupClientVisibilityProperty); }
            set { SetValue(ButtonRecupClientVisibilityProperty, value); }
        }
        /// <summary>
        /// Same Hidden default as the new-client button, so showing or hiding it never reflows the
        /// banner.
        /// </summary>
        public static readonly DependencyProperty ButtonRecupClientVisibilityProperty =
            DependencyProperty.Register(nameof(ButtonRecupClientVisibility), typeof(Visibility), typeof(BandeauTitre), new UIPropertyMetadata(Visibility.Hidden)
        );

        //Gestion de la visibilité du message de bienvenue
        public Visibility VisibilityBienvenue
        {
            get { return (Visibility)GetValue(VisibilityBienvenueProperty); }
            set { SetValue(VisibilityBienvenueProperty, value); }
        }
        /// <summary>
        /// Collapsed by default: the welcome message takes no layout space unless a page asks for
        /// it.
        /// </summary>
        public static readonly DependencyProperty VisibilityBienvenueProperty =
            DependencyProperty.Register(nameof(VisibilityBienvenue), typeof(Visibility), typeof(BandeauTitre), new UIPropertyMetadata(Visibility.Collapsed)
        );

        /// <summary>
        /// Large title text for the client name; defaults to an empty string rather than null, so
        /// bound text shows nothing before a page sets it.
        /// </summary>
        public string GrandTitreNomClient
        {
            get { return (string)GetValue(GrandTitreNomClientProperty); }
            set { SetValue(GrandTitreNomClientProperty, value); }
        }
        public static readonly DependencyProperty GrandTitreNomClientProperty =
            DependencyProperty.Register(nameof(GrandTitreNomClient), typeof(string), typeof(BandeauTitre), new UIPropertyMetadata(string.Empty)
        );

        /// <summary>
        /// Photo Dentiste + titre
        /// </summary>
        public string GrandIconPresentation
        {
            get { return (string)GetValue(GrandIconPresentationProperty); }
            set { SetValue(GrandIconPresentationProperty, value); }
        }
        /// <summary>
        /// Held as a string, not an image source; the empty default means nothing is set until a
        /// page supplies one.
        /// </summary>
        public static readonly DependencyProperty GrandIconPresentationProperty =
            DependencyProperty.Register(nameof(GrandIconPresentation), typeof(string), typeof(BandeauTitre), new PropertyMetadata(string.Empty));

        /// <summary>
        /// Gestion du margin left du titre
        /// </summary>
        public string TitreMarginLeft
        {
            get { return (string)GetValue(TitreMarginLeftProperty); }
            set { SetValue(TitreMarginLeftProperty, value); }
        }
        /// <summary>
        /// Typed as string even though it carries a margin, so whatever consumes it must accept the
        /// text form; empty by default.
        /// </summary>
        public static readonly DependencyProperty TitreMarginLeftProperty =
            DependencyProperty.Register(nameof(TitreMarginLeft), typeof(string), typeof(BandeauTitre), new PropertyMetadata(string.Empty));



        /// <summary>
        /// Visibilité de l'icône SRem
        /// </summary>
        public Visibility VisibilityIconSRem
        {
            get { return (Visibility)GetValue(VisibilityIconSRemProperty); }
            set { SetValue(VisibilityIconSRemProperty, value); }
        }
        /// <summary>
        /// Collapsed by default, so the icon takes no layout space unless a page shows it.
        /// </summary>
        public static readonly DependencyProperty VisibilityIconSRemProperty =
            DependencyProperty.Register(nameof(VisibilityIconSRem), typeof(Visibility), typeof(BandeauTitre), new UIPropertyMetadata(Visibility.Collapsed));


        /// <summary>
        /// Titre Grand gauche première page
        /// </summary>
        public string GrandTitrePresentation
        {
            get { return (string)GetValue(GrandTitrePresentationProperty); }
            set { SetValue(GrandTitrePresentationProperty, value); }
        }
        /// <summary>
        /// Empty by default, like the other title strings of this class.
        /// </summary>
        public static readonly DependencyProperty GrandTitrePresentationProperty =
            DependencyProperty.Register(nameof(GrandTitrePresentation), typeof(string), typeof(BandeauTitre), new UIPropertyMetadata(string.Empty));


        //Gestion de la gestion de la visibilité du bouton BackButton 
        public bool BackButtonVisibility
        {
            // Holds a bool rather than a Visibility value like its neighbours, false by default.
            get { return (bool)GetValue(BackButtonVisibilityProperty); }
            set { SetValue(BackButtonVisibilityProperty, value); }
        }

        public static readonly DependencyProperty BackButtonVisibilityProperty =
            DependencyProperty.Register(nameof(BackButtonVisibility), typeof(bool), typeof(BandeauTitre), new UIPropertyMetadata(false)
        );

        //La commande ICommand qui est associée au bouton BackButton 
        public ICommand GoBackCommand
        {
            get { return (ICommand)GetValue(GoBackCommandProperty); }
            set { SetValue(GoBackCommandProperty, value); }
        }

        /// <summary>
        /// Metadata without a default leaves the value null, so until a host binds a command the
        /// BackButton in the markup has nothing to run when clicked.
        /// </summary>
        public static readonly DependencyProperty GoBackCommandProperty =
            DependencyProperty.Register(nameof(GoBackCommand), typeof(ICommand), typeof(BandeauTitre), new UIPropertyMetadata()
        );

        //La commande ICommand qui ouvre la fiche client
        public ICommand GoFicheClientCommand
        {
            get { return (ICommand)GetValue(GoFicheClientCommandProperty); }
            set { SetValue(GoFicheClientCommandProperty, value); }
        }

        /// <summary>
        /// Same null default as GoBackCommand.
        /// </summary>
        public static readonly DependencyProperty GoFicheClientCommandProperty =
            DependencyProperty.Register(nameof(GoFicheClientCommand), typeof(ICommand), typeof(BandeauTitre), new UIPropertyMetadata()
        );

        //Sous titre pour informer si il existe un RDV client pour la date du content en cours
        public string SousTitre
        {
            get { return (string)GetValue(SousTitreProperty); }
            set { SetValue(SousTitreProperty, value); }
        }
        /// <summary>
        /// Empty by default, so no subtitle text appears until the content in view sets one.
        /// </summary>
        public static readonly DependencyProperty SousTitreProperty =
            DependencyProperty.Register(nameof(SousTitre), typeof(string), typeof(BandeauTitre), new UIPropertyMetadata(string.Empty));


        public Brush SousTitreForeground
        {
            get { return (Brush)GetValue(SousTitreForegroundProperty); }
            set { SetValue(SousTitreForegroundProperty, value); }
        }
        /// <summary>
        /// The default brush is looked up in the application's resources once, when the type is
        /// first initialized, and that one instance is shared by every banner that sets no brush of
        /// its own; the key must exist by then and hold a SolidColorBrush, otherwise the cast fails
        /// or the default is null.
        /// </summary>
        public static readonly DependencyProperty SousTitreForegroundProperty =
            DependencyProperty.Register(nameof(SousTitreForeground), typeof(Brush), typeof(BandeauTitre), new UIPropertyMetadata((SolidColorBrush)Application.Current.Resources["ColorBrushTorverenGrisTresFonce"]));



        //Titre complémentaire pour le contenu en cours
        public string TitreComplementaire
        {
            get { return (string)GetValue(TitreComplementaireProperty); }
            set { SetValue(TitreComplementaireProperty, value); }
        }
        /// <summary>
        /// Empty by default, so no extra title shows until the current content sets one.
        /// </summary>
        public static readonly DependencyProperty TitreComplementaireProperty =
            DependencyProperty.Register(nameof(TitreComplementaire), typeof(string), typeof(BandeauTitre), new UIPropertyMetadata(string.Empty));



        /// <summary>
        /// Pour afficher un Erreur pour le contenu en cours
        /// </summary>
        public string ErrorMsg
        {
            get { return (string)GetValue(ErrorMsgProperty); }
            set { SetValue(ErrorMsgProperty, value); }
        }
        /// <summary>
        /// Empty string by default, so an error area bound to it shows nothing; a page clears a
        /// shown error by setting it back to empty.
        /// </summary>
        public static readonly DependencyProperty ErrorMsgProperty =
            DependencyProperty.Register(nameof(ErrorMsg), typeof(string), typeof(BandeauTitre), new UIPropertyMetadata(string.Empty)
        );

        /// <summary>
        /// Name of the content currently shown, empty by default; it is only stored here, as no
        /// logic in this class reads it.
        /// </summary>
        public string CurrentContentName
        {
            get { return (string)GetValue(CurrentContentNameProperty); }
            set { SetValue(CurrentContentNameProperty, value); }
        }
        public static readonly DependencyProperty CurrentContentNameProperty =
            DependencyProperty.Register(nameof(CurrentContentName), typeof(string), typeof(BandeauTitre), new UIPropertyMetadata(string.Empty)
        );

        //Visibilité de la tuile Nom Client situé en bas du bandeau titre
        public Visibility VisibilityTuileNomClient
        {
            get { return (Visibility)GetValue(VisibilityTuileNomClientProperty); }
            set { SetValue(VisibilityTuileNomClientProperty, value); }
        }
        /// <summary>
        /// Collapsed by default, so the tile takes no layout space until a page shows it.
        /// </summary>
        public static readonly DependencyProperty VisibilityTuileNomClientProperty =
            DependencyProperty.Register(nameof(VisibilityTuileNomClient), typeof(Visibility), typeof(BandeauTitre), new UIPropertyMetadata(Visibility.Collapsed));

        //Le lable de la tuile Nom Client 
        public string LibelleTuileNomClient
        {
            get { return (string)GetValue(LibelleTuileNomClientProperty); }
            set { SetValue(LibelleTuileNomClientProperty, value); }
        }
        /// <summary>
        /// Text of the tile; empty by default.
        /// </summary>
        public static readonly DependencyProperty LibelleTuileNomClientProperty =
            DependencyProperty.Register(nameof(LibelleTuileNomClient), typeof(string), typeof(BandeauTitre), new UIPropertyMetadata(string.Empty));

        //La commande ICommand qui est associée au click de la tuile Nom Client
        public ICommand TuileNomClientCommand
        {
            get { return (ICommand)GetValue(TuileNomClientCommandProperty); }
            set { SetValue(TuileNomClientCommandProperty, value); }
        }

        /// <summary>
        /// Null by default, so clicking the tile runs nothing until a command is bound.
        /// </summary>
        public static readonly DependencyProperty TuileNomClientCommandProperty =
            DependencyProperty.Register(nameof(TuileNomClientCommand), typeof(ICommand), typeof(BandeauTitre), new UIPropertyMetadata(null)
        );

        //La commande que l'on éxécute au click sur un élément
        public ICommand ClickItemCommand
        {
            get { return (ICommand)GetValue(ClickItemCommandProperty); }
            set { SetValue(ClickItemCommandProperty, value); }
        }
        /// <summary>
        /// Empty metadata gives this command a null default.
        /// </summary>
        public static readonly DependencyProperty ClickItemCommandProperty =
            DependencyProperty.Register(nameof(ClickItemCommand), typeof(ICommand), typeof(BandeauTitre), new UIPropertyMetadata());


        //Le texte affiché quand aucune suggestion de teste n'a été trouvé
        public string NoSuggestionText
        {
            get { return (string)GetValue(NoSuggestionTextProperty); }
            set { SetValue(NoSuggestionTextProperty, value); }
        }
        /// <summary>
        /// The only text property here with a non-empty default, so the no-suggestion message has
        /// wording even when a host never sets it.
        /// </summary>
        public static readonly DependencyProperty NoSuggestionTextProperty =
            DependencyProperty.Register(nameof(NoSuggestionText), typeof(string), typeof(BandeauTitre), new UIPropertyMetadata("Aucune suggestion"));


        //La liste des éléments de contenu
        public List<ContentItem> ListContentItems
        {
            get { return (List<ContentItem>)GetValue(ListContentItemsProperty); }
            set { SetValue(ListContentItemsProperty, value); }
        }
        /// <summary>
        /// Adding or removing items in the same list raises no property change; only assigning a
        /// different list instance does, so bindings see new content only when the list is
        /// replaced.
        /// </summary>
        public static readonly DependencyProperty ListContentItemsProperty =
            DependencyProperty.Register(nameof(ListContentItems), typeof(List<ContentItem>), typeof(BandeauTitre), new UIPropertyMetadata(null));

        /// <summary>
        /// Static accessor pair for the attached form of the search text, letting it be read from
        /// any dependency object, not just this control.
        /// </summary>
        public static string GetTextBoxSearchText(DependencyObject obj)
        {
            return (string)obj.GetValue(TextBoxSearchTextProperty);
        }

        /// <summary>
        /// Writes the attached value on the given object; obj must not be null, since the call is
        /// made on it.
        /// </summary>
        public static void SetTextBoxSearchText(DependencyObject obj, string value)
        {
            obj.SetValue(TextBoxSearchTextProperty, value);
        }

        /// <summary>
        /// Registered as attached yet also read by the instance property below through the same
        /// key, so setting it on this control and setting it as an attached value go to one store;
        /// the default is null, not empty.
        /// </summary>
        public static readonly DependencyProperty TextBoxSearchTextProperty =
            DependencyProperty.RegisterAttached(nameof(TextBoxSearchText), typeof(string), typeof(BandeauTitre), new UIPropertyMetadata(null));

        //La text du TextBox recherche
        public string TextBoxSearchText
        {
            // Instance wrapper over the attached search-text property; null until something sets
            // it.
            get { return (string)GetValue(TextBoxSearchTextProperty); }
            set { SetValue(TextBoxSearchTextProperty, value); }
        }

        //Preparation d une fonction pour déterminer le || && de l'ambigué du TextBox
        public Func<string, object, bool> TextBoxSearchFilterFunction
        {
            get { return (Func<string, object, bool>)GetValue(TextBoxSearchFilterFunctionProperty); }
            set { SetValue(TextBoxSearchFilterFunctionProperty, value); }
        }
        /// <summary>
        /// A function from a string and an object to a bool, stored like any other value so a host
        /// can bind or replace it; null by default.
        /// </summary>
        public static readonly DependencyProperty TextBoxSearchFilterFunctionProperty =
            DependencyProperty.Register(nameof(TextBoxSearchFilterFunction), typeof(Func<string, object, bool>), typeof(BandeauTitre), new UIPropertyMetadata(null));

        //La commande sur le lookup avec un client non trouvé 
        public ICommand TextBoxSearchNewClientCommand
        {
            get { return (ICommand)GetValue(TextBoxSearchNewClientCommandProperty); }
            set { SetValue(TextBoxSearchNewClientCommandProperty, value); }
        }

        /// <summary>
        /// Command for a lookup that finds no client; null until a host supplies it.
        /// </summary>
        public static readonly DependencyProperty TextBoxSearchNewClientCommandProperty =
            DependencyProperty.Register(nameof(TextBoxSearchNewClientCommand), typeof(ICommand), typeof(BandeauTitre), new UIPropertyMetadata(null));
        //La commande de recherche du TextBox
        public ICommand TextBoxSearchCommand
        {
            get { return (ICommand)GetValue(TextBoxSearchCommandProperty); }
            set { SetValue(TextBoxSearchCommandProperty, value); }
        }

        /// <summary>
        /// Search command of the search box; null by default.
        /// </summary>
        public static readonly DependencyProperty TextBoxSearchCommandProperty =
            DependencyProperty.Register(nameof(TextBoxSearchCommand), typeof(ICommand), typeof(BandeauTitre), new UIPropertyMetadata(null));
        public IList TextBoxSearchItemSource
        {
            get { return (IList)GetValue(TextBoxSearchItemSourceProperty); }
            set { SetValue(TextBoxSearchItemSourceProperty, value); }
        }

        /// <summary>
        /// Typed as the non-generic IList so a list of any item type can be bound; null by default.
        /// </summary>
        public static readonly DependencyProperty TextBoxSearchItemSourceProperty =
            DependencyProperty.Register(nameof(TextBoxSearchItemSource), typeof(IList), typeof(BandeauTitre), new UIPropertyMetadata(null));
        

        /// <summary>
        /// Command run for a client chosen through the search box; null by default.
        /// </summary>
        public ICommand TextBoxSearchClientCommand
        {
            get { return (ICommand)GetValue(TextBoxSearchClientCommandProperty); }
            set { SetValue(TextBoxSearchClientCommandProperty, value); }
        }

        public static readonly DependencyProperty TextBoxSearchClientCommandProperty =
            DependencyProperty.Register(nameof(TextBoxSearchClientCommand), typeof(ICommand), typeof(BandeauTitre), new UIPropertyMetadata(null));


        /// <summary>
        /// Text of the version popup's link, bound one way, so edits in the view never flow back
        /// into this property.
        /// </summary>
        public string TextVersion
        {
            get { return (string)GetValue(TextVersionProperty); }
            set { SetValue(TextVersionProperty, value); }
        }


        /// <summary>
        /// Registered with no metadata, so the default is null and the popup's link text stays
        /// empty until a host sets it.
        /// </summary>
        public static readonly DependencyProperty TextVersionProperty =
            DependencyProperty.Register(nameof(TextVersion), typeof(string), typeof(BandeauTitre));


        //Visibilité du TextBoxSearch selon la vue dans l'onglet ParametresEtInfos
        public Visibility TextBoxSearchVisibility
        {
            get { return (Visibility)GetValue(TextBoxSearchVisibilityProperty); }
            set { SetValue(TextBoxSearchVisibilityProperty, value); }
        }
        /// <summary>
        /// Visible by default, the only visibility here that starts shown; a view sets another
        /// value to hide the search box.
        /// </summary>
        public static readonly DependencyProperty TextBoxSearchVisibilityProperty =
            DependencyProperty.Register(nameof(TextBoxSearchVisibility), typeof(Visibility), typeof(BandeauTitre), new UIPropertyMetadata(Visibility.Visible));


        public Visibility bttnVersionZoomVisibility
        {
            get { return (Visibility)GetValue(bttnVersionZoomVisibilityProperty); }
            set { SetValue(bttnVersionZoomVisibilityProperty, value); }
        }
        /// <summary>
        /// Collapsed by default, so the version button, and with it the popup's trigger, is absent
        /// unless a host shows it.
        /// </summary>
        public static readonly DependencyProperty bttnVersionZoomVisibilityProperty =
            DependencyProperty.Register(nameof(bttnVersionZoomVisibility), typeof(Visibility), typeof(BandeauTitre), new UIPropertyMetadata(Visibility.Collapsed));

        //Fermeture de la popup de le tooltipo quand on quitte la bouton zoom version
        private void popUpToolTipbttnVersionZoom_MouseLeave(object sender, MouseEventArgs e)
        {
            // The popup closes only when the pointer leaves the popup itself, not the button, so
            // the user can move from the button into the popup and reach the link.
            popUpToolTipbttnVersionZoom.IsOpen = false;
        }
        private void Hyperlink_RequestNavigate(object sender, RequestNavigateEventArgs e)
        {
            // Passes the link's URI as text to Process.Start, which asks the operating system to
            // open it with its default handler; e.Uri is the navigation target of the hyperlink
            // that raised the event.
            Process.Start(e.Uri.ToString());
        }

        //Ouverture de la popup de le tooltipo quand on entre sur la bouton zoom version
        private void bttnVersionZoom_MouseEnter(object sender, MouseEventArgs e)
        {
            // Opening on hover rather than on a click makes the popup act like a tooltip; it stays
            // open until its own MouseLeave closes it.
            popUpToolTipbttnVersionZoom.IsOpen = true;
        }
    }
}
