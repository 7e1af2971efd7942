/*
 * Serves optimum points with the inherited generic operations alone, plus the shared context for
 * callers that need direct queries.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas {
    public class PointOptimumRepository : Repository<PointOptimum>, IPointOptimumRepository {
        public PointOptimumRepository(BaseWelvovoContext context) : base(context) { }
        public BaseWelvovoContext basewelvovoContext => Context;
    }
}
