/*
 * Code-behind for a UserControl whose XAML only names it. It exposes two bindable dependency
 * properties: a list of question groups, and an item width that defaults to 800. It does no other
 * work.
 */
using System.Collections;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using Welvovo.Model.Entity;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
    [ContentProperty("QuestionGroups")]
    public partial class EcranDeQuestions : UserControl
    {
        /// <summary>
        /// These constants are the registered names and must equal the CLR wrapper names, or XAML
        /// and bindings will not find the properties.
        /// </summary>
        public const string QuestionGroupsPropertyName = "QuestionGroups";
        public const string WrapPanelItemWidthPropertyName = "WrapPanelItemWidth";
        /// <summary>
        /// No default value is given, so QuestionGroups stays null until a list is assigned or
        /// bound.
        /// </summary>
        public static readonly DependencyProperty QuestionGroupsProperty =
            DependencyProperty.Register(
                QuestionGroupsPropertyName,
                typeof(IList),
                typeof(EcranDeQuestions),
                new UIPropertyMetadata());

        public static readonly DependencyProperty WrapPanelItemWidthProperty =
            DependencyProperty.Register(
                WrapPanelItemWidthPropertyName,
                typeof(int),
                typeof(EcranDeQuestions),
                new UIPropertyMetadata(800));

        #region Constructors

        public EcranDeQuestions()
        {
            // Loads the XAML markup, which here only sets the control's name.
            InitializeComponent();
        }

        #endregion

        #region Public Properties

        public IList QuestionGroups
        {
            get => (IList)this.GetValue(QuestionGroupsProperty);
            set => this.SetValue(QuestionGroupsProperty, value);
        }

        public int WrapPanelItemWidth
        {
            get => (int)this.GetValue(WrapPanelItemWidthProperty);
            set => this.SetValue(WrapPanelItemWidthProperty, value);
        }

        #endregion
    }
}
