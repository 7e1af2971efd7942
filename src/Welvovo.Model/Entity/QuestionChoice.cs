/*
 * Join row that links a question, by its code, to one Choice it offers.
 */
namespace Welvovo.Model.Entity
{
    public class QuestionChoice
    {
        public long CodeQuestion { get; set; }
        public int IdChoice { get; set; }

        public virtual Question CodeQuestionNavigation { get; set; }
        public virtual Choice IdChoiceNavigation { get; set; }
    }
}
