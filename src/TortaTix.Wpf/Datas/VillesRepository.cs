/*
 * Reads the whole city table in one query.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;
using Microsoft.EntityFrameworkCore;
using System.Collections.Generic;
using System.Linq;

namespace TortaTix.Wpf.Datas
{
    public class VillesRepository : Repository<Villes>, IVillesRepository
    {
        public VillesRepository(BaseWelvovoContext context) : base(context)
        {
        }

        public BaseWelvovoContext basewelvovoContext => Context;

        public List<Villes> GetAllWithoutTracking()
        {
            // AsNoTracking keeps the full list out of the context, so loading every city adds
            // nothing to track, and changes to the cities are not saved.
            return Context.Villes.AsNoTracking().ToList();
        }
    }
}
