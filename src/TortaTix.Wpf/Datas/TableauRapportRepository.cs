/*
 * Reads report tables for a study, each loaded with its line elements and their line values in the
 * same query. Query errors are logged and rethrown. When nothing matches, the methods return null
 * rather than an empty result.
 */
using TortaTix.Wpf.Datas.Interfaces;
using TortaTix.Wpf.Helpers;
using Welvovo.Model.Entity;
using Microsoft.EntityFrameworkCore;
using System;
using System.Collections.Generic;
using System.Linq;

namespace TortaTix.Wpf.Datas
{
    public class TableauRapportRepository : Repository<TableauRapport>, ITableauRapportRepository
    {
        public TableauRapportRepository(BaseWelvovoContext context) : base(context)
        {
        }

        public BaseWelvovoContext basewelvovoContext => Context;

        public TableauRapport GetTableauRapportByEtude(TypeTableau typeTableau, long idEtude)
        {
            try
            {
                var res = Context.Set<TableauRapport>().Where(tr => tr.IdEtude == idEtude && tr.TypeTableau == typeTableau)
                       ?.Include(obj => obj.ElementLignes).ThenInclude(obj => obj.ValeurLignes);
                // Any sends one query to test for rows and First sends a second, both with the
                // includes.
                if (res != null && res.Any())
                {
                    return res.First();
                }
            }
            catch (Exception e)
            {
                LogHelper.MessageError(e);
                throw;
            }

            return null;
        }

        public List<TableauRapport> GetTableauRapportByIdEtude(long idEtude)
        {
            try
            {
                var res = Context.TableauRapport.Where(tr => tr.IdEtude == idEtude)?.
                       Include(obj => obj.ElementLignes).ThenInclude(obj => obj.ValeurLignes);
                // When the study has no tables the method returns null, not an empty list, so
                // callers must check for null.
                if (res != null && res.Any())
                {
                    return res.ToList();
                }
            }
            catch (Exception e)
            {
                LogHelper.MessageError(e);
                throw;
            }

            return null;
        }
    }
}
