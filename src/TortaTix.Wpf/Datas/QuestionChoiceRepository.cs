/*
 * Exposes question choices through the inherited generic repository. The two properties that
 * differ only in letter case both return the same inherited context.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas {
    public class QuestionChoiceRepository : Repository<QuestionChoice>, IQuestionChoiceRepository {
        public QuestionChoiceRepository(BaseWelvovoContext context) : base(context) { }
        public BaseWelvovoContext BaseWelvovoContext => Context;

        public BaseWelvovoContext baseWelvovoContext => Context;
    }
}
