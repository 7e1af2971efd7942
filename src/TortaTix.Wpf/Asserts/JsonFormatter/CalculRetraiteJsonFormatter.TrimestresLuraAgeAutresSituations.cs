/*
 * Turns a client's career years into numbered answers for the retirement calculation engine, each
 * pairing a question number with a string value. Every method filters the list of AnneeCarriere
 * entries by scheme acronym, by IdRegimeRattachementAutreSituation, or by the type of quarters
 * their Regime grants. Each method then sums Trimestres, or compares a sum with a threshold, and
 * returns a fresh list. The three methods share no state and may run in any order. The same
 * attachment ids pair with the same acronyms across methods: 18 with RG, 19 with SA_MSA, 2 with
 * SSIART, 1 with SSICO, 15 with Autres and 14 with ETRANGER.
 */
using Welvovo.Model.Entity;
using System;
using System.Collections.Generic;
using System.Linq;
using Syncfusion.Data.Extensions;

namespace TortaTix.Wpf.Asserts.JsonFormatter
{
    public partial class CalculRetraiteJsonFormatter : AbstractJsonFormatter
    {
        // Années de carrière des régimes MMO, MMD et MIM (acronyme du régime).
        private static bool Condition_MMO(AnneeCarriere ac) => ac.Regime != null && ac.Regime.Acronyme == "MMO";

        private static bool Condition_MMD(AnneeCarriere ac) => ac.Regime != null && ac.Regime.Acronyme == "MMD";

        private static bool Condition_MIM(AnneeCarriere ac) => ac.Regime != null && ac.Regime.Acronyme == "MIM";

        /// <summary>
        /// Every answer here is a plain integer sum written as a decimal string, so an empty career
        /// or a filter that matches nothing yields "0". Entries whose Regime is null are skipped
        /// only where the filter tests for it explicitly.
        /// </summary>
        private List<Reponse> GetReponsesRelevesCarriereTrimestresAutresSituations(List<AnneeCarriere> carriere)
        {
            List<Reponse> listeReponses = new List<Reponse>();

            // Quarters attached to situations 15 and 14 are added into the single answer 778, and
            // only retirement-type quarters count.
            int trimestresAcquis = carriere.Where(ac => ac.Regime != null && ac.Regime.TypeTrimestresDuRegime == ETypeTrimestres.TrimestreRetraite
                && ac.IdRegimeRattachementAutreSituation == 15).Sum(ac => ac.Trimestres);
            trimestresAcquis += carriere.Where(ac => ac.Regime != null && ac.Regime.TypeTrimestresDuRegime == ETypeTrimestres.TrimestreRetraite
                && ac.IdRegimeRattachementAutreSituation == 14).Sum(ac => ac.Trimestres);
            listeReponses.Add(new Reponse(778, trimestresAcquis.ToString()));

            // Condition_MMO, Condition_MMD and Condition_MIM each produce two answers: first the
            // sum of assurance-type quarters, then the sum of retirement-type quarters for the
            // same entries.
            listeReponses.Add(new Reponse(1492, carriere.Where(ac => Condition_MMO(ac)
                && ac.Regime.TypeTrimestresDuRegime == ETypeTrimestres.TrimestreAssurance)
            .Sum(ac => ac.Trimestres).ToString()));
            trimestresAcquis = carriere.Where(ac => Condition_MMO(ac)
                && ac.Regime.TypeTrimestresDuRegime == ETypeTrimestres.TrimestreRetraite)
            .Sum(ac => ac.Trimestres);
            listeReponses.Add(new Reponse(1162, trimestresAcquis.ToString()));

            listeReponses.Add(new Reponse(1491, carriere.Where(ac => Condition_MMD(ac)
                && ac.Regime.TypeTrimestresDuRegime == ETypeTrimestres.TrimestreAssurance)
            .Sum(ac => ac.Trimestres).ToString()));
            trimestresAcquis = carriere.Where(ac => Condition_MMD(ac)
                && ac.Regime.TypeTrimestresDuRegime == ETypeTrimestres.TrimestreRetraite)
            .Sum(ac => ac.Trimestres);
            listeReponses.Add(new Reponse(1443, trimestresAcquis.ToString()));

            listeReponses.Add(new Reponse(1490, carriere.Where(ac => Condition_MIM(ac)
                && ac.Regime.TypeTrimestresDuRegime == ETypeTrimestres.TrimestreAssurance)
            .Sum(ac => ac.Trimestres).ToString()));
            trimestresAcquis = carriere.Where(ac => Condition_MIM(ac)
                && ac.Regime.TypeTrimestresDuRegime == ETypeTrimestres.TrimestreRetraite)
            .Sum(ac => ac.Trimestres);
            listeReponses.Add(new Reponse(1451, trimestresAcquis.ToString()));
            
            // Situations 18, 2 and 1 each get their own answer (774, 775, 776) and count only
            // retirement-type quarters.
            trimestresAcquis = carriere.Where(ac => ac.Regime != null && ac.IdRegimeRattachementAutreSituation == 18
                && ac.Regime.TypeTrimestresDuRegime == ETypeTrimestres.TrimestreRetraite).Sum(ac => ac.Trimestres);
            listeReponses.Add(new Reponse(774, trimestresAcquis.ToString()));
            trimestresAcquis = carriere.Where(ac => ac.Regime != null && ac.IdRegimeRattachementAutreSituation == 2
                && ac.Regime.TypeTrimestresDuRegime == ETypeTrimestres.TrimestreRetraite).Sum(ac => ac.Trimestres);
            listeReponses.Add(new Reponse(775, trimestresAcquis.ToString()));
            trimestresAcquis = carriere.Where(ac => ac.Regime != null && ac.IdRegimeRattachementAutreSituation == 1
                && ac.Regime.TypeTrimestresDuRegime == ETypeTrimestres.TrimestreRetraite).Sum(ac => ac.Trimestres);
            listeReponses.Add(new Reponse(776, trimestresAcquis.ToString()));
            // Because && binds tighter than ||, an entry whose Regime acronym is "AF" counts
            // whatever its quarter type, while situation 19 needs retirement-type quarters. The
            // outer null test still guards both branches.
            trimestresAcquis = carriere.Where(ac => ac.Regime != null && (ac.IdRegimeRattachementAutreSituation == 19
                && ac.Regime.TypeTrimestresDuRegime == ETypeTrimestres.TrimestreRetraite || ac.Regime.Acronyme == "AF"))
                .Sum(ac => ac.Trimestres);
            listeReponses.Add(new Reponse(777, trimestresAcquis.ToString()));

            return listeReponses;
        }
        
        /// <summary>
        /// Answers true/false questions on whether enough valid quarters were earned by successive
        /// calendar years after birth. The values are bool.ToString(), so they read "True" or
        /// "False".
        /// </summary>
        private List<Reponse> GetReponsesReleveDeCarriereTrimestresLiesAlAge(List<AnneeCarriere> carriere, Client client)
        {
            List<Reponse> listeReponses = new List<Reponse>();

            // The client must have a birth date, or this cast fails before any answer is built.
            DateTime dateDeNaissance = (DateTime)client.DateDeNaissance;
            // Thresholds are cumulative: each sum covers every career year up to birth year plus
            // the offset, not just that one year. HasFlag keeps an entry only when every bit of
            // its quarter type is also set in TrimestreValide.
            int trimestresAcquis = carriere.Where(ac => ac.Annee <= dateDeNaissance.Year + 16
                && ETypeTrimestres.TrimestreValide.HasFlag(ac.Regime.TypeTrimestresDuRegime))
                .Sum(ac => ac.Trimestres);
            // Clients born in January to September need at least 5 quarters, and those born in
            // October to December need at least 4. For example, with a birth in March 1960 and 4
            // valid quarters up to 1976, answer 1138 is "False"; a November birth with the same
            // quarters gives "True".
            if (dateDeNaissance.Month <= 9)
                listeReponses.Add(new Reponse(1138, (trimestresAcquis >= 5).ToString()));
            else
                listeReponses.Add(new Reponse(1138, (trimestresAcquis >= 4).ToString()));

            trimestresAcquis = carriere.Where(ac => ac.Annee <= dateDeNaissance.Year + 17
                && ETypeTrimestres.TrimestreValide.HasFlag(ac.Regime.TypeTrimestresDuRegime))
                .Sum(ac => ac.Trimestres);
            // Unlike the other thresholds, the year at birth plus 17 always needs 5 quarters,
            // whatever the birth month.
            listeReponses.Add(new Reponse(1139, (trimestresAcquis >= 5).ToString()));

            trimestresAcquis = carriere.Where(ac => ac.Annee <= dateDeNaissance.Year + 18
                && ETypeTrimestres.TrimestreValide.HasFlag(ac.Regime.TypeTrimestresDuRegime))
                .Sum(ac => ac.Trimestres);
            if (dateDeNaissance.Month <= 9)
                listeReponses.Add(new Reponse(1140, (trimestresAcquis >= 5).ToString()));
            else
                listeReponses.Add(new Reponse(1140, (trimestresAcquis >= 4).ToString()));

            trimestresAcquis = carriere.Where(ac => ac.Annee <= dateDeNaissance.Year + 20
                && ETypeTrimestres.TrimestreValide.HasFlag(ac.Regime.TypeTrimestresDuRegime))
                .Sum(ac => ac.Trimestres);
            if (dateDeNaissance.Month <= 9)
                listeReponses.Add(new Reponse(1225, (trimestresAcquis >= 5).ToString()));
            else
                listeReponses.Add(new Reponse(1225, (trimestresAcquis >= 4).ToString()));

            trimestresAcquis = carriere.Where(ac => ac.Annee <= dateDeNaissance.Year + 21
                && ETypeTrimestres.TrimestreValide.HasFlag(ac.Regime.TypeTrimestresDuRegime))
                .Sum(ac => ac.Trimestres);
            if (dateDeNaissance.Month <= 9)
                listeReponses.Add(new Reponse(1925, (trimestresAcquis >= 5).ToString()));
            else
                listeReponses.Add(new Reponse(1925, (trimestresAcquis >= 4).ToString()));

            return listeReponses;
        }
        
        /// <summary>
        /// Sums valid quarters per scheme, matched either by Regime acronym or by the equivalent
        /// attachment id. Only the first total is capped per year.
        /// </summary>
        private List<Reponse> GetReponsesReleveDeCarriereTrimestresLURA(List<AnneeCarriere> carriere)
        {
            List<Reponse> listeReponses = new List<Reponse>();

            // RG entries and situation-18 entries are pooled and grouped by calendar year so that
            // the cap applies to their combined total for each year.
            IEnumerable<IGrouping<int, AnneeCarriere>> carriereGroupee = carriere.Where(ac => (ac.Regime.Acronyme == "RG" || ac.IdRegimeRattachementAutreSituation == 18)
                && ETypeTrimestres.TrimestreValide.HasFlag(ac.Regime.TypeTrimestresDuRegime)).GroupBy(ac => ac.Annee);

            int trimestresAcquis = 0;

            // Each year contributes at most 4 quarters. For example, 3 RG quarters plus 2
            // situation-18 quarters in one year make 5, which counts as 4, while a year with 3 in
            // all counts 3.
            carriereGroupee.ForEach(obj => {
                if (obj.Sum(obj2 => obj2.Trimestres) > EFConstantes.MAX_TRIMESTRE_PAR_ANNEE)
                    trimestresAcquis += EFConstantes.MAX_TRIMESTRE_PAR_ANNEE;
                else trimestresAcquis += obj.Sum(obj2 => obj2.Trimestres);
            });

            // The same capped total is sent under two question numbers.
            listeReponses.Add(new Reponse(1031, trimestresAcquis.ToString()));
            listeReponses.Add(new Reponse(1064, trimestresAcquis.ToString()));

            // These per-scheme sums have no yearly cap, so a year may contribute more than 4
            // quarters.
            trimestresAcquis = carriere.Where(ac => (ac.Regime.Acronyme == "SA_MSA" || ac.IdRegimeRattachementAutreSituation == 19)
               && ETypeTrimestres.TrimestreValide.HasFlag(ac.Regime.TypeTrimestresDuRegime)).Sum(ac => ac.Trimestres);
            listeReponses.Add(new Reponse(1025, trimestresAcquis.ToString()));

            trimestresAcquis = carriere.Where(ac => (ac.Regime.Acronyme == "SSIART" || ac.IdRegimeRattachementAutreSituation == 2)
               && ETypeTrimestres.TrimestreValide.HasFlag(ac.Regime.TypeTrimestresDuRegime)).Sum(ac => ac.Trimestres);
            listeReponses.Add(new Reponse(1018, trimestresAcquis.ToString()));

            trimestresAcquis = carriere.Where(ac => (ac.Regime.Acronyme == "SSICO" || ac.IdRegimeRattachementAutreSituation == 1)
               && ETypeTrimestres.TrimestreValide.HasFlag(ac.Regime.TypeTrimestresDuRegime)).Sum(ac => ac.Trimestres);
            listeReponses.Add(new Reponse(1033, trimestresAcquis.ToString()));

            // Entries matching ConditionLURA or any of situations 18, 19, 2 and 1 go through a
            // single Where, so each entry is counted once even when it meets several of these
            // tests.
            trimestresAcquis = carriere.Where(ac => (ConditionLURA(ac)
                    || (ac.IdRegimeRattachementAutreSituation == 18 || ac.IdRegimeRattachementAutreSituation == 19
                    || ac.IdRegimeRattachementAutreSituation == 2 || ac.IdRegimeRattachementAutreSituation == 1))
                && ETypeTrimestres.TrimestreValide.HasFlag(ac.Regime.TypeTrimestresDuRegime)).Sum(ac => ac.Trimestres);
            listeReponses.Add(new Reponse(1453, trimestresAcquis.ToString()));

            // Quarters from the "Autres" scheme or situation 15 are added to those from "ETRANGER"
            // or situation 14 to form the single answer 773.
            trimestresAcquis = carriere.Where(ac => (ac.Regime.Acronyme == "Autres" || ac.IdRegimeRattachementAutreSituation == 15)
               && ETypeTrimestres.TrimestreValide.HasFlag(ac.Regime.TypeTrimestresDuRegime)).Sum(ac => ac.Trimestres);
            trimestresAcquis += carriere.Where(ac => (ac.Regime.Acronyme == "ETRANGER" || ac.IdRegimeRattachementAutreSituation == 14)
               && ETypeTrimestres.TrimestreValide.HasFlag(ac.Regime.TypeTrimestresDuRegime)).Sum(ac => ac.Trimestres);
            listeReponses.Add(new Reponse(773, trimestresAcquis.ToString()));

            return listeReponses;
        }
    }
}
