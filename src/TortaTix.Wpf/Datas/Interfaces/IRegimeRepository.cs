/*
 * Repository contract for Regime entities that adds a lookup of one Regime by its acronym string.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IRegimeRepository : IRepository<Regime>
    {
        BaseWelvovoContext basewelvovoContext { get; }
        Regime GetByAcronyme(string acronyme);
    }
}
