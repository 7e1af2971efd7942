/*
 * Looks up a tax regime by its acronym through the inherited Find method, and adds nothing else to
 * the generic repository.
 */
using System.Linq;
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas {
    public class RegimeRepository : Repository<Regime>, IRegimeRepository {

        public RegimeRepository(BaseWelvovoContext context) : base(context) {}
        public BaseWelvovoContext basewelvovoContext => Context;

        public Regime GetByAcronyme(string acronyme) {
            // The match is plain equality on Acronyme. Null is returned when no regime matches.
            return Find(regime => regime.Acronyme == acronyme).FirstOrDefault();
        }
    }
}
