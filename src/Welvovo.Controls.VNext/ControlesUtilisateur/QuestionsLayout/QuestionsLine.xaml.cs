/*
 * One row of the questions layout; it carries the list of QuestionBase items for that row and
 * leaves their display entirely to its markup.
 */
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;

namespace Welvovo.Controls.VNext.ControlesUtilisateur.QuestionsLayout
{
    /// <summary>
    /// Logique d'interaction pour QuestionsLine.xaml
    /// </summary>
    public partial class QuestionsLine : UserControl
    {
        public const string LineOfQuestionsPropertyName = "LineOfQuestions";


        #region Dependency Properties
        /// <summary>
        /// List&lt;T&gt; raises no collection-change notifications, so adding or removing questions
        /// in a list that is already assigned does not update the row; assign a new list instead.
        /// The default is null.
        /// </summary>
        public static readonly DependencyProperty LineOfQuestionsProperty = DependencyProperty.Register(LineOfQuestionsPropertyName, typeof(List<QuestionBase>), typeof(QuestionsLine), new UIPropertyMetadata(null));

        #endregion
        public QuestionsLine()
        {
            this.InitializeComponent();
        }
        public List<QuestionBase> LineOfQuestions
        {
            get { return (List<QuestionBase>)GetValue(LineOfQuestionsProperty); }
            set { this.SetValue(LineOfQuestionsProperty, value); }
        }
    }
}
