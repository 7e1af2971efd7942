/*
 * Repository contract for StepItemCoche entities, exposing the shared BaseWelvovoContext.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IStepItemCocheRepository : IRepository<StepItemCoche>
    {
        BaseWelvovoContext basewelvovoContext { get; }

    }
}
