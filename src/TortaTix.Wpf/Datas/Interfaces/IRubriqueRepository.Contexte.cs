/*
 * Declares the Rubrique repository, adding only the context property.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IRubriqueRepository : IRepository<Rubrique>
    {
        BaseWelvovoContext basewelvovoContext { get; }
    }
}
