/*
 * Declares the TypeReponseListe repository, adding only the context property.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface ITypeReponseListeRepository : IRepository<TypeReponseListe>
    {
        BaseWelvovoContext basewelvovoContext { get; }
    }
}
