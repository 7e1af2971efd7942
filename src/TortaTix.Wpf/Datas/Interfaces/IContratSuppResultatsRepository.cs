/*
 * Declares the ContratSuppResultats repository, adding only the context property.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IContratSuppResultatsRepository : IRepository<ContratSuppResultats>
    {
        BaseWelvovoContext basewelvovoContext { get; }

    }
}
