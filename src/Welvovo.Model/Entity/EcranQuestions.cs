/*
 * Places one question on one screen. Each row ties a Question, an optional category and an
 * optional validation condition to a screen code, and adds display order, line position, input
 * size and a default value. QuestionQuestionnaire rows point at it in two roles, as the screen
 * question itself and as its parent, so the class keeps one inverse collection for each role.
 */
using System.Collections.Generic;

namespace Welvovo.Model.Entity
{
    public class EcranQuestions
    {
        /// <summary>
        /// Both link collections start empty, so a new instance can take links without null checks.
        /// </summary>
        public EcranQuestions()
        {
            EcranQuestion_Questionnaires = new HashSet<QuestionQuestionnaire>();
            EcranQuestionParent_Questionnaires = new HashSet<QuestionQuestionnaire>();
        }

        public long Code { get; set; }
        public string CodeEcran { get; set; }
        public int? CodeCategorie { get; set; }
        public int? CodeSousCategorie { get; set; }
        public long? CodeQuestion { get; set; }
        public long? CodeConditionValidation { get; set; }
        public int? CodeRubriqueConditionAffichage { get; set; }
        public string InputSize { get; set; }
        public int? DefaultValue { get; set; }
        public int? CodeRubriqueConditionAffichageReadOnly { get; set; }
        public int? Ordre { get; set; }
        public int? PositionLigne { get; set; }

        public virtual CategorieQuestion CodeCategorieNavigation { get; set; }
        public virtual ConditionValidationQuestion CodeConditionValidationNavigation { get; set; }
        public virtual Question CodeQuestionNavigation { get; set; }
        public virtual ICollection<QuestionQuestionnaire> EcranQuestion_Questionnaires { get; set; }
        public virtual ICollection<QuestionQuestionnaire> EcranQuestionParent_Questionnaires { get; set; }
    }
}
