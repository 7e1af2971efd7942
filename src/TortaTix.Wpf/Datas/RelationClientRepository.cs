/*
 * Gives client relations the inherited generic operations only, and exposes the shared context for
 * callers that query it directly.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas {
    public class RelationClientRepository : Repository<RelationClient>, IRelationClientRepository {
        public RelationClientRepository(BaseWelvovoContext context) : base(context) { }
        public BaseWelvovoContext basewelvovoContext => Context;
    }
}
