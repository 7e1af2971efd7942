/*
 * Loads the key points of one scenario, each with its optimum point, as detached objects. Changes
 * made to them are not picked up when the shared context saves, and re-reading returns fresh
 * copies rather than the same instances.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;
using System.Collections.Generic;
using System.Linq;
using Microsoft.EntityFrameworkCore;

namespace TortaTix.Wpf.Datas {
    public class PointRemarquableRepository : Repository<PointRemarquable>, IPointRemarquableRepository {
        public PointRemarquableRepository(BaseWelvovoContext context) : base(context) { }
        public BaseWelvovoContext basewelvovoContext => Context;
        /// <summary>
        /// Only hypothese.Id is used for the match. A scenario with no key points gives an empty
        /// list.
        /// </summary>
        public List<PointRemarquable> FindWithoutTracking(Hypothese hypothese) {
            return Context.PointRemarquable
                .AsNoTracking()
                .Where(rh => rh.IdHypothese == hypothese.Id)
                .Include(obj => obj.PointOptimum)
                .ToList();
        }
    }
}
