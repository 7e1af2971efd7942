/*
 * Presents "Oui" and "Non" radio buttons and keeps the checked one in step with the two-way bound
 * Result, which holds the checked button's text. Checking a button writes its content into Result;
 * a Result set from outside checks the button whose content matches it. On load, an empty Result
 * is filled from DefaultValue by checking the matching button.
 */
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
    //Question atomique le Oui/Non
    public partial class QuestionYesNo
    {
        #region MarginTextBouton

        public const string MarginTextBoutonPropertyName = "MarginTextBouton";
        public static readonly DependencyProperty MarginTextBoutonProperty =
            DependencyProperty.Register(MarginTextBoutonPropertyName,
                                        typeof(Thickness),
                                        typeof(QuestionYesNo),
                                        new UIPropertyMetadata(new Thickness(0)));

        public Thickness MarginTextBouton
        {
            get { return (Thickness)GetValue(MarginTextBoutonProperty); }
            set { SetValue(MarginTextBoutonProperty, value); }
        }

        #endregion MarginTextBouton

        public QuestionYesNo()
        {
            InitializeComponent();
            Loaded += QuestionYesNo_Loaded;
        }
        static QuestionYesNo()
        {
            ResultProperty.OverrideMetadata(typeof(QuestionYesNo),
                                            new FrameworkPropertyMetadata(string.Empty,
                                                                          FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, ResultPropertyChanged));
        }

        /// <summary>
        /// The comparison is exact and case-sensitive: "Oui" or "Non" checks that button, other
        /// non-blank text unchecks both, and blank text leaves the buttons untouched.
        /// </summary>
        private static void ResultPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var question = d as QuestionYesNo;
            if (question != null)
            {
                if (!string.IsNullOrWhiteSpace(e.NewValue?.ToString()))
                {
                    foreach (RadioButton button in question.DefaultRadioPanel.Children.Cast<RadioButton>())
                    {
                        button.IsChecked = button.Content.ToString() == e.NewValue.ToString();
                    }
                }
            }
        }

        /// <summary>
        /// Matched by its enum name against the button text, so the default Non checks the "Non"
        /// button.
        /// </summary>
        public EQuestionYesNo DefaultValue { get; set; } = EQuestionYesNo.Non;
        /// <summary>
        /// A Result already set by the binding wins; otherwise checking the default button fires
        /// RadioButton_Checked, which writes that text into Result.
        /// </summary>
        private void QuestionYesNo_Loaded(object sender, RoutedEventArgs e)
        {
            if (!string.IsNullOrWhiteSpace(Result))
            {
                return;
            }
            foreach (RadioButton button in DefaultRadioPanel.Children.Cast<RadioButton>())
            {
                button.IsChecked = button.Content.ToString() == DefaultValue.ToString();
            }
        }

        /// <summary>
        /// Only Checked is handled, so a button becoming unchecked never clears Result; the other
        /// button's text simply replaces it.
        /// </summary>
        void RadioButton_Checked(object sender, RoutedEventArgs e)
        {
            SetValue(ResultProperty, (sender as RadioButton)?.Content.ToString());
        }
    }
}
