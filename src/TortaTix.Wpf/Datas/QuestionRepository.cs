/*
 * Fetches one question by its numeric code together with its EcranQuestions and
 * ConditionValidationQuestion navigations. The entity stays tracked, so changes to it are saved
 * with the shared context.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;
using Microsoft.EntityFrameworkCore;
using System.Linq;

namespace TortaTix.Wpf.Datas {
    public class QuestionRepository : Repository<Question>, IQuestionRepository {
        public QuestionRepository(BaseWelvovoContext context) : base(context) { }
        public BaseWelvovoContext basewelvovoContext => Context;

        public Question GetQuestion(long codeQuestion) {
            // Returns null when no question has this code, and only the first match if codes
            // repeat.
            return Context.Question.Where(obj => obj.Code == codeQuestion).Include(obj => obj.EcranQuestions).
                     Include(obj=>obj.ConditionValidationQuestion).FirstOrDefault();
        }

    }
}
