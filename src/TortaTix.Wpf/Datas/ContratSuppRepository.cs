/*
 * Provides the generic repository for supplementary contracts, plus an asynchronous query listing
 * them by contract type.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;
using Microsoft.EntityFrameworkCore;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace TortaTix.Wpf.Datas
{
    public class ContratSuppRepository : Repository<ContratSupp>, IContratSuppRepository
    {

        public BaseWelvovoContext basewelvovoContext => Context;


        /// <summary>
        ///  Constructeur
        /// </summary>

        public ContratSuppRepository(BaseWelvovoContext context) : base(context)
        {
        }

        /// <summary>
        /// AsNoTracking returns detached entities, so edits to them are not saved by this context;
        /// an unmatched type yields an empty list, not null.
        /// </summary>
        public async Task<List<ContratSupp>> GetContratsSuppByTypeAsync(ContratSupp.ETypeContrat eTypeContrat) => await Context.ContratSupp.AsNoTracking().Where(cs => cs.Type == eTypeContrat).ToListAsync();
    }
}
