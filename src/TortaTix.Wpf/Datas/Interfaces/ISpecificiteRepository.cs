/*
 * Repository contract for Specificite entities, exposing the shared BaseWelvovoContext.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface ISpecificiteRepository : IRepository<Specificite>
    {
        BaseWelvovoContext baseWelvovoContext { get; }

    }
}
