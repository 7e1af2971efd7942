/*
 * Offers a single-choice list of Choice items declared as XAML content, and keeps each item's
 * IsSelected flag in step with the stored Result string. Whenever Result changes to a non-blank
 * value, the item whose ChoiceText matches is flagged and all others are cleared. When the control
 * loads with a blank Result, the items preselected in markup decide SelectedChoice instead. More
 * than one preselected item is refused with an exception.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using static Welvovo.Model.Entity.Question;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
    /// <summary>
    /// Interaction logic for QuestionList.xaml
    /// </summary>
    [ContentProperty("Choices")]
    public partial class QuestionList : QuestionBase
    {
        public QuestionList()
        {
            InitializeComponent();
            // Each instance gets its own list, so XAML content has a list to add to instead of the
            // null default.
            Choices = new List<Choice>();
            Loaded += QuestionList_Loaded;
        }

        public const String ComboBoxInputSizePropertyName = "ComboBoxInputSize";

        public static readonly DependencyProperty ComboBoxInputSizeProperty =
           DependencyProperty.Register(ComboBoxInputSizePropertyName, typeof(int), typeof(QuestionList),
           new UIPropertyMetadata(160));

        public int ComboBoxInputSize
        {
            get { return (int)GetValue(ComboBoxInputSizeProperty); }
            set { SetValue(ComboBoxInputSizeProperty, value); }
        }

        public const String SelectedChoicePropertyName = "SelectedChoice";

        public static readonly DependencyProperty SelectedChoiceProperty =
            DependencyProperty.Register(SelectedChoicePropertyName, typeof(Choice), typeof(QuestionList),
            new UIPropertyMetadata(null));

        public Choice SelectedChoice
        {
            get { return (Choice)GetValue(SelectedChoiceProperty); }
            set { SetValue(SelectedChoiceProperty, value); }
        }

        public const String InputSizePropertyName = "InputSize";

        public static readonly DependencyProperty InputSizeProperty =
            DependencyProperty.Register(InputSizePropertyName, typeof(EInputSize), typeof(QuestionList),
            new UIPropertyMetadata(EInputSize.XXXTraLarge));

        public EInputSize InputSize
        {
            get { return (EInputSize)GetValue(InputSizeProperty); }
            set { SetValue(InputSizeProperty, value); }
        }

        public const String ChoicesPropertyName = "Choices";


        public static readonly DependencyProperty ChoicesProperty =
            DependencyProperty.Register(ChoicesPropertyName, typeof(IList), typeof(QuestionList),
            new UIPropertyMetadata(null));


        public IList Choices
        {
            get { return (IList)GetValue(ChoicesProperty); }
            set { SetValue(ChoicesProperty, value); }
        }

        public const String SelectedIndexPropertyName = "SelectedIndex";
        /// <summary>
        /// With no default given, the index starts at 0.
        /// </summary>
        public static readonly DependencyProperty SelectedIndexProperty =
            DependencyProperty.Register(SelectedIndexPropertyName, typeof(int), typeof(QuestionList),
            new UIPropertyMetadata());

        public int SelectedIndex
        {
            get { return (int)this.GetValue(SelectedIndexProperty); }
            set { this.SetValue(SelectedIndexProperty, value); }
        }


        static QuestionList()
        {
            // For this type only, Result defaults to an empty string and binds two-way by default.
            // Each change runs ResultPropertyChanged.
            ResultProperty.OverrideMetadata(typeof(QuestionList),
                 new FrameworkPropertyMetadata(string.Empty, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, ResultPropertyChanged));
        }

        private static void ResultPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is QuestionList thisQuestionList)
            {
                // A null or blank Result leaves the current selection flags untouched.
                if (!string.IsNullOrWhiteSpace(e.NewValue?.ToString()))
                {
                    // The comparison is exact and case-sensitive. With Result "Oui" and choices
                    // "Oui" and "Non", only "Oui" is flagged. If no choice matches, all are
                    // cleared. If two choices share the same text, both are flagged. A choice with
                    // a null ChoiceText throws.
                    thisQuestionList.Choices.Cast<Choice>().ToList().ForEach(c =>
                     {
                         c.IsSelected = c.ChoiceText.Equals(e.NewValue.ToString());
                     });
                }
            }
        }

        private void QuestionList_Loaded(object sender, RoutedEventArgs e)
        {
            // A stored answer takes precedence, because its flags were already set when Result
            // changed.
            if (!string.IsNullOrWhiteSpace(Result))
                return;
            // This check runs each time Loaded fires and only looks at flags set in markup or by a
            // caller.
            if (Choices.Cast<Choice>().Count(c => c.IsSelected) > 1)
                throw new InvalidOperationException("Un seul choix peut etre choisie par défaut");
            // This is null when no choice is preselected.
            SelectedChoice = Choices.Cast<Choice>().FirstOrDefault(c => c.IsSelected);
        }
    }
}
