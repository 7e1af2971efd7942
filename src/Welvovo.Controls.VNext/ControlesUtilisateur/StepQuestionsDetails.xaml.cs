/*
 * Detail of one step of a question screen: its title, the questions it shows and the "next step"
 * button, whose command, enabled state and visibility the screen's view model sets.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    public partial class StepQuestionsDetails : UserControl
    {
        /// <summary>
        /// Title starts as an empty string rather than null, so a binding reads text even before a
        /// title is assigned.
        /// </summary>
        public static readonly DependencyProperty TitleProperty = DependencyProperty.Register("Title", typeof(string), typeof(StepQuestionsDetails), new UIPropertyMetadata(string.Empty));
        public string Title
        {
            get { return (string)GetValue(TitleProperty); }
            set { SetValue(TitleProperty, value); }
        }

        /// <summary>
        /// Null by default, so a list must be assigned before questions can be added. Because it is
        /// a plain List, adding or removing items raises no change notification; only assigning a
        /// new list through the setter updates bindings.
        /// </summary>
        public static readonly DependencyProperty ListQuestionsProperty = DependencyProperty.Register("ListQuestions", typeof(List<QuestionBase>), typeof(StepQuestionsDetails), new UIPropertyMetadata(null));
        public List<QuestionBase> ListQuestions
        {
            get { return (List<QuestionBase>)GetValue(ListQuestionsProperty); }
            set { SetValue(ListQuestionsProperty, value); }
        }

        /// <summary>
        /// Null until a command is assigned, so the property holds no action at first.
        /// </summary>
        public static readonly DependencyProperty EtapeSuivanteCommandProperty = DependencyProperty.Register("EtapeSuivanteCommand", typeof(ICommand), typeof(StepQuestionsDetails), new UIPropertyMetadata(null));
        public ICommand EtapeSuivanteCommand
        {
            get { return (ICommand)GetValue(EtapeSuivanteCommandProperty); }
            set { SetValue(EtapeSuivanteCommandProperty, value); }
        }

        /// <summary>
        /// Starts false, so this flag stays off until the view model sets it to true.
        /// </summary>
        public static readonly DependencyProperty ButtonEtapeSuivanteEnabledProperty = DependencyProperty.Register("ButtonEtapeSuivanteEnabled", typeof(bool), typeof(StepQuestionsDetails), new UIPropertyMetadata(false));
        public bool ButtonEtapeSuivanteEnabled
        {
            get { return (bool)GetValue(ButtonEtapeSuivanteEnabledProperty); }
            set { SetValue(ButtonEtapeSuivanteEnabledProperty, value); }
        }

        /// <summary>
        /// Starts Visible while ButtonEtapeSuivanteEnabled starts false, so the two defaults differ
        /// until both are set.
        /// </summary>
        public static readonly DependencyProperty ButtonEtapeSuivanteVisibilityProperty = DependencyProperty.Register("ButtonEtapeSuivanteVisibility", typeof(Visibility), typeof(StepQuestionsDetails), new UIPropertyMetadata(Visibility.Visible));
        public Visibility ButtonEtapeSuivanteVisibility
        {
            get { return (Visibility)GetValue(ButtonEtapeSuivanteVisibilityProperty); }
            set { SetValue(ButtonEtapeSuivanteVisibilityProperty, value); }
        }

        /// <summary>
        /// The defaults above come from each property's metadata, not from this constructor, which
        /// only loads the XAML.
        /// </summary>
        public StepQuestionsDetails()
        {
            InitializeComponent();
        }
    }
}
