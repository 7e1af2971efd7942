/*
 * Exposes the settings entity through the inherited generic operations, and hands the shared
 * context to callers that query it directly.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas {
    public class ParametresRepository : Repository<Parametres>, IParametresRepository {
        public ParametresRepository(BaseWelvovoContext context) : base(context) { }
        public BaseWelvovoContext basewelvovoContext => Context;
    }
}
