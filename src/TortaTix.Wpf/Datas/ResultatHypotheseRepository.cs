/*
 * Reads and deletes hypothesis results, loading each one with its hypothesis, its modifying user
 * and its rubriques in a single query. A result is deleted by id: it is found again through
 * GetResultatHypothese, removed and saved at once. The bulk delete calls the single delete once
 * for each result it fetched. FindWithoutTracking returns results that the context does not track.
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
    public class ResultatHypotheseRepository : Repository<ResultatHypothese>, IResultatHypotheseRepository
    {
        public ResultatHypotheseRepository(BaseWelvovoContext context) : base(context)
        {
        }

        public BaseWelvovoContext basewelvovoContext => Context;

        /// <summary>
        /// Returns the first row with this id, or null when no row has it.
        /// </summary>
        public ResultatHypothese GetResultatHypothese(long? id)
        {
            return Context.ResultatHypothese
                .Where(obj => obj.Id == id)
                .Include(obj => obj.IdHypotheseNavigation)
                .Include(obj => obj.IdUtilisateurModificationNavigation)
                .Include(obj => obj.Rubrique)
                .FirstOrDefault();
        }

        public List<ResultatHypothese> GetResultatsHypotheses(Etude etude, Hypothese hypothese = null)
        {
            // Without a hypothesis, every result of the study's hypotheses is returned with the
            // same related data.
            if (hypothese == null)
            {
                return Context.ResultatHypothese
                   .Where(rh => rh.IdHypotheseNavigation.IdEtude == etude.Id)
                   .Include(obj => obj.IdHypotheseNavigation)
                   .Include(obj => obj.IdUtilisateurModificationNavigation)
                   .Include(obj => obj.Rubrique)
                   .ToList();
            }

            return Context.ResultatHypothese
                .Where(rh => rh.IdHypothese == hypothese.Id)
                .Include(obj => obj.IdHypotheseNavigation)
                .Include(obj => obj.IdUtilisateurModificationNavigation)
                .Include(obj => obj.Rubrique)
                .ToList();
        }

        public void SupprimerResultatHypothese(ResultatHypothese resultat)
        {
            try
            {
                // The row is read again from the context so that the instance removed is the one
                // the context tracks, not the caller's object.
                var findResultatHypothese = GetResultatHypothese(resultat.Id);
                Context.ResultatHypothese.Remove(findResultatHypothese);
                // Each removal is saved at once, so every result is deleted in its own save.
                Context.SaveChanges();
            }
            catch (Exception e)
            {
                // Failures in the lookup, remove or save are logged and rethrown to the caller.
                LogHelper.MessageError(e);
                throw;
            }
        }

        public void SupprimerResultatsHypothese(Etude etude)
        {
            try
            {
                var resultatHypotheses = GetResultatsHypotheses(etude);
                foreach (var resultatHypothese in resultatHypotheses)
                {
                    // Each single delete logs and rethrows its own failures, so a failing row stops
                    // the loop; errors from the fetch or a delete reach the catch below and are
                    // rethrown.
                    SupprimerResultatHypothese(resultatHypothese);
                }
            }
            catch (Exception e)
            {
                LogHelper.MessageError(e);
                throw;
            }
        }

        public List<ResultatHypothese> FindWithoutTracking(Hypothese hypothese)
        {
            // Results come back with their rubriques but untracked, so changes to them are not
            // saved unless they are attached again.
            List<ResultatHypothese> result = Context.ResultatHypothese
                .AsNoTracking()
                .Where(rh => rh.IdHypothese == hypothese.Id)
                .Include(obj => obj.Rubrique).ToList();

            return result;
        }
    }
}
