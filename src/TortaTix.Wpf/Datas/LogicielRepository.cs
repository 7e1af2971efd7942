/*
 * Gives the software entity only the inherited generic repository operations and adds no queries
 * of its own.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas  {
    public class LogicielRepository : Repository<Logiciel>, ILogicielRepository {
        public LogicielRepository(BaseWelvovoContext context) : base(context) {}
    }
}
