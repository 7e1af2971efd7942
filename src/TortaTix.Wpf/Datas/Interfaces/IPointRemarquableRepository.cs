/*
 * Repository contract for PointRemarquable entities that adds an untracked read of one Hypothese's
 * points, returned as a List.
 */
using Welvovo.Model.Entity;
using System.Collections.Generic;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IPointRemarquableRepository : IRepository<PointRemarquable>
    {
        BaseWelvovoContext basewelvovoContext { get; }
        List<PointRemarquable> FindWithoutTracking(Hypothese hypothese);
    }
}
