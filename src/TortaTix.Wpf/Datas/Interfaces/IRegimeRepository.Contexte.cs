/*
 * Declares the Regime repository, adding only the context property.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IRegimeRepository : IRepository<Regime>
    {
        BaseWelvovoContext basewelvovoContext { get; }
    }
}
