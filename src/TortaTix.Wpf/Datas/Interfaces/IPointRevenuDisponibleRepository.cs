/*
 * Repository contract for PointRevenuDisponible entities that adds an untracked read of one
 * Hypothese's points, returned as a List rather than an IEnumerable.
 */
using Welvovo.Model.Entity;
using System.Collections.Generic;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IPointRevenuDisponibleRepository : IRepository<PointRevenuDisponible>
    {
        BaseWelvovoContext basewelvovoContext { get; }
        List<PointRevenuDisponible> FindWithoutTracking(Hypothese hypothese);
    }
}
