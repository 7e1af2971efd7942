/*
 * Fills in a career table's derived values: it attaches non-contributory "other situation" lines
 * to a scheme, splits each year's validated quarters across that year's lines, and revalues past
 * incomes. Attachment looks for Securite_Sociale lines in the nearest earlier or later year and
 * falls back to id 18. Distribution runs one year at a time: classique lines are capped first,
 * then independent or agricultural lines are counted, and what remains goes to service, AVPF and
 * other situations. Quarter counts come from dividing income by a per-year threshold, and
 * revaluation uses the coefficient and ceiling dictionaries of IDataWebApiService. Every method
 * changes the AnneeCarriere objects in place and reports problems as external errors under
 * "Trimestres" or "RevenuRevalorise".
 */
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model;
using Welvovo.Model.Entity;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace TortaTix.Wpf.Helpers
{
    /// <summary>
    /// Holds no state: every method works only on the collections and lines it is given, plus the
    /// IDataWebApiService that VerifierAssietteMinimale resolves from the MVVM Light container.
    /// HasFlag calls are written as Group.HasFlag(lineGroup). That is true when every bit of the
    /// line's group lies within the named group, so it tests membership of a group rather than
    /// whether the line carries that group.
    /// </summary>
    public static class TableauCarriereHelper
    {
        /// <summary>
        /// True when the year holds no line whose group lies within Securite_Sociale. Every line of
        /// carriere is read through Regime, so each line must have one.
        /// </summary>
        private static bool ConditionAucunRegimeMemeAnnee(int annee, ObservableCollection<AnneeCarriere> carriere)
        {
            return !carriere.Any(ac2 => ac2.Annee == annee && EGroupeRegimes.Securite_Sociale.HasFlag(ac2.Regime.IdGroupeRegimes));
        }

        /// <summary>
        /// Sets IdRegimeRattachementAutreSituation for one other-situation line from its own
        /// acronym, then applies the RACHAT_MADELIN rule. CHOMAGE and AVPF always get 18 and AF
        /// always gets 19, whatever the rest of the career holds. SERVICE searches later years
        /// first, and every other acronym searches earlier years first. Any exception is logged and
        /// tracked, then swallowed.
        /// </summary>
        public static void RattacherAuRegimeCompetent(AnneeCarriere anneeCarriereAutreSituation, ObservableCollection<AnneeCarriere> Carriere)
        {
            try
            {
                string message = String.Empty;
                // Acronym tests are exact and case-sensitive, and only the first matching branch
                // assigns the attachment.
                if (anneeCarriereAutreSituation.Regime.Acronyme == "CHOMAGE" || anneeCarriereAutreSituation.Regime.Acronyme == "AVPF")
                {
                    anneeCarriereAutreSituation.IdRegimeRattachementAutreSituation = 18; // Chomage ou AVPF RG français
                }
                else if (anneeCarriereAutreSituation.Regime.Acronyme == "AF")
                {
                    anneeCarriereAutreSituation.IdRegimeRattachementAutreSituation = 19; // AF Etranger
                }
                else if (anneeCarriereAutreSituation.Regime.Acronyme == "SERVICE")
                {
                    // Priority 2 starts with the following years. For a service line in 2000 with
                    // Securite_Sociale lines in 1998 and 2003, the 2003 line's scheme is chosen.
                    anneeCarriereAutreSituation.IdRegimeRattachementAutreSituation = ObtenirIdRegimeCompetent(anneeCarriereAutreSituation, Carriere, 2, false);
                }
                else
                {
                    // Priority 1 starts with the preceding years, the line's own year included.
                    // For the same 1998/2003 career, a 2000 line of another acronym takes the 1998
                    // scheme.
                    anneeCarriereAutreSituation.IdRegimeRattachementAutreSituation = ObtenirIdRegimeCompetent(anneeCarriereAutreSituation, Carriere, 1, false);
                }

                // Runs after the attachment above, so it judges the id actually chosen, including
                // the 18 fallback. Only ids 1 and 2 pass; any other id leaves a message asking for
                // an SSI line in the same or the previous year.
                if (anneeCarriereAutreSituation.Regime.Acronyme == "RACHAT_MADELIN")
                {
                    if (anneeCarriereAutreSituation.IdRegimeRattachementAutreSituation != 1 && anneeCarriereAutreSituation.IdRegimeRattachementAutreSituation != 2)
                    {
                        message = "le rachat Madelin doit être rattaché à la SSI, Merci d'ajouter une ligne SSI sur la même année ou la précédente.";
                    }
                }

                // The message is stored under the "Trimestres" key, the same key that
                // ClearExternalErrors empties.
                if (!String.IsNullOrEmpty(message))
                {
                    anneeCarriereAutreSituation.AddExternalError("Trimestres", message);
                }
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper?.TrackNonFatalExceptions(ex);
            }
        }

        /// <summary>
        /// Dispatches to the backward search (priority 1) or the forward search (priority 2) and
        /// turns a null or non-positive result into 18, so callers always receive an id. The outer
        /// call passes stop as false and the fallback call passes true, so each search may turn to
        /// the other direction once and the recursion ends after two searches. Any other priority
        /// value skips both searches and returns 18.
        /// </summary>
        private static long? ObtenirIdRegimeCompetent(AnneeCarriere anneeCarriereAutreSituation, ObservableCollection<AnneeCarriere> Carriere, int priorité, bool stop)
        {
            long? idRegimeCompetentDetermine = null;
            switch (priorité)
            {
                case 1:
                    idRegimeCompetentDetermine = ObtenirIdRegimeCompetentPrecedent(anneeCarriereAutreSituation, Carriere, stop);
                    break;
                case 2:
                    idRegimeCompetentDetermine = ObtenirIdRegimeCompetentSuivant(anneeCarriereAutreSituation, Carriere, stop);
                    break;
                default:
                    break;
            }
            if (idRegimeCompetentDetermine > 0)
            {
                return idRegimeCompetentDetermine;
            }
            else
            {
                // Par défaut en retour => Régime Général
                return 18;
            }
        }

        /// <summary>
        /// Groups the Securite_Sociale lines of the same or earlier years by year and walks the
        /// years from latest to earliest. It returns the first year whose group yields a positive
        /// id from ChoisirEntrePlusieursRegimesCompetents. A year with several non-classique lines
        /// yields 0 and is passed over, so the search moves on to the year before. Lines with a
        /// null Regime are filtered out first.
        /// </summary>
        private static long? ObtenirIdRegimeCompetentPrecedent(AnneeCarriere anneeCarriereAutreSituation, ObservableCollection<AnneeCarriere> Carriere, bool stop)
        {
            long? idRegimeCompetentDetermine =
                Carriere.Where(ac => ac.Annee <= anneeCarriereAutreSituation.Annee && ac.Regime != null && EGroupeRegimes.Securite_Sociale.HasFlag(ac.Regime.IdGroupeRegimes))
                .GroupBy(ac => ac.Annee)
                .OrderByDescending(obj => obj.Key)
                .Select(t => ChoisirEntrePlusieursRegimesCompetents(t.ToList()))
                .FirstOrDefault(t => t > 0);
            // Only the first-level call falls back to the forward search. That fallback goes
            // through ObtenirIdRegimeCompetent, which returns 18 when the forward search also
            // finds nothing, so with stop false this method never returns null.
            if (!stop && idRegimeCompetentDetermine == null)
            {
                idRegimeCompetentDetermine = ObtenirIdRegimeCompetent(anneeCarriereAutreSituation, Carriere, 2, true);
            }
            return idRegimeCompetentDetermine;
        }

        /// <summary>
        /// Mirror of the backward search over the same and later years, earliest first. Example: a
        /// service line in 2000, a single Securite_Sociale line in 2001 and two lines in 2002 give
        /// the 2001 line's IdRegime, and 2002 is never examined.
        /// </summary>
        private static long? ObtenirIdRegimeCompetentSuivant(AnneeCarriere anneeCarriereAutreSituation, ObservableCollection<AnneeCarriere> Carriere, bool stop)
        {
            long? idRegimeCompetentDetermine =
                Carriere.Where(ac => ac.Annee >= anneeCarriereAutreSituation.Annee && ac.Regime != null && EGroupeRegimes.Securite_Sociale.HasFlag(ac.Regime.IdGroupeRegimes))
                .GroupBy(ac => ac.Annee)
                .OrderBy(obj => obj.Key)
                .Select(t => ChoisirEntrePlusieursRegimesCompetents(t.ToList()))
                .FirstOrDefault(t => t > 0);
            // One-time fallback to the backward search, with the same never-null result when stop
            // is false.
            if (!stop && idRegimeCompetentDetermine == null)
            {
                idRegimeCompetentDetermine = ObtenirIdRegimeCompetent(anneeCarriereAutreSituation, Carriere, 1, true);
            }
            return idRegimeCompetentDetermine;
        }

        /// <summary>
        /// Picks one scheme for a single year. A lone line wins whatever its group; with several
        /// lines the last classique one in collection order wins; otherwise the result is 0, which
        /// callers treat as no answer for that year. GroupBy never produces empty groups, so the
        /// single-line path always has an element.
        /// </summary>
        private static long? ChoisirEntrePlusieursRegimesCompetents(IEnumerable<AnneeCarriere> listeAnneesCarrieresCompetentes)
        {
            // Si un seul régime, il devient le régime par défaut!
            if (listeAnneesCarrieresCompetentes.Count() == 1)
            {
                return listeAnneesCarrieresCompetentes.FirstOrDefault().IdRegime;
            }
            // Si plusieurs régimes on prioritise le régime classique si il existe.
            else if (listeAnneesCarrieresCompetentes.Any(ac => ac.Regime != null && EGroupeRegimes.Classique.HasFlag(ac.Regime.IdGroupeRegimes)))
            {
                // Last, not first: with classique lines A then B in the same year, B's IdRegime is
                // returned.
                return listeAnneesCarrieresCompetentes.Last(ac => ac.Regime != null && EGroupeRegimes.Classique.HasFlag(ac.Regime.IdGroupeRegimes)).IdRegime;
            }
            return 0;
        }

        /// <summary>
        /// Attaches lines for the whole career. It first attaches every SERVICE line through
        /// RattacherAnneeCarrieresServiceNational. It then handles lines of the listed acronyms
        /// whose year has no Securite_Sociale line and that still have no attachment. condition
        /// limits which Securite_Sociale lines may serve as reference, for example ConditionLURA,
        /// ConditionPL or ConditionMSA. The returned sequence is the deferred query itself, so
        /// enumerating it later re-runs the filter against the updated lines.
        /// </summary>
        public static IEnumerable<AnneeCarriere> RattacherAnneeCarrieresAutresSituationsAUnRegime(ObservableCollection<AnneeCarriere> carriere, Func<AnneeCarriere, bool> condition)
        {
            RattacherAnneeCarrieresServiceNational(carriere);
            // Lines are tested as the loop below reaches them. A SERVICE line already attached by
            // the call above is excluded by the null check unless that call left it null.
            var anneeCarriereAutres = carriere.Where(ac =>
                                                     ((ac.Regime.Acronyme == "RACHAT_MADELIN" ||
                                                       ac.Regime.Acronyme == "RACHAT_TX_DUREE" ||
                                                       ac.Regime.Acronyme == "MALADIE" ||
                                                       ac.Regime.Acronyme == "INVALIDITE" ||
                                                       ac.Regime.Acronyme == "CHOMAGE" ||
                                                       ac.Regime.Acronyme == "AVPF" ||
                                                       ac.Regime.Acronyme == "SERVICE") &&
                                                       ConditionAucunRegimeMemeAnnee(ac.Annee, carriere)) &&
                                                       ac.IdRegimeRattachementAutreSituation == null);

            // Ordered by year, so FirstOrDefault finds the nearest later reference and
            // LastOrDefault the nearest earlier one. The year comparisons below are strict.
            var carriereReference = carriere.OrderBy(ac => ac.Annee).Where(ac => condition(ac) && EGroupeRegimes.Securite_Sociale.HasFlag(ac.Regime.IdGroupeRegimes));

            foreach (var acNR in anneeCarriereAutres)
            {
                switch (acNR.Regime.Acronyme)
                {
                    case "SERVICE":
                        // A SERVICE line takes the first reference line in a strictly later year;
                        // when there is none, the attachment becomes null rather than 18.
                        var anneeCarriereCompetenteServiceNational = carriereReference.FirstOrDefault(ac => ac.Annee > acNR.Annee);
                        acNR.IdRegimeRattachementAutreSituation = anneeCarriereCompetenteServiceNational?.IdRegime;

                        break;

                    // CHOMAGE and AVPF are fixed to 18 whatever the reference lines hold.
                    case "CHOMAGE":
                    case "AVPF":
                        acNR.IdRegimeRattachementAutreSituation = 18;
                        break;
                    default:
                        // Other acronyms prefer the nearest earlier reference year. Example: a
                        // 2005 line with references in 2001, 2003 and 2008 takes the 2003 line's
                        // IdRegime.
                        var anneeCarriereCompetentePrecedente = carriereReference.LastOrDefault(ac => ac.Annee < acNR.Annee);
                        if (anneeCarriereCompetentePrecedente == null)
                        {
                            // With no earlier reference the nearest later one is used; with
                            // neither, the line falls back to 18.
                            var anneeCarriereCompetenteLendemain = carriereReference.FirstOrDefault(ac => ac.Annee > acNR.Annee);
                            acNR.IdRegimeRattachementAutreSituation = anneeCarriereCompetenteLendemain?.IdRegime ?? (long?)18;
                        }
                        else
                        {
                            acNR.IdRegimeRattachementAutreSituation = anneeCarriereCompetentePrecedente.IdRegime;
                        }

                        break;
                }
            }

            return anneeCarriereAutres;
        }

        /// <summary>
        /// Attaches each SERVICE line and overwrites any existing attachment. A line with acronym
        /// "Autres" in the same or a later year wins outright: the first such line in collection
        /// order, not the nearest. Otherwise the first Securite_Sociale year at or after the
        /// service line decides. If that year holds one Securite_Sociale line, its scheme is taken;
        /// if it holds several, the scheme with the most quarters across the whole career is taken.
        /// </summary>
        private static void RattacherAnneeCarrieresServiceNational(ObservableCollection<AnneeCarriere> carriere)
        {
            foreach (var acService in carriere.Where(ac => ac.Regime.Acronyme == "SERVICE"))
            {
                if (carriere.Any(ac => ac.Annee >= acService.Annee && ac.Regime.Acronyme == "Autres"))
                {
                    acService.IdRegimeRattachementAutreSituation = carriere.First(ac => ac.Annee >= acService.Annee && ac.Regime.Acronyme == "Autres").IdRegime;
                }
                else
                {
                    // The result is 0 when no Securite_Sociale line lies at or after the service
                    // year.
                    var premiereAnneeCotiseeSuivantLeServiceNational = carriere.Where(ac => ac.Annee >= acService.Annee && EGroupeRegimes.Securite_Sociale.HasFlag(ac.Regime.IdGroupeRegimes))
                                                                                .OrderBy(ac => ac.Annee)
                                                                                .FirstOrDefault()?.Annee ?? 0;

                    if (carriere.Count(ac => ac.Annee == premiereAnneeCotiseeSuivantLeServiceNational && EGroupeRegimes.Securite_Sociale.HasFlag(ac.Regime.IdGroupeRegimes)) > 1)
                    {
                        // Sums Trimestres per IdRegime over every Securite_Sociale line of the
                        // career, not only the tied year; sorting ascending by sum and taking
                        // LastOrDefault gives the largest. Example: scheme A totalling 40 quarters
                        // and scheme B totalling 25 gives A. On equal sums OrderBy keeps input
                        // order, so the group whose first line comes later by year wins.
                        acService.IdRegimeRattachementAutreSituation = carriere.Where(ac => EGroupeRegimes.Securite_Sociale.HasFlag(ac.Regime.IdGroupeRegimes))
                                                                                .OrderBy(ac => ac.Annee)
                                                                                .GroupBy(ac => ac.IdRegime)
                                                                                .OrderBy(obj => obj.Sum(ac => ac.Trimestres))
                                                                                .LastOrDefault().Key;
                    }
                    else
                    {
                        // With a single Securite_Sociale line in that year, the first
                        // Securite_Sociale line by year at or after the service year gives the
                        // scheme, or null if there is none.
                        acService.IdRegimeRattachementAutreSituation = carriere.OrderBy(ac => ac.Annee)
                                                                               ?.FirstOrDefault(ac => ac.Annee >= acService.Annee && EGroupeRegimes.Securite_Sociale.HasFlag(ac.Regime.IdGroupeRegimes))?.IdRegime;
                    }
                }
            }
        }

        /// <summary>
        /// True only for these four acronyms; a null Regime gives false.
        /// DistribuerTrimestresAnneeLura uses it to pick the line whose income sets the year's
        /// classique cap.
        /// </summary>
        public static bool ConditionLURA(AnneeCarriere ac) =>
            ac.Regime != null && (ac.Regime.Acronyme == "RG" ||
                                  ac.Regime.Acronyme == "SSIART" ||
                                  ac.Regime.Acronyme == "SSICO" ||
                                  ac.Regime.Acronyme == "SA_MSA");

        /// <summary>
        /// Exact, case-sensitive match against a fixed list of acronyms. Regime is read directly,
        /// so the line must have one.
        /// </summary>
        public static bool ConditionPL(AnneeCarriere ac) =>
            ac.Regime.Acronyme == "CARCDSF-CD" ||
            ac.Regime.Acronyme == "CARCDSF-SF" ||
            ac.Regime.Acronyme == "CARMF" ||
            ac.Regime.Acronyme == "CARPIMKO" ||
            ac.Regime.Acronyme == "CARPV" ||
            ac.Regime.Acronyme == "CAVAMAC" ||
            ac.Regime.Acronyme == "CAVEC" ||
            ac.Regime.Acronyme == "CAVOM" ||
            ac.Regime.Acronyme == "CAVP" ||
            ac.Regime.Acronyme == "CIPAV" ||
            ac.Regime.Acronyme == "CNBF" ||
            ac.Regime.Acronyme == "CPRN";

        /// <summary>
        /// Prefix test: "MSA" and any acronym beginning with it pass, while "SA_MSA" does not. A
        /// null Regime or Acronyme throws.
        /// </summary>
        public static bool ConditionMSA(AnneeCarriere ac) =>
            ac.Regime.Acronyme.StartsWith("MSA");

        /// <summary>
        /// Empties only the "Trimestres" errors; "RevenuRevalorise" errors from revaluation stay in
        /// place.
        /// </summary>
        private static void ClearExternalErrors(IEnumerable<AnneeCarriere> carriereMemeAnnee)
        {
            foreach (var rg in carriereMemeAnnee)
            {
                rg.ClearExternalErrors("Trimestres");
            }
        }

        /// <summary>
        /// Applies the single-line attachment to each line against the full career. Each call
        /// catches its own exceptions, so a failing line does not stop the loop.
        /// </summary>
        private static void RattacherAuRegimeCompetent(IEnumerable<AnneeCarriere> carriereAutres, ObservableCollection<AnneeCarriere> CarriereEnCours)
        {
            foreach (var ac in carriereAutres)
            {
                RattacherAuRegimeCompetent(ac, CarriereEnCours);
            }
        }

        /// <summary>
        /// Entry point for recomputing one year after a line changes. It gathers the year's lines,
        /// attaches their Autres-group lines, clears the year's "Trimestres" errors and runs the
        /// private distribution when the processed line has a group. It then flags short years.
        /// ValeursValidationTrimestreCotise maps a year to the income needed per quarter;
        /// etudeCourante, when given, can lower the cap in the study's start year. Exceptions are
        /// logged and swallowed, so a failure part-way can leave some lines updated and others not.
        /// </summary>
        public static void DistribuerTrimestres(ObservableCollection<AnneeCarriere> carrieresReference, AnneeCarriere anneeCarriereATraiter,
                                                Dictionary<int, double> ValeursValidationTrimestreCotise, Etude etudeCourante = null)
        {
            try
            {
                // Deferred Where over carrieresReference: every later enumeration re-reads the
                // collection and the lines' current values.
                var anneeCarriereMemeAnnee = carrieresReference.Where(ac => ac.Annee == anneeCarriereATraiter.Annee);

                // Attention : Pour récupérer le trimestre maximum dans le sens des autres situations, il faut ajouter l'année en cours si elle n'existe pas
                // Hors les années courantes peuvent être ajoutées via le checkbox dans le tableau carrière
                if (!anneeCarriereMemeAnnee.Any())
                {
                    // Append keeps the query deferred and includes the processed line even when
                    // carrieresReference does not yet contain it.
                    anneeCarriereMemeAnnee = anneeCarriereMemeAnnee.Append(anneeCarriereATraiter);
                }

                // Keeps lines whose group lies within Autres or AutreSituation_doublon; lines
                // without a Regime or a group are dropped here.
                var anneeCarriereAutreMemeAnnee = anneeCarriereMemeAnnee.Where(ac => ac.Regime != null && ac.Regime.IdGroupeRegimes != null &&
                                                                                      (EGroupeRegimes.Autres.HasFlag(ac.Regime.IdGroupeRegimes) || EGroupeRegimes.AutreSituation_doublon.HasFlag(ac.Regime.IdGroupeRegimes)));

                // Only Autres lines are attached again at this point; AutreSituation_doublon lines
                // keep the attachment they already have, and the past-year filters below compare
                // against it.
                RattacherAuRegimeCompetent(anneeCarriereAutreMemeAnnee.Where(ac => EGroupeRegimes.Autres.HasFlag(ac.Regime.IdGroupeRegimes)), carrieresReference);

                // Clears every line of the year, including any errors the attachment pass above
                // has just added.
                ClearExternalErrors(anneeCarriereMemeAnnee);

                // Running total of quarters already handed out in this year. It is passed by ref
                // through every distribution step, so each step sees what the earlier ones used.
                int sommeTrimestres = 0;

                // Without a group the distribution is skipped, but the short-year check below
                // still runs.
                if (anneeCarriereATraiter.Regime != null && anneeCarriereATraiter.Regime.IdGroupeRegimes != null)
                {
                    DistribuerTrimestres(carrieresReference, anneeCarriereATraiter, anneeCarriereMemeAnnee, anneeCarriereAutreMemeAnnee, ref sommeTrimestres, ValeursValidationTrimestreCotise, etudeCourante);
                }

                // Example: lines holding 2 and 1 quarters total 3, so both are flagged. Lines
                // holding 4 and 1 total 5, so nothing is flagged. In a short year a line already
                // at 4 or more is left unflagged.
                if (anneeCarriereMemeAnnee.Sum(p => p.Trimestres) < 4)
                {
                    foreach (var item in anneeCarriereMemeAnnee.Where(ac => ac.Trimestres < 4))
                    {
                        item.AddExternalError("Trimestres", "Cette année contient moins de 4 trimestres");
                    }
                }
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper?.TrackNonFatalExceptions(ex);
            }
        }

        /// <summary>
        /// Works out the year's cap and which other-situation lines share in it, then splits the
        /// quarters. For current and future years the processed line gets the smaller of the cap
        /// and the year's total. For past years the cap and the eligible other lines depend on the
        /// exact group of the processed line. A lone Autres line keeps its own quarters; in every
        /// other case the classique step, the complex step and a second attachment pass run in that
        /// order. VerifierAssietteMinimale always runs last and may override the result.
        /// </summary>
        private static void DistribuerTrimestres(ObservableCollection<AnneeCarriere> carrieresReference, AnneeCarriere anneeCarriereATraiter,
                                                 IEnumerable<AnneeCarriere> carriereMemeAnnee, IEnumerable<AnneeCarriere> carriereAutreMemeAnnee,
                                                 ref int sommeTrimestres, Dictionary<int, double> ValeursValidationTrimestreCotise, Etude etudeCourante)
        {
            // Fixed ceiling of 4 for the classique step, kept separate from nbTrimMaxAnnee, which
            // RetraiteHelper derives from the line and the study.
            var nbTrimMaxAnneeLURA = 4;
            var nbTrimMaxAnnee = RetraiteHelper.CalculerNombreTrimestresMax(anneeCarriereATraiter, etudeCourante);
            // Compares with the machine clock, so the same data can take a different branch once a
            // new year begins.
            if (anneeCarriereATraiter.Annee >= DateTime.Now.Year)
            {
                // Example: a cap of 4 with same-year lines summing to 3 gives 3, and that value
                // replaces the processed line's own count.
                nbTrimMaxAnnee = Math.Min(carriereMemeAnnee.Sum(ac => ac.Trimestres), nbTrimMaxAnnee);

                anneeCarriereATraiter.Trimestres = nbTrimMaxAnnee;

                // Zero income forces zero quarters for these lines. A null RevenusAnnuel is not
                // equal to 0, so such a line keeps the computed count.
                if ((anneeCarriereATraiter.Regime?.Acronyme == "MSA" || anneeCarriereATraiter.IdRegime == 28) && anneeCarriereATraiter.RevenusAnnuel == 0)
                {
                    anneeCarriereATraiter.Trimestres = 0;
                }

                // Same zero-income rule for the two micro acronyms, which VerifierAssietteMinimale
                // also leaves out.
                if ((anneeCarriereATraiter.Regime?.Acronyme == "MICROSSI" ||
                    anneeCarriereATraiter.Regime?.Acronyme == "MICROCIPAV") &&
                    anneeCarriereATraiter.RevenusAnnuel == 0)
                {
                    anneeCarriereATraiter.Trimestres = 0;
                }
            }
            else
            {
                // Past years: the switch tests exact equality of the group, so a group that only
                // overlaps one of these values falls to default. A null group skips the switch and
                // keeps the RetraiteHelper cap.
                if (anneeCarriereATraiter.Regime.IdGroupeRegimes is EGroupeRegimes idGroupeRegimes)
                {
                    switch (idGroupeRegimes)
                    {
                        case EGroupeRegimes.SSI_TNS:
                            // The cap is limited to the quarters held by SSI_TNS_MICRO-group
                            // lines, and only other lines attached to the listed ids share in it.
                            nbTrimMaxAnnee = Math.Min(carriereMemeAnnee.Where(ac => EGroupeRegimes.SSI_TNS_MICRO.HasFlag(ac.Regime.IdGroupeRegimes)).Sum(ac => ac.Trimestres), nbTrimMaxAnnee);
                            carriereAutreMemeAnnee = carriereAutreMemeAnnee.Where(ac => ac.IdRegimeRattachementAutreSituation == 3 ||
                                                                                      ac.IdRegimeRattachementAutreSituation == 4 ||
                                                                                      ac.IdRegimeRattachementAutreSituation == 5 ||
                                                                                      ac.IdRegimeRattachementAutreSituation == 6 ||
                                                                                      ac.IdRegimeRattachementAutreSituation == 13 ||
                                                                                      ac.IdRegimeRattachementAutreSituation == 16 ||
                                                                                      ac.IdRegimeRattachementAutreSituation == 21 ||
                                                                                      ac.IdRegimeRattachementAutreSituation == 22 ||
                                                                                      ac.IdRegimeRattachementAutreSituation == 23 ||
                                                                                      ac.IdRegimeRattachementAutreSituation == 24 ||
                                                                                      ac.IdRegimeRattachementAutreSituation == 26 ||
                                                                                      ac.IdRegimeRattachementAutreSituation == 27);
                            break;

                        case EGroupeRegimes.SSI_AGRICOLE:
                            // Same pattern: SS_out_Prive lines set the cap, and a second list of
                            // ids selects the other lines.
                            nbTrimMaxAnnee = Math.Min(carriereMemeAnnee.Where(ac => EGroupeRegimes.SS_out_Prive.HasFlag(ac.Regime.IdGroupeRegimes)).Sum(ac => ac.Trimestres), nbTrimMaxAnnee);
                            carriereAutreMemeAnnee = carriereAutreMemeAnnee.Where(ac => ac.IdRegimeRattachementAutreSituation == 28 ||
                                                                                      ac.IdRegimeRattachementAutreSituation == 29 ||
                                                                                      ac.IdRegimeRattachementAutreSituation == 30 ||
                                                                                      ac.IdRegimeRattachementAutreSituation == 31 ||
                                                                                      ac.IdRegimeRattachementAutreSituation == 32 ||
                                                                                      ac.IdRegimeRattachementAutreSituation == 33 ||
                                                                                      ac.IdRegimeRattachementAutreSituation == 36);

                            break;
                        case EGroupeRegimes.Classique:
                        case EGroupeRegimes.AutreSituation_doublon:
                            // Classique and AutreSituation_doublon lines cap against RG-group
                            // lines. Other lines qualify either by their attachment or, for 14 and
                            // 15, by their own IdRegime.
                            nbTrimMaxAnnee = Math.Min(carriereMemeAnnee.Where(ac => EGroupeRegimes.RG.HasFlag(ac.Regime.IdGroupeRegimes)).Sum(ac => ac.Trimestres), nbTrimMaxAnnee);
                            carriereAutreMemeAnnee = carriereAutreMemeAnnee.Where(ac => ac.IdRegimeRattachementAutreSituation == 18 ||
                                                                                      ac.IdRegimeRattachementAutreSituation == 19 ||
                                                                                      ac.IdRegimeRattachementAutreSituation == 1 ||
                                                                                      ac.IdRegimeRattachementAutreSituation == 2 ||
                                                                                      ac.IdRegimeRattachementAutreSituation == 15 ||
                                                                                      ac.IdRegime == 15 ||
                                                                                      ac.IdRegimeRattachementAutreSituation == 14 ||
                                                                                      ac.IdRegime == 14);
                            break;
                        case EGroupeRegimes.SSI:
                        default:
                            // Any other exact group, SSI included, caps against the year's total
                            // and keeps every other line.
                            nbTrimMaxAnnee = Math.Min(carriereMemeAnnee.Sum(p => p.Trimestres), nbTrimMaxAnnee);
                            break;
                    }
                }
            }

            // A lone Autres line in its year keeps its count untouched and skips the split.
            if (carriereMemeAnnee.Count() == 1 && EGroupeRegimes.Autres.HasFlag(anneeCarriereATraiter.Regime.IdGroupeRegimes))
            {
                sommeTrimestres = anneeCarriereATraiter.Trimestres;
            }
            else
            {
                // Lines whose group lies within Classique. Regime is read directly, so every line
                // of the year needs one.
                var carriereClassiqueLuraMemeAnnee = carriereMemeAnnee.Where(ac => EGroupeRegimes.Classique.HasFlag(ac.Regime.IdGroupeRegimes));

                // Runs first, so classique lines take their share before independent, agricultural
                // and other lines see what remains.
                DistribuerTrimestresAnneeLura(carriereClassiqueLuraMemeAnnee, nbTrimMaxAnneeLURA, ref sommeTrimestres, ValeursValidationTrimestreCotise, etudeCourante);
                DistribuerTrimestresAnneeComplexe(nbTrimMaxAnnee, ref sommeTrimestres, carriereClassiqueLuraMemeAnnee, carriereAutreMemeAnnee, carriereMemeAnnee, anneeCarriereATraiter, ValeursValidationTrimestreCotise);
                // After the split, lines attached to 18, 1, 2 or 19 are attached again against the
                // whole career. This re-runs the RACHAT_MADELIN check after the year's errors were
                // cleared.
                RattacherAuRegimeCompetent(carriereAutreMemeAnnee.Where(ac => ac.IdRegimeRattachementAutreSituation == 18 ||
                                                                              ac.IdRegimeRattachementAutreSituation == 1 ||
                                                                              ac.IdRegimeRattachementAutreSituation == 2 ||
                                                                              ac.IdRegimeRattachementAutreSituation == 19), carrieresReference);
            }

            // Also runs on the lone-Autres path and may replace the processed line's count with 3.
            VerifierAssietteMinimale(anneeCarriereATraiter);
        }

        /// <summary>
        /// Caps the year's classique lines together at 4, in collection order. The first line
        /// passing ConditionLURA has its count recomputed from income, which may lower the cap.
        /// Every line is then trimmed to the cap minus what earlier lines took. Example: a first
        /// LURA line earning enough for 3 quarters sets the cap to 3 and keeps 3, so a later
        /// classique line holding 2 is trimmed to 0.
        /// </summary>
        private static void DistribuerTrimestresAnneeLura(IEnumerable<AnneeCarriere> carriereClassiqueLuraMemeAnnee, int nbTrimMaxAnneeLURA, ref int sommeTrimestres,
                                                          Dictionary<int, double> ValeursValidationTrimestreCotise, Etude etudeCourante = null)
        {
            bool premierAC = true;

            foreach (var ac in carriereClassiqueLuraMemeAnnee)
            {
                if (ConditionLURA(ac) && premierAC)
                {
                    // Passes the line's income and the summed income of all the year's classique
                    // lines; CalculerTrimestres uses the larger, so the group's total income sets
                    // the count. RevenusAnnuel.Value requires the first LURA line to have an
                    // income.
                    ac.Trimestres = CalculerTrimestres(ac, ac.RevenusAnnuel.Value, ValeursValidationTrimestreCotise, etudeCourante, carriereClassiqueLuraMemeAnnee.Sum(a => a.RevenusAnnuel));
                    nbTrimMaxAnneeLURA = Math.Min(nbTrimMaxAnneeLURA, ac.Trimestres);
                    premierAC = false;
                }

                ac.Trimestres = Math.Min(ac.Trimestres, nbTrimMaxAnneeLURA - sommeTrimestres);
                sommeTrimestres = sommeTrimestres + ac.Trimestres;
            }
        }

        /// <summary>
        /// Applies only to the current or a future year. An SSI_TNS-group, SSICO or SSIART line
        /// whose income is at or below the service's AssietteMinimale gets 3 quarters, that minimum
        /// as its revalued income, and EstAssietteMinimale set to true. A null RevenusAnnuel fails
        /// the comparison and leaves the line unchanged.
        /// </summary>
        private static void VerifierAssietteMinimale(AnneeCarriere anneeCarriereATraiter)
        {
            if (anneeCarriereATraiter.Annee >= DateTime.Now.Year)
            {
                // Resolved from the MVVM Light SimpleIoc container on each call, so the service
                // must be registered before any current-year line is distributed.
                var _dataWebApiService = (IDataWebApiService)GalaSoft.MvvmLight.Ioc.SimpleIoc.Default.GetService(typeof(IDataWebApiService));

                if (anneeCarriereATraiter.RevenusAnnuel <= _dataWebApiService.AssietteMinimale &&
                    anneeCarriereATraiter.Regime.Acronyme != "MICROSSI" && anneeCarriereATraiter.Regime.Acronyme != "MICROCIPAV") // Si c'est un micro on garde le calcul normal
                {
                    if (EGroupeRegimes.SSI_TNS.HasFlag(anneeCarriereATraiter.Regime.IdGroupeRegimes) ||
                        anneeCarriereATraiter.Regime.Acronyme == "SSICO" || anneeCarriereATraiter.Regime.Acronyme == "SSIART")
                    {
                        anneeCarriereATraiter.Trimestres = 3;
                        anneeCarriereATraiter.RevenuRevalorise = _dataWebApiService.AssietteMinimale;
                        anneeCarriereATraiter.EstAssietteMinimale = true;
                    }
                }
            }
        }

        /// <summary>
        /// When the year has no classique line and the processed line is not attached to one of the
        /// listed ids, this adds to sommeTrimestres the largest count among SSI_TNS lines. Failing
        /// those, it adds the largest count among SSI_AGRICOLE lines, checked against a longer list
        /// of ids. The remaining room, never below 0, then goes to the service, AVPF and other
        /// lines. Example: a cap of 4, no classique line and SSI_TNS lines holding 2 and 3 raise
        /// sommeTrimestres by 3 and leave 1 quarter.
        /// </summary>
        private static void DistribuerTrimestresAnneeComplexe(int nbTrimMaxAnnee, ref int sommeTrimestres, IEnumerable<AnneeCarriere> carriereClassiqueLuraMemeAnnee,
                                                              IEnumerable<AnneeCarriere> carriereAutreMemeAnnee, IEnumerable<AnneeCarriere> carriereMemeAnnee,
                                                              AnneeCarriere anneeCarriereATraiter, Dictionary<int, double> ValeursValidationTrimestreCotise)
        {
            var carriereSSI = carriereMemeAnnee.Where(ac => EGroupeRegimes.SSI_TNS.HasFlag(ac.Regime.IdGroupeRegimes));
            var carriereSSMSA = carriereMemeAnnee.Where(ac => EGroupeRegimes.SSI_AGRICOLE.HasFlag(ac.Regime.IdGroupeRegimes));
            if (!carriereClassiqueLuraMemeAnnee.Any() && (anneeCarriereATraiter.IdRegimeRattachementAutreSituation != 18 && anneeCarriereATraiter.IdRegimeRattachementAutreSituation != 19
                                                     && anneeCarriereATraiter.IdRegimeRattachementAutreSituation != 1 && anneeCarriereATraiter.IdRegimeRattachementAutreSituation != 2) && carriereSSI != null && carriereSSI.Any())
            {
                sommeTrimestres += carriereSSI.Max(ac => ac.Trimestres);
            }
            if (!carriereClassiqueLuraMemeAnnee.Any() && !carriereSSI.Any() && (anneeCarriereATraiter.IdRegimeRattachementAutreSituation != 18 && anneeCarriereATraiter.IdRegimeRattachementAutreSituation != 19
                                                                                && anneeCarriereATraiter.IdRegimeRattachementAutreSituation != 1 && anneeCarriereATraiter.IdRegimeRattachementAutreSituation != 2
                                                                                && anneeCarriereATraiter.IdRegimeRattachementAutreSituation != 15 && anneeCarriereATraiter.IdRegimeRattachementAutreSituation != 3
                                                                                && anneeCarriereATraiter.IdRegimeRattachementAutreSituation != 4 && anneeCarriereATraiter.IdRegimeRattachementAutreSituation != 5
                                                                                && anneeCarriereATraiter.IdRegimeRattachementAutreSituation != 6 && anneeCarriereATraiter.IdRegimeRattachementAutreSituation != 13
                                                                                && anneeCarriereATraiter.IdRegimeRattachementAutreSituation != 16 && anneeCarriereATraiter.IdRegimeRattachementAutreSituation != 21
                                                                                && anneeCarriereATraiter.IdRegimeRattachementAutreSituation != 22 && anneeCarriereATraiter.IdRegimeRattachementAutreSituation != 23
                                                                                && anneeCarriereATraiter.IdRegimeRattachementAutreSituation != 24 && anneeCarriereATraiter.IdRegimeRattachementAutreSituation != 26
                                                                                && anneeCarriereATraiter.IdRegimeRattachementAutreSituation != 27) && carriereSSMSA != null && carriereSSMSA.Any())
            {
                sommeTrimestres += carriereSSMSA.Max(ac => ac.Trimestres);
            }

            // The first argument is the room left under nbTrimMaxAnnee. nbTrimMaxAnnee is passed
            // as well, so later steps can recompute the room after each addition.
            DistribuerTrimestresAvpfEtServiceNational(Math.Max(0, nbTrimMaxAnnee - sommeTrimestres), carriereAutreMemeAnnee, anneeCarriereATraiter, ValeursValidationTrimestreCotise, nbTrimMaxAnnee, ref sommeTrimestres);
        }

        /// <summary>
        /// Order matters: a SERVICE line gets its share first, then the processed line, then the
        /// remaining other lines in collection order. SERVICE and AVPF lines other than the
        /// processed one are never rewritten in the loop; their counts only reduce what the other
        /// lines can receive.
        /// </summary>
        private static void DistribuerTrimestresAvpfEtServiceNational(int trimAutres, IEnumerable<AnneeCarriere> carriereAutreMemeAnnee, AnneeCarriere anneeCarriereATraiter,
                                                                      Dictionary<int, double> ValeursValidationTrimestreCotise, int nbTrimMaxAnnee, ref int sommeTrimestres)
        {
            // trimAutres is passed by ref and may shrink here.
            PrioriserSN(ref trimAutres, carriereAutreMemeAnnee, anneeCarriereATraiter, nbTrimMaxAnnee, ref sommeTrimestres);
            // Passed by value, so the room used here is not written back; it is recomputed from
            // sommeTrimestres on the next line.
            PrioriserDerniereSaisie(trimAutres, anneeCarriereATraiter, ref sommeTrimestres);
            trimAutres = Math.Max(0, nbTrimMaxAnnee - sommeTrimestres);
            // Example: a cap of 4 with sommeTrimestres at 1 leaves 3; another AVPF line holding 2
            // brings the room down to 1.
            trimAutres = Math.Max(0, trimAutres - carriereAutreMemeAnnee.Where(ac => ac != anneeCarriereATraiter && (ac.Regime.Acronyme == "SERVICE" || ac.Regime.Acronyme == "AVPF")).Sum(selector => selector.Trimestres));

            foreach (var acAutre in carriereAutreMemeAnnee.Where(ac => ac != anneeCarriereATraiter))
            {
                // Skips SERVICE, AVPF and the Regime with Id 20. Each remaining line takes the
                // whole room when EstTrimestresSaisieManuelle is null or false. When it is true,
                // the line keeps its own count if that is smaller.
                if (acAutre.Regime.Acronyme != "SERVICE" && acAutre.Regime.Acronyme != "AVPF" && acAutre.Regime.Id != 20)
                {
                    if (acAutre.EstTrimestresSaisieManuelle == null || !acAutre.EstTrimestresSaisieManuelle.Value)
                    {
                        acAutre.Trimestres = trimAutres;
                    }
                    else
                    {
                        acAutre.Trimestres = Math.Min(acAutre.Trimestres, trimAutres);
                    }

                    // The room is recomputed after each line, so the following line sees only what
                    // is left, never below 0.
                    sommeTrimestres += acAutre.Trimestres;
                    trimAutres = Math.Max(0, nbTrimMaxAnnee - sommeTrimestres);
                }
            }
        }

        private static void PrioriserSN(ref int trimAutres, IEnumerable<AnneeCarriere> carriereAutreMemeAnnee, AnneeCarriere anneeCarriereATraiter, int nbTrimMaxAnnee, ref int sommeTrimestres)
        {
            if (anneeCarriereATraiter.EstTrimestresSaisieManuelle == null || !anneeCarriereATraiter.EstTrimestresSaisieManuelle.Value)
            {
                if (anneeCarriereATraiter.Regime.Acronyme != "SERVICE")
                {
                    var acServ = carriereAutreMemeAnnee.FirstOrDefault(a => a != anneeCarriereATraiter && (a.Regime.Acronyme == "SERVICE" || a.IdRegime == 10));
                    if (acServ != null)
                    {
                        acServ.Trimestres = Math.Min(acServ.Trimestres, trimAutres);
                        sommeTrimestres += acServ.Trimestres;
                        trimAutres = Math.Max(0, nbTrimMaxAnnee - sommeTrimestres);
                    }
                }
            }
        }

        /// <summary>
        /// Applies when the processed line is not AVPF and its group lies within Autres or
        /// AutreSituation_doublon: its count is capped at the room and added to sommeTrimestres.
        /// Example: a processed Autres line holding 4 with a room of 1 drops to 1.
        /// </summary>
        private static void PrioriserDerniereSaisie(int trimAutres, AnneeCarriere anneeCarriereATraiter, ref int sommeTrimestres)
        {
            if (anneeCarriereATraiter.Regime.Acronyme != "AVPF")
            {
                if (EGroupeRegimes.Autres.HasFlag(anneeCarriereATraiter.Regime.IdGroupeRegimes) ||
                    EGroupeRegimes.AutreSituation_doublon.HasFlag(anneeCarriereATraiter.Regime.IdGroupeRegimes))
                {
                    anneeCarriereATraiter.Trimestres = Math.Min(anneeCarriereATraiter.Trimestres, trimAutres);
                    sommeTrimestres += anneeCarriereATraiter.Trimestres;
                }
            }
        }

        /// <summary>
        /// Quarters from income for one line, capped at 4, or in the study hypothesis's start year
        /// at the month-based cap that RetraiteHelper gives for the departure date.
        /// revenusGroupesCalculs lets a caller count grouped income: the larger of it and
        /// revenusAnnuel is used. VerifierAssietteMinimale is called on the line as a side effect
        /// and may change its fields, while the returned value stays the income-based count.
        /// </summary>
        public static int CalculerTrimestres(this AnneeCarriere anneeCarriere, double revenusAnnuel, Dictionary<int, double> ValeursValidationTrimestreCotise, Etude etudeEnCours = null, double? revenusGroupesCalculs = null)
        {
            int nbTrimMaxAnneeLURA = 4;

            int nbTrimesCotise = CalculerTrimestresCotises(anneeCarriere.Annee,
                                                           Math.Max(revenusAnnuel, revenusGroupesCalculs ?? 0),
                                                           ValeursValidationTrimestreCotise);

            if (etudeEnCours != null && etudeEnCours.HypotheseEnCours != null)
            {
                if (anneeCarriere.Annee == etudeEnCours.HypotheseEnCours.DateDebutHypothese.Year)
                {
                    // The answer with id 987 is parsed as the departure date; when parsing fails
                    // the out value is default(DateTime), whose Month is 1.
                    DateTime.TryParse(etudeEnCours.HypotheseEnCours.GetReponse(987).Valeur, out DateTime dateDepartRetraite);
                    nbTrimMaxAnneeLURA = RetraiteHelper.ObtenirNombreTrimestreCotisesMaxDerniereAnnee(dateDepartRetraite.Month);
                }
            }

            // Example: an income of 4,800 with a threshold of 1,500 gives 3; an income of 9,000
            // gives 6, cut to 4.
            var returnValue = Math.Min(nbTrimesCotise, nbTrimMaxAnneeLURA);
            VerifierAssietteMinimale(anneeCarriere);
            return returnValue;
        }

        /// <summary>
        /// Returns floor(income / the year's threshold), with no cap. It returns 0 when the
        /// dictionary is null, has no entry for the year or holds a non-positive threshold, and a
        /// null income counts as 0. Example: 7,000 with a threshold of 1,600 gives 4, and 3,100
        /// gives 1.
        /// </summary>
        public static int CalculerTrimestresCotises(int annee, double? revenuNonRevalorisé, Dictionary<int, double> ValeursValidationTrimestreCotise)
        {
            double valeurValidationTrimestreCotise = (ValeursValidationTrimestreCotise != null && ValeursValidationTrimestreCotise.ContainsKey(annee))
                ? ValeursValidationTrimestreCotise[annee]
                : 0;
            if (valeurValidationTrimestreCotise > 0)
            {
                return (int)Math.Floor((revenuNonRevalorisé ?? 0) / valeurValidationTrimestreCotise);
            }
            return 0;
        }

        /// <summary>
        /// Calcul du nombre de trimestres théorique pour une année FUTURES.
        /// </summary>
        public static int CalculerTrimestresTheoriquesFuturs(
            int année,
            Regime regime,
            DateTime dateDepartRetraite,
            double? revenuNonRevalorisé,
            double ValeurValidationTrimestreCotiseFutur)
        {
            int returnValue = 0;
            try
            {
                var nbTrimesCotise = CalculerTrimestresCotisesFuturs(
                    revenuNonRevalorisé,
                    ValeurValidationTrimestreCotiseFutur,
                    regime);

                // Capped like CalculerTrimestres, except that the departure date is passed in and
                // the month-based cap applies in the departure year itself. Example: an income
                // worth 6 quarters outside that year gives 4.
                var nbTrimMaxAnnee = 4;
                if (année == dateDepartRetraite.Year)
                {
                    nbTrimMaxAnnee = RetraiteHelper.ObtenirNombreTrimestreCotisesMaxDerniereAnnee(dateDepartRetraite.Month);
                }

                returnValue = Math.Min(nbTrimesCotise, nbTrimMaxAnnee);
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                // Rethrown to the caller, whereas the other entry points of this class swallow
                // their exceptions.
                throw;
            }

            return returnValue;
        }

        /// <summary>
        /// Calcul du nombre de trimestres théorique pour une année FUTURES.
        /// </summary>
        public static int CalculerTrimestresCotisesFuturs(
            double? revenuNonRevalorisé,
            double ValeurValidationTrimestreCotiseFutur,
            Regime regime)
        {
            int returnValue = 0;

            // Branches are tried in order. An SSI-group scheme with a positive threshold divides
            // income by it, with no cap. An AutreSituation_doublon scheme earns 4 once its income
            // floors above 0. CHOMAGE earns 4 whatever the income. Anything else, including a null
            // regime or an SSI scheme with no positive threshold, earns 0. Example: 0.80 of income
            // on a doublon scheme floors to 0 and ends at 0.
            if (ValeurValidationTrimestreCotiseFutur > 0
                && regime != null && EGroupeRegimes.SSI.HasFlag(regime.IdGroupeRegimes))
            {
                returnValue = (int)Math.Floor((revenuNonRevalorisé ?? 0) / ValeurValidationTrimestreCotiseFutur);
            }
            else if (regime != null && EGroupeRegimes.AutreSituation_doublon.HasFlag(regime.IdGroupeRegimes) && Math.Floor(revenuNonRevalorisé ?? 0) > 0)
            {
                returnValue = 4;
            }
            else if (regime != null && regime.Acronyme == "CHOMAGE")
            {
                returnValue = 4;
            }

            return returnValue;
        }

        /// <summary>
        /// Multiplies by 6.55957 for years before 2002 and returns other amounts unchanged;
        /// comparing the Year values makes this a plain year &lt; 2002 test. RevaloriserRevenu
        /// divides by the same factor for the same years.
        /// </summary>
        public static double ConvertirEnFrancInf2002(DateTime currentDate, double revenu)
        {
            if (currentDate.Year < new DateTime(2002, 1, 1).Year)
            {
                revenu *= 6.55957;
            }
            return revenu;
        }

        /// <summary>
        /// Revalues a line's income. When RetraiteHelper.EstClientLURA accepts the birth year, the
        /// incomes of every same-year line whose IdRegime passes EstRegimeLURA are summed, the
        /// processed line is revalued on that sum, and the result is copied to all those lines.
        /// Otherwise only the line's own income is revalued. A same-year line without an IdRegime
        /// is not a LURA line.
        /// </summary>
        public static void CalculerRevenuRevalorise(AnneeCarriere anneeCarriere, DateTime? _dateNaissance,
                                                    IDataWebApiService _dataWebApiService, ObservableCollection<AnneeCarriere> anneeCarrieres)
        {
            // reinit error
            anneeCarriere.ClearExternalErrors("RevenuRevalorise");

            // logique revalorisation alimentée par le back via rest api webservice
            if (RetraiteHelper.EstClientLURA(_dateNaissance?.Year))
            {
                // Example: same-year LURA lines with incomes of 20,000 and 5,000 give 25,000 to
                // revalue, and each of them ends with the same RevenuRevalorise.
                var revenuCumul = anneeCarrieres.Where(p => p.Annee == anneeCarriere.Annee && p.IdRegime != null && RetraiteHelper.EstRegimeLURA((int)p.IdRegime.Value)).Sum(p => p.RevenusAnnuel);

                RevaloriserRevenu(anneeCarriere, revenuCumul, _dataWebApiService);

                foreach (AnneeCarriere ac in anneeCarrieres.Where(p => p.Annee == anneeCarriere.Annee && p.IdRegime != null && RetraiteHelper.EstRegimeLURA((int)p.IdRegime.Value)))
                {
                    ac.RevenuRevalorise = anneeCarriere.RevenuRevalorise;
                }
            }
            else
            {
                RevaloriserRevenu(anneeCarriere, anneeCarriere.RevenusAnnuel, _dataWebApiService);
            }
        }

        /// <summary>
        /// Looks up the year's ceiling and coefficient, each 0 when its dictionary is null or lacks
        /// the year. RevenuRevalorise becomes revenu times the coefficient, after division by
        /// 6.55957 for years before 2002, and is then capped at the ceiling. A null revenu gives a
        /// null RevenuRevalorise, which the cap comparison leaves null.
        /// </summary>
        private static void RevaloriserRevenu(AnneeCarriere anneeCarriere, double? revenu, IDataWebApiService _dataWebApiService)
        {
            double plafondAnnuel = 0;
            double coefficientRevalorisation = 0;
            plafondAnnuel = _dataWebApiService.PlafondsRevenusRevalorises != null && _dataWebApiService.PlafondsRevenusRevalorises.ContainsKey(anneeCarriere.Annee) ? _dataWebApiService.PlafondsRevenusRevalorises[anneeCarriere.Annee] : 0;
            coefficientRevalorisation = _dataWebApiService.CoefficientsRevalorisationRevenus != null && _dataWebApiService.CoefficientsRevalorisationRevenus.ContainsKey(anneeCarriere.Annee) ? _dataWebApiService.CoefficientsRevalorisationRevenus[anneeCarriere.Annee] : 0;

            // The error is recorded, but the computation below still runs with the zero values.
            if (plafondAnnuel == 0 && coefficientRevalorisation == 0)
            {
                string message = string.Format("Le revenu {0} n'a pas été revalorisé. La plafond annuel et le coefficient de revalorisation sont inaccessibles ou inconnus.", revenu);
                anneeCarriere.AddExternalError("RevenuRevalorise", message);
            }

            try
            {
                // Example: 65,595.70 for 1995 with a coefficient of 1.5 becomes 10,000 times 1.5,
                // that is 15,000, before the cap.
                if (anneeCarriere.Annee < 2002)
                {
                    anneeCarriere.RevenuRevalorise = (revenu / 6.55957) * coefficientRevalorisation;
                }
                else
                {
                    anneeCarriere.RevenuRevalorise = revenu * coefficientRevalorisation;
                }
            }
            catch (Exception ex)
            {
                LogHelper.MessageWarning("RevenuRevalorise : Le revenu " + revenu + " n'a pas été correctement revalorisé." + ex.Message + ex.StackTrace);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                anneeCarriere.AddExternalError("RevenuRevalorise", string.Format("Le revenu {0} n'a pas été correctement revalorisé.", revenu));
            }

            // Only lowers the value; a result at or below the ceiling is kept as computed.
            if (anneeCarriere.RevenuRevalorise > plafondAnnuel)
            {
                anneeCarriere.RevenuRevalorise = plafondAnnuel;
            }
        }
    }
}
