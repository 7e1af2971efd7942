/*
 * Repository contract for TypeReponseListes entities, exposing the shared BaseWelvovoContext.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface ITypeReponseListeRepository : IRepository<TypeReponseListes>
    {
        BaseWelvovoContext basewelvovoContext { get; }

    }
}
