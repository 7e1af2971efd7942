/*
 * Works out gaps in a client's past career records and builds filters for loading career years.
 * Whole years missing between the first recorded year and the current calendar year are generated
 * with zero quarters. Each generated year takes the regime of the nearest earlier recorded year.
 * Past years whose quarters add up to fewer than four are returned entry by entry. The filter
 * builder returns an expression over AnneeCarriere that selects real, simulated or mixed years for
 * one study and client.
 */
using DevExpress.Mvvm.Native;
using Welvovo.Model.Entity;
using System;
using System.Collections.Generic;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Linq.Expressions;

namespace TortaTix.Wpf.Helpers

{
    public static class CarriereHelper
    {

        /// <summary>
        /// Returns an empty list when the input is null or empty. Otherwise it returns one new
        /// entry for each absent year, from the earliest recorded year up to but not including the
        /// current year, with IdClient and IdEtude copied from that earliest entry.
        /// </summary>
        public static List<AnneeCarriere> GetAnneeCarrierePasseeManquantes(List<AnneeCarriere> anneeCarrierePassee)
        {
            List<AnneeCarriere> anneeCarriereManquantes = new List<AnneeCarriere>();
            // Sorting puts the earliest year first, so FirstOrDefault gives the year where the
            // scan starts.
            List<AnneeCarriere> anneCarriereOrder = anneeCarrierePassee?.OrderBy(ac => ac.Annee).ToList();

            AnneeCarriere anneePremiereCarriere = anneCarriereOrder?.FirstOrDefault();
            if (anneePremiereCarriere != null)
            {
                // Example: records for years N and N+3, with the current year N+5, yield new
                // entries for N+1, N+2 and N+4.
                for (int item = anneePremiereCarriere.Annee; item < DateTime.Now.Year; item++)
                {
                    // Only years with no record at all are added; a year recorded with zero
                    // quarters is not.
                    if (!anneCarriereOrder.Any(ac => ac.Annee == item) && !anneeCarriereManquantes.Any(ac => ac.Annee == item))
                    {
                        anneeCarriereManquantes.Add(new AnneeCarriere()
                        {
                            Annee = item,
                            IdClient = anneePremiereCarriere.IdClient,
                            IdEtude = anneePremiereCarriere.IdEtude,
                            Trimestres = 0,
                            Regime = GetRegimeAnneeCarriereManquante(anneeCarrierePassee, item)
                        });
                    }
                }
            }

            return anneeCarriereManquantes;
        }
        /// <summary>
        /// Walks back from the missing year to the closest earlier year that has a record. The loop
        /// ends because callers only pass years at or after the earliest recorded year. If that
        /// year has several entries, the CNAV one is preferred, so with N+1 and N+2 missing and
        /// year N holding a CNAV entry and another regime, both take the CNAV regime.
        /// </summary>
        private static Regime GetRegimeAnneeCarriereManquante(List<AnneeCarriere> anneeCarriere, int anneeManquantes)
        {

            int anneeRef = anneeManquantes;

            while (!anneeCarriere.Any(ac => ac.Annee == anneeRef))
            {
                anneeRef--;
            }

            var anneCarriereRef = anneeCarriere.Where(ac => ac.Annee == anneeRef);

            if (anneCarriereRef.Count() > 1)
            {
                if (anneCarriereRef.Any(ac => ac.Regime.IdGroupeRegimes == EGroupeRegimes.CNAV))
                {
                    return anneCarriereRef.FirstOrDefault(ac => ac.Regime.IdGroupeRegimes == EGroupeRegimes.CNAV).Regime;
                }
            }

            // Used when the reference year has a single entry or none of its entries is CNAV.
            return anneeCarriere.FirstOrDefault(ac => ac.Annee == anneeRef).Regime;

        }

        /// <summary>
        /// Keeps only years before the current one and judges each year by its total across all
        /// regimes. A year with entries of 1 and 2 quarters returns both entries, while a year
        /// totalling 4 or more returns none. Years with no entry at all never appear here.
        /// </summary>
        public static List<AnneeCarriere> GetAnneeCarrierePasseeWhithTrimManquants(List<AnneeCarriere> anneeCarrierePassee)
        {
            var carrieresGroupByAnnee = from ac in anneeCarrierePassee
                                        where ac.Annee < DateTime.Now.Year
                                        group ac by ac.Annee;

            List<AnneeCarriere> acWithTrimLacunaires = new List<AnneeCarriere>();

            foreach (var carriere in carrieresGroupByAnnee)
            {
                int nbreTrimestres = 0;

                carriere.ForEach(ac => nbreTrimestres += ac.Trimestres);

                if (nbreTrimestres < 4)
                {
                    carriere.ForEach(ac => acWithTrimLacunaires.Add(ac));
                }
            }

            return acWithTrimLacunaires;
        }

        /// <summary>
        /// The captured etude and idHypothese are read only when the expression is evaluated or
        /// translated, so SIMULEE and MIXTE need idHypothese to have a value at that point. A type
        /// not listed returns null.
        /// </summary>
        public static Expression<Func<AnneeCarriere, bool>> GetCarriereByType(ETypeCarriere typeCarriere, Etude etude, long? idHypothese, int anneeEnCours)
        {
            Expression<Func<AnneeCarriere, bool>> predicatAnneeCarriere = null;

            switch (typeCarriere)
            {
                case ETypeCarriere.REEL:
                    // Real career: past years, from 0 up to anneeEnCours minus one, whatever their
                    // hypothesis.
                    predicatAnneeCarriere = ac => ac.IdEtude == etude.Id && ac.IdClient == etude.IdClient && ac.Annee >= 0 && ac.Annee < anneeEnCours;
                    break;
                case ETypeCarriere.SIMULEE:
                    // Simulated career: years from anneeEnCours onward for the given hypothesis
                    // only.
                    predicatAnneeCarriere = ac => ac.IdEtude == etude.Id && ac.IdClient == etude.IdClient && ac.IdHypothese == idHypothese.Value && ac.Annee >= anneeEnCours;
                    break;
                case ETypeCarriere.MIXTE:
                    // Because && binds tighter than ||, a row matches when it is a past year with
                    // no hypothesis, or when its IdHypothese equals the given one from anneeEnCours onward.
                    predicatAnneeCarriere = ac => ac.IdEtude == etude.Id && ac.IdClient == etude.IdClient && (ac.Annee >= 0 && ac.Annee < anneeEnCours && ac.IdHypothese == null || ac.IdHypothese == idHypothese.Value && ac.Annee >= anneeEnCours);
                    break;
                default:
                    break;
            }

            return predicatAnneeCarriere;
        }
    }
}
