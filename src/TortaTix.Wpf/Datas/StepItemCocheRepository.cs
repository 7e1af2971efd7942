/*
 * Repository for checked step items with no queries of its own; both properties return the same
 * shared context under two casings.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas
{
    public class StepItemCocheRepository : Repository<StepItemCoche>, IStepItemCocheRepository
    {
        public StepItemCocheRepository(BaseWelvovoContext context) : base(context)
        {
        }

        public BaseWelvovoContext BaseWelvovoContext => Context;

        public BaseWelvovoContext basewelvovoContext => Context;
    }
}
