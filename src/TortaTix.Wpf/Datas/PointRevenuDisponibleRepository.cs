/*
 * Loads the PointRevenuDisponible rows of one scenario, each with its optimum point, without
 * tracking. The returned objects are therefore separate from the shared context, and editing them
 * changes nothing in the store unless they are attached again.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;
using System.Collections.Generic;
using System.Linq;
using Microsoft.EntityFrameworkCore;

namespace TortaTix.Wpf.Datas {
    public class PointRevenuDisponibleRepository : Repository<PointRevenuDisponible>, IPointRevenuDisponibleRepository {
        public PointRevenuDisponibleRepository(BaseWelvovoContext context) : base(context) { }
        public BaseWelvovoContext basewelvovoContext => Context;
        /// <summary>
        /// Only hypothese.Id is used for the match, and a scenario without such rows gives an empty
        /// list.
        /// </summary>
        public List<PointRevenuDisponible> FindWithoutTracking(Hypothese hypothese) {
            return Context.PointRevenuDisponible
                .AsNoTracking()
                .Where(rh => rh.IdHypothese == hypothese.Id)
                .Include(obj => obj.PointOptimum)
                .ToList();
        }
    }
}
