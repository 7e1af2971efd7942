/*
 * A validation rule with an error message, optionally tied to a question through CodeQuestion and
 * to a rubric code, and referenced by the screen question entries in EcranQuestions.
 */
using System.Collections.Generic;

namespace Welvovo.Model.Entity
{
    public class ConditionValidationQuestion
    {
        public ConditionValidationQuestion()
        {
            EcranQuestions = new HashSet<EcranQuestions>();
        }

        public long Id { get; set; }
        public string MessageErreur { get; set; }
        public int? CodeRubriqueValidation { get; set; }
        public long? CodeQuestion { get; set; }

        public virtual Question CodeQuestionNavigation { get; set; }
        public virtual ICollection<EcranQuestions> EcranQuestions { get; set; }
    }
}
