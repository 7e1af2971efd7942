/*
 * Presents a clickable box with a label as a yes/no questionnaire answer, kept in step both ways
 * with the inherited Result string. Text arriving in Result ("true"/"false" in any case, or
 * "oui"/"non") is parsed by ResultPropertyChanged and pushed into IsChecked. Every real change of
 * IsChecked runs ApplyStyle, which sets CocheVisibility, recolours the border and writes "true" or
 * "false" back into Result. The Border reference is only captured when its Loaded event fires, so
 * Border_Loaded reapplies the style once it is known. The mouse handlers toggle IsChecked unless
 * EnLectureSeule is set, and switch the border between the hover, active and inactive brushes.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Input;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
    /// <summary>
    /// Interaction logic for QuestionCaseACocher.xaml
    /// </summary>
    public partial class QuestionCaseACocher : QuestionBase
    {
        #region Fields

        /// <summary>
        /// Bordure de la case à cocher
        /// </summary>
        private Border Border;

        /// <summary>
        /// Taille de la police du texte
        /// </summary>
        public const string TexteFontSizePropertyName = "TexteFontSize";

        /// <summary>
        /// Taille de la police du texte
        /// </summary>
        public static readonly DependencyProperty TexteFontSizeProperty =
            DependencyProperty.Register(
                TexteFontSizePropertyName,
                typeof(double),
                typeof(QuestionCaseACocher),
                new UIPropertyMetadata((double)Application.Current.Resources["TaillePoliceGrande"]));

        /// <summary>
        /// Famille de la police du texte
        /// </summary>
        public const string TexteFontFamilyPropertyName = "TexteFontFamily";

        /// <summary>
        /// Police du texte
        /// </summary>
        public static readonly DependencyProperty TexteFontFamilyProperty =
            DependencyProperty.Register(
                TexteFontFamilyPropertyName,
                typeof(FontFamily),
                typeof(QuestionCaseACocher),
                new UIPropertyMetadata((FontFamily)Application.Current.Resources["PoliceDemi"]));

        /// <summary>
        /// Indicateur de lecture seule
        /// </summary>
        public const string EnLectureSeulePropertyName = "EnLectureSeule";

        /// <summary>
        /// Référence à la dependency property EnLectureSeule
        /// </summary>
        public static readonly DependencyProperty EnLectureSeuleProperty =
            DependencyProperty.Register(
                EnLectureSeulePropertyName,
                typeof(bool),
                typeof(QuestionCaseACocher),
                new UIPropertyMetadata(false));

        /// <summary>
        /// Coche (par défaut le symbole check)
        /// </summary>
        public const string CochePropertyName = "Coche";

        /// <summary>
        /// Référence à la dependency property Coche
        /// </summary>
        public static readonly DependencyProperty CocheProperty =
            DependencyProperty.Register(
                CochePropertyName,
                typeof(string),
                typeof(QuestionCaseACocher),
                new UIPropertyMetadata("✔"));

        /// <summary>
        /// Couleur de la bordure active
        /// </summary>
        public const string ActiveBorderBrushPropertyName = "ActiveBorderBrush";

        /// <summary>
        /// Référence à la dependency property ActiveBorderBrush
        /// </summary>
        public static readonly DependencyProperty ActiveBorderBrushProperty =
            DependencyProperty.Register(
                ActiveBorderBrushPropertyName,
                typeof(Brush),
                typeof(QuestionCaseACocher),
                new UIPropertyMetadata(Brushes.White));


        /// <summary>
        /// Couleur de la bordure au survol
        /// </summary>
        public const string HoverBorderBrushPropertyName = "HoverBorderBrush";

        /// <summary>
        /// Référence à la dependency property HoverBorderBrush
        /// </summary>
        public static readonly DependencyProperty HoverBorderBrushProperty =
            DependencyProperty.Register(
                HoverBorderBrushPropertyName,
                typeof(Brush),
                typeof(QuestionCaseACocher),
                new UIPropertyMetadata(Brushes.White));

        /// <summary>
        /// Couleur de la bordure au repos
        /// </summary>
        public const string InactiveBorderBrushPropertyName = "InactiveBorderBrush";

        /// <summary>
        /// Référence à la dependency property InactiveBorderBrush
        /// </summary>
        public static readonly DependencyProperty InactiveBorderBrushProperty =
            DependencyProperty.Register(
                InactiveBorderBrushPropertyName,
                typeof(Brush),
                typeof(QuestionCaseACocher),
                new UIPropertyMetadata(Brushes.White));

        /// <summary>
        /// Hauteur case à cocher
        /// </summary>
        public const string CaseACocherHeightPropertyName = "CaseACocherHeight";

        /// <summary>
        /// Référence à la dependency property CaseACocherHeight
        /// </summary>
        public static readonly DependencyProperty CaseACocherHeightProperty =
            DependencyProperty.Register(
                CaseACocherHeightPropertyName,
                typeof(double),
                typeof(QuestionCaseACocher),
                new UIPropertyMetadata(0.0));

        /// <summary>
        /// Largeur case à cocher
        /// </summary>
        public const string CaseACocherWidthPropertyName = "CaseACocherWidth";

        /// <summary>
        /// Référence à la dependency property CaseACocherWidth
        /// </summary>
        public static readonly DependencyProperty CaseACocherWidthProperty =
            DependencyProperty.Register(
                CaseACocherWidthPropertyName,
                typeof(double),
                typeof(QuestionCaseACocher),
                new UIPropertyMetadata(0.0));

        /// <summary>
        /// Couleur de fond de la case cochée
        /// </summary>
        public const string CaseACocherBackgroundCheckedPropertyName = "CaseACocherBackgroundChecked";

        /// <summary>
        /// Référence à la dependency property CaseACocherBackgroundChecked
        /// </summary>
        public static readonly DependencyProperty CaseACocherBackgroundCheckedProperty =
            DependencyProperty.Register(
                CaseACocherBackgroundCheckedPropertyName,
                typeof(Brush),
                typeof(QuestionCaseACocher),
                new UIPropertyMetadata(Brushes.Transparent));

        /// <summary>
        /// Couleur de fond de la case non cochée
        /// </summary>
        public const string CaseACocherBackgroundNotCheckedPropertyName = "CaseACocherBackgroundNotChecked";

        /// <summary>
        /// Référence à la dependency property CaseACocherBackgroundNotCheckedProperty
        /// </summary>
        public static readonly DependencyProperty CaseACocherBackgroundNotCheckedProperty =
            DependencyProperty.Register(
                CaseACocherBackgroundNotCheckedPropertyName,
                typeof(Brush),
                typeof(QuestionCaseACocher),
                new UIPropertyMetadata(Brushes.Transparent));

        /// <summary>
        /// Largeur max de la zone de texte
        /// </summary>
        public const string LibelleTbMaxWidthPropertyName = "LibelleTbMaxWidth";

        /// <summary>
        /// Référence à la dependency property LibelleTbMaxWidth
        /// </summary>
        public static readonly DependencyProperty LibelleTbMaxWidthProperty =
            DependencyProperty.Register(
                LibelleTbMaxWidthPropertyName,
                typeof(double),
                typeof(QuestionCaseACocher),
                new UIPropertyMetadata(0.0));

        /// <summary>
        /// IsChecked
        /// </summary>
        public const string IsCheckedPropertyName = "IsChecked";

        /// <summary>
        /// Référence à la dependency property IsChecked
        /// </summary>
        public static readonly DependencyProperty IsCheckedProperty =
            DependencyProperty.Register(
                IsCheckedPropertyName,
                typeof(bool),
                typeof(QuestionCaseACocher),
                new UIPropertyMetadata(false, new PropertyChangedCallback(SetChange)));

        /// <summary>
        /// CocheVisibility
        /// </summary>
        public const string CocheVisibilityPropertyName = "CocheVisibility";

        /// <summary>
        /// Référence à la dependency property CocheVisibility
        /// </summary>
        public static readonly DependencyProperty CocheVisibilityProperty =
            DependencyProperty.Register(
                CocheVisibilityPropertyName,
                typeof(bool),
                typeof(QuestionCaseACocher),
                new UIPropertyMetadata(false));

        /// <summary>
        /// Texte
        /// </summary>
        public const string TextePropertyName = "Texte";

        /// <summary>
        /// Référence à la dependency property Texte
        /// </summary>
        public static readonly DependencyProperty TexteProperty =
            DependencyProperty.Register(
                TextePropertyName,
                typeof(string),
                typeof(QuestionCaseACocher),
                 new UIPropertyMetadata(string.Empty));

        /// <summary>
        /// Marge du texte
        /// </summary>
        public const string MarginQuestionPropertyName = "MarginQuestion";

        /// <summary>
        /// MarginQuestion
        /// </summary>
        public static readonly DependencyProperty MarginQuestionProperty =
            DependencyProperty.Register(
                MarginQuestionPropertyName,
                typeof(Thickness),
                typeof(QuestionCaseACocher),
                new UIPropertyMetadata(new Thickness(0)));

        #endregion

        #region Properties

        /// <summary>
        /// La taille de la police du texte [double]
        /// </summary>
        public double TexteFontSize
        {
            // The default comes from the application resource TaillePoliceGrande. It is read once,
            // when the type's static fields are initialised, so later changes to that resource do
            // not change the default. The unboxing cast needs the resource to hold a double.
            get { return (double)GetValue(TexteFontSizeProperty); }
            set { SetValue(TexteFontSizeProperty, value); }
        }

        /// <summary>
        /// La police du texte [FontFamily]
        /// </summary>
        public FontFamily TexteFontFamily
        {
            // The default is the application resource PoliceDemi, read once at type
            // initialisation, like TexteFontSize.
            get { return (FontFamily)GetValue(TexteFontFamilyProperty); }
            set { SetValue(TexteFontFamilyProperty, value); }
        }

        /// <summary>
        /// Indicateur de lecture seule [bool]
        /// </summary>
        public bool EnLectureSeule
        {
            // Only Border_MouseDown checks this flag, so it blocks clicks but not IsChecked or
            // Result being set by code or by binding.
            get { return (bool)GetValue(EnLectureSeuleProperty); }
            set { SetValue(EnLectureSeuleProperty, value); }
        }

        /// <summary>
        /// Coche [string]
        /// </summary>
        public string Coche
        {
            get { return (string)GetValue(CocheProperty); }
            set { SetValue(CocheProperty, value); }
        }

        /// <summary>
        /// La couleur de la bordure acive [Brush] 
        /// </summary>
        public Brush ActiveBorderBrush
        {
            // Used as the border colour while checked, both by ApplyStyle and when the mouse
            // leaves the box.
            get { return (Brush)GetValue(ActiveBorderBrushProperty); }
            set { SetValue(ActiveBorderBrushProperty, value); }
        }

        /// <summary>
        /// La couleur de la bordure au mouse hover [Brush]
        /// </summary>
        public Brush HoverBorderBrush
        {
            // Border_MouseEnter applies this brush only when it is not the very Brushes.White
            // instance used as the default. The test compares references, so a separately created
            // white brush still counts as set.
            get { return (Brush)GetValue(HoverBorderBrushProperty); }
            set { SetValue(HoverBorderBrushProperty, value); }
        }

        /// <summary>
        /// La couleur de la bordure au repos [Brush] 
        /// </summary>
        public Brush InactiveBorderBrush
        {
            // Used as the border colour while unchecked, both by ApplyStyle and when the mouse
            // leaves the box.
            get { return (Brush)GetValue(InactiveBorderBrushProperty); }
            set { SetValue(InactiveBorderBrushProperty, value); }
        }

        /// <summary>
        /// La hauteur de la case à cocher [double]
        /// </summary>
        public double CaseACocherHeight
        {
            get { return (double)GetValue(CaseACocherHeightProperty); }
            set { SetValue(CaseACocherHeightProperty, value); }
        }

        /// <summary>
        /// La largeur de la case à cocher [double]
        /// </summary>
        public double CaseACocherWidth
        {
            get { return (double)GetValue(CaseACocherWidthProperty); }
            set { SetValue(CaseACocherWidthProperty, value); }
        }

        /// <summary>
        /// La couleur lorsque elle est cochée [Brush]
        /// </summary>
        public Brush CaseACocherBackgroundChecked
        {
            // ApplyStyle puts this into the Border background when checked, once the Border has
            // loaded.
            get { return (Brush)GetValue(CaseACocherBackgroundCheckedProperty); }
            set { SetValue(CaseACocherBackgroundCheckedProperty, value); }
        }

        /// <summary>
        /// La couleur lorsque elle est non cochée [Brush] 
        /// </summary>
        public Brush CaseACocherBackgroundNotChecked
        {
            // ApplyStyle puts this into the Border background when unchecked, once the Border has
            // loaded.
            get { return (Brush)GetValue(CaseACocherBackgroundNotCheckedProperty); }
            set { SetValue(CaseACocherBackgroundNotCheckedProperty, value); }
        }

        /// <summary>
        /// La largeur max de la zone de texte [double]
        /// </summary>
        public double LibelleTbMaxWidth
        {
            // Zero, the default, keeps the template's own width. Any other value is copied to the
            // Width of the template child LibelleTb, but only in OnApplyTemplate, so changing it
            // after the template is applied has no effect.
            get { return (double)GetValue(LibelleTbMaxWidthProperty); }
            set { SetValue(LibelleTbMaxWidthProperty, value); }
        }

        /// <summary>
        /// Apply template event
        /// </summary>
        public override void OnApplyTemplate()
        {
            // The base template is applied first so that GetTemplateChild can find LibelleTb. The
            // cast with "as" gives null if that child is missing or is not a TextBlock, and
            // setting Width then throws.
            base.OnApplyTemplate();

            // override the max width of the text box
            if (LibelleTbMaxWidth != 0)
            {
                ((this.GetTemplateChild("LibelleTb")) as TextBlock).Width = LibelleTbMaxWidth;
            }
        }

        /// <summary>
        /// Check
        /// </summary>
        public bool IsChecked
        {
            // WPF only invokes SetChange when the stored value actually differs, so assigning the
            // current value does not rerun ApplyStyle or rewrite Result.
            get { return (bool)GetValue(IsCheckedProperty); }
            set { SetValue(IsCheckedProperty, value); }
        }

        /// <summary>
        /// Applique le style lorsque la case est cochée ou décochée
        /// </summary>
        private static void SetChange(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            // IsCheckedProperty is registered with this owner type, so d is always an instance of
            // this class here.
            QuestionCaseACocher chkBox = d as QuestionCaseACocher;
            chkBox.ApplyStyle();
        }

        /// <summary>
        /// CocheVisibility
        /// </summary>
        public bool CocheVisibility
        {
            // Derived from IsChecked: ApplyStyle overwrites any value set directly the next time
            // it runs.
            get { return (bool)GetValue(CocheVisibilityProperty); }
            set { SetValue(CocheVisibilityProperty, value); }
        }

        /// <summary>
        /// Texte
        /// </summary>
        public string Texte
        {
            get { return (string)GetValue(TexteProperty); }
            set { SetValue(TexteProperty, value); }
        }

        /// <summary>
        /// Marge du texte [Thickness]
        /// </summary>
        public Thickness MarginQuestion
        {
            get { return (Thickness)GetValue(MarginQuestionProperty); }
            set { SetValue(MarginQuestionProperty, value); }
        }

        #endregion

        #region Constructeurs

        /// <summary>
        /// Constructeur par défaut
        /// </summary>
        public QuestionCaseACocher()
        {
            // Builds the XAML tree. The Border field stays null until Border_Loaded runs, which is
            // why ApplyStyle checks it for null.
            InitializeComponent();
        }

        /// <summary>
        /// Constructeur statique
        /// </summary>
        static QuestionCaseACocher()
        {
            // For this type only, Result defaults to an empty string, binds two-way by default and
            // gets ResultPropertyChanged. A bound answer can therefore drive the check box, and
            // clicks flow back to the source.
            QuestionBase.ResultProperty.OverrideMetadata(typeof(QuestionCaseACocher), new FrameworkPropertyMetadata(string.Empty,
                FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, new PropertyChangedCallback(ResultPropertyChanged)));
        }

        /// <summary>
        /// Translates incoming Result text into IsChecked. Text that is null, empty or not
        /// recognised leaves IsChecked as it was, and Result keeps that text.
        /// </summary>
        private static void ResultPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var questionChkBox = (QuestionCaseACocher)d;
            // The null-conditional ToString means a null Result is treated like an empty one and
            // is ignored.
            if (!string.IsNullOrEmpty(e.NewValue?.ToString()))
            {
                // bool.TryParse accepts "true" or "false" in any case, with surrounding spaces. On
                // failure it leaves b false and success false, which the French words below may
                // still override.
                bool success = bool.TryParse(e.NewValue.ToString(), out bool b);

                // ToLower uses the current culture, so "OUI" and "Oui" also count as true.
                if (e.NewValue.ToString().ToLower() == "oui")
                {
                    b = true;
                    success = true;
                }
                else if (e.NewValue.ToString().ToLower() == "non")
                {
                    b = false;
                    success = true;
                }

                // Example: Result "Non" while checked gives b false. IsChecked changes, so
                // ApplyStyle writes "false" into Result. That re-enters this method, parses
                // "false" and assigns false again, which is no change, so the loop ends. If the
                // box was already unchecked, Result stays "Non" and is not rewritten as "false".
                if (success)
                {
                    questionChkBox.IsChecked = b;
                }
            }
        }
        #endregion

        #region XAML Methods

        /// <summary>
        /// Souris sur le border
        /// </summary>
        private void Border_MouseEnter(object sender, MouseEventArgs e)
        {
            // Only the border colour changes on hover; the checked state and the background stay
            // as they are.
            if (HoverBorderBrush != Brushes.White)
            {
                Border.BorderBrush = HoverBorderBrush;
            }
        }

        /// <summary>
        /// Souris quitte le border
        /// </summary>
        private void Border_MouseLeave(object sender, MouseEventArgs e)
        {
            // Restores the colour that matches the current state, because hovering may have
            // replaced it.
            if (!IsChecked)
            {
                Border.BorderBrush = InactiveBorderBrush;
            }
            else
            {
                Border.BorderBrush = ActiveBorderBrush;
            }
        }

        /// <summary>
        /// Clic sur le case à cocher
        /// </summary>
        private void Border_MouseDown(object sender, MouseButtonEventArgs e)
        {
            // In read-only mode a click does nothing, but the hover colours still change.
            if (!EnLectureSeule)
            {
                // Flipping the value runs SetChange, then ApplyStyle, which also rewrites Result,
                // so one click updates the look and the bound answer together.
                IsChecked = !IsChecked;
            }
        }

        /// <summary>
        /// Makes the visuals and Result follow IsChecked. It is called from SetChange on every
        /// change.
        /// </summary>
        private void ApplyStyle()
        {
            if (IsChecked)
            {
                CocheVisibility = true;
                // Before Border_Loaded the border is not known yet, so only CocheVisibility and
                // Result are updated; the colours are applied on load.
                if (Border != null)
                {
                    Border.BorderBrush = ActiveBorderBrush;
                    Border.Background = CaseACocherBackgroundChecked;
                }

                // bool.TrueString is "True", so Result receives "true" in lower case.
                // ResultPropertyChanged parses that back to the same value, so no further change
                // is triggered.
                Result = bool.TrueString.ToLower();
            }
            else
            {
                CocheVisibility = false;
                if (Border != null)
                {
                    Border.BorderBrush = InactiveBorderBrush;
                    Border.Background = CaseACocherBackgroundNotChecked;
                }

                // Gives "false" in lower case, the same way as the checked branch.
                Result = bool.FalseString.ToLower();
            }
        }

        /// <summary>
        /// Fonction appelée au chargement
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Border_Loaded(object sender, RoutedEventArgs e)
        {
            // The handler is attached to a Border in the XAML, so sender is that Border. It is
            // kept so the mouse handlers and ApplyStyle can recolour it.
            var brd = (Border)sender;
            Border = brd;
            // Applies the colours now that the Border exists, covering an IsChecked value set before
            // loading that only updated Result and CocheVisibility at the time. Result is left as it is.
            Border.BorderBrush = IsChecked ? ActiveBorderBrush : InactiveBorderBrush;
            Border.Background = IsChecked ? CaseACocherBackgroundChecked : CaseACocherBackgroundNotChecked;
        }

        #endregion
    }
}
