/*
 * Gives EcranQuestions entities the generic repository operations and exposes the shared context,
 * with no added queries.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas
{
    public class EcranQuestionsRepository : Repository<EcranQuestions>, IEcranQuestionsRepository
    {

        public BaseWelvovoContext basewelvovoContext => Context;

        public EcranQuestionsRepository(BaseWelvovoContext context) : base(context)
        {
        }
    }
}
