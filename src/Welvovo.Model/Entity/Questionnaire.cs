/*
 * A titled questionnaire whose content is its list of QuestionQuestionnaire rows, which place
 * screen questions in it.
 */
using System.Collections.Generic;

namespace Welvovo.Model.Entity
{
    public class Questionnaire
    {
        public Questionnaire()
        {
            Question_Questionnaires = new HashSet<QuestionQuestionnaire>();
        }

        public int Id { get; set; }
        public string Titre { get; set; }

        public virtual ICollection<QuestionQuestionnaire> Question_Questionnaires { get; set; }
    }
}
