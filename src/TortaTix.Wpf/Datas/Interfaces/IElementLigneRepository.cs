/*
 * Declares the ElementLigne repository, exposing only the context beyond IRepository.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IElementLigneRepository : IRepository<ElementLigne>
    {
        BaseWelvovoContext basewelvovoContext { get; }

    }
}
