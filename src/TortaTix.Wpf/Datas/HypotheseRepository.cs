/*
 * Queries and deletes Hypothese rows through the EF Core context inherited from Repository.
 * Readers either return scenarios with chosen related collections included, or, for a set of
 * studies, run a series of Load queries so the context's tracked entities get their navigation
 * properties filled in. Deletion either removes and saves each scenario of a study in turn, or
 * only marks one scenario as removed and leaves the save to whoever owns the context. Failures are
 * logged through LogHelper and rethrown.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Welvovo.Model.Entity;
using TortaTix.Wpf.Helpers;
using Microsoft.EntityFrameworkCore;
using TortaTix.Wpf.Datas.Interfaces;

namespace TortaTix.Wpf.Datas
{
    public class HypotheseRepository : Repository<Hypothese>, IHypotheseRepository
    {
        public HypotheseRepository(BaseWelvovoContext context) : base(context) { }

        /// <summary>
        /// Exposes the same context the repository works on, so callers can query or save alongside
        /// it.
        /// </summary>
        public BaseWelvovoContext BasewelvovoContext
        {
            get
            {
                return this.Context;
            }
        }

        public Hypothese GetHypothese(int? idEtude, string Nom, int? idClient)
        {
            return Context.Hypothese.Where(h => h.IdEtude == idEtude && h.Nom == Nom && h.IdClient == idClient)
                .Include(hyp => hyp.AnneeCarrieres)
                .Include(hyp => hyp.Reponses)
                .Include(hyp => hyp.ResultatHypothese)
                .FirstOrDefault();

        }
        /// <summary>
        /// Returns every scenario of the study, each with its client, study, answers, results,
        /// career years and documents; the ThenInclude calls point each child back at its parent.
        /// </summary>
        public List<Hypothese> GetHypothesesByIdEtude(long idEtude)
        {
            return Context.Hypothese
                .Where(h => h.IdEtude == idEtude)
                .Include(hyp => hyp.IdClientNavigation)
                .Include(hyp => hyp.IdEtudeNavigation)
                .Include(hyp => hyp.Reponses)
                .Include(hyp => hyp.ResultatHypothese).ThenInclude(resH => resH.IdHypotheseNavigation)
                .Include(hyp => hyp.AnneeCarrieres).ThenInclude(an => an.IdHypotheseNavigation)
                .Include(hyp => hyp.Document).ThenInclude(doc => doc.IdHypotheseNavigation)
                .ToList();
        }
        /// <summary>
        /// Each Load runs its own query over the given studies, and the context's fix-up links the
        /// loaded rows to the scenarios it already tracks; the queryable itself is never
        /// reassigned.
        /// </summary>
        public void GetHypothesesByEtude(ref IQueryable<Etude> etudes)
        {
            etudes.Include(obj => obj.Hypothese).ThenInclude(obj2 => obj2.IdClientNavigation).Load();
            etudes.Include(obj => obj.Hypothese).ThenInclude(obj2 => obj2.IdEtudeNavigation).Load();
            etudes.Include(obj => obj.Hypothese).ThenInclude(obj2 => obj2.ResultatHypothese).ThenInclude(obj3 => obj3.IdHypotheseNavigation).Load();
            etudes.Include(obj => obj.Hypothese).ThenInclude(obj2 => obj2.ResultatHypothese).ThenInclude(obj3 => obj3.IdUtilisateurModificationNavigation).Load();
            etudes.Include(obj => obj.Hypothese).ThenInclude(obj2 => obj2.Reponses).ThenInclude(obj3 => obj3.CodeQuestionNavigation).Load();
            etudes.Include(obj => obj.Hypothese).ThenInclude(obj2 => obj2.Reponses).ThenInclude(obj3 => obj3.IdClientNavigation).Load();
            etudes.Include(obj => obj.Hypothese).ThenInclude(obj2 => obj2.Reponses).ThenInclude(obj3 => obj3.IdEtudeNavigation).Load();
            etudes.Include(obj => obj.Hypothese).ThenInclude(obj2 => obj2.Reponses).ThenInclude(obj3 => obj3.IdHypotheseNavigation).Load();
            etudes.Include(obj => obj.Hypothese).Select(hyp => new { hyp = hyp, Reponse = hyp.Reponses.Where(rep => (int)rep.TypeReponse == 2 && ((ReponseHypothese)rep).IdHypothese == hyp.Id) }).Select(obj => obj.hyp).Load();

        }
        public Hypothese GetLastHypotheseByIdClient(long idClient)
        {
            // Returns the client's final scenario in Id order with its answers, or null when
            // the client has none.
            return Context.Set<Hypothese>().Where(obj => obj.IdClient == idClient).OrderBy(obj => obj.Id).Include(obj => obj.Reponses).LastOrDefault();
        }
        public void SupprimerHypotheses(Etude etude)
        {
            Hypothese hyp = null;
            try
            {
                // Each scenario is removed and saved on its own, so if one save fails the ones
                // before it stay deleted; hyp keeps the current one for the log message.
                foreach (Hypothese h in GetHypothesesByIdEtude(etude.Id))
                {
                    hyp = h;
                    Context.Hypothese.Remove(h);
                    Context.SaveChanges();
                }

            }
            catch (Exception ex)
            {
                if (hyp != null)
                {
                    LogHelper.MessageInfo("Erreur lors de la suppression de l'hypothèse :" + hyp.Nom + " ayant pour ID :" + hyp.Id);
                }
                LogHelper.MessageError(ex);
                // Rethrows with the original stack trace once the failure is logged.
                throw;
            }
        }
        public void SupprimerHypothese(Hypothese hypothese)
        {
            try
            {
                // Find returns an entity the context already tracks before querying the database,
                // and null when no row has that Id, in which case nothing is removed.
                Hypothese hyp = Context.Hypothese.Find(hypothese.Id);
                if (hyp != null)
                {
                    // Only marks the entity as deleted; SaveChanges is not called here, so the row
                    // goes when the context is next saved.
                    Context.Hypothese.Remove(hyp);
                }
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                throw;
            }
        }

        public Hypothese FindHypothese(long id)
        {
            return Context.Hypothese.Find(id);
        }
        public Hypothese FindWithoutTracking(int idHypothese)
        {
            // AsNoTracking gives a copy the context does not follow, so changes to it are not
            // saved unless it is attached again.
            return Context.Hypothese.AsNoTracking().Where(p => p.Id == idHypothese).Include(obj => obj.Reponses).FirstOrDefault();
        }
    }
}
