/*
 * Reads, saves and deletes AnneeCarriere rows for a study, optionally narrowed to one hypothesis
 * and to a year range. Ranges are half-open, running from anneeMin up to but not including
 * anneeMax. Read queries eagerly load the related client, study, hypothesis and regime, then copy
 * IdRegimeNavigation into Regime. GetAnneeCarrieresByEtudeOrHypothese splits past from future at
 * the current year and passes the study query on to GetAnneeCarrieresPassees or
 * GetAnneeCarrieresFutures.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Linq.Expressions;
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;
using Microsoft.EntityFrameworkCore;

namespace TortaTix.Wpf.Datas
{
    public partial class AnneeCarriereRepository : Repository<AnneeCarriere>, IAnneeCarriereRepository
    {
        public AnneeCarriereRepository(BaseWelvovoContext context) : base(context)
        {
        }

        //Retourne l'objet dbcontext
        public BaseWelvovoContext basewelvovoContext => Context;

        public void SaveAnneeCarriere(ObservableCollection<AnneeCarriere> anneeCarrieres)
        {
            // Each item is handed to the base AddOrUpdate in collection order; an empty collection
            // does nothing.
            foreach (AnneeCarriere item in anneeCarrieres)
            {
                AddOrUpdate(item);
            }
        }

        /// <summary>
        /// Retourne une liste d'anneeCarriere pour une étude, pour une hypothèse, sur une plage d'années défini par la taille de période de l'hypothèse
        /// </summary>
        public List<AnneeCarriere> GetAnneeCarrieres(Etude etude, long idHypothese, int anneeMin, int anneeMax)
        {
            // For example, anneeMin 2000 and anneeMax 2010 return the years 2000 through 2009.
            // Rows must match the study's client as well as the study itself.
            var querry = Context.AnneeCarriere
                .Where(ac => ac.IdClient == etude.IdClient && ac.IdEtude == etude.Id && ac.IdHypothese == idHypothese && ac.Annee >= anneeMin && ac.Annee < anneeMax)
                .Include(ac => ac.IdClientNavigation)
                .Include(ac => ac.IdEtudeNavigation)
                .Include(ac => ac.IdHypotheseNavigation)
                .Include(ac => ac.IdRegimeNavigation);

            // The query runs twice. The first ToList loads the rows and copies each
            // IdRegimeNavigation into Regime, and the second ToList executes the query again to
            // build the returned list.
            querry.ToList().ForEach(obj => { obj.Regime = obj.IdRegimeNavigation; });
            return querry.ToList();
        }

        /// <summary>
        /// Because filter is a Func rather than an Expression, Where runs in memory over every row
        /// read from the table. A null filter returns all rows.
        /// </summary>
        public List<AnneeCarriere> FindAnneeCarrieres(Func<AnneeCarriere, bool> filter = null)
        {
            if (filter == null)
                return Context.AnneeCarriere.ToList();

            return Context.AnneeCarriere.AsQueryable().Where(filter).ToList();
        }

        /// <summary>
        /// Retourne une liste d'anneeCarriere pour une étude, sur une plage d'années défini par la taille de période de l'hypothèse
        /// </summary>
        public List<AnneeCarriere> GetAnneeCarrieresWithoutHypothese(Etude etude, int anneeMin, int anneeMax)
        {
            var querry = Context.AnneeCarriere
                .Where(ac => ac.IdClient == etude.IdClient && ac.IdEtude == etude.Id && ac.Annee >= anneeMin && ac.Annee < anneeMax)
                .Include(ac => ac.IdClientNavigation)
                .Include(ac => ac.IdEtudeNavigation)
                .Include(ac => ac.IdRegimeNavigation);

            // Same double run as in GetAnneeCarrieres, but here rows from every hypothesis of the
            // study are included.
            querry.ToList().ForEach(obj => { obj.Regime = obj.IdRegimeNavigation; });
            return querry.ToList();
        }

        //Retourne une liste d'étude avec ses anneeCarrieres sur une plage d'années défini par la taille de période de l'hypothèse
        //idhypothèse = null s'il y n'y a pas d'hypothese, dans ce cas on recupere les annees carrieres liees juste a l'etude
        public void GetAnneeCarrieresByEtudeOrHypothese(ref IQueryable<Etude> etudes, ETypeCarriere typeCarriere, long? idHypothese)
        {
            // The defaults span every year from 0 up to but not including 3000, and each branch
            // replaces one bound with the current year.
            int anneeMin = 0;
            int anneeMax = 3000;

            // If the current year is Y, a past career covers years 0 to Y-1 and a future career
            // covers years Y to 2999. Any other career type leaves etudes unchanged.
            if (typeCarriere == ETypeCarriere.Passée)
            {
                anneeMax = DateTime.Now.Year;
                GetAnneeCarrieresPassees(ref etudes, idHypothese, anneeMin, anneeMax);
            }
            else if (typeCarriere == ETypeCarriere.Future)
            {
                anneeMin = DateTime.Now.Year;
                GetAnneeCarrieresFutures(ref etudes, idHypothese, anneeMin, anneeMax);
            }
        }

        public void SupprimerAnneeCarriereByEtude(Etude etude)
        {
            try
            {
                // Selects every career year of this study, whatever its hypothesis.
                var anneeCarrieresToDelete = Context.AnneeCarriere
                    .Include(ac => ac.IdClientNavigation)
                    .Include(ac => ac.IdEtudeNavigation)
                    .Include(ac => ac.IdHypotheseNavigation)
                    .Include(ac => ac.IdRegimeNavigation)
                    .Include(ac => ac.IdRegimeRattachementAutreSituationNavigation)
                    .Where(obj => obj.IdEtude == etude.Id);

                // Each row is removed and saved one at a time after the query has been read into a
                // list, so a failure partway through leaves the earlier deletions committed.
                foreach (AnneeCarriere anneeCarriere in anneeCarrieresToDelete.ToList())
                {
                    this.Context.AnneeCarriere.Remove(anneeCarriere);
                    Context.SaveChanges();
                }
            }
            catch (Exception e)
            {
                // The error is logged and then rethrown unchanged, so callers still see the
                // failure.
                Helpers.LogHelper.MessageError(e);
                throw;
            }
        }

        public void SupprimerAnneeCarriereByHypothese(Hypothese hypothese)
        {
            try
            {
                // Rows must match both the hypothesis's study id and the hypothesis id.
                var annnescarieres = Context.AnneeCarriere.Where(obj => obj.IdEtude == hypothese.IdEtude && obj.IdHypothese == hypothese.Id);
                // RemoveRange only marks the rows as deleted; they leave the database when
                // SaveChanges is later called on this context.
                Context.RemoveRange(annnescarieres);
            }
            catch (Exception e)
            {
                Helpers.LogHelper.MessageError(e);
                throw;
            }
        }
    }
}
