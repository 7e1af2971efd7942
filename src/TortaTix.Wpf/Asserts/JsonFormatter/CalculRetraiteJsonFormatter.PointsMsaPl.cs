/*
 * Builds numbered question/answer pairs from a client's career years for the agricultural (MSA)
 * and liberal-profession (PL) schemes. Each entry point first reads the current study from
 * ViewModelLocator.BilanRetraiteVM. It then takes one of two paths. If the adviser entered no
 * scheme totals on the study, it sums points from the individual career years. Otherwise it uses
 * those totals and assigns the base total to a single scheme found in the career. Every answer
 * value is a number turned into a string with ToString.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Welvovo.Model.Entity;
using TortaTix.Wpf.ViewModels;

namespace TortaTix.Wpf.Asserts.JsonFormatter
{
    /// <summary>
    /// class to format json into string for CalculRetraite
    /// </summary>
    public partial class CalculRetraiteJsonFormatter : AbstractJsonFormatter
    {
        /// <summary>
        /// Returns an empty list when there are no career years or no study is loaded, so callers
        /// get no MSA answers at all rather than zeros. Otherwise it chooses per-year sums or
        /// entered totals.
        /// </summary>
        private List<Reponse> GetReponsesReleveDeCarrierePointsMsa(List<AnneeCarriere> carriere)
        {
            var res = new List<Reponse>();
            var etude = ViewModelLocator.BilanRetraiteVM?.Item;
            if (!carriere.Any() || etude == null)
            {
                return res;
            }
            // A null total counts as zero here. For example, base 0 with complementary null still
            // takes the per-year path, while base 0 with complementary 12 takes the totals path.
            if (etude.TotalPointsBase_MSA.GetValueOrDefault() == 0 && etude.TotalPointsComp_MSA.GetValueOrDefault() == 0)
            {
                res = GetReponsesReleveDeCarrierePointsMsaSaisisParAnnée(carriere);
            }
            else
            {
                res = GetReponsesReleveDeCarrierePointsMsaSaisisParTotaux(carriere, etude);
            }
            return res;
        }

        /// <summary>
        /// Each answer sums one points field over a filter on acronym, regime id or year. Years
        /// matching no filter add nothing, and an empty match yields "0". Answer 933 takes
        /// TotalPointsAgirc from any MSA-prefixed acronym or ids 28 to 33 and 36, from 2003 on.
        /// Answer 929 takes PointsArrco for exact MSA or MSA_CES, or ids 28 and 36. Answer 930
        /// covers the MSA_AF prefix or ids 29 and 30 from 1994. Answer 931 covers the MSA_CC prefix
        /// or ids 32 and 33 from 1999. Answer 932 covers exact MSA_CP or id 31, with no year limit.
        /// </summary>
        private List<Reponse> GetReponsesReleveDeCarrierePointsMsaSaisisParAnnée(List<AnneeCarriere> carriere)
        {
            return new List<Reponse>
            {
                new Reponse(933, carriere.Where(ac => (ac.Regime.Acronyme.StartsWith("MSA") || ac.IdRegimeRattachementAutreSituation == 28 ||
                                               ac.IdRegimeRattachementAutreSituation == 29 || ac.IdRegimeRattachementAutreSituation == 30 ||
                                               ac.IdRegimeRattachementAutreSituation == 31 || ac.IdRegimeRattachementAutreSituation == 32 ||
                                               ac.IdRegimeRattachementAutreSituation == 33 || ac.IdRegimeRattachementAutreSituation == 36) &&
                                               ac.Annee >= 2003).Sum(ac => ac.TotalPointsAgirc).ToString()),
                new Reponse(929, carriere.Where(ac => ac.Regime.Acronyme == "MSA" || ac.IdRegimeRattachementAutreSituation == 28 ||
                                               ac.Regime.Acronyme == "MSA_CES" || ac.IdRegimeRattachementAutreSituation == 36)
                                                                .Sum(ac => ac.PointsArrco).ToString()),
                new Reponse(930, carriere.Where(ac => (ac.Regime.Acronyme.StartsWith("MSA_AF") || ac.IdRegimeRattachementAutreSituation == 29 ||
                                               ac.IdRegimeRattachementAutreSituation == 30) && ac.Annee >= 1994).Sum(ac => ac.PointsArrco).ToString()),
                new Reponse(931, carriere.Where(ac => (ac.Regime.Acronyme.StartsWith("MSA_CC") || ac.IdRegimeRattachementAutreSituation == 32 ||
                                               ac.IdRegimeRattachementAutreSituation == 33) && ac.Annee >= 1999).Sum(ac => ac.PointsArrco).ToString()),
                new Reponse(932, carriere.Where(ac => ac.Regime.Acronyme == "MSA_CP" || ac.IdRegimeRattachementAutreSituation == 31)
                                                                .Sum(ac => ac.PointsArrco).ToString()),
            };
        }

        /// <summary>
        /// Answer 933 always receives the complementary total. The base total goes to only one of
        /// answers 929 to 932, chosen by the first scheme test the career matches, in the order
        /// 929, 930, 931, 932. For example, with base 120 and complementary 45, a career holding
        /// both an MSA_AF year and an MSA_CC year yields 933 "45", 929 "0", 930 "120", 931 "0", 932
        /// "0". The MSA_CC year gets nothing.
        /// </summary>
        private List<Reponse> GetReponsesReleveDeCarrierePointsMsaSaisisParTotaux(List<AnneeCarriere> carriere, Etude etudeEnCours)
        {
            var res = new List<Reponse>();
            double totalBase;
            double totalComp;
            totalBase = etudeEnCours.TotalPointsBase_MSA.GetValueOrDefault();
            totalComp = etudeEnCours.TotalPointsComp_MSA.GetValueOrDefault();

            // Added before the scheme tests, so it is present even when no test matches.
            res.Add(new Reponse(933, totalComp.ToString()));
            // These scheme tests reuse the per-year filters without their year limits. A career
            // year before 1994 under MSA_AF still selects that scheme here.
            if (carriere.Any(ac => ac.Regime.Acronyme == "MSA" || ac.IdRegimeRattachementAutreSituation == 28 ||
                               ac.Regime.Acronyme == "MSA_CES" || ac.IdRegimeRattachementAutreSituation == 36))
            {
                res.Add(new Reponse(929, totalBase.ToString()));
                res.Add(new Reponse(930, "0"));
                res.Add(new Reponse(931, "0"));
                res.Add(new Reponse(932, "0"));
            }
            else if (carriere.Any(ac => ac.Regime.Acronyme.StartsWith("MSA_AF") || ac.IdRegimeRattachementAutreSituation == 29 ||
                                    ac.IdRegimeRattachementAutreSituation == 30))
            {
                res.Add(new Reponse(929, "0"));
                res.Add(new Reponse(930, totalBase.ToString()));
                res.Add(new Reponse(931, "0"));
                res.Add(new Reponse(932, "0"));
            }
            else if (carriere.Any(ac => ac.Regime.Acronyme.StartsWith("MSA_CC") || ac.IdRegimeRattachementAutreSituation == 32 ||
                                    ac.IdRegimeRattachementAutreSituation == 33))
            {
                res.Add(new Reponse(929, "0"));
                res.Add(new Reponse(930, "0"));
                res.Add(new Reponse(931, totalBase.ToString()));
                res.Add(new Reponse(932, "0"));
            }
            else if (carriere.Any(ac => ac.Regime.Acronyme.StartsWith("MSA_CP") || ac.IdRegimeRattachementAutreSituation == 31))
            {
                res.Add(new Reponse(929, "0"));
                res.Add(new Reponse(930, "0"));
                res.Add(new Reponse(931, "0"));
                res.Add(new Reponse(932, totalBase.ToString()));
            }
            // When no scheme test matches, the list holds only answer 933, and answers 929 to 932
            // are absent rather than "0".
            return res;
        }

        /// <summary>
        /// Uses the same guard and choice as the MSA method but over three PL totals. It returns an
        /// empty list when there are no career years or no study is loaded.
        /// </summary>
        private List<Reponse> GetReponsesReleveDeCarrierePointsPL(List<AnneeCarriere> carriere)
        {
            var res = new List<Reponse>();
            var comparer = new SameQuestionReponseComparer();
            var etude = ViewModelLocator.BilanRetraiteVM?.Item;
            if (!carriere.Any() || etude == null)
            {
                return res;
            }
            // All three totals must be zero or null for the per-year path. A single non-zero
            // total, even in section C only, switches to the entered totals.
            if (etude.TotalPointsBase_PL.GetValueOrDefault() == 0 && etude.TotalPointsSectionB_PL.GetValueOrDefault() == 0 &&
                etude.TotalPointsSectionC_PL.GetValueOrDefault() == 0)
            {
                // The Union is taken against the still-empty res, so its only effect is to keep
                // the generated answers while dropping any that SameQuestionReponseComparer treats
                // as equal to an earlier one. The first occurrence wins.
                res = GetReponsesReleveDeCarrierePointsPLSaisisParAnnée(carriere).Union(res, comparer).ToList();
            }
            else
            {
                res = GetReponsesReleveDeCarrierePointsPLSaisisParTotaux(carriere, etude).Union(res, comparer).ToList();
            }
            return res;
        }

        /// <summary>
        /// Most answers sum one points field over the years that GetAnneesCarrieres returns for an
        /// acronym and regime id pair. CARMF and CPRN each give two answers from the same years,
        /// one from TotalPointsAgirc and one from PointsAutres. Answer 849 sums TotalPointsAgirc
        /// across both CARCDSF acronyms and ids 27 and 16. Answers 850 and 896 then split their
        /// PointsAutres by variant.
        /// </summary>
        private List<Reponse> GetReponsesReleveDeCarrierePointsPLSaisisParAnnée(List<AnneeCarriere> carriere)
        {
            // Answer 909 sums PointsArrco over ConditionPL or the listed ids, but always excludes
            // CNBF years, whose points go to answer 903. CARPIMKO PointsAutres are split into year
            // bands: 1960 to 1975 (1452), 1976 to 1987 (1453), 1988 to 1997 (1454), 1998 to 2005
            // (1455) and 2006 on (845). A 1990 year with 40 points adds 40 to 1454 only. Years
            // before 1960 fall in no band.
            return new List<Reponse>
            {
                new Reponse(909, carriere.Where(ac => (ConditionPL(ac) || ac.IdRegimeRattachementAutreSituation == 3 ||
                                                ac.IdRegimeRattachementAutreSituation == 4 || ac.IdRegimeRattachementAutreSituation == 5 ||
                                                ac.IdRegimeRattachementAutreSituation == 6 || ac.IdRegimeRattachementAutreSituation == 13 ||
                                                ac.IdRegimeRattachementAutreSituation == 16 || ac.IdRegimeRattachementAutreSituation == 22 ||
                                                ac.IdRegimeRattachementAutreSituation == 23 || ac.IdRegimeRattachementAutreSituation == 24 ||
                                                ac.IdRegimeRattachementAutreSituation == 26 || ac.IdRegimeRattachementAutreSituation == 27) &&
                                                ac.Regime.Acronyme != "CNBF")
                    .Sum(ac => ac.PointsArrco).ToString()),
                new Reponse(903, GetAnneesCarrieres(carriere, "CNBF", 21).Sum(ac => ac.TotalPointsAgirc).ToString()),
                new Reponse(849, carriere.Where(ac => ac.Regime.Acronyme == "CARCDSF-CD" || ac.Regime.Acronyme == "CARCDSF-SF" ||
                    ac.IdRegimeRattachementAutreSituation == 27 || ac.IdRegimeRattachementAutreSituation == 16)
                    .Sum(ac => ac.TotalPointsAgirc).ToString()),
                new Reponse(850, GetAnneesCarrieres(carriere, "CARCDSF-CD", 27).Sum(ac => ac.PointsAutres).ToString()),
                new Reponse(896, GetAnneesCarrieres(carriere, "CARCDSF-SF", 16).Sum(ac => ac.PointsAutres).ToString()),
                new Reponse(871, GetAnneesCarrieres(carriere, "CARMF", 6).Sum(ac => ac.TotalPointsAgirc).ToString()),
                new Reponse(872, GetAnneesCarrieres(carriere, "CARMF", 6).Sum(ac => ac.PointsAutres).ToString()),
                new Reponse(844, GetAnneesCarrieres(carriere, "CARPIMKO", 4).Sum(
                                   ac => ac.TotalPointsAgirc).ToString()),
                new Reponse(1452, carriere.Where(ac => (ac.Regime.Acronyme == "CARPIMKO" ||
                                                    ac.IdRegimeRattachementAutreSituation == 4) &&
                                               ac.Annee >= 1960 && ac.Annee <= 1975).Sum(ac => ac.PointsAutres).ToString()),
                new Reponse(1453, carriere.Where(ac => (ac.Regime.Acronyme == "CARPIMKO" ||
                                                    ac.IdRegimeRattachementAutreSituation == 4) &&
                                               ac.Annee >= 1976 && ac.Annee <= 1987).Sum(ac => ac.PointsAutres).ToString()),
                new Reponse(1454, carriere.Where(ac => (ac.Regime.Acronyme == "CARPIMKO" ||
                                                    ac.IdRegimeRattachementAutreSituation == 4) &&
                                               ac.Annee >= 1988 && ac.Annee <= 1997).Sum(ac => ac.PointsAutres).ToString()),
                new Reponse(1455, carriere.Where(ac => (ac.Regime.Acronyme == "CARPIMKO" ||
                                                    ac.IdRegimeRattachementAutreSituation == 4) &&
                                               ac.Annee >= 1998 && ac.Annee <= 2005).Sum(ac => ac.PointsAutres).ToString()),
                new Reponse(845, carriere.Where(ac => (ac.Regime.Acronyme == "CARPIMKO" ||
                                                    ac.IdRegimeRattachementAutreSituation == 4) && ac.Annee >= 2006)
                                                .Sum(ac => ac.PointsAutres).ToString()),
                new Reponse(890, GetAnneesCarrieres(carriere, "CARPV", 24).Sum(ac => ac.TotalPointsAgirc).ToString()),
                new Reponse(898, GetAnneesCarrieres(carriere, "CAVAMAC", 26).Sum(ac => ac.TotalPointsAgirc).ToString()),
                new Reponse(864, GetAnneesCarrieres(carriere, "CAVEC", 5).Sum(ac => ac.TotalPointsAgirc).ToString()),
                new Reponse(877, GetAnneesCarrieres(carriere, "CAVOM", 13).Sum(ac => ac.TotalPointsAgirc).ToString()),
                new Reponse(885, GetAnneesCarrieres(carriere, "CAVP", 23).Sum(ac => ac.PointsAutres).ToString()),
                new Reponse(837, GetAnneesCarrieres(carriere, "CIPAV", 3).Sum(ac => ac.TotalPointsAgirc).ToString()),
                new Reponse(855, GetAnneesCarrieres(carriere, "CPRN", 22).Sum(ac => ac.TotalPointsAgirc).ToString()),
                new Reponse(854, GetAnneesCarrieres(carriere, "CPRN", 22).Sum(ac => ac.PointsAutres).ToString()),
            };
        }
    }
}
