/*
 * Provides a step-list screen: a list of StepItem controls beside the chosen step's details, with
 * previous and next buttons whose text, commands, enabled state, visibility, size, icon, font,
 * corners and colours can all be set from outside. Almost every member is a dependency property
 * that is stored and handed to the markup, with no logic of its own. The one piece of behaviour is
 * the selection handler at the end. When the list selection changes, it sets IsActive to true on
 * the selected step and to false on every other step in StepItemsList.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using Welvovo.Controls.Base.ControlesUtilisateur;
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;

namespace Welvovo.Controls.VNext.ControlesUtilisateur.STATUTREM
{
    public partial class QuestionsMasterDetails : UserControl
    {
        /// <summary>
        /// InitializeComponent builds the visual tree from the markup. The static defaults below,
        /// including the application resource lookups, are evaluated when the type is first used,
        /// before any instance is constructed.
        /// </summary>
        public QuestionsMasterDetails()
        {
            SetCurrentValue(StepItemsListProperty, new List<StepItem>());
            InitializeComponent();
        }

        /// <summary>
        /// Each property follows the same three-part pattern: a name constant, the registered
        /// DependencyProperty and a CLR wrapper. The name string must match the wrapper name
        /// because markup bindings resolve by that name. Bindings and styles call SetValue
        /// directly, so logic added to a wrapper setter would not run for them.
        /// </summary>
        public const string StepItemsListPropertyName = "StepItemsList";

        /// <summary>
        /// The registered default List instance is created once, when the type is registered. The
        /// constructor gives each control its own list, so items added to one control's list do not
        /// appear in other controls.
        /// </summary>
        public static readonly DependencyProperty StepItemsListProperty = DependencyProperty.Register(StepItemsListPropertyName,
                                                                                                 typeof(IList<StepItem>),
                                                                                                 typeof(QuestionsMasterDetails),
                                                                                                 new UIPropertyMetadata(new List<StepItem>()));

        /// <summary>
        /// The selection handler iterates this list. If it is set to null, the foreach in that
        /// handler throws a NullReferenceException on the next selection change.
        /// </summary>
        public IList<StepItem> StepItemsList
        {
            get { return (IList<StepItem>) GetValue(StepItemsListProperty); }
            set { SetValue(StepItemsListProperty, value); }
        }

        public const string SelectedStepItemPropertyName = "SelectedStepItem";

        /// <summary>
        /// The default is null, meaning no step is selected. The selection handler checks for this
        /// before marking a step active.
        /// </summary>
        public static readonly DependencyProperty SelectedStepItemProperty = DependencyProperty.Register(SelectedStepItemPropertyName,
                                                                                                 typeof(StepItem),
                                                                                                 typeof(QuestionsMasterDetails),
                                                                                                 new UIPropertyMetadata(null));

        /// <summary>
        /// The selection handler reads this property, not the event arguments, so whichever step it
        /// holds when the selection event fires is the one marked active.
        /// </summary>
        public StepItem SelectedStepItem
        {
            get { return (StepItem) GetValue(SelectedStepItemProperty); }
            set { SetValue(SelectedStepItemProperty, value); }
        }

        public const string LabelNextButtonPropertyName = "LabelNextButton";

        /// <summary>
        /// Holds the next button's label as a separate value from BtSuivantText. Nothing in this
        /// class copies one value to the other.
        /// </summary>
        public static readonly DependencyProperty LabelNextButtonProperty = DependencyProperty.Register(LabelNextButtonPropertyName,
                                                                                                 typeof(string),
                                                                                                 typeof(QuestionsMasterDetails),
                                                                                                 new UIPropertyMetadata(string.Empty));

        public string LabelNextButton
        {
            get { return (string) GetValue(LabelNextButtonProperty); }
            set { SetValue(LabelNextButtonProperty, value); }
        }

        public const string CommandNextButtonPropertyName = "CommandNextButton";

        /// <summary>
        /// No command is attached until a caller supplies one. This class only stores the command
        /// and never invokes it.
        /// </summary>
        public static readonly DependencyProperty CommandNextButtonProperty = DependencyProperty.Register(CommandNextButtonPropertyName,
                                                                                                 typeof(ICommand),
                                                                                                 typeof(QuestionsMasterDetails),
                                                                                                 new UIPropertyMetadata(null));


        public ICommand CommandNextButton
        {
            get { return (ICommand) GetValue(CommandNextButtonProperty); }
            set { SetValue(CommandNextButtonProperty, value); }
        }

        public const string ButtonSuivantEnabledPropertyName = "ButtonSuivantEnabled";

        /// <summary>
        /// The default is true, while ButtonEtapeSuivanteEnabled defaults to false. The two flags
        /// are independent and nothing here keeps them in step.
        /// </summary>
        public static readonly DependencyProperty ButtonSuivantEnabledProperty = DependencyProperty.Register(ButtonSuivantEnabledPropertyName,
                                                                                                 typeof(bool),
                                                                                                 typeof(QuestionsMasterDetails),
                                                                                                 new UIPropertyMetadata(true));

        public bool ButtonSuivantEnabled
        {
            get { return (bool) GetValue(ButtonSuivantEnabledProperty); }
            set { SetValue(ButtonSuivantEnabledProperty, value); }
        }

        public const string ButtonEtapeSuivanteEnabledPropertyName = "ButtonEtapeSuivanteEnabled";

        /// <summary>
        /// The default is false. Combined with the Visible default below, a control left at its
        /// defaults shows this button but disabled.
        /// </summary>
        public static readonly DependencyProperty ButtonEtapeSuivanteEnabledProperty = DependencyProperty.Register(
            ButtonEtapeSuivanteEnabledPropertyName,
            typeof(bool),
            typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(false));

        public bool ButtonEtapeSuivanteEnabled
        {
            get { return (bool) GetValue(ButtonEtapeSuivanteEnabledProperty); }
            set { SetValue(ButtonEtapeSuivanteEnabledProperty, value); }
        }

        public const string ButtonEtapeSuivanteVisibilityPropertyName = "ButtonEtapeSuivanteVisibility";

        /// <summary>
        /// Visible by default, unlike the previous button, which starts collapsed.
        /// </summary>
        public static readonly DependencyProperty ButtonEtapeSuivanteVisibilityProperty = DependencyProperty.Register(
            ButtonEtapeSuivanteVisibilityPropertyName,
            typeof(Visibility),
            typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(Visibility.Visible));

        public Visibility ButtonEtapeSuivanteVisibility
        {
            get { return (Visibility) GetValue(ButtonEtapeSuivanteVisibilityProperty); }
            set { SetValue(ButtonEtapeSuivanteVisibilityProperty, value); }
        }

        public const string BtSuivantTextPropertyName = "BtSuivantText";

        /// <summary>
        /// A plain string, stored exactly as given. Its empty default means no text until a caller
        /// sets one.
        /// </summary>
        public static readonly DependencyProperty BtSuivantTextProperty = DependencyProperty.Register(BtSuivantTextPropertyName,
                                                                                                 typeof(string),
                                                                                                 typeof(QuestionsMasterDetails),
                                                                                                 new UIPropertyMetadata(string.Empty));

        public string BtSuivantText
        {
            get { return (string) GetValue(BtSuivantTextProperty); }
            set { SetValue(BtSuivantTextProperty, value); }
        }

        public const string BtPrecedentVisibilityPropertyName = "BtPrecedentVisibility";

        /// <summary>
        /// The default is Collapsed, so the previous button takes no layout space until a caller
        /// sets Visible. That differs from Hidden, which would keep its space.
        /// </summary>
        public static readonly DependencyProperty BtPrecedentVisibilityProperty = DependencyProperty.Register(
            BtPrecedentVisibilityPropertyName,
            typeof(Visibility),
            typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(Visibility.Collapsed));

        public Visibility BtPrecedentVisibility
        {
            get { return (Visibility) GetValue(BtPrecedentVisibilityProperty); }
            set { SetValue(BtPrecedentVisibilityProperty, value); }
        }

        public const string CommandPreviousButtonPropertyName = "CommandPreviousButton";

        /// <summary>
        /// Null until a caller assigns it. Like the next command, it is stored here and never
        /// called by this class.
        /// </summary>
        public static readonly DependencyProperty CommandPreviousButtonProperty = DependencyProperty.Register(CommandPreviousButtonPropertyName,
                                                                                                 typeof(ICommand),
                                                                                                 typeof(QuestionsMasterDetails),
                                                                                                 new UIPropertyMetadata(null));


        public ICommand CommandPreviousButton
        {
            get { return (ICommand) GetValue(CommandPreviousButtonProperty); }
            set { SetValue(CommandPreviousButtonProperty, value); }
        }

        public const string ButtonPrecedentEnabledPropertyName = "ButtonPrecedentEnabled";

        /// <summary>
        /// Enabled by default, although the button itself starts collapsed through
        /// BtPrecedentVisibility.
        /// </summary>
        public static readonly DependencyProperty ButtonPrecedentEnabledProperty = DependencyProperty.Register(ButtonPrecedentEnabledPropertyName,
                                                                                                 typeof(bool),
                                                                                                 typeof(QuestionsMasterDetails),
                                                                                                 new UIPropertyMetadata(true));

        public bool ButtonPrecedentEnabled
        {
            get { return (bool) GetValue(ButtonPrecedentEnabledProperty); }
            set { SetValue(ButtonPrecedentEnabledProperty, value); }
        }

        public const string BtPrecedentContentPropertyName = "BtPrecedentContent";

        /// <summary>
        /// The previous button's text, separate from the next button's two text properties.
        /// </summary>
        public static readonly DependencyProperty BtPrecedentContentProperty = DependencyProperty.Register(BtPrecedentContentPropertyName,
                                                                                                 typeof(string),
                                                                                                 typeof(QuestionsMasterDetails),
                                                                                                 new UIPropertyMetadata(string.Empty));

        public string BtPrecedentContent
        {
            get { return (string) GetValue(BtPrecedentContentProperty); }
            set { SetValue(BtPrecedentContentProperty, value); }
        }

        public const string BtNextWidthPropertyName = "BtNextWidth";

        /// <summary>
        /// The default must be written as the double literal 240.0. Registration checks that the
        /// default value matches the declared type exactly, and an int 240 would make it throw.
        /// </summary>
        public static readonly DependencyProperty BtNextWidthProperty = DependencyProperty.Register(BtNextWidthPropertyName,
                                                                                                 typeof(double),
                                                                                                 typeof(QuestionsMasterDetails),
                                                                                                 new UIPropertyMetadata(240.0));

        public double BtNextWidth
        {
            get { return (double) GetValue(BtNextWidthProperty); }
            set { SetValue(BtNextWidthProperty, value); }
        }

        public const string BtNextIconPropertyName = "BtNextIcon";

        /// <summary>
        /// The default is the literal string in the metadata. This class stores any string as
        /// given, with no parsing or escape handling.
        /// </summary>
        public static readonly DependencyProperty BtNextIconProperty = DependencyProperty.Register(BtNextIconPropertyName,
                                                                                                 typeof(string),
                                                                                                 typeof(QuestionsMasterDetails),
                                                                                                 new UIPropertyMetadata("\uf0da"));

        public string BtNextIcon
        {
            get { return (string) GetValue(BtNextIconProperty); }
            set { SetValue(BtNextIconProperty, value); }
        }

        public const string BtPreviousWidthPropertyName = "BtPreviousWidth";

        /// <summary>
        /// Same 240.0 default as the next button, but set independently. Changing one width does
        /// not affect the other.
        /// </summary>
        public static readonly DependencyProperty BtPreviousWidthProperty = DependencyProperty.Register(BtPreviousWidthPropertyName,
                                                                                                 typeof(double),
                                                                                                 typeof(QuestionsMasterDetails),
                                                                                                 new UIPropertyMetadata(240.0));

        public double BtPreviousWidth
        {
            get { return (double) GetValue(BtPreviousWidthProperty); }
            set { SetValue(BtPreviousWidthProperty, value); }
        }

        public const string BtPreviousIconPropertyName = "BtPreviousIcon";

        /// <summary>
        /// Stored as given, like BtNextIcon. Each button's icon is a separate value.
        /// </summary>
        public static readonly DependencyProperty BtPreviousIconProperty = DependencyProperty.Register(BtPreviousIconPropertyName,
                                                                                                 typeof(string),
                                                                                                 typeof(QuestionsMasterDetails),
                                                                                                 new UIPropertyMetadata("\uf0d9"));

        public string BtPreviousIcon
        {
            get { return (string) GetValue(BtPreviousIconProperty); }
            set { SetValue(BtPreviousIconProperty, value); }
        }

        public const string BtNavigationFontFamilyPropertyName = "BtNavigationFontFamily";

        /// <summary>
        /// The resource is looked up once, at type initialization. A missing key yields a null
        /// default here without throwing. If Application.Current is null at that moment, type
        /// initialization fails.
        /// </summary>
        public static readonly DependencyProperty BtNavigationFontFamilyProperty = DependencyProperty.Register(
            BtNavigationFontFamilyPropertyName,
            typeof(FontFamily),
            typeof(QuestionsMasterDetails),
            new UIPropertyMetadata((FontFamily) System.Windows.Application.Current.Resources["PoliceSecondaireBold"]));

        public FontFamily BtNavigationFontFamily
        {
            get { return (FontFamily) GetValue(BtNavigationFontFamilyProperty); }
            set { SetValue(BtNavigationFontFamilyProperty, value); }
        }

        public const string BtNavigationCornerRadiusPropertyName = "BtNavigationCornerRadius";

        /// <summary>
        /// A single value of 5 gives the same radius on all four corners. It is shared by both
        /// navigation buttons through this one property.
        /// </summary>
        public static readonly DependencyProperty BtNavigationCornerRadiusProperty = DependencyProperty.Register(
            BtNavigationCornerRadiusPropertyName,
            typeof(CornerRadius),
            typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(new CornerRadius(5)));

        public CornerRadius BtNavigationCornerRadius
        {
            get { return (CornerRadius) GetValue(BtNavigationCornerRadiusProperty); }
            set { SetValue(BtNavigationCornerRadiusProperty, value); }
        }

        public const string BtPreviousHoverPropertyName = "BtPreviousHover";

        /// <summary>
        /// The resource value is unboxed to Color. If the key is missing, the lookup returns null
        /// and the unboxing throws, which fails initialization of the whole type. The brush is
        /// created once and shared as the default by every instance.
        /// </summary>
        public static readonly DependencyProperty BtPreviousHoverProperty = DependencyProperty.Register(
            BtPreviousHoverPropertyName,
            typeof(Brush),
            typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(new SolidColorBrush((Color) System.Windows.Application.Current.Resources["ColorTorverenBleuVert400"])));

        public Brush BtPreviousHover
        {
            get { return (Brush) GetValue(BtPreviousHoverProperty); }
            set { SetValue(BtPreviousHoverProperty, value); }
        }

        public const string BtNextHoverPropertyName = "BtNextHover";

        /// <summary>
        /// Reads the same colour key as the previous button's hover brush, but builds a separate
        /// brush, so each default can be replaced on its own.
        /// </summary>
        public static readonly DependencyProperty BtNextHoverProperty = DependencyProperty.Register(
            BtNextHoverPropertyName,
            typeof(Brush),
            typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(new SolidColorBrush((Color) System.Windows.Application.Current.Resources["ColorTorverenBleuVert400"])));

        public Brush BtNextHover
        {
            get { return (Brush) GetValue(BtNextHoverProperty); }
            set { SetValue(BtNextHoverProperty, value); }
        }

        public const string ButtonsVisibilityPropertyName = "ButtonsVisibility";

        /// <summary>
        /// An overall visibility flag, kept apart from the per-button visibility properties. This
        /// class does not combine it with them.
        /// </summary>
        public static readonly DependencyProperty ButtonsVisibilityProperty = DependencyProperty.Register(
            ButtonsVisibilityPropertyName,
            typeof(Visibility),
            typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(Visibility.Visible));

        public Visibility ButtonsVisibility
        {
            get { return (Visibility) GetValue(ButtonsVisibilityProperty); }
            set { SetValue(ButtonsVisibilityProperty, value); }
        }

        public const string BtPreviousBackgroundPropertyName = "BtPreviousBackground";

        /// <summary>
        /// Depends on the same "ColorTorverenBleuVert" resource as the next background and the
        /// previous border. All these lookups must succeed for the type to initialise.
        /// </summary>
        public static readonly DependencyProperty BtPreviousBackgroundProperty = DependencyProperty.Register(
            BtPreviousBackgroundPropertyName,
            typeof(Brush),
            typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(new SolidColorBrush((Color) System.Windows.Application.Current.Resources["ColorTorverenBleuVert"])));

        public Brush BtPreviousBackground
        {
            get { return (Brush) GetValue(BtPreviousBackgroundProperty); }
            set { SetValue(BtPreviousBackgroundProperty, value); }
        }

        public const string BtNextBackgroundPropertyName = "BtNextBackground";

        public static readonly DependencyProperty BtNextBackgroundProperty = DependencyProperty.Register(
            BtNextBackgroundPropertyName,
            typeof(Brush),
            typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(new SolidColorBrush((Color) System.Windows.Application.Current.Resources["ColorTorverenBleuVert"])));

        public Brush BtNextBackground
        {
            get { return (Brush) GetValue(BtNextBackgroundProperty); }
            set { SetValue(BtNextBackgroundProperty, value); }
        }

        public const string BtPreviousForegroundPropertyName = "BtPreviousForeground";

        /// <summary>
        /// White-keyed default foreground. Like the other colour defaults, it is unboxed from
        /// application resources once, at type initialization.
        /// </summary>
        public static readonly DependencyProperty BtPreviousForegroundProperty = DependencyProperty.Register(
            BtPreviousForegroundPropertyName,
            typeof(Brush),
            typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(new SolidColorBrush((Color) System.Windows.Application.Current.Resources["ColorTorverenBlanc"])));

        public Brush BtPreviousForeground
        {
            get { return (Brush) GetValue(BtPreviousForegroundProperty); }
            set { SetValue(BtPreviousForegroundProperty, value); }
        }

        public const string BtNextForegroundPropertyName = "BtNextForeground";

        /// <summary>
        /// Same key and behaviour as the previous foreground, as a separate brush instance.
        /// </summary>
        public static readonly DependencyProperty BtNextForegroundProperty = DependencyProperty.Register(
            BtNextForegroundPropertyName,
            typeof(Brush),
            typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(new SolidColorBrush((Color) System.Windows.Application.Current.Resources["ColorTorverenBlanc"])));

        public Brush BtNextForeground
        {
            get { return (Brush) GetValue(BtNextForegroundProperty); }
            set { SetValue(BtNextForegroundProperty, value); }
        }

        public const string BtPreviousBorderBrushPropertyName = "BtPreviousBorderBrush";

        /// <summary>
        /// Shares its default colour key with both backgrounds, so by default the previous button's
        /// border matches its fill.
        /// </summary>
        public static readonly DependencyProperty BtPreviousBorderBrushProperty = DependencyProperty.Register(
            BtPreviousBorderBrushPropertyName,
            typeof(Brush),
            typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(new SolidColorBrush((Color) System.Windows.Application.Current.Resources["ColorTorverenBleuVert"])));

        public Brush BtPreviousBorderBrush
        {
            get { return (Brush) GetValue(BtPreviousBorderBrushProperty); }
            set { SetValue(BtPreviousBorderBrushProperty, value); }
        }
        
        /// <summary>
        /// Keeps at most one active step among the items in StepItemsList. For example, with three
        /// steps where the second is active and the user picks the third: all three are set to
        /// false, then the third is set to true.
        /// </summary>
        private void ListViewControl_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Clearing every item first means the previously active step is reset, even though
            // this code does not track which step that was.
            foreach (StepItem q in this.StepItemsList)
            {
                q.IsActive = false;
            }

            // When the selection is cleared, this is skipped, so every step in the list ends
            // inactive.
            if (SelectedStepItem != null)
            {
                SelectedStepItem.IsActive = true;
            }
        }
    }
}
