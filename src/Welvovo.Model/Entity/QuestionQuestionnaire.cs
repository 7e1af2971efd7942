/*
 * Places a screen question in a questionnaire under a parent screen question, with a step label,
 * an optional order and an optional nested flag. The parent id is not nullable, so every row must
 * name a parent.
 */
namespace Welvovo.Model.Entity
{
    public class QuestionQuestionnaire
    {
        public int Id { get; set; }
        public int IdQuestionnaire { get; set; }
        public virtual Questionnaire IdQuestionnaireNavigation { get; set; }

        public long IdEcranQuestion { get; set; }
        public virtual EcranQuestions IdEcranQuestionsNavigation { get; set; }
        
        public long IdEcranQuestionParent { get; set; }
        public virtual EcranQuestions IdEcranQuestionsParentNavigation { get; set; }
        
        public string LibelleEtape { get; set; }
        public int? Ordre { get; set; }
        public bool? IsNested { get; set; }
    }
}
