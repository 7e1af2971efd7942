/*
 * Builds the retirement-calculation answers from a person's career years, split into past years
 * and years up to the retirement date. Each private method reads a list of AnneeCarriere entries,
 * either filters and sums their quarters or counts their distinct years by scheme, and writes the
 * totals as ReponseHypothese items keyed by question code. Two of the methods fill a result list
 * the caller supplies. The others return a new list for the caller to merge. Every entry up to
 * the retirement date must have a non-null Regime, because its Acronyme is read directly without a
 * null check; only the past career's years may have none.
 */
using TortaTix.Wpf.Helpers;
using Welvovo.Model.Entity;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;

namespace TortaTix.Wpf.Asserts.JsonFormatter
{
    public partial class CalculRetraiteJsonFormatter : AbstractJsonFormatter
    {
        #region methodes privees

        /// <summary>
        /// Traitement du cas d'Ircantec au futur du salarié 
        /// </summary>
        /// <param name="hypothese"></param>
        /// <param name="result"></param>
        private static void TraitementIrcantecFutur(Hypothese hypothese, List<ReponseHypothese> result, List<AnneeCarriere> listeAnneeCarriereJusquaDateDepartRetraite)
        {
            // Runs only when the hypothesis already holds an IRCANTEC_NB_POINTS_PASSE answer whose
            // value is "oui" in any letter case. A missing answer or a null value skips the whole
            // method and leaves result unchanged.
            if (hypothese.Reponses.Any(rep => rep.CodeQuestion == TortaTix.Commun.CommunConstante.Question.IRCANTEC_NB_POINTS_PASSE) &&
            hypothese.Reponses.First(rep => rep.CodeQuestion == TortaTix.Commun.CommunConstante.Question.IRCANTEC_NB_POINTS_PASSE).Valeur != null
            && hypothese.Reponses.First(rep => rep.CodeQuestion == TortaTix.Commun.CommunConstante.Question.IRCANTEC_NB_POINTS_PASSE).Valeur.ToLower() == "oui")
            {
                // Without at least one RG entry no quarter count is produced, so no
                // estimated-quarters answer is written even if the answer above is "oui".
                if (listeAnneeCarriereJusquaDateDepartRetraite.Any(ac => ac.Regime.Acronyme == "RG"))
                {
                    // Grouping by calendar year lets one year that holds entries in several
                    // schemes be counted as a single year.
                    var anneeSalarieeGroup = listeAnneeCarriereJusquaDateDepartRetraite.GroupBy(ac => ac.Annee);
                    int nbTrimestres = 0;

                    foreach (var group in anneeSalarieeGroup)
                    {
                        if (group.Count() > 1)
                        {
                            // A multi-entry year counts only if one of its entries is RG. The sum
                            // then covers every entry of that year, whatever its scheme. For
                            // example, RG 3 plus SSICO 2 gives 5, which the cap below turns into
                            // 4.
                            if (group.Any(ac => ac.Regime.Acronyme == "RG"))
                            {
                                var nbTrim = group.Sum(ga => ga.Trimestres);
                                //Limitation du nombre de trimestres par année aux 4 maxi
                                nbTrim = Math.Min(nbTrim, EFConstantes.MAX_TRIMESTRE_PAR_ANNEE);
                                nbTrimestres = nbTrimestres + nbTrim;
                                // Skips the single-entry test below, so a multi-entry year is
                                // never added twice.
                                continue;
                            }
                        }

                        // A year with one RG entry adds its quarters as stored, without the cap of
                        // 4. Years with no RG entry add nothing.
                        if (group.Count() == 1 && group.Any(ac => ac.Regime.Acronyme == "RG"))
                        {
                            nbTrimestres = nbTrimestres + group.First().Trimestres;
                        }
                    }
                    // Adds the estimated-quarters answer if it is absent, or overwrites it. This
                    // way only one answer with that code stays in result, even if an earlier step
                    // already set it.
                    if (!result.Any(rep => rep.CodeQuestion == TortaTix.Commun.CommunConstante.Question.IRCANTEC_RG_TRIMESTRES_PASSES_ESTIMES))
                    {
                        result.Add(new ReponseHypothese(TortaTix.Commun.CommunConstante.Question.IRCANTEC_RG_TRIMESTRES_PASSES_ESTIMES, nbTrimestres.ToString()));
                    }
                    else
                    {
                        result.First(rep => rep.CodeQuestion == TortaTix.Commun.CommunConstante.Question.IRCANTEC_RG_TRIMESTRES_PASSES_ESTIMES).Valeur = nbTrimestres.ToString();
                    }
                }
            }
        }

        /// <summary>
        /// Traitement du cas du nb d'annees d'exploitant agricole
        /// </summary>
        /// <param name="carrierePassee"></param>
        /// <param name="result"></param>
        /// <param name="listeAnneeCarriereJusquaDateDepartRetraite"></param>
        private static void TraitementAnneesExploitant(List<AnneeCarriere> carrierePassee, List<ReponseHypothese> result, List<AnneeCarriere> listeAnneeCarriereJusquaDateDepartRetraite)
        {
            // Counts distinct years, not entries or quarters, where the scheme is MSA or
            // IdRegimeRattachementAutreSituation is 28. Two MSA entries in the same year count as
            // 1.
            var nbAnneeExploitationAgricole =
            listeAnneeCarriereJusquaDateDepartRetraite.Where(ac => ac.Regime.Acronyme == "MSA" || ac.IdRegimeRattachementAutreSituation == 28)
                .GroupBy(ac => ac.Annee)
                .Count();
            // The past career may be null or empty, and then only the years up to the retirement
            // date count. The two counts are added, so a year present in both lists is counted
            // once for each list.
            if (carrierePassee != null && carrierePassee.Any())
            {
                nbAnneeExploitationAgricole = nbAnneeExploitationAgricole + carrierePassee.Where(ac => ac.Regime?.Acronyme == "MSA" || ac.IdRegimeRattachementAutreSituation == 28)
                    .GroupBy(ac => ac.Annee)
                    .Count();
            }
            // The same year count is written under two question codes. Both answers are added
            // without checking for an existing one.
            result.Add(new ReponseHypothese(TortaTix.Commun.CommunConstante.Question.NB_ANNEES_EXPLOITANT, nbAnneeExploitationAgricole.ToString()));
            result.Add(new ReponseHypothese(TortaTix.Commun.CommunConstante.Question.WEBOKAGE_MSA_NBRE_ANNEES, nbAnneeExploitationAgricole.ToString()));
        }

        /// <summary>
        /// Récupérer les réponses issues du relevé de carrière futur MSA
        /// </summary>
        /// <param name="result"></param>
        /// <param name="acATester"></param>
        /// <param name="regime"></param>
        private void GetReponsesReleveDeCarriereFuturMsa(ref List<ReponseHypothese> result, AnneeCarriere acATester, Regime regime)
        {
            var regimeMsaEnString = string.Empty;

            // A null regime gives a null acronym, which falls to the default case and leaves the
            // string empty so the fallback below runs.
            switch (regime?.Acronyme)
            {
                case SACOSOC.MSA:
                    regimeMsaEnString = TortaTix.Commun.CommunConstante.MapMsaEnum.MSA_REGIME_GENERAL;
                    break;
                case SACOSOC.MSA_CES:
                    regimeMsaEnString = TortaTix.Commun.CommunConstante.MapMsaEnum.MSA_COLLABORATEUR_EXPLOITATION;
                    break;
                case SACOSOC.MSA_AF:
                case SACOSOC.MSA_AF1821:
                    regimeMsaEnString = TortaTix.Commun.CommunConstante.MapMsaEnum.MSA_EXPLOITATION_FORESTIERE;
                    break;
                case SACOSOC.MSA_CC_P:
                    regimeMsaEnString = TortaTix.Commun.CommunConstante.MapMsaEnum.MSA_PROPRIO_EXPLOITATION_AGRICOLE;
                    break;
                case SACOSOC.MSA_CC_S:
                    regimeMsaEnString = TortaTix.Commun.CommunConstante.MapMsaEnum.MSA_CO_EXPLOIT_AGRICOLE;
                    break;
                default:
                    regimeMsaEnString = string.Empty;
                    break;
            }

            // The acronym wins over IdRegimeRattachementAutreSituation. The id is read only when
            // the acronym matched no SACOSOC case, and a null acATester also ends in the empty
            // default.
            if (string.IsNullOrEmpty(regimeMsaEnString))
            {
                switch (acATester?.IdRegimeRattachementAutreSituation)
                {
                    case 28: //MSA
                        regimeMsaEnString = TortaTix.Commun.CommunConstante.MapMsaEnum.MSA_REGIME_GENERAL;
                        break;
                    case 36:
                        regimeMsaEnString = TortaTix.Commun.CommunConstante.MapMsaEnum.MSA_COLLABORATEUR_EXPLOITATION;
                        break;
                    case 29:
                    case 30:
                        regimeMsaEnString = TortaTix.Commun.CommunConstante.MapMsaEnum.MSA_EXPLOITATION_FORESTIERE;
                        break;
                    case 32:
                        regimeMsaEnString = TortaTix.Commun.CommunConstante.MapMsaEnum.MSA_PROPRIO_EXPLOITATION_AGRICOLE;
                        break;
                    case 33:
                        regimeMsaEnString = TortaTix.Commun.CommunConstante.MapMsaEnum.MSA_CO_EXPLOIT_AGRICOLE;
                        break;
                    default:
                        regimeMsaEnString = string.Empty;
                        break;
                }
            }

            // The answer is always added, even when neither switch matched. In that case its value
            // is the empty string.
            result.Add(new ReponseHypothese(TortaTix.Commun.CommunConstante.Question.LEGACY_MSA_REGIME_PRINCIPAL, regimeMsaEnString));
        }

        /// <summary>
        /// Calcul le nombre de trimestres dans les caisses spéciales pour savoir s'il faut envoyer des trimestres passés purs
        /// </summary>
        /// <param name="listeAnneeCarriereJusquaDateDepartRetraite"></param>
        /// <returns></returns>
        private List<ReponseHypothese> GetReponsesReleveDeCarriereTrimestresFutursLURA(List<AnneeCarriere> listeAnneeCarriereJusquaDateDepartRetraite, Hypothese hypothese)
        {
            // Builds a new list rather than touching the caller's results. One entry can count
            // toward several of the totals below, for example RG in both the RG total and the
            // aligned-scheme total.
            List<ReponseHypothese> reponses = new List<ReponseHypothese>();

            //on regarde si dans la carrière il y a du trimestre dans le régime pour les envoyer
            //dans le bon champ de saisie
            //cas d'un salarié dans le régime général
            var trimestreRegimeMvtCSFutur =
                listeAnneeCarriereJusquaDateDepartRetraite
                    .Where(ac => ac.Regime.Acronyme == "RG" || ac.IdRegimeRattachementAutreSituation == 18)
                    .Sum(ac => ac.Trimestres);

            // The RG total, with entries matched by acronym RG or id 18, feeds two questions. One
            // of them is the IRCANTEC estimate that TraitementIrcantecFutur writes into result in
            // its own way, so which value prevails depends on how the caller merges the lists.
            reponses.Add(new ReponseHypothese(TortaTix.Commun.CommunConstante.Question.WEBOKAGE_RG_FUTUR_NBRE_TRIMESTRES, trimestreRegimeMvtCSFutur.ToString()));
            reponses.Add(new ReponseHypothese(TortaTix.Commun.CommunConstante.Question.IRCANTEC_RG_TRIMESTRES_PASSES_ESTIMES, trimestreRegimeMvtCSFutur.ToString()));

            //cas d'un salarié dans le RSI
            trimestreRegimeMvtCSFutur =
                listeAnneeCarriereJusquaDateDepartRetraite
                    .Where(ac => ac.Regime.Acronyme == "SA_MSA" || ac.IdRegimeRattachementAutreSituation == 19)
                    .Sum(ac => ac.Trimestres);

            reponses.Add(new ReponseHypothese(TortaTix.Commun.CommunConstante.Question.WEBOKAGE_RSI_FUTUR_NBRE_TRIMESTRES, trimestreRegimeMvtCSFutur.ToString()));

            // Unlike the other sums, the SSIART total keeps only years up to the year the
            // hypothesis starts. For a start on 2025-06-01, years up to and including 2025 count
            // and 2026 onward are dropped.
            trimestreRegimeMvtCSFutur =
                listeAnneeCarriereJusquaDateDepartRetraite
                    .Where(ac => (ac.Regime.Acronyme == "SSIART" || ac.IdRegimeRattachementAutreSituation == 2) &&
                                 ac.Annee <= hypothese.DateDebutHypothese.Year)
                    .Sum(ac => ac.Trimestres);

            reponses.Add(new ReponseHypothese(TortaTix.Commun.CommunConstante.Question.WEBOKAGE_RSI_FUTUR_ART_NBRE_TRIMESTRES, trimestreRegimeMvtCSFutur.ToString()));

            trimestreRegimeMvtCSFutur =
                listeAnneeCarriereJusquaDateDepartRetraite
                    .Where(ac => ac.Regime.Acronyme == "SSICO" || ac.IdRegimeRattachementAutreSituation == 1 || (ac.Regime.Acronyme == "MICROSSI") || ac.IdRegimeRattachementAutreSituation == 25)
                    .Sum(ac => ac.Trimestres);

            reponses.Add(new ReponseHypothese(TortaTix.Commun.CommunConstante.Question.WEBOKAGE_RSI_FUTUR_IND_NBRE_TRIMESTRES, trimestreRegimeMvtCSFutur.ToString()));

            //cas d'une casse spéciale hors RSI
            trimestreRegimeMvtCSFutur =
                listeAnneeCarriereJusquaDateDepartRetraite
                .Where(ac => (ac.Regime.Acronyme == "Autres") || ac.IdRegimeRattachementAutreSituation == 15)
                .Sum(ac => ac.Trimestres);

            trimestreRegimeMvtCSFutur = trimestreRegimeMvtCSFutur + listeAnneeCarriereJusquaDateDepartRetraite
                    .Where(ac => (ac.Regime.Acronyme == "ETRANGER") || ac.IdRegimeRattachementAutreSituation == 14)
                    .Sum(ac => ac.Trimestres);

            reponses.Add(new ReponseHypothese(TortaTix.Commun.CommunConstante.Question.WEBOKAGE_AUTRE_CS_NBRE_TRIMESTRES, trimestreRegimeMvtCSFutur.ToString()));

            //trimestres des régimes alignés
            int nbTrimestresLURA = listeAnneeCarriereJusquaDateDepartRetraite
                    .Where(ac => ConditionLURA(ac) || ac.Regime.Acronyme == "AVPF" | ac.IdRegimeRattachementAutreSituation == 18 || ac.IdRegimeRattachementAutreSituation == 19 || ac.IdRegimeRattachementAutreSituation == 2 || ac.IdRegimeRattachementAutreSituation == 1)
                    .Sum(ac => ac.Trimestres);

            // This answer is keyed by the literal code 1058 and not by a named constant.
            reponses.Add(new ReponseHypothese(1058, nbTrimestresLURA.ToString()));

            return reponses;
        }

        /// <summary>
        /// Pour WebOkage tout cotisé futur doit être envoyé
        /// </summary>
        /// <param name="listeAnneeCarriereJusquaDateDepartRetraite"></param>
        /// <returns></returns>
        private List<ReponseHypothese> GetReponsesReleveDeCarriereTrimestresFutursPourCotisations(List<AnneeCarriere> listeAnneeCarriereJusquaDateDepartRetraite, double ValeurValidationTrimestreCotiseFutur, Hypothese hypotheseEnCours)
        {
            // Unlike the LURA method, quarters here come from each year's theoretical computation
            // rather than only the stored count. The answers are built through ReponseHelper, and
            // each matching year calls it again with the same question code.
            List<ReponseHypothese> reponses = new List<ReponseHypothese>();

            //gestion trimestre par régime

            foreach (var ac in listeAnneeCarriereJusquaDateDepartRetraite)
            {
                int trim = 0;
                // For a year not on the minimum assessment, the quarter count is computed by
                // TableauCarriereHelper from year, scheme, hypothesis start date, annual income
                // and the validation threshold. For a year on the minimum assessment, the stored
                // Trimestres value is kept.
                if (!ac.EstAssietteMinimale)
                {
                    trim = Helpers.TableauCarriereHelper.CalculerTrimestresTheoriquesFuturs(ac.Annee, ac.Regime, hypotheseEnCours.DateDebutHypothese, ac.RevenusAnnuel, ValeurValidationTrimestreCotiseFutur);
                }
                else
                {
                    trim = ac.Trimestres;
                }

                // The tests run in a fixed order and each ends with continue, so a year goes to
                // the first scheme it matches only. Moving a test changes which question gets an
                // entry that matches two tests.
                if (ac.Regime.Acronyme == "RG" || ac.IdRegimeRattachementAutreSituation == 18) //RG
                {
                    ReponseHelper.CreerOuAjouterEntierReponseHypothese(reponses, TortaTix.Commun.CommunConstante.Question.WEBOKAGE_RG_COTISES_FUTUR_NBRE_TRIMESTRES, trim);
                    continue;
                }

                if (ac.Regime.Acronyme == "SA_MSA" || ac.IdRegimeRattachementAutreSituation == 19) //RSI
                {
                    ReponseHelper.CreerOuAjouterEntierReponseHypothese(reponses, TortaTix.Commun.CommunConstante.Question.WEBOKAGE_RSI_COTISES_FUTUR_NBRE_TRIMESTRES, trim);
                    continue;
                }

                if (ac.Regime.Acronyme == "SSICO" || ac.IdRegimeRattachementAutreSituation == 1 || ac.Regime.Acronyme == "MICROSSI" || ac.IdRegimeRattachementAutreSituation == 25) //RSI IND
                {
                    ReponseHelper.CreerOuAjouterEntierReponseHypothese(reponses, TortaTix.Commun.CommunConstante.Question.WEBOKAGE_RSI_IND_COTISES_FUTUR_NBRE_TRIMESTRES, trim);
                    continue;
                }

                if (ac.Regime.Acronyme == "SSIART" || ac.IdRegimeRattachementAutreSituation == 2)
                {
                    ReponseHelper.CreerOuAjouterEntierReponseHypothese(reponses, TortaTix.Commun.CommunConstante.Question.WEBOKAGE_RSI_ART_COTISES_FUTUR_NBRE_TRIMESTRES, trim);
                    continue;
                }

                if (ac.Regime.Acronyme == "CAVAMAC" || ac.IdRegimeRattachementAutreSituation == 26)//CAVAMAC
                {
                    ReponseHelper.CreerOuAjouterEntierReponseHypothese(reponses, TortaTix.Commun.CommunConstante.Question.WEBOKAGE_CAVAMAC_COTISES_FUTUR_NBRE_TRIMESTRES, trim);
                    continue;
                }

                if (ac.Regime.Acronyme == "CIPAV" || ac.IdRegimeRattachementAutreSituation == 3 || ac.Regime.Acronyme == SACOSOC.MICROCIPAV || ac.IdRegimeRattachementAutreSituation == 37) //CIPAV
                {
                    ReponseHelper.CreerOuAjouterEntierReponseHypothese(reponses, TortaTix.Commun.CommunConstante.Question.WEBOKAGE_CIPAV_COTISES_FUTUR_NBRE_TRIMESTRES, trim);
                    continue;
                }

                if (ac.Regime.Acronyme == "CARPIMKO" || ac.IdRegimeRattachementAutreSituation == 4)//CARPIMKO
                {
                    ReponseHelper.CreerOuAjouterEntierReponseHypothese(reponses, TortaTix.Commun.CommunConstante.Question.WEBOKAGE_CARPIMKO_COTISES_FUTUR_NBRE_TRIMESTRES, trim);
                    continue;
                }

                if (ac.Regime.Acronyme == "CNBF" || ac.IdRegimeRattachementAutreSituation == 21)//CNBF
                {
                    ReponseHelper.CreerOuAjouterEntierReponseHypothese(reponses, TortaTix.Commun.CommunConstante.Question.WEBOKAGE_CNBF_COTISES_FUTUR_NBRE_TRIMESTRES, trim);
                    continue;
                }

                if (ac.Regime.Acronyme == "CARCDSF-CD" || ac.Regime.Acronyme == "CARCDSF-SF" || ac.IdRegimeRattachementAutreSituation == 27 || ac.IdRegimeRattachementAutreSituation == 16)//CARCDSF
                {
                    ReponseHelper.CreerOuAjouterEntierReponseHypothese(reponses, TortaTix.Commun.CommunConstante.Question.WEBOKAGE_CARCDSF_COTISES_FUTUR_NBRE_TRIMESTRES, trim);
                    continue;
                }

                if (ac.Regime.Acronyme == "CAVEC" || ac.IdRegimeRattachementAutreSituation == 5)//CAVEC
                {
                    ReponseHelper.CreerOuAjouterEntierReponseHypothese(reponses, TortaTix.Commun.CommunConstante.Question.WEBOKAGE_CAVEC_COTISES_FUTUR_NBRE_TRIMESTRES, trim);
                    continue;
                }

                if (ac.Regime.Acronyme == "CARMF" || ac.IdRegimeRattachementAutreSituation == 6)//CARMF
                {
                    ReponseHelper.CreerOuAjouterEntierReponseHypothese(reponses, TortaTix.Commun.CommunConstante.Question.WEBOKAGE_CARMF_COTISES_FUTUR_NBRE_TRIMESTRES, trim);
                    continue;
                }

                if (ac.Regime.Acronyme == "CAVOM" || ac.IdRegimeRattachementAutreSituation == 13)//CAVOM
                {
                    ReponseHelper.CreerOuAjouterEntierReponseHypothese(reponses, TortaTix.Commun.CommunConstante.Question.WEBOKAGE_CAVOM_COTISES_FUTUR_NBRE_TRIMESTRES, trim);
                    continue;
                }

                if (ac.Regime.Acronyme == "CPRN" || ac.IdRegimeRattachementAutreSituation == 22)//CPRN
                {
                    ReponseHelper.CreerOuAjouterEntierReponseHypothese(reponses, TortaTix.Commun.CommunConstante.Question.WEBOKAGE_CPRN_COTISES_FUTUR_NBRE_TRIMESTRES, trim);
                    continue;
                }

                if (ac.Regime.Acronyme == "CAVP" || ac.IdRegimeRattachementAutreSituation == 23)//CAVP
                {
                    ReponseHelper.CreerOuAjouterEntierReponseHypothese(reponses, TortaTix.Commun.CommunConstante.Question.WEBOKAGE_CAVP_COTISES_FUTUR_NBRE_TRIMESTRES, trim);
                    continue;
                }

                if (ac.Regime.Acronyme == "CARPV" || ac.IdRegimeRattachementAutreSituation == 24)//CARPV
                {
                    ReponseHelper.CreerOuAjouterEntierReponseHypothese(reponses, TortaTix.Commun.CommunConstante.Question.WEBOKAGE_CARPV_COTISES_FUTUR_NBRE_TRIMESTRES, trim);
                    continue;
                }

                // Any year that matches none of the named schemes and is neither ConditionMSA nor
                // ids 28 to 33 is skipped. Its quarters reach no answer at all.
                if (!(ConditionMSA(ac) || ac.IdRegimeRattachementAutreSituation == 28 || ac.IdRegimeRattachementAutreSituation == 29 || ac.IdRegimeRattachementAutreSituation == 30
                    || ac.IdRegimeRattachementAutreSituation == 31 || ac.IdRegimeRattachementAutreSituation == 32 || ac.IdRegimeRattachementAutreSituation == 33))//MSA
                {
                    continue;
                }

                // For MSA years, the computed count is replaced by 4 in two cases: in the start
                // year when the hypothesis does not begin on 1 January, or in any year with
                // positive income, except the start year when it begins on 1 January. With a start
                // on 2025-03-15, 2025 gives 4 at any income, 2026 with income gives 4, and 2026
                // with no income keeps its computed value. With a start on 2025-01-01, 2025 keeps
                // its computed value even with income.
                var estPremierJanvier = hypotheseEnCours.DateDebutHypothese.Month == 1 && hypotheseEnCours.DateDebutHypothese.Day == 1;
                if ((ac.Annee == hypotheseEnCours.DateDebutHypothese.Year && !estPremierJanvier)
                    || (ac.RevenusAnnuel > 0 && !(ac.Annee == hypotheseEnCours.DateDebutHypothese.Year && estPremierJanvier)))
                {
                    trim = 4;
                }

                // All MSA-family years share one question, so their counts are passed under the
                // same code year after year.
                ReponseHelper.CreerOuAjouterEntierReponseHypothese(reponses, TortaTix.Commun.CommunConstante.Question.WEBOKAGE_AUTRES_REGIMES_COTISES_FUTUR_NBRE_TRIMESTRES, trim);
            }
            // Only question codes that received at least one year appear in the list. A scheme
            // with no years contributes no answer here, not even a zero.
            return reponses;
        }
        #endregion
    }
}
