/*
 * Provides the shared properties of a question group: a header visibility flag, a group name, a
 * list of questions and a list of nested groups. It holds only data; derived controls such as
 * QuestionGroup present it.
 */
using System.Collections;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Questions
{
    public abstract class QuestionGroupAbstract : UserControl
    {
        public const string VisibilityHeaderPropertyName = "VisibilityHeader";
        /// <summary>
        /// The header is shown unless this is set to Collapsed or Hidden.
        /// </summary>
        public static readonly DependencyProperty VisibilityHeaderProperty = DependencyProperty.Register(VisibilityHeaderPropertyName, typeof(Visibility), typeof(QuestionGroupAbstract), new UIPropertyMetadata(Visibility.Visible));

        public Visibility VisibilityHeader
        {
            get { return (Visibility)GetValue(VisibilityHeaderProperty); }
            set { SetValue(VisibilityHeaderProperty, value); }
        }

        public const string GroupNamePropertyName = "GroupName";
        /// <summary>
        /// An unset name reads as an empty string.
        /// </summary>
        public static readonly DependencyProperty GroupNameProperty = DependencyProperty.Register(GroupNamePropertyName, typeof(string), typeof(QuestionGroup), new UIPropertyMetadata(string.Empty));

        public string GroupName
        {
            get { return (string)GetValue(GroupNameProperty); }
            set { SetValue(GroupNameProperty, value); }
        }

        public const string QuestionsPropertyName = "Questions";
        /// <summary>
        /// Declared as IList, so any list can be assigned; the default is a
        /// List&lt;QuestionBase&gt;.
        /// </summary>
        public static readonly DependencyProperty QuestionsProperty = DependencyProperty.Register(QuestionsPropertyName, typeof(IList), typeof(QuestionGroup), new UIPropertyMetadata(new List<QuestionBase>()));


        public const string QuestionsGroupPropertyName = "QuestionsGroup";
        /// <summary>
        /// Nested groups, which allow groups within groups; the default is a
        /// List&lt;QuestionGroup&gt;.
        /// </summary>
        public static readonly DependencyProperty QuestionsGroupProperty = DependencyProperty.Register(QuestionsGroupPropertyName, typeof(IList), typeof(QuestionGroup), new UIPropertyMetadata(new List<QuestionGroup>()));

        protected QuestionGroupAbstract()
        {
            SetValue(QuestionsProperty, new List<QuestionBase>());
            SetValue(QuestionsGroupProperty, new List<QuestionGroup>());
        }

        public IList Questions
        {
            get
            {
                return (IList)GetValue(QuestionsProperty);
            }
            set
            {
                SetValue(QuestionsProperty, value);
            }
        }

        public IList QuestionsGroup
        {
            get
            {
                return (IList)GetValue(QuestionsGroupProperty);
            }
            set
            {
                SetValue(QuestionsGroupProperty, value);
            }
        }
    }
}
