/*
 * Shows a question as toggle buttons, one per Choice, and keeps three things in step: the
 * inherited Result string, SelectedChoice, and which button is checked. A Result that parses as an
 * integer is matched by choice id, with a yes/no text fallback for 0 and 1. Any other Result is
 * matched by choice text, and an empty Result clears the selection. Buttons register themselves as
 * they load, so a selection made before or after loading is shown either way. Font sizes and the
 * font family default to application resources, which are read when the type is first used.
 */
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using Welvovo.FontWelvovo;
using Syncfusion.Data.Extensions;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
    public partial class QuestionOptions
    {
        /// <summary>
        /// Filled by RadioButton_Loaded. Each button's Tag must hold its Choice, because the
        /// lookups cast Tag and compare IdChoice.
        /// </summary>
        private List<ToggleButton> toggleButtons = new List<ToggleButton>();

        /// <summary>
        /// The last button that went through RadioButtonChoice_Checked; ClearChoices unchecks only
        /// this one.
        /// </summary>
        private ToggleButton ToggleButtonChecked;

        public QuestionOptions()
        {
            InitializeComponent();
        }

        public GridLength TailleColone { get; set; }

        public int TailleWidth { get; set; }

        public int CodeQuestion { get; set; }

        #region Choices Property

        public const string ChoicesPropertyName = "Choices";

        public static readonly DependencyProperty ChoicesProperty = DependencyProperty.Register(ChoicesPropertyName, typeof(IList), typeof(QuestionOptions), new UIPropertyMetadata(null));

        /// <summary>
        ///     Liste des choix pour la question
        /// </summary>
        public IList Choices
        {
            get => (IList) GetValue(ChoicesProperty);
            set => SetValue(ChoicesProperty, value);
        }

        #endregion

        #region SelectedChoice Property

        public const string SelectedChoicePropertyName = "SelectedChoice";

        /// <summary>
        /// Changing this copies the choice text into Result, which runs the lookup in
        /// ResultPropertyChanged again. When that lookup lands on the same choice, no new change is
        /// raised, so the round trip stops there.
        /// </summary>
        public static readonly DependencyProperty SelectedChoiceProperty = DependencyProperty.Register(SelectedChoicePropertyName, typeof(Choice), typeof(QuestionOptions), new UIPropertyMetadata(null, UpdateResult));

        /// <summary>
        ///     Choix sélectionné pour la question
        /// </summary>
        public Choice SelectedChoice
        {
            get => (Choice) GetValue(SelectedChoiceProperty);
            set => SetValue(SelectedChoiceProperty, value);
        }

        private static void UpdateResult(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var question = (QuestionOptions) d;
            // Clearing the choice leaves Result as it is; only a non-null choice is copied.
            if (question.SelectedChoice != null)
            {
                question.Result = question.SelectedChoice.ChoiceText;
            }
        }

        #endregion

        static QuestionOptions()
        {
            // Result is declared on a base type, so its metadata is overridden here. It then
            // defaults to an empty string, binds two-way without an explicit Mode, and sends every
            // change to ResultPropertyChanged.
            ResultProperty.OverrideMetadata(typeof(QuestionOptions), new FrameworkPropertyMetadata(string.Empty, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, ResultPropertyChanged));
        }
        #region SetAllChoicesEnabled
        public void SetAllChoicesEnabled()
        {
            // Choices is treated as holding only Choice items; Cast throws on any other element.
            Choices.Cast<Choice>().ForEach(choice => choice.IsEnabledChoice = true);
        }
        #endregion
        #region ResultPropertyChanged
        private static void ResultPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            // A null or empty Result means no answer, so the current selection and its remembered
            // button are cleared.
            if (d is QuestionOptions questionToClear && string.IsNullOrEmpty(e.NewValue?.ToString()))
            {
                ClearChoices(questionToClear);
                return;
            }
            if (d is QuestionOptions question && !string.IsNullOrEmpty(e.NewValue?.ToString()))
            {
                Choice selectedChoice = null;
                // Numeric answers are read as choice ids; for example, "2" selects the choice
                // whose IdChoice is 2.
                bool isParsing = int.TryParse(e.NewValue.ToString(), out var idChoice);
                // A Result equal to the current choice's text keeps that choice.
                bool keepsSelection = question.SelectedChoice != null && question.SelectedChoice.ChoiceText == e.NewValue.ToString();
               
                // With no choices present, the answer is ignored here, and nothing reapplies it
                // when Choices changes later.
                if (question.Choices != null && question.Choices.Count > 0)
                {
                    if (keepsSelection)
                    {
                        selectedChoice = question.SelectedChoice;
                    }
                    else if (isParsing)
                    {
                        selectedChoice = question.Choices.Cast<Choice>().FirstOrDefault(choice => choice.IdChoice == idChoice);
                        // Used only when no choice has that id: 0 and 1 are then read as stored
                        // boolean answers.
                        selectedChoice = CheckIfChoiceIsBoolean(question, selectedChoice, idChoice);
                    }
                    else
                    {
                        // Text answers must match ChoiceText exactly, including case; a miss
                        // leaves selectedChoice null.
                        selectedChoice = question.Choices.Cast<Choice>().FirstOrDefault(choice => choice.ChoiceText == e.NewValue.ToString());
                    }
                    // Assigned even when null, so an answer that matches nothing drops the
                    // previous SelectedChoice.
                    question.SelectedChoice = selectedChoice;
                    if (question.SelectedChoice != null)
                    {
                        // If the buttons have not loaded yet, RadioButton_Loaded checks the
                        // matching one when it arrives.
                        CheckButtonIfSelectedChoiceExist(question);
                    }
                    else if (question.ToggleButtonChecked != null)
                    {
                        question.ToggleButtonChecked.IsChecked = false;
                    }
                }
                

            }
        }

        /// <summary>
        /// Example: Result "1" with choices {IdChoice 10, "Oui"} and {IdChoice 11, "Non"}. No
        /// choice has id 1, so the one whose lowered text is "oui" is returned; Result "0" would
        /// give "Non". Any other id, or text that does not match, returns null.
        /// </summary>
        private static Choice CheckIfChoiceIsBoolean(QuestionOptions questionOption, Choice selectedChoice, int idChoice)
        {
            if (selectedChoice == null)
            {
                var questionChoices = questionOption.Choices.Cast<Choice>();

                if (idChoice == 0)
                {
                    if (questionChoices.Any(c => c.ChoiceText.ToLower() == "false" || c.ChoiceText.ToLower() == "non"))
                    {
                        selectedChoice = questionChoices.First(c => c.ChoiceText.ToLower() == "false" || c.ChoiceText.ToLower() == "non");
                        return selectedChoice;
                    }
                }


                if (idChoice == 1)
                {
                    if (questionChoices.Any(c => c.ChoiceText.ToLower() == "true" || c.ChoiceText.ToLower() == "oui"))
                    {
                        selectedChoice = questionChoices.First(c => c.ChoiceText.ToLower() == "true" || c.ChoiceText.ToLower() == "oui");
                        return selectedChoice;
                    }
                }

               
            }
            return selectedChoice;
        }

        private static void CheckButtonIfSelectedChoiceExist(QuestionOptions questionOption)
        {
            // Matches by IdChoice, so SelectedChoice need not be the same object as the button's
            // Tag.
            var button = questionOption.toggleButtons.FirstOrDefault(tb => ((Choice)tb.Tag).IdChoice == questionOption.SelectedChoice.IdChoice);
            if (button != null)
            {
                button.IsChecked = true;
            }
        }

        private static void ClearChoices(QuestionOptions question)
        {
            // Nothing is unchecked when no choice is selected, and only the button remembered in
            // ToggleButtonChecked is reset.
            if (question.SelectedChoice != null)
            {
                question.SelectedChoice = null;
                if (question.ToggleButtonChecked != null)
                {
                    question.ToggleButtonChecked.IsChecked = false;
                }
            }
        }
        #endregion

        #region RadioButtonChoice_Checked
        /// <summary>
        /// Reads the choice from the button's Tag and sets SelectedChoice, which also updates
        /// Result through UpdateResult. It then remembers the button so ClearChoices can uncheck it
        /// later.
        /// </summary>
        private void RadioButtonChoice_Checked(object sender, RoutedEventArgs e)
        {
            var button = (ToggleButton) sender;
            SelectedChoice = (Choice) button.Tag;
            Result = SelectedChoice.ChoiceText;
            button.IsChecked = true;
            ToggleButtonChecked = button;
        }
        #endregion
        #region RadioButton_Loaded
        private void RadioButton_Loaded(object sender, RoutedEventArgs e)
        {
            // Buttons add themselves as they load, so a SelectedChoice set before loading is shown
            // once its button exists.
            toggleButtons.Add((ToggleButton)sender);
            if (SelectedChoice != null)
            {                
                // Buttons without a Tag are skipped; the others are matched by IdChoice.
                var button = toggleButtons.FirstOrDefault(tb => tb.Tag != null && ((Choice) tb.Tag).IdChoice == SelectedChoice.IdChoice);
                if (button != null)
                {
                    button.IsChecked = true;
                }                 
            }            
        }
        #endregion

        #region TitreFontSize
        public const string TitreFontSizePropertyName = "TitreFontSize";

        /// <summary>
        /// The default is read from application resources when the type is first used.
        /// "TaillePoliceGrande" must be a double by then, or unboxing in the static initializer
        /// throws.
        /// </summary>
        public static readonly DependencyProperty TitreFontSizeProperty = DependencyProperty.Register(TitreFontSizePropertyName, typeof(double), typeof(QuestionOptions), new UIPropertyMetadata((double)Application.Current.Resources["TaillePoliceGrande"]));

        public double TitreFontSize
        {
            get => (double) GetValue(TitreFontSizeProperty);
            set => SetValue(TitreFontSizeProperty, value);
        }

        #endregion

        #region TextBoxFontSize

        public const string TextBoxFontSizePropertyName = "TextBoxFontSize";

        public static readonly DependencyProperty TextBoxFontSizeProperty = DependencyProperty.Register(TextBoxFontSizePropertyName, typeof(double), typeof(QuestionOptions), new UIPropertyMetadata((double)Application.Current.Resources["TaillePoliceMoyennePlus"]));

        public double TextBoxFontSize
        {
            get => (double) GetValue(TextBoxFontSizeProperty);
            set => SetValue(TextBoxFontSizeProperty, value);
        }
        #endregion

        #region TextBoxHeight

        public const string TextBoxHeightPropertyName = "TextBoxHeight";

        /// <summary>
        /// A fixed default of 68, not taken from resources like the font sizes.
        /// </summary>
        public static readonly DependencyProperty TextBoxHeightProperty = DependencyProperty.Register(TextBoxHeightPropertyName, typeof(double), typeof(QuestionOptions), new UIPropertyMetadata(68d));

        public double TextBoxHeight
        {
            get => (double)GetValue(TextBoxHeightProperty);
            set => SetValue(TextBoxHeightProperty, value);
        }
        #endregion

        #region TexteFontSize

        public const string TexteFontSizePropertyName = "TexteFontSize";

        public static readonly DependencyProperty TexteFontSizeProperty = DependencyProperty.Register(TexteFontSizePropertyName, typeof(double), typeof(QuestionOptions), new UIPropertyMetadata((double)Application.Current.Resources["TaillePoliceMoyennePlus"]));

        public double TexteFontSize
        {
            get => (double)GetValue(TexteFontSizeProperty);
            set => SetValue(TexteFontSizeProperty, value);
        }


        #endregion

        #region TexteFontFamily

        public const string TexteFontFamilyPropertyName = "TexteFontFamily";

        /// <summary>
        /// "PoliceDemi" is read the same way. A missing key gives a null default font family rather
        /// than an error, because the cast is to a reference type.
        /// </summary>
        public static readonly DependencyProperty TexteFontFamilyProperty = DependencyProperty.Register(TexteFontFamilyPropertyName, typeof(System.Windows.Media.FontFamily), typeof(QuestionOptions), new UIPropertyMetadata((System.Windows.Media.FontFamily)Application.Current.Resources["PoliceDemi"]));

        public System.Windows.Media.FontFamily TexteFontFamily
        {
            get => (System.Windows.Media.FontFamily)GetValue(TexteFontFamilyProperty);
            set => SetValue(TexteFontFamilyProperty, value);
        }


        #endregion

    }
}
