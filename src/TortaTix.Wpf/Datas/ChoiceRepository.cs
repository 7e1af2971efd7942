/*
 * Repository for Choice entities with only the base operations, plus a property that exposes its
 * BaseWelvovoContext to callers.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas
{
    public class ChoiceRepository : Repository<Choice>, IChoiceRepository
    {
        public ChoiceRepository(BaseWelvovoContext context) : base(context)
        {
        }

        public BaseWelvovoContext baseWelvovoContext => Context;
    }
}
