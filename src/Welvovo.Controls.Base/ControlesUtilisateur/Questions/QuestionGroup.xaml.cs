/*
 * Declares a question group with a styled header. Child elements written in markup go into the
 * Questions list inherited from QuestionGroupAbstract, which is the content property.
 */
using System.Windows;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
    /// <summary>
    /// Interaction logic for QuestionGroup.xaml
    /// </summary>
    [System.Windows.Markup.ContentProperty("Questions")]
    public partial class QuestionGroup : QuestionGroupAbstract
    {
        public const string TextBlockHeaderStylePropertyName = "TextBlockHeaderStyle";
        /// <summary>
        /// The default style comes from the SubHeader application resource, read once when the type
        /// is first initialized.
        /// </summary>
        public static readonly DependencyProperty TextBlockHeaderStyleProperty = DependencyProperty.Register(TextBlockHeaderStylePropertyName, typeof(Style), typeof(QuestionGroup), new UIPropertyMetadata((Style)Application.Current.Resources["SubHeader"]));

        public QuestionGroup()
        {
            InitializeComponent();
        }

        #region TextBlockHeaderStyle dependency property


        public Style TextBlockHeaderStyle
        {
            get { return (Style)GetValue(TextBlockHeaderStyleProperty); }
            set { SetValue(TextBlockHeaderStyleProperty, value); }
        }


        #endregion
    }
}
