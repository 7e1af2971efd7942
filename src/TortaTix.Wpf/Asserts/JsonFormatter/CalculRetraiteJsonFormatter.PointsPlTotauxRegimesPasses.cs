/*
 * Builds coded answers, each a question number paired with a text value, from a client's career
 * years and the current study. One method copies the study's base, section B and section C point
 * totals into each pension fund's questions. It does so only when some career year belongs to that
 * fund, either by regime acronym or by its other-situation attachment id; a fund without a
 * matching year gets 0. A second method answers yes-or-no questions on which past schemes appear
 * anywhere in the career. Both only read their inputs, and every year must carry a Regime with an
 * acronym.
 */
using Welvovo.Model.Entity;
using System;
using System.Collections.Generic;
using System.Linq;

namespace TortaTix.Wpf.Asserts.JsonFormatter
{
    public partial class CalculRetraiteJsonFormatter : AbstractJsonFormatter
    {
        /// <summary>
        /// Answers are added in a fixed order, one per question code, so moving an Add call changes
        /// the output order. Matching is by existence only: one matching year is enough, and points
        /// are never split or summed per year.
        /// </summary>
        private List<Reponse> GetReponsesReleveDeCarrierePointsPLSaisisParTotaux(List<AnneeCarriere> carriere, Etude etudeEnCours)
        {
            List<Reponse> r = new List<Reponse>();
            // Affectation des points
            double pointsBase = 0;
            double pointsSectionB = 0;
            double pointsSectionC = 0;

            // Missing totals become 0, so a study with no section B total answers 0 to every
            // section B question.
            pointsBase = etudeEnCours.TotalPointsBase_PL.GetValueOrDefault();
            pointsSectionB = etudeEnCours.TotalPointsSectionB_PL.GetValueOrDefault();
            pointsSectionC = etudeEnCours.TotalPointsSectionC_PL.GetValueOrDefault();

            double pts = 0;
            // The CNBF test sits outside the parenthesised group, so a CNBF year never qualifies,
            // even when its attachment id is listed. On an empty career Any is false and 909
            // answers 0.
            if (carriere.Any(ac => (ConditionPL(ac) || ac.IdRegimeRattachementAutreSituation == 3 || ac.IdRegimeRattachementAutreSituation == 4
                || ac.IdRegimeRattachementAutreSituation == 5 || ac.IdRegimeRattachementAutreSituation == 6
                || ac.IdRegimeRattachementAutreSituation == 13 || ac.IdRegimeRattachementAutreSituation == 16
                || ac.IdRegimeRattachementAutreSituation == 22 || ac.IdRegimeRattachementAutreSituation == 23 || ac.IdRegimeRattachementAutreSituation == 24
                || ac.IdRegimeRattachementAutreSituation == 26 || ac.IdRegimeRattachementAutreSituation == 27) && ac.Regime.Acronyme != "CNBF")) // 909 (REGIME ANTÉRIEUR(POINTS BEM))
            {
                pts = pointsBase;
            }
            // ToString uses the current culture, so 12.5 points may be written as 12,5.
            r.Add(new Reponse(909, pts.ToString()));

            double ptsReg1 = 0;
            double ptsReg2 = 0;
            // Any acronym starting with CARCDSF-, or attachment id 27 or 16, opens this branch,
            // and 849 then gets section B.
            if (carriere.Any(ac => ac.Regime.Acronyme.StartsWith("CARCDSF-") || ac.IdRegimeRattachementAutreSituation == 27 || ac.IdRegimeRattachementAutreSituation == 16))
            {
                ptsReg1 = pointsSectionB;
                ptsReg2 = pointsSectionC;
            }
            else
            {
                ptsReg1 = 0;
                ptsReg2 = 0;
            }
            r.Add(new Reponse(849, ptsReg1.ToString()));
            // ptsReg2 holds section C only when the test above passed. AffecterPointsQuestion then
            // keeps it only for the matching branch, so a career with only CARCDSF-CD years gives
            // 850 the section C total and 896 zero.
            r.Add(AffecterPointsQuestion(carriere, "CARCDSF-CD", 27, 850, ptsReg2));
            r.Add(AffecterPointsQuestion(carriere, "CARCDSF-SF", 16, 896, ptsReg2));

            // Each of these three funds gets section B on its first code and section C on its
            // second. ptsReg1 and pts are overwritten on both branches, so nothing carries over
            // from the previous fund.
            if (HasAtLeastOneAnneeCarriere(carriere, "CARMF", 6)) // 871 (CARMF - CSERVICE)
            {
                ptsReg1 = pointsSectionB; pts = pointsSectionC;
            }
            else
            {
                ptsReg1 = 0; pts = 0;
            }
            r.Add(new Reponse(871, ptsReg1.ToString()));
            r.Add(new Reponse(872, pts.ToString()));

            if (HasAtLeastOneAnneeCarriere(carriere, "CARPIMKO", 4)) // 844 (CARPIMKO - CSERVICE)
            {
                ptsReg1 = pointsSectionB; pts = pointsSectionC;
            }
            else
            {
                ptsReg1 = 0; pts = 0;
            }
            r.Add(new Reponse(844, ptsReg1.ToString()));
            r.Add(new Reponse(845, pts.ToString()));

            if (HasAtLeastOneAnneeCarriere(carriere, "CPRN", 22)) // 855 (CPRN - CSERVICE)
            {
                ptsReg1 = pointsSectionB; pts = pointsSectionC;
            }
            else
            {
                ptsReg1 = 0; pts = 0;
            }
            // Here the section B code is the higher one, 855, and section C goes to 854.
            r.Add(new Reponse(855, ptsReg1.ToString()));
            r.Add(new Reponse(854, pts.ToString()));

            // These funds get section B only; CAVP, last, is the one that gets section C.
            r.Add(AffecterPointsQuestion(carriere, "CNBF", 21, 903, pointsSectionB));
            r.Add(AffecterPointsQuestion(carriere, "CARPV", 24, 890, pointsSectionB));
            r.Add(AffecterPointsQuestion(carriere, "CAVAMAC", 26, 898, pointsSectionB));
            r.Add(AffecterPointsQuestion(carriere, "CAVEC", 5, 864, pointsSectionB));
            r.Add(AffecterPointsQuestion(carriere, "CAVOM", 13, 877, pointsSectionB));
            r.Add(AffecterPointsQuestion(carriere, "CIPAV", 3, 837, pointsSectionB));
            r.Add(AffecterPointsQuestion(carriere, "CAVP", 23, 885, pointsSectionC));

            return r;
        }

        /// <summary>
        /// Returns the question code with the given points when any year matches the acronym or
        /// attachment id, otherwise with 0.
        /// </summary>
        private Reponse AffecterPointsQuestion(List<AnneeCarriere> carriere, string acronymeRegime, int idRegimeRattachmeent, int codeQuestion, double points)
        {
            double pts;
            if (HasAtLeastOneAnneeCarriere(carriere, acronymeRegime, idRegimeRattachmeent))
            {
                pts = points;
            }
            else
            {
                pts = 0;
            }
            return new Reponse(codeQuestion, pts.ToString());

        }
        /// <summary>
        /// Uses the same match as HasAtLeastOneAnneeCarriere but returns the matching years; Where
        /// is deferred, so the filter runs each time the result is enumerated.
        /// </summary>
        private IEnumerable<AnneeCarriere> GetAnneesCarrieres(List<AnneeCarriere> carriere, string acronymeRegime, int idRegimeRattachement)
        {
            return carriere.Where(ac => ac.Regime.Acronyme == acronymeRegime || ac.IdRegimeRattachementAutreSituation == idRegimeRattachement);
        }
        private bool HasAtLeastOneAnneeCarriere(IEnumerable<AnneeCarriere> carriere, string acronymeRegime, int idRegimeRattachement)
        {
            // The acronym comparison is exact and case-sensitive, unlike the CARCDSF prefix test
            // above.
            return carriere.Any(ac => ac.Regime?.Acronyme == acronymeRegime || ac.IdRegimeRattachementAutreSituation == idRegimeRattachement);
        }

        /// <summary>
        /// Each value comes from bool.ToString, so it is "True" or "False", and an empty career
        /// answers "False" everywhere. Only acronyms are checked here, never attachment ids.
        /// </summary>
        private List<Reponse> GetReponsesReleveDeCarriereRegimesPassé(List<AnneeCarriere> carriere)
        {
            List<Reponse> questionsReponses = new List<Reponse>();
            questionsReponses.Add(new Reponse(714, carriere.Any(ac => ac.Regime.Acronyme == "RG").ToString()));
            questionsReponses.Add(new Reponse(716, carriere.Any(ac => ac.Regime.Acronyme == "SSIART").ToString()));
            questionsReponses.Add(new Reponse(715, carriere.Any(ac => ac.Regime.Acronyme == "SSICO").ToString()));
            // One answer covers both CARCDSF acronyms.
            questionsReponses.Add(new Reponse(721, carriere.Any(ac => ac.Regime.Acronyme == "CARCDSF-CD" || ac.Regime.Acronyme == "CARCDSF-SF").ToString()));
            questionsReponses.Add(new Reponse(723, carriere.Any(ac => ac.Regime.Acronyme == "CARMF").ToString()));
            questionsReponses.Add(new Reponse(719, carriere.Any(ac => ac.Regime.Acronyme == "CARPIMKO").ToString()));
            questionsReponses.Add(new Reponse(727, carriere.Any(ac => ac.Regime.Acronyme == "CARPV").ToString()));
            questionsReponses.Add(new Reponse(717, carriere.Any(ac => ac.Regime.Acronyme == "CAVAMAC").ToString()));
            questionsReponses.Add(new Reponse(722, carriere.Any(ac => ac.Regime.Acronyme == "CAVEC").ToString()));
            questionsReponses.Add(new Reponse(725, carriere.Any(ac => ac.Regime.Acronyme == "CAVOM").ToString()));
            questionsReponses.Add(new Reponse(726, carriere.Any(ac => ac.Regime.Acronyme == "CAVP").ToString()));
            questionsReponses.Add(new Reponse(718, carriere.Any(ac => ac.Regime.Acronyme == "CIPAV").ToString()));
            questionsReponses.Add(new Reponse(720, carriere.Any(ac => ac.Regime.Acronyme == "CNBF").ToString()));
            questionsReponses.Add(new Reponse(724, carriere.Any(ac => ac.Regime.Acronyme == "CPRN").ToString()));
            // This is a prefix match, so any acronym beginning with MSA counts. SA_MSA does not
            // begin with MSA and is answered separately by 728.
            questionsReponses.Add(new Reponse(729, carriere.Any(ac => ac.Regime.Acronyme.StartsWith("MSA")).ToString()));
            questionsReponses.Add(new Reponse(730, carriere.Any(ac => ac.Regime.Acronyme == "Autres").ToString()));
            questionsReponses.Add(new Reponse(728, carriere.Any(ac => ac.Regime.Acronyme == "SA_MSA").ToString()));
            return questionsReponses;

        }

    }
}
