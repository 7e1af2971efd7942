/*
 * Repository contract for ValeurLigne entities, exposing the shared BaseWelvovoContext.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IValeurLigneRepository : IRepository<ValeurLigne>
    {
        BaseWelvovoContext basewelvovoContext { get; }
        
    }
}
