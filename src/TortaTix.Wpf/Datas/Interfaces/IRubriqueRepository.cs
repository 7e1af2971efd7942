/*
 * Repository contract for Rubrique entities that adds an awaitable fetch of the rows of one
 * ResultatHypothese and an untracked bulk load.
 */
using Welvovo.Model.Entity;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IRubriqueRepository : IRepository<Rubrique>
    {
        BaseWelvovoContext basewelvovoContext { get; }

        Task<List<Rubrique>> GetRubriquesByResultatHypotheseIdAsync(long idResultatHypothese);

        void LoadRubriquesAsNoTracking();
    }
}
