/*
 * Gives the legal-form rules for one legal form, each with its specificite loaded.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;
using Microsoft.EntityFrameworkCore;
using System.Collections.Generic;
using System.Linq;

namespace TortaTix.Wpf.Datas
{
    public class SpecificitesParFormeJuridiqueRepository : Repository<SpecificitesParFormeJuridique>, ISpecificitesParFormeJuridiqueRepository
    {
        public SpecificitesParFormeJuridiqueRepository(BaseWelvovoContext context) : base(context)
        {
        }

        public BaseWelvovoContext baseWelvovoContext => Context;

        public IEnumerable<SpecificitesParFormeJuridique> GetSpecificitesByFormeJuridique(int idFormeJuridique)
        {
            // AsEnumerable moves the legal-form filter into memory, so every row and its
            // specificite is read from the database first. The returned sequence is lazy and runs
            // the query again each time it is enumerated.
            return Context.SpecificitesParFormeJuridique
                .Include(obj => obj.IdSpecificiteNavigation)
                .AsEnumerable()
                .Where(obj => obj.IdFormeJuridique == idFormeJuridique);
        }
    }
}
