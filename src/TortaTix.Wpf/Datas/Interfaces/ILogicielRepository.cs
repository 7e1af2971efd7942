/*
 * Declares the repository for Logiciel entities, adding nothing beyond IRepository.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface ILogicielRepository : IRepository<Logiciel>
    {
    }
}
