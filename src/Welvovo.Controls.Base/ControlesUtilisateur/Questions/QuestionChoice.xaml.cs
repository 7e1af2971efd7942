/*
 * Presents a single-answer question as a set of Choice items and keeps the string Result in step
 * with whichever choice is selected. Result binds two-way by default. Setting it to a non-blank
 * text marks the choice with that text. Checking a radio button writes the button's content back
 * into Result and raises a static event. On Loaded, a choice preselected in markup becomes the
 * first Result, unless a bound value has already arrived.
 */
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using System;
using System.Collections;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
    /// <summary>
    /// Interaction logic for QuestionChoice.xaml
    /// </summary>
    [System.Windows.Markup.ContentProperty("Choices")]
    public partial class QuestionChoice : QuestionBase
    {
        /// <summary>
        /// Static, so one subscription hears every QuestionChoice instance; the control whose
        /// button was checked is passed as the argument.
        /// </summary>
        public static event IsCheckedChangedDelegate IsCheckedChangedEvent;

        public const string ChoicesPropertyName = "Choices";
        public static readonly DependencyProperty ChoicesProperty = DependencyProperty.Register(ChoicesPropertyName, typeof(IList), typeof(QuestionChoice), new UIPropertyMetadata(null));
       

        public QuestionChoice()
        {
            InitializeComponent();

            // Each instance gets its own list, so child items added in markup through the Choices
            // content property go into this control's list.
            Choices = new System.Collections.Generic.List<Choice>();

            Loaded += QuestionChoice_Loaded;
        }

        static QuestionChoice()
        {


            // Keeps the inherited Result property but makes it bind two-way by default, gives it
            // an empty-string default, and sends changes to ResultPropertyChanged.
            ResultProperty.OverrideMetadata(typeof(QuestionChoice), new FrameworkPropertyMetadata(string.Empty, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, new PropertyChangedCallback(ResultPropertyChanged)));
        }


        private static void ResultPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is QuestionChoice questionChoice)
            {
                // A blank value leaves the selection flags as they are. Otherwise the comparison
                // is exact and case-sensitive: Result "Oui" selects only a choice whose text is
                // exactly "Oui" and deselects all the others. Every item must be a Choice, or Cast
                // throws.
                if (!string.IsNullOrWhiteSpace(e.NewValue?.ToString()))
                {
                    foreach (Choice choice in questionChoice.Choices.Cast<Choice>())
                    {
                        choice.IsSelected = choice.ChoiceText == e.NewValue.ToString();
                    }
                }
            }
        }



        private void QuestionChoice_Loaded(object sender, RoutedEventArgs e)
        {
            // A value bound before loading takes precedence over any choice preselected in markup.
            if (!string.IsNullOrWhiteSpace(Result))
            {
                return;
            }

            if (Choices.Cast<Choice>().Count(c => c.IsSelected) > 1)
            {
                throw new InvalidOperationException("Un seul choix peut etre choisie par défaut");
            }

            // With no preselected choice, Result is set to null.
            Result = Choices.Cast<Choice>().FirstOrDefault(c=>c.IsSelected)?.ChoiceText;
        }


        #region Choices (IList)

        public IList Choices
        {
            get { return (IList)GetValue(ChoicesProperty); }
            set { SetValue(ChoicesProperty, value); }
        }


        #endregion


        #region Event Handler


        private void RadioButton_Checked(object sender, RoutedEventArgs e)
        {
            Result = (sender as RadioButton)?.Content.ToString();
            if(IsCheckedChangedEvent != null)
            {
                // Raised after Result has been updated, so handlers read the new answer.
                IsCheckedChangedEvent(this);
            }

        }
        #endregion



        public delegate void IsCheckedChangedDelegate(QuestionBase questionBase);
    }
}
