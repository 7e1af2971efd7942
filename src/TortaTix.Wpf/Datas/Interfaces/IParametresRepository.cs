/*
 * Repository contract for Parametres entities, exposing the BaseWelvovoContext alongside the
 * generic operations.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IParametresRepository : IRepository<Parametres>
    {
        BaseWelvovoContext basewelvovoContext { get; }
    }
}
