/*
 * Describes one step of the question sequence: an identifier, a situation type, a main text, a
 * social status, an active flag, a tri-state validity flag, a details object and two lists of
 * questions. Every member is a dependency property that only stores its value for bindings, with
 * no logic here. QuestionsMasterDetails holds these controls in its StepItemsList and is the code
 * that switches IsActive when its list selection changes.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using Welvovo.Controls.Base.ControlesUtilisateur;
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using static Welvovo.Model.Entity.ResultatStatutRem;
using Welvovo.Model.STATUTREM;

namespace Welvovo.Controls.VNext.ControlesUtilisateur.STATUTREM
{
    /// <summary>
    /// Logique d'interaction pour StepItem.xaml
    /// </summary>
    public partial class StepItem : UserControl
    {
        public StepItem()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Id defaults to 0. No uniqueness or range check is made here, so several steps can share
        /// an Id.
        /// </summary>
        public const string IdPropertyName = "Id";

        public static readonly DependencyProperty IdProperty = DependencyProperty.Register(IdPropertyName,
                                                                                                 typeof(int),
                                                                                                 typeof(StepItem),
                                                                                                 new UIPropertyMetadata(0));

        public int Id
        {
            get { return  (int) GetValue(IdProperty); }
            set { SetValue(IdProperty, value); }
        }

        public const string TypeSituationPropertyName = "TypeSituation";

        public static readonly DependencyProperty TypeSituationProperty = DependencyProperty.Register(TypeSituationPropertyName,
                                                                                                 typeof(ETypesSituation),
                                                                                                 typeof(StepItem),
                                                                                                 new UIPropertyMetadata(default(ETypesSituation)));

        public ETypesSituation TypeSituation
        {
            get { return (ETypesSituation) GetValue(TypeSituationProperty); }
            set { SetValue(TypeSituationProperty, value); }
        }

        public const string TextePrincipalPropertyName = "TextePrincipal";

        /// <summary>
        /// The empty default means an unset step shows no text rather than null.
        /// </summary>
        public static readonly DependencyProperty TextePrincipalProperty = DependencyProperty.Register(TextePrincipalPropertyName,
                                                                                                 typeof(string),
                                                                                                 typeof(StepItem),
                                                                                                 new UIPropertyMetadata(string.Empty));

        public string TextePrincipal
        {
            get { return (string) GetValue(TextePrincipalProperty); }
            set { SetValue(TextePrincipalProperty, value); }
        }

        public const string StatutSocialPropertyName = "StatutSocial";

        /// <summary>
        /// Starts at StatutSocial.AUCUN until a caller assigns a status.
        /// </summary>
        public static readonly DependencyProperty StatutSocialProperty = DependencyProperty.Register(StatutSocialPropertyName,
                                                                                                 typeof(StatutSocial),
                                                                                                 typeof(StepItem),
                                                                                                 new UIPropertyMetadata(StatutSocial.AUCUN));

        public StatutSocial StatutSocial
        {
            get { return (StatutSocial) GetValue(StatutSocialProperty); }
            set { SetValue(StatutSocialProperty, value); }
        }

        public const string IsActivePropertyName = "IsActive";

        /// <summary>
        /// QuestionsMasterDetails writes this flag: it clears it on every listed step and sets it
        /// on the selected one, so within that list at most one step is true.
        /// </summary>
        public static readonly DependencyProperty IsActiveProperty = DependencyProperty.Register(IsActivePropertyName,
                                                                                                 typeof(bool),
                                                                                                 typeof(StepItem),
                                                                                                 new UIPropertyMetadata(false));

        public bool IsActive
        {
            get { return (bool) GetValue(IsActiveProperty); }
            set { SetValue(IsActiveProperty, value); }
        }

        public const string EstValidePropertyName = "EstValide";

        /// <summary>
        /// A nullable bool with three states: true, false and null. Null is the default until a
        /// value is assigned.
        /// </summary>
        public static readonly DependencyProperty EstValideProperty = DependencyProperty.Register(EstValidePropertyName,
                                                                                                 typeof(bool?),
                                                                                                 typeof(StepItem),
                                                                                                 new UIPropertyMetadata(null));

        public bool? EstValide
        {
            get { return (bool?) GetValue(EstValideProperty); }
            set { SetValue(EstValideProperty, value); }
        }

        public const string StepQuestionsDetailPropertyName = "StepQuestionsDetail";

        /// <summary>
        /// Null by default. This class never creates or reads the object and only stores it for
        /// bindings.
        /// </summary>
        public static readonly DependencyProperty StepQuestionsDetailProperty = DependencyProperty.Register(
            StepQuestionsDetailPropertyName,
            typeof(StepQuestionsDetails),
            typeof(StepItem),
            new UIPropertyMetadata(null));

        public StepQuestionsDetails StepQuestionsDetail
        {
            get { return (StepQuestionsDetails) GetValue(StepQuestionsDetailProperty); }
            set { SetValue(StepQuestionsDetailProperty, value); }
        }

        public const string QuestionsPropertyName = "Questions";

        /// <summary>
        /// Null by default, so a list must be assigned before items can be added. Because it is a
        /// plain List, adding or removing items raises no change notification; only assigning a new
        /// list through the setter updates bindings.
        /// </summary>
        public static readonly DependencyProperty QuestionsProperty = DependencyProperty.Register(
            QuestionsPropertyName,
            typeof(List<QuestionBase>),
            typeof(StepItem),
            new UIPropertyMetadata(null));

        public List<QuestionBase> Questions
        {
            get { return (List<QuestionBase>) GetValue(QuestionsProperty); }
            set { SetValue(QuestionsProperty, value); }
        }

        public const string QuestionsObligatoiresPropertyName = "QuestionsObligatoires";

        /// <summary>
        /// A separate list from Questions, also null by default and without change notification.
        /// Nothing here keeps it a subset of Questions or ties the two together.
        /// </summary>
        public static readonly DependencyProperty QuestionsObligatoiresProperty = DependencyProperty.Register(
            QuestionsObligatoiresPropertyName,
            typeof(List<QuestionBase>),
            typeof(StepItem),
            new UIPropertyMetadata(null));

        public List<QuestionBase> QuestionsObligatoires
        {
            get { return (List<QuestionBase>) GetValue(QuestionsObligatoiresProperty); }
            set { SetValue(QuestionsObligatoiresProperty, value); }
        }
    }
}
