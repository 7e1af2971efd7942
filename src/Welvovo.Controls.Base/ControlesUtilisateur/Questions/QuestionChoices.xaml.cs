/*
 * Presents a single-answer question whose string Result can hold either a choice's text or a
 * number, and maps that answer to a Choice in SelectedChoice. When the text parses as an integer,
 * the choice is looked up by IdChoice, and 0 and 1 fall back to the false/non and true/oui
 * choices. Any other text is matched on ChoiceText. Setting SelectedChoice writes its text back
 * into Result, so a numeric answer is replaced by the choice's text. Toggle buttons register on
 * Loaded so that a selection can be shown as checked. The last button the user checked is
 * remembered so that an emptied Result can uncheck it.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
    /// <summary>
    /// Interaction logic for QuestionChoices.xaml
    /// </summary>
    [System.Windows.Markup.ContentProperty("Choices")]
    public partial class QuestionChoices : QuestionBase
    {
        /// <summary>
        /// The last button the user checked; ClearChoices unchecks it when Result is emptied.
        /// </summary>
        private ToggleButton ToggleButtonChecked;
        /// <summary>
        /// Filled by RadioButton_Loaded. Each button's Tag must be a Choice, because selection
        /// lookups compare its IdChoice.
        /// </summary>
        private List<ToggleButton> toggleButtons = new List<ToggleButton>();

        public const string ChoicesPropertyName = "Choices";
        public static readonly DependencyProperty ChoicesProperty = DependencyProperty.Register(ChoicesPropertyName, typeof(IList), typeof(QuestionChoices), new UIPropertyMetadata(null));

        public const string SelectedChoicePropertyName = "SelectedChoice";
        /// <summary>
        /// A change runs UpdateResult, which copies the choice's text into Result.
        /// </summary>
        public static readonly DependencyProperty SelectedChoiceProperty = DependencyProperty.Register(SelectedChoicePropertyName, typeof(Choice), typeof(QuestionChoices), new UIPropertyMetadata(null, new PropertyChangedCallback(UpdateResult)));

        public const string TitreFontSizePropertyName = "TitreFontSize";
        /// <summary>
        /// The default is read once, when the type is first initialized, from the application
        /// resource TaillePoliceGrande, which must exist as a double by then.
        /// </summary>
        public static readonly DependencyProperty TitreFontSizeProperty = DependencyProperty.Register(TitreFontSizePropertyName, typeof(double), typeof(QuestionChoices), new UIPropertyMetadata((double)Application.Current.Resources["TaillePoliceGrande"]));

        public const string TextBoxFontSizePropertyName = "TextBoxFontSize";
        public static readonly DependencyProperty TextBoxFontSizeProperty = DependencyProperty.Register(TextBoxFontSizePropertyName, typeof(double), typeof(QuestionChoices), new UIPropertyMetadata((double)Application.Current.Resources["TaillePoliceMoyennePlus"]));

        public const string TextBoxHeightPropertyName = "TextBoxHeight";
        /// <summary>
        /// Default height is 68 device-independent units.
        /// </summary>
        public static readonly DependencyProperty TextBoxHeightProperty = DependencyProperty.Register(TextBoxHeightPropertyName, typeof(double), typeof(QuestionChoices), new UIPropertyMetadata(68.0));

        public const string IsControlComboBoxPropertyName = "IsControlComboBox";
        public static readonly DependencyProperty IsControlComboBoxProperty = DependencyProperty.Register(IsControlComboBoxPropertyName, typeof(bool), typeof(QuestionChoices), new UIPropertyMetadata(false));

        public QuestionChoices()
        {
            Choices = new List<Choice>();
            InitializeComponent();
        }

        static QuestionChoices()
        {
           

            ResultProperty.OverrideMetadata(typeof(QuestionChoices), new FrameworkPropertyMetadata(string.Empty, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, new PropertyChangedCallback(ResultPropertyChanged)));
        }


        private static void ResultPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is QuestionChoices questionChoices)
            {
                // A null or empty answer clears the selection and unchecks the last checked
                // button.
                if (string.IsNullOrEmpty(e.NewValue?.ToString()))
                {
                    ClearChoices(questionChoices);
                }
            }

            QuestionChoices question = d as QuestionChoices;
            if (question != null)
            {
                if (!string.IsNullOrEmpty(e.NewValue?.ToString()))
                {
                    int idChoice;
                    Choice choice = null;
                    // Example: "2" parses and is looked up by IdChoice 2; "Oui" does not parse and
                    // is matched on its text.
                    bool isInt = int.TryParse(e.NewValue.ToString(), out idChoice);
                    // A Result equal to the current choice's text keeps that choice.
                    bool keepsSelection = question.SelectedChoice != null && question.SelectedChoice.ChoiceText == e.NewValue.ToString();

                    // With no choices, nothing is selected and Result keeps the value it was
                    // given.
                    if (question.Choices.Count > 0)
                    {
                        if (keepsSelection)
                        {
                            choice = question.SelectedChoice;
                        }
                        else if (isInt)
                        {
                            choice = question.Choices.Cast<Choice>().FirstOrDefault(c => c.IdChoice == idChoice);
                            // The yes/no fallback only applies when no choice has that IdChoice.
                            choice = CheckIfChoiceIsBoolean(question, choice, idChoice);
                        }
                        else
                        {
                            choice = question.Choices.Cast<Choice>().FirstOrDefault(c => c.ChoiceText == e.NewValue.ToString());
                        }
                        
                        // Set to null when nothing matched, and UpdateResult then leaves Result
                        // unchanged. A non-null choice makes UpdateResult replace Result with the
                        // choice's text. That re-enters this callback, which keeps the same choice,
                        // so no further change follows.
                        question.SelectedChoice = choice;

                        if (question.SelectedChoice != null)
                        {
                            // Buttons that have not loaded yet are skipped here;
                            // RadioButton_Loaded checks them later.
                            CheckButtonIfSelectedChoiceExist(question);
                        }
                        else if (question.ToggleButtonChecked != null)
                        {
                            question.ToggleButtonChecked.IsChecked = false;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Maps 0 and 1 to a yes/no choice only when no choice has that IdChoice. The text is
        /// compared after ToLower, so "NON" and "Non" both match 0. Trace: Result "1" with choices
        /// Oui (id 5) and Non (id 6) returns Oui. Any other number, or no matching text, returns
        /// null.
        /// </summary>
        private static Choice CheckIfChoiceIsBoolean(QuestionChoices questionChoice, Choice selectedChoice, int idChoice)
        {
            if (selectedChoice == null)
            {
                var query = questionChoice.Choices.Cast<Choice>();
                if (idChoice == 0)
                {
                    if (query.Any(c => c.ChoiceText.ToLower() == "false" || c.ChoiceText.ToLower() == "non"))
                    {
                        // If several choices qualify, the first one wins.
                        selectedChoice = query.First(c => c.ChoiceText.ToLower() == "false" || c.ChoiceText.ToLower() == "non");

                        return selectedChoice;
                    }
                }
                if (idChoice == 1)
                {
                    if (query.Any(c => c.ChoiceText.ToLower() == "true" || c.ChoiceText.ToLower() == "oui"))
                    {
                        selectedChoice = query.First(c => c.ChoiceText.ToLower() == "true" || c.ChoiceText.ToLower() == "oui");
                    }
                }
            }
            return selectedChoice;
        }


        private static void CheckButtonIfSelectedChoiceExist(QuestionChoices questionChoice)
        {
            // Matches on IdChoice rather than on the object, so a different Choice instance with
            // the same id still checks the right button.
            ToggleButton toggleButtonBool = questionChoice.toggleButtons.FirstOrDefault(tb => ((Choice)tb.Tag).IdChoice == questionChoice.SelectedChoice.IdChoice);
            if (toggleButtonBool != null)
            {
                toggleButtonBool.IsChecked = true;
            }
        }

        private static void ClearChoices(QuestionChoices question)
        {
             // Acts only when something is selected, so repeated clears do nothing.
             if (question.SelectedChoice != null)
                {
                    // UpdateResult ignores null, so clearing does not write anything back into
                    // Result.
                    question.SelectedChoice = null;
                
                if(question.ToggleButtonChecked != null)
                    {
                        question.ToggleButtonChecked.IsChecked = false;
                    }
                }
        }




        #region Choices (IList)

        public IList Choices
        {
            get { return (IList)GetValue(ChoicesProperty); }
            set { SetValue(ChoicesProperty, value); }
        }


        #endregion

        #region SelectedChoice (Choice)

        public Choice SelectedChoice
        {
            get { return (Choice)GetValue(SelectedChoiceProperty); }
            set { SetValue(SelectedChoiceProperty, value); }
        }


        #endregion

        #region Evénements


        private static void UpdateResult(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            QuestionBase question = (QuestionBase)d;
            // A null choice leaves Result as it is; emptying goes through ClearChoices instead.
            if (((QuestionChoices)d).SelectedChoice != null)
            {
                question.Result = ((QuestionChoices)d).SelectedChoice.ChoiceText;
            }
        }
        


        private void RadioButtonChoice_Checked(object sender, RoutedEventArgs e)
        {
            ToggleButton toggleButton = (ToggleButton)sender;

            // The button's Tag carries its Choice. Setting it already updates Result through
            // UpdateResult, so the next line assigns the same text again and causes no further
            // change.
            SelectedChoice = (Choice)toggleButton.Tag;

            Result = SelectedChoice.ChoiceText;

            // Keeps the button checked and remembers it for ClearChoices.
            toggleButton.IsChecked = true;

            ToggleButtonChecked = toggleButton;
        }


        private void RadioButton_Loaded(object sender, RoutedEventArgs e)
        {
            // Buttons are registered only when there are fewer than five choices. With five or
            // more, a selection coming from Result never checks a button.
            if(Choices.Count < 5 )
            {
                toggleButtons.Add((ToggleButton)sender);

                // Applies a selection that arrived before this button loaded.
                if(SelectedChoice != null)
                {
                    ToggleButton toggleButton = toggleButtons.FirstOrDefault(tb => ((Choice)tb.Tag).IdChoice == SelectedChoice.IdChoice);
                    if (toggleButton != null)
                    {
                        toggleButton.IsChecked = true;
                    }
                }

            }
        }
        #endregion
        #region TitreFontSize dependency property


        public double TitreFontSize
        {
            get { return (double)GetValue(TitreFontSizeProperty); }
            set { SetValue(TitreFontSizeProperty, value); }
        }


        #endregion

        #region TextBoxFontSize dependency property


        public double TextBoxFontSize
        {
            get { return (double)GetValue(TextBoxFontSizeProperty); }
            set { SetValue(TextBoxFontSizeProperty, value); }
        }


        #endregion

        #region TextBoxHeight dependency property


        public double TextBoxHeight
        {
            get { return (double)GetValue(TextBoxHeightProperty); }
            set { SetValue(TextBoxHeightProperty, value); }
        }


        #endregion

        #region IsControlComboBox dependency property


        public bool IsControlComboBox
        {
            get { return (bool)GetValue(IsControlComboBoxProperty); }
            set { SetValue(IsControlComboBoxProperty, value); }
        }


        #endregion
    }      
}
