/*
 * Describes one step of the question panel as dependency properties: its Id, two texts, active and
 * passed flags, a nullable validity, the StepQuestionsDetails holding its questions, and an
 * exclamation visibility. Changing EstValide raises the static EstValideChangedEvent and passes
 * the step itself, so listeners can react to any step's validity without subscribing to each one.
 */
using System.Windows;
using System.Windows.Controls;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour StepItem.xaml
    /// </summary>
    public partial class StepItem : UserControl
    {
        public StepItem()
        {
            InitializeComponent();
        }

        #region Id
        public static readonly DependencyProperty IdProperty = DependencyProperty.Register("Id", typeof(int), typeof(StepItem),
           new UIPropertyMetadata(0));
        public const string IdPropertyName = "Id";

        public int Id
        {
            get { return (int)GetValue(IdProperty); }
            set { SetValue(IdProperty, value); }
        }
        #endregion

        #region TextePrincipal
        public static readonly DependencyProperty TextePrincipalProperty = DependencyProperty.Register("TextePrincipal", typeof(string), typeof(StepItem),
           new UIPropertyMetadata(string.Empty));
        public const string TextePrincipalPropertyName = "TextePrincipal";

        public string TextePrincipal
        {
            get { return (string)GetValue(TextePrincipalProperty); }
            set { SetValue(TextePrincipalProperty, value); }
        }
        #endregion

        #region TexteSecondaire
        public static readonly DependencyProperty TexteSecondaireProperty = DependencyProperty.Register("TexteSecondaire", typeof(string), typeof(StepItem),
           new UIPropertyMetadata(string.Empty));
        public const string TexteSecondairePropertyName = "TexteSecondaire";

        public string TexteSecondaire
        {
            get { return (string)GetValue(TexteSecondaireProperty); }
            set { SetValue(TexteSecondaireProperty, value); }
        }
        #endregion

        #region IsActive
        public static readonly DependencyProperty IsActiveProperty = DependencyProperty.Register("IsActive", typeof(bool), typeof(StepItem),
           new UIPropertyMetadata(false));
        public const string IsActivePropertyName = "IsActive";

        public bool IsActive
        {
            get { return (bool)GetValue(IsActiveProperty); }
            set { SetValue(IsActiveProperty, value); }
        }
        #endregion

        #region EstPassee
        public static readonly DependencyProperty EstPasseProperty = DependencyProperty.Register("EstPasse", typeof(bool), typeof(StepItem),
           new UIPropertyMetadata(false));
        public const string EstPassePropertyName = "EstPasse";

        public bool EstPasse
        {
            get { return (bool)GetValue(EstPasseProperty); }
            set { SetValue(EstPasseProperty, value); }
        }
        #endregion


        #region EstValide

        /// <summary>
        /// Default is null, so no event fires until true or false is first assigned. Any move among
        /// null, true and false raises it; assigning the same value again does not.
        /// </summary>
        public static readonly DependencyProperty EstValideProperty = DependencyProperty.Register("EstValide", typeof(bool?), typeof(StepItem), new UIPropertyMetadata(default(bool?), UpdateProperties));
        public const string EstValidePropertyName = "EstValide";

        public bool? EstValide
        {
            get => (bool?)GetValue(EstValideProperty);
            set => SetValue(EstValideProperty, value);
        }



        private static void UpdateProperties(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            StepItem q = (StepItem)d;
            // The event is static: each subscriber hears every StepItem and tells them apart only
            // by the argument. With no subscriber, nothing happens.
            if (EstValideChangedEvent != null)
            {
                EstValideChangedEvent(q);
            }
        }
        #endregion

        #region StepQuestionsDetail

        /// <summary>
        /// Default null. QuestionsMasterDetails reads ListQuestions from this value for every step
        /// whenever a new step list is assigned.
        /// </summary>
        public static readonly DependencyProperty StepQuestionsDetailProperty = DependencyProperty.Register("StepQuestionsDetail", typeof(StepQuestionsDetails), typeof(StepItem),
           new UIPropertyMetadata(default(StepQuestionsDetails)));
        public const string StepQuestionsDetailPropertyName = "StepQuestionsDetail";

        public StepQuestionsDetails StepQuestionsDetail
        {
            get => (StepQuestionsDetails)GetValue(StepQuestionsDetailProperty);
            set => SetValue(StepQuestionsDetailProperty, value);
        }

        #endregion

        #region ExclamationLabelVisibility

        /// <summary>
        /// Metadata without a default leaves the default at default(Visibility), which is Visible,
        /// so the property reads Visible until it is set.
        /// </summary>
        public static readonly DependencyProperty ExclamationLabelVisibilityProperty = DependencyProperty.Register("ExclamationLabelVisibility", typeof(Visibility), typeof(StepItem), new UIPropertyMetadata());
        public const string ExclamationLabelVisibilityPropertyName = "ExclamationLabelVisibility";

        public Visibility ExclamationLabelVisibility
        {
            get => (Visibility)GetValue(ExclamationLabelVisibilityProperty);
            set => SetValue(ExclamationLabelVisibilityProperty, value);
        }

        #endregion


        public delegate void EstValideChangedDelegate(StepItem stepItem);
        public static event EstValideChangedDelegate EstValideChangedEvent;
    }
}
