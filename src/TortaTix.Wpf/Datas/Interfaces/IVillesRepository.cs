/*
 * Repository contract for Villes entities that adds an untracked read of all cities, returned as a
 * List.
 */
using Welvovo.Model.Entity;
using System.Collections.Generic;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IVillesRepository : IRepository<Villes>
    {
        BaseWelvovoContext basewelvovoContext { get; }

        List<Villes> GetAllWithoutTracking();
    }
}
