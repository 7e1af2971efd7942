/*
 * Builds the lists of Reponse pairs, each an answer id with a string value, that describe a career
 * record to the calculation service. Quarter answers sum AnneeCarriere.Trimestres over rows
 * matched either by regime acronym or by IdRegimeRattachementAutreSituation, through GetTrimestres
 * or inline queries of the same shape. GetReponsesReleveDeCarrierePointsRegimesAlignés chooses how
 * points are sent: per-year sums when the current study has no entered totals, otherwise the
 * totals themselves. A separate list sends a fixed set of point answers as zero. Every method here
 * only reads its inputs and returns a new list.
 */
using TortaTix.Wpf.ViewModels;
using Welvovo.Model.Entity;
using Welvovo.Shared.Utils;
using System;
using System.Collections.Generic;
using System.Linq;

namespace TortaTix.Wpf.Asserts.JsonFormatter
{
    public partial class CalculRetraiteJsonFormatter : AbstractJsonFormatter
    {

        /// <summary>
        /// Rectification des infos de la carrière pour le champ caisse de retraite.
        /// </summary>
        private List<Reponse> GetReponsesReleveDeCarriereTrimestresPL(List<AnneeCarriere> carriere)
        {
            // Each fund answer counts a row when its acronym matches or its
            // IdRegimeRattachementAutreSituation equals the paired id, so a row attached by id is
            // credited to that fund even under another regime; one row can also feed several
            // answers, such as id 22 in both 1043 and 1052. An empty career gives "0" everywhere.
            return new List<Reponse>
            {
                new Reponse(1023, GetTrimestres(carriere, "CARMF", 6, ETypeTrimestres.REGIME_DE_BASE).ToString()),
                new Reponse(1026, GetTrimestres(carriere, "CARPIMKO", 4, ETypeTrimestres.REGIME_DE_BASE).ToString()),
                new Reponse(1028, GetTrimestres(carriere, "CARPV", 24, ETypeTrimestres.REGIME_DE_BASE).ToString()),
                new Reponse(1034, GetTrimestres(carriere, "CAVAMAC", 26, ETypeTrimestres.REGIME_DE_BASE).ToString()),
                new Reponse(1038, GetTrimestres(carriere, "CAVEC", 5, ETypeTrimestres.REGIME_DE_BASE).ToString()),
                new Reponse(1041, GetTrimestres(carriere, "CAVOM", 13, ETypeTrimestres.REGIME_DE_BASE).ToString()),
                new Reponse(1049, GetTrimestres(carriere, "CAVP", 23, ETypeTrimestres.REGIME_DE_BASE).ToString()),
                new Reponse(1047, GetTrimestres(carriere, "CIPAV", 3, ETypeTrimestres.REGIME_DE_BASE).ToString()),
                new Reponse(1045, GetTrimestres(carriere, "CNBF", 21, ETypeTrimestres.REGIME_DE_BASE).ToString()),
                new Reponse(1043, GetTrimestres(carriere, "CPRN", 22, ETypeTrimestres.REGIME_DE_BASE).ToString()),
                new Reponse(1021, (from ac in carriere
                where (ac.Regime.Acronyme == "CARCDSF-CD" 
                || ac.Regime.Acronyme == "CARCDSF-SF" 
                || ac.IdRegimeRattachementAutreSituation == 27 
                || ac.IdRegimeRattachementAutreSituation == 16 )
                && ETypeTrimestres.REGIME_DE_BASE.HasFlag(ac.Regime.TypeTrimestresDuRegime) 
                select ac.Trimestres).Sum().ToString()),
                new Reponse(1052, (from ac in carriere
                where ( ConditionPL(ac) 
                || ac.IdRegimeRattachementAutreSituation == 3 || ac.IdRegimeRattachementAutreSituation == 4
                || ac.IdRegimeRattachementAutreSituation == 5 || ac.IdRegimeRattachementAutreSituation == 6
                || ac.IdRegimeRattachementAutreSituation == 13 || ac.IdRegimeRattachementAutreSituation == 16
                || ac.IdRegimeRattachementAutreSituation == 22 || ac.IdRegimeRattachementAutreSituation == 23
                || ac.IdRegimeRattachementAutreSituation == 24 || ac.IdRegimeRattachementAutreSituation == 26
                || ac.IdRegimeRattachementAutreSituation == 27)
                && ac.Regime.Acronyme != "CNBF"
                && ETypeTrimestres.REGIME_DE_BASE.HasFlag(ac.Regime.TypeTrimestresDuRegime) 
                select ac.Trimestres).Sum().ToString())
            };
        }

        /// <summary>
        /// Retourne les trimestres de carrière du régime de base ajustés par les rattachements.
        /// Met à zero si pas de trimestres dans le régime demandé.
        /// </summary>
        private int GetTrimestres(List<AnneeCarriere> carriere, string acronymeRegime, int idRegimeRattachement, ETypeTrimestres typeTrimestres)
        {
            // HasFlag is true when every bit of the regime's TypeTrimestresDuRegime is also set in
            // typeTrimestres, so a regime whose type is the zero value always passes. Sum over no
            // rows is 0, which is how an absent regime becomes "0". Example: rows of 4 and 2
            // quarters under the acronym plus 3 under the id give 9.
            return (from ac in carriere
                where (ac.Regime.Acronyme == acronymeRegime || ac.IdRegimeRattachementAutreSituation == idRegimeRattachement) && typeTrimestres.HasFlag(ac.Regime.TypeTrimestresDuRegime)
                select ac.Trimestres).Sum();
        }

        /// <summary>
        /// Rectification des infos de la carrière pour les valeurs spécifiques des MSA.
        /// </summary>
        private List<Reponse> GetReponsesReleveDeCarriereTrimestresMSA(List<AnneeCarriere> carriere)
        {
            List<Reponse> reponses = new List<Reponse>();

            // A row matching several of these conditions is still summed once, because the filter
            // is a single OR followed by the quarter-type test.
            int trimestres = (from ac in carriere
                where (ac.Regime.Acronyme == "MSA" 
                || ac.Regime.Acronyme == "MSA_AF" 
                || ac.Regime.Acronyme == "MSA_AF1821" 
                || ac.Regime.Acronyme == "MSA_CC_P" 
                || ac.IdRegimeRattachementAutreSituation == 28 
                || ac.IdRegimeRattachementAutreSituation == 29 
                || ac.IdRegimeRattachementAutreSituation == 30 
                || ac.IdRegimeRattachementAutreSituation == 32)
                && ETypeTrimestres.REGIME_DE_BASE.HasFlag(ac.Regime.TypeTrimestresDuRegime) select ac.Trimestres).Sum();

            // The same combined total is sent under both 1037 and 1054.
            reponses.Add(new Reponse(1037, trimestres.ToString()));
            reponses.Add(new Reponse(1054, trimestres.ToString()));

            // Each per-scheme total below reuses the trimestres variable, so each Add must follow
            // its own assignment: the Reponse takes the string at that moment.
            trimestres = GetTrimestres(carriere, "MSA", 28, ETypeTrimestres.REGIME_DE_BASE);
            reponses.Add(new Reponse(923, trimestres.ToString()));

            trimestres = GetTrimestres(carriere, "MSA_AF", 29, ETypeTrimestres.REGIME_DE_BASE);
            reponses.Add(new Reponse(924, trimestres.ToString()));

            trimestres = GetTrimestres(carriere, "MSA_AF1821", 30, ETypeTrimestres.REGIME_DE_BASE);
            reponses.Add(new Reponse(925, trimestres.ToString()));

            trimestres = GetTrimestres(carriere, "MSA_CP", 31, ETypeTrimestres.REGIME_DE_BASE);
            reponses.Add(new Reponse(926, trimestres.ToString()));

            trimestres = GetTrimestres(carriere, "MSA_CC_P", 32, ETypeTrimestres.REGIME_DE_BASE);
            reponses.Add(new Reponse(927, trimestres.ToString()));

            // Counts distinct calendar years rather than rows: GroupBy on the year collapses
            // duplicates, so rows for 2001, 2001 and 2002 give 2. Unlike the quarter sums, no
            // quarter-type filter applies here.
            reponses.Add(new Reponse(948, (from ac in carriere
                where (ac.Regime.Acronyme == "MSA" 
                || ac.IdRegimeRattachementAutreSituation == 28)
                && ac.Annee < 2003 select ac.Annee).GroupBy(annee => annee).Count().ToString()));
            // Same distinct-year count for years from 2003 on; with the previous answer, each MSA
            // year falls in exactly one of the two counts.
            reponses.Add(new Reponse(1997, (from ac in carriere
                where (ac.Regime.Acronyme == "MSA"
                || ac.IdRegimeRattachementAutreSituation == 28)
                && ac.Annee >= 2003 select ac.Annee).GroupBy(annee => annee).Count().ToString()));
            return reponses;
        }

        /// <summary>
        /// Met les points à zero dans le calcul afin de laisser le serveur les calculer.
        /// </summary>
        private List<Reponse> GetReponsesReleveDeCarrierePointsRéinitialisées()
        {
            // Every entry is the literal "0"; several ids here also appear among the
            // aligned-scheme points answers built below.
            return new List<Reponse>
            {
                new Reponse(1723, "0"),
                new Reponse(732, "0"),
                new Reponse(734, "0"),
                new Reponse(735, "0"),
                new Reponse(1878, "0"),
                new Reponse(1000, "0"),
                new Reponse(999, "0"),
                new Reponse(739, "0"),
                new Reponse(1240, "0"),
                new Reponse(1241, "0"),
                new Reponse(1242, "0"),
                new Reponse(1001, "0"),
                new Reponse(1262, "0"),
                new Reponse(929, "0"),
                new Reponse(930, "0"),
                new Reponse(931, "0"),
                new Reponse(932, "0"),
                new Reponse(933, "0"),
                new Reponse(903, "0"),
                new Reponse(909, "0"),
                new Reponse(849, "0"),
                new Reponse(850, "0"),
                new Reponse(896, "0"),
                new Reponse(871, "0"),
                new Reponse(872, "0"),
                new Reponse(844, "0"),
                new Reponse(845, "0"),
                new Reponse(1452, "0"),
                new Reponse(1453, "0"),
                new Reponse(1454, "0"),
                new Reponse(1455, "0"),
                new Reponse(890, "0"),
                new Reponse(898, "0"),
                new Reponse(864, "0"),
                new Reponse(877, "0"),
                new Reponse(885, "0"),
                new Reponse(837, "0"),
                new Reponse(854, "0"),
                new Reponse(855, "0")
            };
        }

        /// <summary>
        /// Calcule les points sur la base des points saisis dans le relevé de carrière.
        /// </summary>
        private List<Reponse> GetReponsesReleveDeCarrierePointsRegimesAlignés(List<AnneeCarriere> carriere)
        {
            List<Reponse> reponses = new List<Reponse>();

            // The study is read from the shared locator; a missing view model or missing item
            // leaves etudeEnCours null, which selects the per-year path.
            Etude etudeEnCours = ViewModelLocator.BilanRetraiteVM?.Item;
            // With an empty career no points answer is produced at all, even when totals were
            // entered in the study.
            if (carriere.Any())
            {
                // Si aucun total retrait n'est saisi, on calcule les points avec les annees de carriere 
                if (etudeEnCours == null || (etudeEnCours.TotalPointsArrco.GetValueOrDefault() == 0 && etudeEnCours.TotalPointsAgircTB.GetValueOrDefault() == 0 && etudeEnCours.TotalPointsAgircTC.GetValueOrDefault() == 0 && etudeEnCours.TotalPointsAutres.GetValueOrDefault() == 0 && etudeEnCours.TotalPointsAgircArrco.GetValueOrDefault() == 0 && etudeEnCours.TotalPointsIrcantec.GetValueOrDefault() == 0))
                {
                    // Taken when all six totals are null or zero; a single non-zero total, for
                    // example 1200 Arrco points, switches to the totals path instead.
                    reponses = GetReponsesReleveDeCarrierePointsRegimesAlignésSaisisParAnnée(carriere);
                }
                else // Sinon on renvoit directement les totaux.
                {
                    reponses = GetReponsesReleveDeCarrierePointsRegimesAlignésSaisisParTotaux(carriere, etudeEnCours);
                }
            }
            return reponses;
        }
        /// <summary>
        /// Calcule les totaux de points en fonction des années de carrière.
        /// </summary>
        private List<Reponse> GetReponsesReleveDeCarrierePointsRegimesAlignésSaisisParAnnée(List<AnneeCarriere> carriere)
        {
            List<Reponse> reponses = new List<Reponse>();
            // carriereSauf is a deferred query, so every Sum below re-runs the filter over the
            // list; it keeps rows passing ConditionLURA or attached by ids 18, 19, 2 or 1.
            var carriereSauf = carriere.Where(ac => ConditionLURA(ac)
                || ac.IdRegimeRattachementAutreSituation == 18 
                || ac.IdRegimeRattachementAutreSituation == 19 
                || ac.IdRegimeRattachementAutreSituation == 2 
                || ac.IdRegimeRattachementAutreSituation == 1);
            // Arrco points are split by year: before 1999 here, 1999 to 2011 in the next answer,
            // and 2012 onward in 1240. Appending string.Empty formats each double sum with the
            // current culture.
            reponses.Add(new Reponse(1723, carriereSauf.Where(ac => ac.Annee < 1999).Sum(ac => ac.PointsArrco) + string.Empty));
            reponses.Add(new Reponse(732, carriereSauf.Where(ac => ac.Annee > 1998 && ac.Annee < 2012).Sum(ac => ac.PointsArrco) + string.Empty));
            // Agirc TB and TC points before 2012 go here and in 735; from 2012 on they go to 1241
            // and 1242.
            reponses.Add(new Reponse(734, carriereSauf.Where(ac => ac.Annee < 2012).Sum(ac => ac.PointsAgircTB) + string.Empty));
            reponses.Add(new Reponse(735, carriereSauf.Where(ac => ac.Annee < 2012).Sum(ac => ac.PointsAgircTC) + string.Empty));
            // Because + is left-associative, the Arrco sum for 2012 to 2018 and the AgircArrco sum
            // from 2019 are added numerically before the string is appended; for example 300 and
            // 150 give "450".
            reponses.Add(new Reponse(1240, carriereSauf.Where(ac => ac.Annee > 2011 && ac.Annee < 2019).Sum(ac => ac.PointsArrco) + carriereSauf.Where(ac => ac.Annee > 2018).Sum(ac => ac.PointsAgircArrco) + string.Empty));
            reponses.Add(new Reponse(1241, carriereSauf.Where(ac => ac.Annee > 2011).Sum(ac => ac.PointsAgircTB) + string.Empty));
            reponses.Add(new Reponse(1242, carriereSauf.Where(ac => ac.Annee > 2011).Sum(ac => ac.PointsAgircTC) + string.Empty));
            // This TC sum uses its own cut-off of 2016, so years 2012 to 2015 are counted both
            // here and in 1242.
            reponses.Add(new Reponse(1878, carriereSauf.Where(ac => ac.Annee < 2016).Sum(ac => ac.PointsAgircTC) + string.Empty));
            // Ircantec points are summed over all years of the selected rows, with no year split.
            reponses.Add(new Reponse(1001, carriereSauf.Sum(ac => ac.PointsIrcantec) + string.Empty));
            // These three answers split the PointsAutres of the rows GetAnneesCarrieres returns
            // for SSIART and id 2 into before 1979, 1979 to 1996 and from 1997, so each year lands
            // in exactly one.
            reponses.Add(new Reponse(1000, GetAnneesCarrieres(carriere, "SSIART", 2).Where(ac => ac.Annee < 1979).Sum(ac => ac.PointsAutres) + string.Empty));
            reponses.Add(new Reponse(999, GetAnneesCarrieres(carriere, "SSIART", 2).Where(ac => ac.Annee >= 1979 && ac.Annee <= 1996).Sum(ac => ac.PointsAutres) + string.Empty));
            reponses.Add(new Reponse(739, GetAnneesCarrieres(carriere, "SSIART", 2).Where(ac => ac.Annee >= 1997).Sum(ac => ac.PointsAutres) + string.Empty));
            // The SSICO rows, with id 1, give a single total with no year split.
            reponses.Add(new Reponse(1262, GetAnneesCarrieres(carriere, "SSICO", 1).Sum(ac => ac.PointsAutres) + string.Empty));
            return reponses;
        }
        /// <summary>
        /// Renvoit les points saisis en totaux. On rassemple les informations dans les champs de la jsonformmatter.
        /// </summary>
        private List<Reponse> GetReponsesReleveDeCarrierePointsRegimesAlignésSaisisParTotaux(List<AnneeCarriere> carriere, Etude etudeEnCours)
        {
            List<Reponse> reponses = new List<Reponse>();
            double pointsArrco = 0;
            double pointsSSIART = 0;
            double pointsSSICO = 0;
            double pointsAgircTB = 0;
            double pointsAgircTC = 0;

            // A null total becomes 0.0 through ??; only one answer per
            // scheme is sent, under the ids the per-year path uses for the latest period.
            pointsArrco = etudeEnCours.TotalPointsArrco ?? 0.0;
            pointsAgircTB = etudeEnCours.TotalPointsAgircTB ?? 0.0;
            pointsAgircTC = etudeEnCours.TotalPointsAgircTC ?? 0.0;
            pointsSSIART = etudeEnCours.TotalPointsAutres ?? 0.0;
            pointsSSICO = etudeEnCours.TotalPointsIrcantec ?? 0.0;

            reponses.Add(new Reponse(1240, pointsArrco + string.Empty));
            reponses.Add(new Reponse(1241, pointsAgircTB + string.Empty));
            reponses.Add(new Reponse(1242, pointsAgircTC + string.Empty));
            reponses.Add(new Reponse(1001, pointsSSICO + string.Empty));

            // 739 is added only when some row has the SSIART acronym or id 2, so otherwise the
            // answer is left out rather than sent as zero.
            if (carriere.Any(ac => ac.Regime.Acronyme == "SSIART" || ac.IdRegimeRattachementAutreSituation == 2))
            {
                reponses.Add(new Reponse(739, pointsSSIART + string.Empty));
            }

            // The same presence test, on the SSICO acronym or id 1, decides whether 1262 is sent.
            if (carriere.Any(ac => ac.Regime.Acronyme == "SSICO" || ac.IdRegimeRattachementAutreSituation == 1))
            {
                reponses.Add(new Reponse(1262, pointsSSIART + string.Empty));
            }

            return reponses;
        }
    }
}
