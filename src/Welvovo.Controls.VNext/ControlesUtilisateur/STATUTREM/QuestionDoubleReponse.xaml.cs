/*
 * A WPF user control that lays out two action buttons and an answer text box in three auto-sized
 * columns, all driven by the dependency properties declared here. The XAML binds by ElementName to
 * the control itself, so an owner sets or binds these properties directly on the control rather
 * than through its DataContext. Text typed in the box flows back into RlaSaisie on every
 * keystroke. Focus needs a set order: the text box's Loaded handler first stores the box in
 * TextBoxResult, and only after that does setting TxtResultFocused to true move keyboard focus
 * into it.
 */
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace Welvovo.Controls.VNext.ControlesUtilisateur.STATUTREM
{
    /// <summary:> Logique d'interaction pour QuestionDoubleReponse.xaml</summary>
    public partial class QuestionDoubleReponse : UserControl
    {
        #region Constructeur
        /// <summary:> Constructeur par défaut</summary>
        public QuestionDoubleReponse()
        {
            // Builds the XAML tree and wires txtResult_Loaded and TextBox_KeyDown; until it runs
            // the named elements are null. Because the bindings use ElementName on the control,
            // they resolve against the dependency properties below and ignore whatever DataContext
            // the owner supplies.
            InitializeComponent();
        }
        #endregion

        #region Dependency properties

        /// <summary:> Dependency property de la largeur du textblock d'intitulé.</summary>
        public static readonly DependencyProperty WidthTextBoxIntituleProperty =
            DependencyProperty.Register("WidthTextBoxIntitule", typeof(Double), typeof(QuestionDoubleReponse),
                                        new UIPropertyMetadata((Double)0));

        /// <summary:> Fonction GET/SET de WidthTextBoxIntitule.</summary>
        public Double WidthTextBoxIntitule
        {
            // The default is written as (Double)0 because Register checks the default against the
            // registered type; a plain int 0 would be rejected and the type would fail to
            // initialize.
            get { return (Double)GetValue(WidthTextBoxIntituleProperty); }
            set { SetValue(WidthTextBoxIntituleProperty, value); }
        }
        /// <summary:> Propriété pour le nom de WidthTextBoxIntitule.</summary>
        public const string WidthTextBoxIntitulePropertyName = "WidthTextBoxIntitule";

        /// <summary:> Dependency property de la largeur de la TextBox.</summary>
        public static readonly DependencyProperty WidthTextBoxProperty =
            DependencyProperty.Register("WidthTextBox", typeof(Double), typeof(QuestionDoubleReponse),
                                        new UIPropertyMetadata((Double)0));

        /// <summary:> Fonction GET/SET de WidthTextBox.</summary>
        public Double WidthTextBox
        {
            get { return (Double)GetValue(WidthTextBoxProperty); }
            set { SetValue(WidthTextBoxProperty, value); }
        }

        /// <summary:> Propriété pour le nom de WidthTextBox.</summary>
        public const string WidthTextBoxPropertyName = "WidthTextBox";

        /// <summary:> Dependency property de la marge pour le titre de la question.</summary>
        public static readonly DependencyProperty MarginTitreQuestionProperty =
            DependencyProperty.Register("MarginTitreQuestion", typeof(Thickness), typeof(QuestionDoubleReponse),
                                        new UIPropertyMetadata(new Thickness(0)));

        /// <summary:> Fonction GET/SET de MarginTitreQuestion.</summary>
        public Thickness MarginTitreQuestion
        {
            // Applied as the Margin of the root grid, so it shifts the buttons and the text box
            // together; the default Thickness(0) adds no spacing around them.
            get { return (Thickness)GetValue(MarginTitreQuestionProperty); }
            set { SetValue(MarginTitreQuestionProperty, value); }
        }

        /// <summary:> Propriété pour le nom de MarginTitreQuestion.</summary>
        public const string MarginTitreQuestionPropertyName = "MarginTitreQuestion";

        /// <summary:> Dependency property de la TextBox des résultats</summary>
        public static readonly DependencyProperty TextBoxResultProperty =
            DependencyProperty.Register("TextBoxResult", typeof(TextBox), typeof(QuestionDoubleReponse),
                                        new UIPropertyMetadata(null));

        /// <summary:> Fonction GET/SET de TextBoxResult.</summary>
        public TextBox TextBoxResult
        {
            // Normally not set by the owner: txtResult_Loaded fills it with the real text box and
            // SetFocus reads it, so it stays null until the box has loaded.
            get { return (TextBox)GetValue(TextBoxResultProperty); }
            set { SetValue(TextBoxResultProperty, value); }
        }
        /// <summary:> Propriété pour le nom de TextBoxResult.</summary>
        public const string TextBoxResultPropertyName = "TextBoxResult";

        /// <summary:> Dependency property de la taille de la TextBox des résultats</summary>
        public static readonly DependencyProperty TextBoxSizeProperty =
            DependencyProperty.Register("TextBoxSize", typeof(int), typeof(QuestionDoubleReponse),
                                        new UIPropertyMetadata(218));

        /// <summary:> Fonction GET/SET de TextBoxSize.</summary>
        public int TextBoxSize
        {
            // Bound to the text box Width, which is a double; the binding converts the int, so the
            // default 218 gives a box 218 device-independent units wide.
            get { return (int)GetValue(TextBoxSizeProperty); }
            set { SetValue(TextBoxSizeProperty, value); }
        }
        /// <summary:> Propriété pour le nom de TextBoxSize.</summary>
        public const string TextBoxSizePropertyName = "TextBoxSize";

        /// <summary:> Dependency property de la Height de la TextBox des résultats</summary>
        public static readonly DependencyProperty TextBoxHeightProperty =
            DependencyProperty.Register("TextBoxHeight", typeof(Double), typeof(QuestionDoubleReponse),
                                        new UIPropertyMetadata(37.0));

        /// <summary:> Fonction GET/SET de TextBoxHeight.</summary>
        public Double TextBoxHeight
        {
            // Height of the answer box, 37.0 by default; the literal must be a double for the same
            // registration check that applies to the width defaults.
            get { return (Double)GetValue(TextBoxHeightProperty); }
            set { SetValue(TextBoxHeightProperty, value); }
        }
        /// <summary:> Propriété pour le nom de TextBoxHeight.</summary>
        public const string TextBoxHeightPropertyName = "TextBoxHeight";

        /// <summary:> Dependency property de la TextBoxFontSize de la TextBox des résultats</summary>
        public static readonly DependencyProperty TextBoxFontSizeProperty =
            DependencyProperty.Register("TextBoxFontSize", typeof(Double), typeof(QuestionDoubleReponse),
                                        new UIPropertyMetadata((Double)Application.Current.Resources["TaillePoliceMoyennePlus"]));

        /// <summary:> Fonction GET/SET de TextBoxFontSize.</summary>
        public Double TextBoxFontSize
        {
            // The default is read from the application resource TaillePoliceMoyennePlus once, when
            // the static field is initialized on first use of the type. An Application holding
            // that key as a Double must therefore exist by then, or the cast throws and the type
            // cannot be used; changing the resource afterwards does not change this default.
            get { return (Double)GetValue(TextBoxFontSizeProperty); }
            set { SetValue(TextBoxFontSizeProperty, value); }
        }
        /// <summary:> Propriété pour le nom de TextBoxFontSize.</summary>
        public const string TextBoxFontSizePropertyName = "TextBoxFontSize";

        /// <summary:> Dependency property du Visibility du bouton Modifier</summary>
        public static readonly DependencyProperty VisibilityBoutonModifierProperty =
            DependencyProperty.Register("VisibilityBoutonModifier", typeof(Visibility), typeof(QuestionDoubleReponse),
                                        new UIPropertyMetadata(Visibility.Visible));

        /// <summary:> Fonction GET/SET de VisibilityBoutonModifier.</summary>
        public Visibility VisibilityBoutonModifier
        {
            // Visible by default, so the Modifier button shows unless the owner hides it.
            get { return (Visibility)GetValue(VisibilityBoutonModifierProperty); }
            set { SetValue(VisibilityBoutonModifierProperty, value); }
        }
        /// <summary:> Propriété pour le nom de VisibilityBoutonModifier.</summary>
        public const string VisibilityBoutonModifierPropertyName = "VisibilityBoutonModifier";

        /// <summary:> Dependency property du Visibility du bouton Annuler</summary>
        public static readonly DependencyProperty VisibilityBoutonAnnulerProperty =
            DependencyProperty.Register("VisibilityBoutonAnnuler", typeof(Visibility), typeof(QuestionDoubleReponse),
                                        new UIPropertyMetadata(Visibility.Collapsed));

        /// <summary:> Fonction GET/SET de VisibilityBoutonAnnuler.</summary>
        public Visibility VisibilityBoutonAnnuler
        {
            // Collapsed by default, so the Annuler button is hidden until the owner shows it;
            // since its column width is Auto, a collapsed button leaves no gap.
            get { return (Visibility)GetValue(VisibilityBoutonAnnulerProperty); }
            set { SetValue(VisibilityBoutonAnnulerProperty, value); }
        }
        /// <summary:> Propriété pour le nom de VisibilityBoutonAnnuler.</summary>
        public const string VisibilityBoutonAnnulerPropertyName = "VisibilityBoutonAnnuler";

        /// <summary:> Dependency property du Visibility de la TextBox de réponse</summary>
        public static readonly DependencyProperty VisibilityRlaReconstitueProperty =
            DependencyProperty.Register("VisibilityRlaReconstitue", typeof(Visibility), typeof(QuestionDoubleReponse),
                                        new UIPropertyMetadata(Visibility.Visible));

        /// <summary:> Fonction GET/SET de VisibilityRlaReconstitue.</summary>
        public Visibility VisibilityRlaReconstitue
        {
            get { return (Visibility)GetValue(VisibilityRlaReconstitueProperty); }
            set { SetValue(VisibilityRlaReconstitueProperty, value); }
        }
        /// <summary:> Propriété pour le nom de VisibilityRlaReconstitue.</summary>
        public const string VisibilityRlaReconstituePropertyName = "VisibilityRlaReconstitue";

        /// <summary:> Dependency property de la visibilité de la réponse de l'élève.</summary>
        public static readonly DependencyProperty VisibilityRlaSaisieProperty =
            DependencyProperty.Register("VisibilityRlaSaisie", typeof(Visibility), typeof(QuestionDoubleReponse),
                                        new UIPropertyMetadata(Visibility.Collapsed));

        /// <summary:> Fonction GET/SET de VisibilityRlaSaisie.</summary>
        public Visibility VisibilityRlaSaisie
        {
            // Decides whether the answer text box shows at all. It defaults to Collapsed, so an
            // owner that never sets it sees only the buttons, and the third Auto column shrinks to
            // nothing.
            get { return (Visibility)GetValue(VisibilityRlaSaisieProperty); }
            set { SetValue(VisibilityRlaSaisieProperty, value); }
        }
        /// <summary:> Propriété pour le nom de VisibilityRlaSaisie.</summary>
        public const string VisibilityRlaSaisiePropertyName = "VisibilityRlaSaisie";

        /// <summary:> Dependency property de la propriété qui gère la modifiabilité de la réponse.</summary>
        public static readonly DependencyProperty EstModifiableProperty =
            DependencyProperty.Register("EstModifiable", typeof(bool), typeof(QuestionDoubleReponse),
                                        new UIPropertyMetadata(true));

        /// <summary:> Fonction GET/SET de EstModifiable.</summary>
        public bool EstModifiable
        {
            // Bound to the text box IsEnabled; false blocks typing and also keeps the box from
            // taking keyboard focus, so TxtResultFocused has no visible effect while it is false.
            get { return (bool)GetValue(EstModifiableProperty); }
            set { SetValue(EstModifiableProperty, value); }
        }
        /// <summary:> Propriété pour le nom de EstModifiable.</summary>
        public const string EstModifiablePropertyName = "EstModifiable";

        /// <summary:> Dependency property de la propriété qui gère le focus de la TextBox de réponse.</summary>
        public static readonly DependencyProperty TxtResultFocusedProperty =
            DependencyProperty.Register("TxtResultFocused", typeof(bool), typeof(QuestionDoubleReponse),
                                        new UIPropertyMetadata(false, SetFocus));

        /// <summary:> Fonction GET/SET de TxtResultFocused.</summary>
        public bool TxtResultFocused
        {
            // Every change goes through SetFocus. WPF only calls it when the value actually
            // changes, so setting true twice in a row focuses once; to focus the box again the
            // owner must set false first.
            get { return (bool)GetValue(TxtResultFocusedProperty); }
            set { SetValue(TxtResultFocusedProperty, value); }
        }
        /// <summary:> Propriété pour le nom de TxtResultFocused.</summary>
        public const string TxtResultFocusedPropertyName = "TxtResultFocused";

        /// <summary:> Dependency property de la Question attachée</summary>
        public static readonly DependencyProperty QuestionBaseAttacheeProperty =
            DependencyProperty.Register("QuestionBaseAttachee", typeof(QuestionBase), typeof(QuestionDoubleReponse),
                                        new UIPropertyMetadata());

        /// <summary:> Fonction GET/SET de QuestionBaseAttachee.</summary>
        public QuestionBase QuestionBaseAttachee
        {
            // Empty metadata leaves the default at null, and the getter casts whatever was stored
            // to QuestionBase.
            get { return (QuestionBase)GetValue(QuestionBaseAttacheeProperty); }
            set { SetValue(QuestionBaseAttacheeProperty, value); }
        }
        /// <summary:> Propriété pour le nom de QuestionBaseAttachee.</summary>
        public const string QuestionBaseAttacheePropertyName = "QuestionBaseAttachee";

        /// <summary:> Dependency property du CommandParameter du bouton Modifier les réponses.</summary>
        public static readonly DependencyProperty ParametreBoutonModifierProperty =
            DependencyProperty.Register("ParametreBoutonModifier", typeof(object), typeof(QuestionDoubleReponse),
                                        new UIPropertyMetadata());

        /// <summary:> Fonction GET/SET de ParametreBoutonModifier.</summary>
        public object ParametreBoutonModifier
        {
            // Typed as object, so any value can be stored and the getter needs no cast; the
            // default is null.
            get { return GetValue(ParametreBoutonModifierProperty); }
            set { SetValue(ParametreBoutonModifierProperty, value); }
        }
        /// <summary:> Propriété pour le nom de ParametreBoutonModifier.</summary>
        public const string ParametreBoutonModifierPropertyName = "ParametreBoutonModifier";

        /// <summary:> Dependency property du CommandParameter du bouton Annuler les réponses.</summary>
        public static readonly DependencyProperty ParametreBoutonAnnulerProperty =
            DependencyProperty.Register("ParametreBoutonAnnuler", typeof(object), typeof(QuestionDoubleReponse),
                                        new UIPropertyMetadata());

        /// <summary:> Fonction GET/SET de ParametreBoutonAnnuler.</summary>
        public object ParametreBoutonAnnuler
        {
            // Same shape as ParametreBoutonModifier: an untyped value with a null default.
            get { return GetValue(ParametreBoutonAnnulerProperty); }
            set { SetValue(ParametreBoutonAnnulerProperty, value); }
        }
        /// <summary:> Propriété pour le nom de ParametreBoutonAnnuler.</summary>
        public const string ParametreBoutonAnnulerPropertyName = "ParametreBoutonAnnuler";

        /// <summary:> Dependency property de la réponse saisie.</summary>
        public static readonly DependencyProperty RlaSaisieProperty =
            DependencyProperty.Register("RlaSaisie", typeof(string), typeof(QuestionDoubleReponse),
                                        new UIPropertyMetadata(null));

        /// <summary:> Fonction GET/SET de RlaSaisie.</summary>
        public string RlaSaisie
        {
            // Bound two-way with UpdateSourceTrigger=PropertyChanged, so each keystroke writes the
            // full text here and setting it from code replaces the box content. The default null
            // shows an empty box.
            get { return (string)GetValue(RlaSaisieProperty); }
            set { SetValue(RlaSaisieProperty, value); }
        }
        /// <summary:> Propriété pour le nom de RlaSaisie.</summary>
        public const string RlaSaisiePropertyName = "RlaSaisie";

        /// <summary:> Dependency property de la commande du bouton Modifier.</summary>
        public static readonly DependencyProperty ClickCommandBoutonModifierProperty =
            DependencyProperty.Register("ClickCommandBoutonModifier", typeof(ICommand), typeof(QuestionDoubleReponse),
                                        new UIPropertyMetadata(null));

        /// <summary:> Fonction GET/SET de ClickCommandBoutonModifier.</summary>
        public ICommand ClickCommandBoutonModifier
        {
            // Holds an ICommand with a null default; the getter casts the stored value.
            get { return (ICommand)GetValue(ClickCommandBoutonModifierProperty); }
            set { SetValue(ClickCommandBoutonModifierProperty, value); }
        }
        /// <summary:> Propriété pour le nom de ClickCommandBoutonModifier.</summary>
        public const string ClickCommandBoutonModifierPropertyName = "ClickCommandBoutonModifier";

        /// <summary:> Dependency property de la commande du bouton Annuler.</summary>
        public static readonly DependencyProperty ClickCommandBoutonAnnulerProperty =
            DependencyProperty.Register("ClickCommandBoutonAnnuler", typeof(ICommand), typeof(QuestionDoubleReponse),
                                        new UIPropertyMetadata(null));

        /// <summary:> Fonction GET/SET de ClickCommandBoutonAnnuler.</summary>
        public ICommand ClickCommandBoutonAnnuler
        {
            // Same as ClickCommandBoutonModifier, with a null default.
            get { return (ICommand)GetValue(ClickCommandBoutonAnnulerProperty); }
            set { SetValue(ClickCommandBoutonAnnulerProperty, value); }
        }
        /// <summary:> Propriété pour le nom de ClickCommandBoutonAnnuler.</summary>
        public const string ClickCommandBoutonAnnulerPropertyName = "ClickCommandBoutonAnnuler";

        #endregion

        #region Evenements

        /// <summary:> Evenement levé quand la propriété de focus de la TextBox de réponse change.</summary>
        private static void SetFocus(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            // The cast holds because the callback is registered only on TxtResultFocusedProperty,
            // whose owner type is this class, so d is always an instance of it.
            var q = (QuestionDoubleReponse)d;

            // Acts only on a change to true; a change to false leaves focus where it is. If the
            // box has not loaded yet, TextBoxResult is null and the request is dropped without any
            // retry; for example, setting TxtResultFocused to true in the owner's XAML before
            // layout does nothing, and the owner must toggle it again after load.
            if (((bool)e.NewValue) && q.TextBoxResult != null)
                q.TextBoxResult.Focus();
        }

        /// <summary:> Evenement levé quand une touche est pressée sur un champ de la question.</summary>
        private void TextBox_KeyDown(object sender, KeyEventArgs e)
        {
            Focus();
        }

        /// <summary:> Evenement levé au chargement de la TextBox de réponse.</summary>
        private void txtResult_Loaded(object sender, RoutedEventArgs e)
        {
            // The cast holds because txtResult is the only element wired to this handler. Loaded
            // can fire again when the control re-enters the visual tree; the same instance is then
            // stored again, which keeps SetFocus pointing at the live box.
            TextBoxResult = (TextBox)sender;
        }
        #endregion
    }
}
