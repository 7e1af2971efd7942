/*
 * Repository for specificites that adds no queries to the generic base and only exposes the shared
 * context.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas
{
    public class SpecificiteRepository : Repository<Specificite>, ISpecificiteRepository
    {
        public SpecificiteRepository(BaseWelvovoContext context) : base(context)
        {
        }

        public BaseWelvovoContext baseWelvovoContext => Context;
    }
}
