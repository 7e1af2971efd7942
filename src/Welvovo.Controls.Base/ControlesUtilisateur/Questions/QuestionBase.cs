/*
 * Abstract WPF base for a question control. Each setting and state is a dependency property that a
 * template or view model can bind to, wrapped by CLR properties that just call GetValue and
 * SetValue. Setting Result drives the work: its change callback may run the display-condition
 * command and then the default-value command, raises PropertyChanged for Result, and fires the
 * static ResultChangedEvent. Setting EnErreur recolours the question through ApplyError and fires
 * the static QuestionInvalideEvent. Both static events are shared by every instance and pass the
 * control that raised them, so one subscriber can watch every question on screen.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using Welvovo.Controls.Base;
using Welvovo.Model.Entity;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
    /// <summary>
    /// Représente une question
    /// </summary>
    public abstract class QuestionBase : ContentControl, INotifyPropertyChanged
    {
        /// <summary>
        /// Handlers receive the control whose Result callback ran; because the event is static,
        /// this argument is the only way to tell questions apart.
        /// </summary>
        public delegate void ResultChangedDelegate(QuestionBase questionBase);
        /// <summary>
        /// Handler signature for QuestionInvalideEvent, which ApplyError raises on every EnErreur
        /// assignment, whether the value is true or false.
        /// </summary>
        public delegate void QuestionInvalideDelegate(QuestionBase questionbase);

        /// <summary>
        /// Static events: a handler added here hears every QuestionBase instance in the application
        /// and stays attached until it is removed explicitly.
        /// </summary>
        public static event ResultChangedDelegate ResultChangedEvent;
        public static event QuestionInvalideDelegate QuestionInvalideEvent;

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Protected so derived classes can raise it; within this class its only caller is the
        /// Result change callback, which passes ResultPropertyName explicitly.
        /// </summary>
        protected void OnPropertyChanged([CallerMemberName] string name = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }

        // Dependency Properties

        public const string FontSizeHelpPropertyName = "FontSizeHelp";

        /// <summary>
        /// The default must be the double 18.0 rather than the int 18, because WPF rejects a
        /// metadata default whose type differs from the registered property type and throws at
        /// registration.
        /// </summary>
        public static readonly DependencyProperty FontSizeHelpProperty = DependencyProperty.Register(
            FontSizeHelpPropertyName, typeof(double), typeof(QuestionBase), new UIPropertyMetadata(18.0));


        /// <summary>
        /// Each *PropertyName constant is the registered dependency property name and must match
        /// its CLR wrapper for XAML and bindings to resolve it; the Result callback also reuses
        /// ResultPropertyName when raising PropertyChanged.
        /// </summary>
        public const string OrdreListPropertyName = "OrdreList";

        public static readonly DependencyProperty OrdreListProperty = DependencyProperty.Register(
            OrdreListPropertyName, typeof(int), typeof(QuestionBase), new UIPropertyMetadata(0));

        public const string TotalListPropertyName = "TotalList";

        public static readonly DependencyProperty TotalListProperty = DependencyProperty.Register(
            TotalListPropertyName, typeof(int), typeof(QuestionBase), new UIPropertyMetadata(0));

        public const string AffichageSequentielPropertyName = "AffichageSequentiel";

        public static readonly DependencyProperty AffichageSequentielProperty = DependencyProperty.Register(
            AffichageSequentielPropertyName, typeof(bool), typeof(QuestionBase), new UIPropertyMetadata(false));

        public const string CodeRubriqueConditionAffichagePropertyName = "CodeRubriqueConditionAffichage";

        public static readonly DependencyProperty CodeRubriqueConditionAffichageProperty = DependencyProperty.Register(
            CodeRubriqueConditionAffichagePropertyName, typeof(int), typeof(QuestionBase), new UIPropertyMetadata(0));

        public const string AttachedEcranQuestionPropertyName = "AttachedEcranQuestion";

        public static readonly DependencyProperty AttachedEcranQuestionProperty = DependencyProperty.Register(
            AttachedEcranQuestionPropertyName, typeof(EcranQuestions), typeof(QuestionBase), new UIPropertyMetadata(null));

        public const string PositionLignePropertyName = "PositionLigne";

        public static readonly DependencyProperty PositionLigneProperty = DependencyProperty.Register(
            PositionLignePropertyName, typeof(int), typeof(QuestionBase), new UIPropertyMetadata(0));

        public const string CategoriePropertyName = "Categorie";

        public static readonly DependencyProperty CategorieProperty = DependencyProperty.Register(
            CategoriePropertyName, typeof(CategorieQuestion), typeof(QuestionBase), new UIPropertyMetadata(null));

        public const string TypeReponsePropertyName = "TypeReponse";

        /// <summary>
        /// Registered as a nullable enum, but the default is the enum's zero value rather than
        /// null, so a fresh control reports a value until null is set explicitly.
        /// </summary>
        public static readonly DependencyProperty TypeReponseProperty = DependencyProperty.Register(
            TypeReponsePropertyName, typeof(Question.ETypeReponse?), typeof(QuestionBase), new UIPropertyMetadata(default(Question.ETypeReponse)));

        public const string QuestionIdPropertyName = "QuestionId";

        /// <summary>
        /// No default is given, so WPF uses 0 for this int.
        /// </summary>
        public static readonly DependencyProperty QuestionIdProperty = DependencyProperty.Register(
            QuestionIdPropertyName, typeof(int), typeof(QuestionBase), new UIPropertyMetadata());

        public const string QuestionTextPropertyName = "QuestionText";

        public static readonly DependencyProperty QuestionTextProperty = DependencyProperty.Register(
            QuestionTextPropertyName, typeof(string), typeof(QuestionBase), new UIPropertyMetadata(string.Empty));

        public const string QuestionFontWeightPropertyName = "QuestionFontWeight";

        public static readonly DependencyProperty QuestionFontWeightProperty = DependencyProperty.Register(
            QuestionFontWeightPropertyName, typeof(FontWeight), typeof(QuestionBase), new UIPropertyMetadata(FontWeights.Normal));

        public const string QuestionForegroundPropertyName = "QuestionForeground";

        /// <summary>
        /// This default is read once from the application resources when the class is first
        /// initialised; the constructor then replaces it on each instance with a live resource
        /// reference.
        /// </summary>
        public static readonly DependencyProperty QuestionForegroundProperty = DependencyProperty.Register(
            QuestionForegroundPropertyName, typeof(SolidColorBrush), typeof(QuestionBase), new UIPropertyMetadata((SolidColorBrush)Application.Current.TryFindResource("ColorBrushForegroundPrincipal")));

        public const string ResultPropertyName = "Result";

        /// <summary>
        /// Change callback for Result. The steps run in a fixed order: display condition, default
        /// value, PropertyChanged, and then the static event. Example: Result goes from empty to
        /// "1" with only RefreshConditionDAffichageOnValueChanged true. ConditionAffichageCommand
        /// runs with this control, DefaultValueCommand is skipped, and then
        /// PropertyChanged("Result") and ResultChangedEvent follow.
        /// </summary>
        public static readonly DependencyProperty ResultProperty = DependencyProperty.Register(
            ResultPropertyName,
            typeof(string),
            typeof(QuestionBase),
            new UIPropertyMetadata(string.Empty, (depObj, depPropChangedArgs) =>
            {
                // The callback is static, so the instance comes from depObj; the cast holds
                // because the property is registered on QuestionBase.
                QuestionBase questionControl = (QuestionBase)depObj;

                // Both commands receive the control itself as their parameter. Execute is called
                // without consulting CanExecute, and a null command is skipped by the
                // null-conditional call.
                if (questionControl.RefreshConditionDAffichageOnValueChanged)
                {
                    if (depPropChangedArgs.NewValue != depPropChangedArgs.OldValue)
                    {
                        questionControl.ConditionAffichageCommand?.Execute(questionControl);
                    }
                }

                // The default-value command runs second, after the display condition. If it
                // assigns a different Result, WPF re-enters this callback for the new value before
                // the outer call continues.
                if (questionControl.RefreshDefaultValueOnValueChanged)
                {
                    if (depPropChangedArgs.NewValue != depPropChangedArgs.OldValue)
                    {
                        questionControl.DefaultValueCommand?.Execute(questionControl);
                    }
                }

                // INotifyPropertyChanged listeners are told about Result only after both commands
                // have run.
                if (depPropChangedArgs.NewValue != depPropChangedArgs.OldValue)
                {
                    questionControl.OnPropertyChanged(ResultPropertyName);
                }

                // Raised on every pass through the callback, outside the value comparison and
                // after all the steps above.
                ResultChangedEvent?.Invoke(questionControl);
            })
        );

        public const string CodeEcranRattachePropertyName = "CodeEcranRattache";

        // Using a DependencyProperty as the backing store for CodeEcranRattache.  This enables animation, styling, binding, etc...
        public static readonly DependencyProperty CodeEcranRattacheProperty =
            DependencyProperty.Register(CodeEcranRattachePropertyName, typeof(string), typeof(QuestionBase), new UIPropertyMetadata(string.Empty));

        public const string ObligatoirePropertyName = "Obligatoire";

        // Using a DependencyProperty as the backing store for Obligatoire.  This enables animation, styling, binding, etc...
        public static readonly DependencyProperty ObligatoireProperty =
            DependencyProperty.Register(ObligatoirePropertyName, typeof(bool), typeof(QuestionBase), new UIPropertyMetadata(false));

        public const string ErrorPropertyName = "Error";

        // Using a DependencyProperty as the backing store for Error.  This enables animation, styling, binding, etc...
        public static readonly DependencyProperty ErrorProperty =
            DependencyProperty.Register(ErrorPropertyName, typeof(string), typeof(QuestionBase), new UIPropertyMetadata(string.Empty));

        public const string QuestionHelpPropertyName = "QuestionHelp";

        /// <summary>
        /// Defaults to null, unlike QuestionText's empty string, so anything bound to it receives
        /// null when no help text is set.
        /// </summary>
        public static readonly DependencyProperty QuestionHelpProperty = DependencyProperty.Register(
            QuestionHelpPropertyName, typeof(string), typeof(QuestionBase), new UIPropertyMetadata(null));



        public const string QuestionHelpForegroundPropertyName = "QuestionHelpForeground";

        /// <summary>
        /// No default is given, so the help brush is null until it is set or styled.
        /// </summary>
        public static readonly DependencyProperty QuestionHelpForegroundProperty = DependencyProperty.Register(
            QuestionHelpForegroundPropertyName, typeof(Brush), typeof(QuestionBase), new UIPropertyMetadata());

        /// <summary>
        /// Registered without a name constant; the string literal must still match the
        /// QuestionTextSize wrapper. The default is 530.0.
        /// </summary>
        public static readonly DependencyProperty QuestionTextSizeProperty =
            DependencyProperty.Register("QuestionTextSize", typeof(double), typeof(QuestionBase), new PropertyMetadata(530.0));


        public const string TypographyQuestionTextPropertyName = "TypographyQuestionText";

        public static readonly DependencyProperty TypographyQuestionTextProperty = DependencyProperty.Register(
            TypographyQuestionTextPropertyName, typeof(FontCapitals), typeof(QuestionBase), new UIPropertyMetadata(FontCapitals.Normal));
        public const string RefreshConditionDAffichageOnValueChangedPropertyName = "RefreshConditionDAffichageOnValueChanged";

        /// <summary>
        /// While false, the default, the Result callback never executes ConditionAffichageCommand.
        /// </summary>
        public static readonly DependencyProperty RefreshConditionDAffichageOnValueChangedProperty = DependencyProperty.Register(
            RefreshConditionDAffichageOnValueChangedPropertyName, typeof(bool), typeof(QuestionBase), new UIPropertyMetadata(false));



        public const string RefreshDefaultValueOnValueChangedPropertyName = "RefreshDefaultValueOnValueChanged";

        /// <summary>
        /// While false, the default, the Result callback never executes DefaultValueCommand.
        /// </summary>
        public static readonly DependencyProperty RefreshDefaultValueOnValueChangedProperty = DependencyProperty.Register(
            RefreshDefaultValueOnValueChangedPropertyName, typeof(bool), typeof(QuestionBase), new UIPropertyMetadata(false));

        /// <summary>
        /// Both commands default to null; the Result callback tolerates a null command and simply
        /// skips it.
        /// </summary>
        public static readonly DependencyProperty DefaultValueCommandProperty =
            DependencyProperty.Register("DefaultValueCommand", typeof(ICommand), typeof(QuestionBase), new PropertyMetadata(null));

        public static readonly DependencyProperty ConditionAffichageCommandProperty =
            DependencyProperty.Register("ConditionAffichageCommand", typeof(ICommand), typeof(QuestionBase), new PropertyMetadata(null));

        public static readonly DependencyProperty ReadOnlyProperty =
            DependencyProperty.Register("ReadOnly", typeof(bool), typeof(QuestionBase), new PropertyMetadata(false));

        public const string QuestionBackgroundPropertyName = "QuestionBackground";

        /// <summary>
        /// Transparent by default; ApplyError swaps in the red pastel brush when EnErreur is set
        /// and restores Transparent when it is cleared.
        /// </summary>
        public static readonly DependencyProperty QuestionBackgroundProperty = DependencyProperty.Register(
            QuestionBackgroundPropertyName, typeof(SolidColorBrush), typeof(QuestionBase), new UIPropertyMetadata(System.Windows.Media.Brushes.Transparent));

        public const string QuestionHelpVisibilityPropertyName = "QuestionHelpVisibility";

        public static readonly DependencyProperty QuestionHelpVisibilityProperty = DependencyProperty.Register(
            QuestionHelpVisibilityPropertyName, typeof(Visibility), typeof(QuestionBase), new UIPropertyMetadata(Visibility.Visible));

        public const string QuestionTextVisiblityPropertyName = "QuestionTextVisiblity";

        public static readonly DependencyProperty QuestionTextVisiblityProperty = DependencyProperty.Register(
            QuestionTextVisiblityPropertyName, typeof(Visibility), typeof(QuestionBase), new UIPropertyMetadata(Visibility.Visible));

        public const string SeparatorBelowVisiblityPropertyName = "SeparatorBelowVisiblity";

        /// <summary>
        /// Typed bool, unlike the two Visibility properties above. The separator below defaults to
        /// true and the one above defaults to false.
        /// </summary>
        public static readonly DependencyProperty SeparatorBelowVisiblityProperty = DependencyProperty.Register(
            SeparatorBelowVisiblityPropertyName, typeof(bool), typeof(QuestionBase), new UIPropertyMetadata(true));

        public const string SeparatorAboveVisiblityPropertyName = "SeparatorAboveVisiblity";

        public static readonly DependencyProperty SeparatorAboveVisiblityProperty = DependencyProperty.Register(
            SeparatorAboveVisiblityPropertyName, typeof(bool), typeof(QuestionBase), new UIPropertyMetadata(false));

        /// <summary>
        /// Backing field for EnErreur. It is a plain field rather than a dependency property, so it
        /// cannot be a binding target and raises no change notification.
        /// </summary>
        bool _enErreur = false;

        public const string EnErreurPropertyName = "EnErreur";

        /// <summary>
        /// Every assignment, even one that repeats the current value, calls ApplyError. Setting
        /// false twice therefore clears Error twice and raises QuestionInvalideEvent twice.
        /// </summary>
        public bool EnErreur
        {
            get { return _enErreur; }
            set
            {
                _enErreur = value;
                ApplyError();
            }
        }

        bool _setFocusOnError = false;

        public const string SetFocusOnErrorPropertyName = "SetFocusOnError";

        public bool SetFocusOnError
        {
            get { return _setFocusOnError; }
            set
            {
                // Same-value assignments return early; a new value is just stored.
                if (_setFocusOnError == value) return;

                _setFocusOnError = value;
            }
        }

        /// <summary>
        /// Recolours the question according to EnErreur and then raises QuestionInvalideEvent in
        /// both cases. Subscribers must read EnErreur to tell whether the question became invalid
        /// or valid again.
        /// </summary>
        private void ApplyError()
        {
            if (EnErreur)
            {
                // ColorTorverenRedPastel must exist in the application resources and must be a Color,
                // not a brush. A missing key yields null, and unboxing null to Color throws.
                QuestionBackground = new SolidColorBrush((System.Windows.Media.Color)Application.Current.Resources["ColorTorverenRedPastel"]);
                // Black text on the error background. This local value replaces the resource
                // reference set in the constructor.
                QuestionForeground = new SolidColorBrush(System.Windows.Media.Colors.Black);
            }
            else
            {
                // Leaving the error state clears the error text as well as restoring the colours.
                Error = string.Empty;
                QuestionBackground = System.Windows.Media.Brushes.Transparent;
                // Restores the principal foreground as a plain value, read from the application
                // resources at this moment.
                QuestionForeground = (SolidColorBrush)Application.Current.Resources["ColorBrushForegroundPrincipal"];
            }

            QuestionInvalideEvent?.Invoke(this);
        }

        public const string VerificationCommandPropertyName = "VerificationCommand";

        public static readonly DependencyProperty VerificationCommandProperty =
            DependencyProperty.Register(VerificationCommandPropertyName, typeof(ICommand), typeof(QuestionBase), new UIPropertyMetadata(null));

        public const string ConditionValidationPropertyName = "ConditionValidation";
        /// <summary>
        /// No list is created by default, so this is null until one is assigned.
        /// </summary>
        public static readonly DependencyProperty ConditionValidationProperty = DependencyProperty.Register(
            ConditionValidationPropertyName, typeof(List<ConditionValidationQuestion>), typeof(QuestionBase), new UIPropertyMetadata(null));

        public const string AttachedReponsePropertyName = "AttachedReponse";

        public static readonly DependencyProperty AttachedReponseProperty = DependencyProperty.Register(
            AttachedReponsePropertyName, typeof(Reponse), typeof(QuestionBase), new UIPropertyMetadata(null));


        /// <summary>
        /// Runs once per type, before any instance is created.
        /// </summary>
        static QuestionBase()
        {
            // Points the default style key at QuestionBase, so a theme style keyed by that type
            // applies to this control and to any subclass that does not override the key again.
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(QuestionBase), new FrameworkPropertyMetadata(typeof(QuestionBase)));
        }

        protected QuestionBase() : base()
        {
            // Binds QuestionForeground dynamically to the ColorBrushForegroundPrincipal resource,
            // so the brush follows changes to that resource until a local value is set, as
            // ApplyError does.
            SetResourceReference(QuestionForegroundProperty, "ColorBrushForegroundPrincipal");
        }

        public double FontSizeHelp
        {
            get => (double)GetValue(FontSizeHelpProperty);
            set => SetValue(FontSizeHelpProperty, value);
        }

        /// <summary>
        /// Ordre de rangement dans la liste
        /// </summary>
        public int OrdreList
        {
            get => (int)GetValue(OrdreListProperty);
            set => SetValue(OrdreListProperty, value);
        }

        /// <summary>
        /// Total dans la liste
        /// </summary>
        public int TotalList
        {
            get => (int)GetValue(TotalListProperty);
            set => SetValue(TotalListProperty, value);
        }

        /// <summary>
        /// Permet d'indiquer que la question est en mode séquentielle(permet de masquer les questions non associé) 
        /// </summary>
        public bool AffichageSequentiel
        {
            get => (bool)GetValue(AffichageSequentielProperty);
            set => SetValue(AffichageSequentielProperty, value);
        }

        /// <summary>
        /// Code de la rubrique pour la condition d'affichage
        /// </summary>
        public int CodeRubriqueConditionAffichage
        {
            get => (int)GetValue(CodeRubriqueConditionAffichageProperty);
            set => SetValue(CodeRubriqueConditionAffichageProperty, value);
        }

        /// <summary>
        /// Référence de l'écran contenant la question
        /// </summary>
        public EcranQuestions AttachedEcranQuestion
        {
            get => (EcranQuestions)GetValue(AttachedEcranQuestionProperty);
            set => SetValue(AttachedEcranQuestionProperty, value);
        }

        /// <summary>
        /// Position de la ligne sur l'écran questions/Réponses
        /// </summary>
        public int PositionLigne
        {
            get => (int)GetValue(PositionLigneProperty);
            set => SetValue(PositionLigneProperty, value);
        }

        public CategorieQuestion Categorie
        {
            get => (CategorieQuestion)GetValue(CategorieProperty);
            set => SetValue(CategorieProperty, value);
        }

        /// <summary>
        /// Retourne le type de réponse de la question
        /// </summary>
        public Question.ETypeReponse? TypeReponse
        {
            // The cast targets the nullable enum, so a stored null comes back as null instead of
            // failing.
            get => (Question.ETypeReponse?)GetValue(TypeReponseProperty);
            set => SetValue(TypeReponseProperty, value);
        }

        /// <summary>
        /// Identifiant de la question
        /// </summary>
        public int QuestionId
        {
            get => (int)GetValue(QuestionIdProperty);
            set => SetValue(QuestionIdProperty, value);
        }

        /// <summary>
        /// Retourne le texte de la question
        /// </summary>
        public string QuestionText
        {
            get => (string)GetValue(QuestionTextProperty);
            set => SetValue(QuestionTextProperty, value);
        }

        public FontWeight QuestionFontWeight
        {
            get => (FontWeight)GetValue(QuestionFontWeightProperty);
            set => SetValue(QuestionFontWeightProperty, value);
        }

        public SolidColorBrush QuestionForeground
        {
            // The getter casts to SolidColorBrush, so the resource behind
            // ColorBrushForegroundPrincipal, or any styled value, must be a SolidColorBrush.
            get => (SolidColorBrush)GetValue(QuestionForegroundProperty);
            set => SetValue(QuestionForegroundProperty, value);
        }

        /// <summary>
        /// Résultat
        /// </summary>
        public string Result
        {
            get => (string)GetValue(ResultProperty);
            // Assigning here runs the ResultProperty change callback, including any enabled
            // commands, synchronously before the setter returns.
            set => SetValue(ResultProperty, value);
        }

        /// <summary>
        /// Code de l'écran rattaché
        /// </summary>
        public string CodeEcranRattache
        {
            get => (string)GetValue(CodeEcranRattacheProperty);
            set => SetValue(CodeEcranRattacheProperty, value);
        }

        /// <summary>
        /// Liste des erreurs pour la question
        /// </summary>
        public string Error
        {
            get => (string)GetValue(ErrorProperty);
            set => SetValue(ErrorProperty, value);
        }

        /// <summary>
        /// Indique si la question est obligatoire
        /// </summary>
        public bool Obligatoire
        {
            get => (bool)GetValue(ObligatoireProperty);
            set => SetValue(ObligatoireProperty, value);
        }

        /// <summary>
        /// Texte d'aide de la question
        /// </summary>
        public string QuestionHelp
        {
            get => (string)GetValue(QuestionHelpProperty);
            set => SetValue(QuestionHelpProperty, value);
        }

        public Brush QuestionHelpForeground
        {
            get => (Brush)GetValue(QuestionHelpForegroundProperty);
            set => SetValue(QuestionHelpForegroundProperty, value);
        }

        public double QuestionTextSize
        {
            get => (double)GetValue(QuestionTextSizeProperty);
            set => SetValue(QuestionTextSizeProperty, value);
        }

        public FontCapitals TypographyQuestionText
        {
            get => (FontCapitals)GetValue(TypographyQuestionTextProperty);
            set => SetValue(TypographyQuestionTextProperty, value);
        }

        /// <summary>
        /// Indique si la condition d'affichage d'une question doit se déclancher lorsque la valeur de la question est modifiée
        /// </summary>
        public bool RefreshConditionDAffichageOnValueChanged
        {
            get => (bool)GetValue(RefreshConditionDAffichageOnValueChangedProperty);
            set => SetValue(RefreshConditionDAffichageOnValueChangedProperty, value);
        }

        /// <summary>
        /// Indique si le command de calcul de la valeur par défaut d'une question doit se déclancher lorsque la valeur de la question est modifiée
        /// </summary>
        public bool RefreshDefaultValueOnValueChanged
        {
            get => (bool)GetValue(RefreshDefaultValueOnValueChangedProperty);
            set => SetValue(RefreshDefaultValueOnValueChangedProperty, value);
        }

        /// <summary>
        /// Executed from the Result callback, with this control as its parameter, when
        /// RefreshDefaultValueOnValueChanged is true.
        /// </summary>
        public ICommand DefaultValueCommand
        {
            get => (ICommand)GetValue(DefaultValueCommandProperty);
            set => SetValue(DefaultValueCommandProperty, value);
        }

        /// <summary>
        /// Executed from the Result callback, with this control as its parameter, when
        /// RefreshConditionDAffichageOnValueChanged is true.
        /// </summary>
        public ICommand ConditionAffichageCommand
        {
            get => (ICommand)GetValue(ConditionAffichageCommandProperty);
            set => SetValue(ConditionAffichageCommandProperty, value);
        }


        /// <summary>
        /// Indique si la question est en Visu seule
        /// </summary>
        public bool ReadOnly
        {
            get => (bool)GetValue(ReadOnlyProperty);
            set => SetValue(ReadOnlyProperty, value);
        }

        /// <summary>
        /// Couleur de fond de la question si elle est en erreur
        /// </summary>
        public SolidColorBrush QuestionBackground
        {
            get => (SolidColorBrush)GetValue(QuestionBackgroundProperty);
            set => SetValue(QuestionBackgroundProperty, value);
        }

        /// <summary>
        /// Permet de rendre invisible le texte d'aide
        /// </summary>
        public Visibility QuestionHelpVisibility
        {
            get => (Visibility)GetValue(QuestionHelpVisibilityProperty);
            set => SetValue(QuestionHelpVisibilityProperty, value);
        }

        /// <summary>
        /// Permet de rendre invisible la question
        /// </summary>
        public Visibility QuestionTextVisiblity
        {
            get => (Visibility)GetValue(QuestionTextVisiblityProperty);
            set => SetValue(QuestionTextVisiblityProperty, value);
        }

        public bool SeparatorBelowVisiblity
        {
            get => (bool)GetValue(SeparatorBelowVisiblityProperty);
            set => SetValue(SeparatorBelowVisiblityProperty, value);
        }

        public bool SeparatorAboveVisiblity
        {
            get => (bool)GetValue(SeparatorAboveVisiblityProperty);
            set => SetValue(SeparatorAboveVisiblityProperty, value);
        }

        /// <summary>
        /// Command de verification de la question
        /// </summary>
        public ICommand VerificationCommand
        {
            get => (ICommand)GetValue(VerificationCommandProperty);
            set => SetValue(VerificationCommandProperty, value);
        }

        /// <summary>
        /// Condition de validation de la question lors du déclanchement du command de vérification
        /// </summary>
        public List<ConditionValidationQuestion> ConditionValidation
        {
            // Returns the stored list instance itself, so adding or removing items changes the
            // question's conditions without any property change notification.
            get => (List<ConditionValidationQuestion>)GetValue(ConditionValidationProperty);
            set => SetValue(ConditionValidationProperty, value);
        }

        /// <summary>
        /// Retourne une référence à la réponse dans la liste des réponses utilisateur
        /// </summary>
        public Reponse AttachedReponse
        {
            get => (Reponse)GetValue(AttachedReponseProperty);
            set => SetValue(AttachedReponseProperty, value);
        }
    }
}
