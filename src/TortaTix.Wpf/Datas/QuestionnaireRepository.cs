/*
 * Gives questionnaires the inherited generic operations only, and exposes the shared context for
 * direct queries.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas {
    public class QuestionnaireRepository : Repository<Questionnaire>, IQuestionnaireRepository {
        public QuestionnaireRepository(BaseWelvovoContext context) : base(context) { }
        public BaseWelvovoContext basewelvovoContext => Context;
    }
}
