/*
 * Holds the state of a step-by-step question panel as dependency properties: the list of steps,
 * the chosen step, and the text, commands, sizes, icons, fonts and brushes of the previous and
 * next buttons. Assigning a new step list runs StepItemListChanged. It scans every question of
 * every step and turns the next button off, with its tooltip on, while any required question is
 * visible. Assigning a new selected step runs ChangedStepItem, which raises the static
 * StepItemChangedEvent with the old and new steps and flips StepChanging around that call. Several
 * brush and font defaults are read from application resources when the type is first used.
 */
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    public partial class QuestionsMasterDetails : UserControl
    {
        /// <summary>
        /// Backing flag for StepChanging1. It starts false and is set only by ChangedStepItem:
        /// false while StepItemChangedEvent handlers run, true once they return.
        /// </summary>
        private bool StepChanging;

        public QuestionsMasterDetails()
        {
            SetCurrentValue(StepItemsListProperty, new List<StepItem>());
            // Loads the XAML markup; it must run before any named element in it is used.
            InitializeComponent();
        }

        #region StepItemsList

        /// <summary>
        /// The default List is created once as a metadata default; the constructor gives each
        /// instance its own empty list instead. StepItemListChanged changes nothing for an empty
        /// list, so ButtonSuivantEnabled keeps its default of true until a non-empty list is set.
        /// </summary>
        public static readonly DependencyProperty StepItemsListProperty = DependencyProperty.Register("StepItemsList", typeof(IList<StepItem>), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(new List<StepItem>(), StepItemListChanged));

        /// <summary>
        /// Name string matching the registration above, for code that refers to the property by
        /// name; the other PropertyName constants follow the same rule.
        /// </summary>
        public const string StepItemsListPropertyName = "StepItemsList";

        public IList<StepItem> StepItemsList
        {
            get { return (IList<StepItem>)GetValue(StepItemsListProperty); }
            set { SetValue(StepItemsListProperty, value); }
        }

        /// <summary>
        /// WPF runs this only when the property gets a different value. Adding to or removing from
        /// the same list, or later toggling a question's Visibility or Obligatoire, does not
        /// re-evaluate the buttons; a new list must be assigned for that.
        /// </summary>
        private static void StepItemListChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            QuestionsMasterDetails question = (QuestionsMasterDetails)d;
            // A null or empty list leaves ButtonSuivantEnabled and ToolTipEnabled as they were,
            // since neither branch runs.
            if (question.StepItemsList != null && question.StepItemsList.Any())
            {
                //Si au moins une question obligatoire est visible alors on désactive le bouton suivant
                if (question.StepItemsList.Select(step => step.StepQuestionsDetail).SelectMany(sqd => sqd.ListQuestions).Any(q => q.Obligatoire && q.Visibility == Visibility.Visible))
                {
                    // Example: with two steps, where the second holds one Obligatoire question
                    // that is Visible, Any is true, so the next button goes off and the tooltip
                    // on. If that question were Collapsed or Hidden, or not Obligatoire, the else
                    // branch would turn the button on and the tooltip off.
                    question.ButtonSuivantEnabled = false;
                    question.ToolTipEnabled = true;
                }
                else
                {
                    // This callback always sets the two flags as opposites of each other.
                    question.ButtonSuivantEnabled = true;
                    question.ToolTipEnabled = false;
                }
            }
        }
        #endregion

        #region SelectedStepItem

        /// <summary>
        /// Default is null, so the first assigned step reaches ChangedStepItem with a null old
        /// value.
        /// </summary>
        public static readonly DependencyProperty SelectedStepItemProperty = DependencyProperty.Register("SelectedStepItem", typeof(StepItem), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(default(StepItem), ChangedStepItem));

        public const string SelectedStepItemPropertyName = "SelectedStepItem";

        public StepItem SelectedStepItem
        {
            get { return (StepItem)GetValue(SelectedStepItemProperty); }
            set
            {
                SetValue(SelectedStepItemProperty, value);
            }
        }

        /// <summary>
        /// WPF calls this only when the new value differs from the old one, so reassigning the same
        /// step raises nothing. Either argument may be null, for instance when the selection is
        /// cleared.
        /// </summary>
        private static void ChangedStepItem(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            QuestionsMasterDetails q = (QuestionsMasterDetails)d;
            StepItem oldItem = (StepItem)e.OldValue;
            StepItem newItem = (StepItem)e.NewValue;
            // The event is static: subscribers hear changes from every instance of the control and
            // get no reference to the one that changed. With no subscriber, the flag is not
            // touched at all.
            if (StepItemChangedEvent != null)
            {
                // Handlers run while StepChanging1 is false. It becomes true after they return and
                // stays true until the next raised change; if a handler throws, the flag is left
                // false.
                q.StepChanging1 = false;
                StepItemChangedEvent(oldItem, newItem);
                q.StepChanging1 = true;
            }
        }
        #endregion

        #region LabelNextButton
        public static readonly DependencyProperty LabelNextButtonProperty = DependencyProperty.Register("LabelNextButton", typeof(string), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(string.Empty));

        public const string LabelNextButtonPropertyName = "LabelNextButton";

        public string LabelNextButton
        {
            get { return (string)GetValue(LabelNextButtonProperty); }
            set { SetValue(LabelNextButtonProperty, value); }
        }
        #endregion

        #region CommandNextButton
        public static readonly DependencyProperty CommandNextButtonProperty = DependencyProperty.Register("CommandNextButton", typeof(ICommand), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(null));

        public const string CommandNextButtonPropertyName = "CommandNextButton";

        public ICommand CommandNextButton
        {
            get { return (ICommand)GetValue(CommandNextButtonProperty); }
            set { SetValue(CommandNextButtonProperty, value); }
        }
        #endregion

        #region ButtonSuivantEnabled

        /// <summary>
        /// Defaults to true. StepItemListChanged overwrites it each time a non-empty list is
        /// assigned, so a value set before that is replaced.
        /// </summary>
        public static readonly DependencyProperty ButtonSuivantEnabledProperty = DependencyProperty.Register("ButtonSuivantEnabled", typeof(bool), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(true));

        public const string ButtonSuivantEnabledPropertyName = "ButtonSuivantEnabled";

        public bool ButtonSuivantEnabled
        {
            get { return (bool)GetValue(ButtonSuivantEnabledProperty); }
            set { SetValue(ButtonSuivantEnabledProperty, value); }
        }

        #endregion

        #region ToolTipEnabled

        /// <summary>
        /// Also defaults to true, so before any list is assigned this and ButtonSuivantEnabled are
        /// both true, a pair the list callback never produces.
        /// </summary>
        public static readonly DependencyProperty ToolTipEnabledProperty = DependencyProperty.Register("ToolTipEnabled", typeof(bool), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(true));

        public const string ToolTipEnabledPropertyName = "ToolTipEnabled";

        public bool ToolTipEnabled
        {
            get { return (bool)GetValue(ToolTipEnabledProperty); }
            set { SetValue(ToolTipEnabledProperty, value); }
        }

        #endregion

        #region ButtonEtapeSuivanteEnabled

        /// <summary>
        /// Kept apart from ButtonSuivantEnabled and not changed by any code in this class; it
        /// defaults to false.
        /// </summary>
        public static readonly DependencyProperty ButtonEtapeSuivanteEnabledProperty = DependencyProperty.Register("ButtonEtapeSuivanteEnabled", typeof(bool), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(false));


        public const string ButtonEtapeSuivanteEnabledPropertyName = "ButtonEtapeSuivanteEnabled";

        public bool ButtonEtapeSuivanteEnabled
        {
            get { return (bool)GetValue(ButtonEtapeSuivanteEnabledProperty); }
            set { SetValue(ButtonEtapeSuivanteEnabledProperty, value); }
        }

        #endregion

        #region ButtonEtapeSuivanteVisibility
        public static readonly DependencyProperty ButtonEtapeSuivanteVisibilityProperty = DependencyProperty.Register("ButtonEtapeSuivanteVisibility", typeof(Visibility), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(Visibility.Visible));


        public const string ButtonEtapeSuivanteVisibilityPropertyName = "ButtonEtapeSuivanteVisibility";

        public Visibility ButtonEtapeSuivanteVisibility
        {
            get { return (Visibility)GetValue(ButtonEtapeSuivanteVisibilityProperty); }
            set { SetValue(ButtonEtapeSuivanteVisibilityProperty, value); }
        }


        #endregion


        #region BtSuivantText

        public static readonly DependencyProperty BtSuivantTextProperty = DependencyProperty.Register("BtSuivantText", typeof(string), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(string.Empty));

        public const string BtSuivantTextPropertyName = "BtSuivantText";

        public string BtSuivantText
        {
            get { return (string)GetValue(BtSuivantTextProperty); }
            set { SetValue(BtSuivantTextProperty, value); }
        }

        #endregion

        #region BtPrecedentVisibility

        /// <summary>
        /// The previous button starts Collapsed, while ButtonEtapeSuivanteVisibility defaults to
        /// Visible.
        /// </summary>
        public static readonly DependencyProperty BtPrecedentVisibilityProperty = DependencyProperty.Register("BtPrecedentVisibility", typeof(Visibility), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(Visibility.Collapsed));


        public const string BtPrecedentVisibilityPropertyName = "BtPrecedentVisibility";

        public Visibility BtPrecedentVisibility
        {
            get { return (Visibility)GetValue(BtPrecedentVisibilityProperty); }
            set { SetValue(BtPrecedentVisibilityProperty, value); }
        }


        #endregion

        #region CommandPreviousButton

        public static readonly DependencyProperty CommandPreviousButtonProperty = DependencyProperty.Register("CommandPreviousButton", typeof(ICommand), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(null));

        public const string CommandPreviousButtonPropertyName = "CommandPreviousButton";

        public ICommand CommandPreviousButton
        {
            get { return (ICommand)GetValue(CommandPreviousButtonProperty); }
            set { SetValue(CommandPreviousButtonProperty, value); }
        }

        #endregion

        #region ButtonPrecedentEnabled

        public static readonly DependencyProperty ButtonPrecedentEnabledProperty = DependencyProperty.Register("ButtonPrecedentEnabled", typeof(bool), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(true));


        public const string ButtonPrecedentEnabledPropertyName = "ButtonPrecedentEnabled";

        public bool ButtonPrecedentEnabled
        {
            get { return (bool)GetValue(ButtonPrecedentEnabledProperty); }
            set { SetValue(ButtonPrecedentEnabledProperty, value); }
        }

        #endregion

        #region BtPrecedentContent

        public static readonly DependencyProperty BtPrecedentContentProperty = DependencyProperty.Register("BtPrecedentContent", typeof(string), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(string.Empty));

        public const string BtPrecedentContentPropertyName = "BtPrecedentContent";

        public string BtPrecedentContent
        {
            get { return (string)GetValue(BtPrecedentContentProperty); }
            set { SetValue(BtPrecedentContentProperty, value); }
        }

        #endregion


        #region BtNextWidth

        /// <summary>
        /// Width in device-independent units; both navigation buttons default to 240.
        /// </summary>
        public static readonly DependencyProperty BtNextWidthProperty = DependencyProperty.Register("BtNextWidth", typeof(double), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata((double)240));

        public const string BtNextWidthPropertyName = "BtNextWidth";

        public double BtNextWidth
        {
            get { return (double)GetValue(BtNextWidthProperty); }
            set { SetValue(BtNextWidthProperty, value); }
        }

        #endregion

        #region BtNextIcon

        public static readonly DependencyProperty BtNextIconProperty = DependencyProperty.Register("BtNextIcon", typeof(string), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata("\uF0DA"));

        public const string BtNextIconPropertyName = "BtNextIcon";

        public string BtNextIcon
        {
            get { return (string)GetValue(BtNextIconProperty); }
            set { SetValue(BtNextIconProperty, value); }
        }

        #endregion

        #region BtPreviousWidth

        public static readonly DependencyProperty BtPreviousWidthProperty = DependencyProperty.Register("BtPreviousWidth", typeof(double), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata((double)240));

        public const string BtPreviousWidthPropertyName = "BtPreviousWidth";

        public double BtPreviousWidth
        {
            get { return (double)GetValue(BtPreviousWidthProperty); }
            set { SetValue(BtPreviousWidthProperty, value); }
        }

        #endregion

        #region BtPreviousIcon

        public static readonly DependencyProperty BtPreviousIconProperty = DependencyProperty.Register("BtPreviousIcon", typeof(string), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata("\uF0D9"));

        public const string BtPreviousIconPropertyName = "BtPreviousIcon";

        public string BtPreviousIcon
        {
            get { return (string)GetValue(BtPreviousIconProperty); }
            set { SetValue(BtPreviousIconProperty, value); }
        }

        #endregion

        #region BtNavigationFontFamily

        /// <summary>
        /// This static default is read from Application.Current.Resources when the type is first
        /// initialised, so Application.Current must exist by then. A missing key yields a null
        /// default font rather than an error, because casting null to a reference type succeeds.
        /// </summary>
        public static readonly DependencyProperty BtNavigationFontFamilyProperty = DependencyProperty.Register("BtNavigationFontFamily", typeof(FontFamily), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata((FontFamily)Application.Current.Resources["PoliceSecondaireBold"]));

        public const string BtNavigationFontFamilyPropertyName = "BtNavigationFontFamily";

        public FontFamily BtNavigationFontFamily
        {
            get { return (FontFamily)GetValue(BtNavigationFontFamilyProperty); }
            set { SetValue(BtNavigationFontFamilyProperty, value); }
        }

        #endregion

        #region BtNavigationCornerRadius

        public static readonly DependencyProperty BtNavigationCornerRadiusProperty = DependencyProperty.Register("BtNavigationCornerRadius", typeof(CornerRadius), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(new CornerRadius(5)));

        public const string BtNavigationCornerRadiusPropertyName = "BtNavigationCornerRadius";

        public CornerRadius BtNavigationCornerRadius
        {
            get { return (CornerRadius)GetValue(BtNavigationCornerRadiusProperty); }
            set { SetValue(BtNavigationCornerRadiusProperty, value); }
        }

        #endregion

        #region BtPreviousHover

        /// <summary>
        /// Read at the same moment as the font default, but here the resource is unboxed to Color,
        /// so a missing key throws during type initialisation and no instance can be created. The
        /// brush is built once and shared by every instance that keeps the default; the other brush
        /// defaults below work the same way.
        /// </summary>
        public static readonly DependencyProperty BtPreviousHoverProperty = DependencyProperty.Register("BtPreviousHover", typeof(Brush), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(new SolidColorBrush((Color)Application.Current.Resources["ColorTorverenBleuVert400"])));

        public const string BtPreviousHoverPropertyName = "BtPreviousHover";

        public Brush BtPreviousHover
        {
            get { return (Brush)GetValue(BtPreviousHoverProperty); }
            set { SetValue(BtPreviousHoverProperty, value); }
        }

        #endregion

        #region BtNextHover

        public static readonly DependencyProperty BtNextHoverProperty = DependencyProperty.Register("BtNextHover", typeof(Brush), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(new SolidColorBrush((Color)Application.Current.Resources["ColorTorverenBleuVert400"])));

        public const string BtNextHoverPropertyName = "BtNextHover";

        public Brush BtNextHover
        {
            get { return (Brush)GetValue(BtNextHoverProperty); }
            set { SetValue(BtNextHoverProperty, value); }
        }

        #endregion

        #region ButtonsVisibility

        public static readonly DependencyProperty ButtonsVisibilityProperty = DependencyProperty.Register("ButtonsVisibility", typeof(Visibility), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(Visibility.Visible));

        public const string ButtonsVisibilityPropertyName = "ButtonsVisibility";

        public Visibility ButtonsVisibility
        {
            get { return (Visibility)GetValue(ButtonsVisibilityProperty); }
            set { SetValue(ButtonsVisibilityProperty, value); }
        }

        #endregion

        #region VisibilityBoutonDelegation

        public static readonly DependencyProperty VisibilityBoutonDelegationProperty = DependencyProperty.Register("VisibilityBoutonDelegation", typeof(Visibility), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(Visibility.Visible));

        public const string VisibilityBoutonDelegationPropertyName = "VisibilityBoutonDelegation";

        public Visibility VisibilityBoutonDelegation
        {
            get { return (Visibility)GetValue(VisibilityBoutonDelegationProperty); }
            set { SetValue(VisibilityBoutonDelegationProperty, value); }
        }

        #endregion

        #region BtPreviousBackground

        public static readonly DependencyProperty BtPreviousBackgroundProperty = DependencyProperty.Register("BtPreviousBackground", typeof(Brush), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(new SolidColorBrush((Color)Application.Current.Resources["ColorTorverenBleuVert"])));

        public const string BtPreviousBackgroundPropertyName = "BtPreviousBackground";

        public Brush BtPreviousBackground
        {
            get { return (Brush)GetValue(BtPreviousBackgroundProperty); }
            set { SetValue(BtPreviousBackgroundProperty, value); }
        }

        #endregion

        #region BtNextBackground

        public static readonly DependencyProperty BtNextBackgroundProperty = DependencyProperty.Register("BtNextBackground", typeof(Brush), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(new SolidColorBrush((Color)Application.Current.Resources["ColorTorverenBleuVert"])));

        public const string BtNextBackgroundPropertyName = "BtNextBackground";

        public Brush BtNextBackground
        {
            get { return (Brush)GetValue(BtNextBackgroundProperty); }
            set { SetValue(BtNextBackgroundProperty, value); }
        }

        #endregion

        #region BtPreviousForeground

        public static readonly DependencyProperty BtPreviousForegroundProperty = DependencyProperty.Register("BtPreviousForeground", typeof(Brush), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(new SolidColorBrush((Color)Application.Current.Resources["ColorTorverenBlanc"])));

        public const string BtPreviousForegroundPropertyName = "BtPreviousForeground";

        public Brush BtPreviousForeground
        {
            get { return (Brush)GetValue(BtPreviousForegroundProperty); }
            set { SetValue(BtPreviousForegroundProperty, value); }
        }

        #endregion

        #region BtNextForeground

        public static readonly DependencyProperty BtNextForegroundProperty = DependencyProperty.Register("BtNextForeground", typeof(Brush), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(new SolidColorBrush((Color)Application.Current.Resources["ColorTorverenBlanc"])));

        public const string BtNextForegroundPropertyName = "BtNextForeground";

        public Brush BtNextForeground
        {
            get { return (Brush)GetValue(BtNextForegroundProperty); }
            set { SetValue(BtNextForegroundProperty, value); }
        }

        #endregion

        #region BtPreviousBorderBrush

        public static readonly DependencyProperty BtPreviousBorderBrushProperty = DependencyProperty.Register("BtPreviousBorderBrush", typeof(Brush), typeof(QuestionsMasterDetails),
            new UIPropertyMetadata(new SolidColorBrush((Color)Application.Current.Resources["ColorTorverenBleuVert"])));

        public const string BtPreviousBorderBrushPropertyName = "BtPreviousBorderBrush";

        public Brush BtPreviousBorderBrush
        {
            get { return (Brush)GetValue(BtPreviousBorderBrushProperty); }
            set { SetValue(BtPreviousBorderBrushProperty, value); }
        }
        #endregion



        /// <summary>
        /// Signature of StepItemChangedEvent; either argument may be null.
        /// </summary>
        public delegate void StepItemChangedDelegate(StepItem oldStepItem, StepItem newStepItem);
        public static event StepItemChangedDelegate StepItemChangedEvent;


        /// <summary>
        /// Public access to StepChanging; a value written from outside is replaced at the next
        /// raised step change.
        /// </summary>
        public bool StepChanging1 { get => StepChanging; set => StepChanging = value; }


    }
}
