/*
 * Lists the question links of one questionnaire without tracking. Each link comes with its
 * questionnaire and two EcranQuestions navigations: the linked one and its parent.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;
using Microsoft.EntityFrameworkCore;
using System.Collections.Generic;
using System.Linq;

namespace TortaTix.Wpf.Datas {
    public class QuestionQuestionnaireRepository : Repository<QuestionQuestionnaire>, IQuestionQuestionnaireRepository {
        public QuestionQuestionnaireRepository(BaseWelvovoContext context) : base(context) { }
        public BaseWelvovoContext basewelvovoContext => Context;

        public List<QuestionQuestionnaire> GetQuestionQuestionnairesByIdQuestionnaire(int idQuestionnaire) {
            // No ordering is applied, so rows arrive in no guaranteed order. An unknown
            // idQuestionnaire gives an empty list. Because the rows are untracked, edits to them
            // are not saved through this context.
            return Context.Set<QuestionQuestionnaire>()
                .Where(qq => qq.IdQuestionnaire == idQuestionnaire)
                .AsNoTracking()
                .Include(qq => qq.IdQuestionnaireNavigation)
                .Include(qq => qq.IdEcranQuestionsNavigation)
                .Include(qq => qq.IdEcranQuestionsParentNavigation)
                .ToList();
        }
    }
}
