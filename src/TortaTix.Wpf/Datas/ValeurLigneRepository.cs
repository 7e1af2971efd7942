/*
 * Repository for line values that adds no queries to the generic base and only exposes the shared
 * context.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas
{
    public class ValeurLigneRepository : Repository<ValeurLigne>, IValeurLigneRepository
    {
        public ValeurLigneRepository(BaseWelvovoContext context) : base(context)
        {
        }

        public BaseWelvovoContext basewelvovoContext => Context;
    }
}
