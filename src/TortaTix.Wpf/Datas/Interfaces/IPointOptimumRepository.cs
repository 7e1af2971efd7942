/*
 * Repository contract for PointOptimum entities, exposing the BaseWelvovoContext alongside the
 * generic operations.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IPointOptimumRepository : IRepository<PointOptimum>
    {
        BaseWelvovoContext basewelvovoContext { get; }
    }
}
