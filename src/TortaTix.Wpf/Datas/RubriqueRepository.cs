/*
 * Reads rubriques for one hypothesis result asynchronously, and can run a query over all rubriques
 * without change tracking.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;
using Microsoft.EntityFrameworkCore;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace TortaTix.Wpf.Datas
{
    public class RubriqueRepository : Repository<Rubrique>, IRubriqueRepository
    {
        public RubriqueRepository(BaseWelvovoContext context) : base(context)
        {
        }

        public BaseWelvovoContext basewelvovoContext => Context;

        public async Task<List<Rubrique>> GetRubriquesByResultatHypotheseIdAsync(long idResultatHypothese)
        {
            // Filters on the result's foreign key only; an id with no rubriques gives an empty
            // list rather than null.
            return await Context.Rubrique
                   .Where(obj => obj.IdResultatHypothese == idResultatHypothese).AsQueryable().ToListAsync();
        }

        public void LoadRubriquesAsNoTracking()
        {
            Context.Rubrique.AsNoTracking().Load();
        }
    }
}
