/*
 * Builds the answer set for a pension simulation request by merging several sources of answers,
 * with precedence set by the order of the merges. The full constructor layers, from lowest to
 * highest priority, the supplied answers, the client's answers, answers derived from past career
 * years, projected future-career answers, the hypothesis answers and finally the computed quarter
 * totals and career flags. Each merge is a Union with a comparer, which keeps the first of any
 * pair the comparer deems equal, so the left-hand sequence always wins. Quarter totals are summed
 * per year with a yearly cap, and one of them is also split at the current year.
 */
#pragma warning disable CS0618 // Type or member is obsolete

namespace TortaTix.Wpf.Asserts.JsonFormatter
{
    using Welvovo.Model.Entity;
    using System;
    using System.Collections.Generic;
    using System.Linq;

    #region CalculRetraiteJsonFormatter class
    /// <summary>
    /// Classe formatant les données en JSON pour la méthode appelée du calcul
    /// des simulations de retraite
    /// </summary>
    public partial class CalculRetraiteJsonFormatter : AbstractJsonFormatter
    {
        #region properties
        /// <summary>
        /// Starts as an empty list rather than null; neither constructor fills it.
        /// </summary>
        public List<RubriqueACalculer> LesRubriquesACalculer { get; set; } = new List<RubriqueACalculer>();

        public ICollection<Reponse> LesReponses { get; set; }

        public DateTime? DateDeNaissance { get; set; }

        public List<AnneeCarriere> LesAnneesCarrieres { get; set; }

        /// <summary>
        /// Set to 5 only when a hypothesis is supplied, otherwise it keeps its default of 0.
        /// </summary>
        public int NbAnneesPensions { get; set; }
        #endregion properties

        #region constructors

        /// <summary>
        /// Leaves LesReponses and LesAnneesCarrieres null, so they must be set before
        /// GetReponsesTrimestresCalcules is called, since that method reads LesAnneesCarrieres.
        /// </summary>
        public CalculRetraiteJsonFormatter() { }

        public CalculRetraiteJsonFormatter(List<AnneeCarriere> carriere, Client client)
        {
            // Only past years are used for the answers, but LesAnneesCarrieres below keeps a copy
            // of every year, current and future ones included.
            this.LesReponses = GetReponsesReleveDeCarriere(carriere, client);
            this.LesAnneesCarrieres = carriere.ToList();
        }

        /// <summary>
        /// reponses and carriere must not be null, because both are enumerated with ToList before
        /// any check.
        /// </summary>
        public CalculRetraiteJsonFormatter(ICollection<Reponse> reponses, List<AnneeCarriere> carriere, Hypothese hypothese, Client client, bool isCalculDepartAnticipe, double ValeurValidationTrimestreCotiseFutur,
            Etude etudeEnCours)
        {
            var comparer = new SameQuestionReponseComparer();
            var reponsesClient = this.GetReponsesClient(client);
            // Career-record answers come first in the Union, so they override the client's own
            // answers on the same question.
            reponsesClient = GetReponsesReleveDeCarriere(carriere, client, reponses.ToList()).Union(reponsesClient, comparer).ToList();
            var reponsesCarriereFutur = this.GetReponsesReleveDeCarriereFutur(hypothese, isCalculDepartAnticipe, carriere, ValeurValidationTrimestreCotiseFutur);
            reponsesClient = reponsesCarriereFutur.Union(reponsesClient, comparer).ToList();
            // The supplied answers are on the right, so they only fill questions that no computed
            // source has answered.
            this.LesReponses = reponsesClient.Union(reponses, comparer).ToList();
            this.LesAnneesCarrieres = carriere.ToList();

            if (hypothese != null)
            {
                // Hypothesis answers are placed first and override everything merged so far.
                this.LesReponses = hypothese.Reponses.Union(this.LesReponses, comparer).ToList();
                if (hypothese.AnneeCarrieres != null && hypothese.AnneeCarrieres.Any())
                {
                    // This Union has no comparer, so it relies on AnneeCarriere's own equality to
                    // drop duplicate years.
                    this.LesAnneesCarrieres = this.LesAnneesCarrieres.Union(hypothese.AnneeCarrieres).ToList();
                }
                this.NbAnneesPensions = 5;
            }

            // Must run after the hypothesis years are merged, because the flags and totals read
            // this.LesAnneesCarrieres; its results go first and so take precedence over every
            // other source.
            var reponsesTrimestres = this.GetReponsesTrimestresCalcules(hypothese, isCalculDepartAnticipe, etudeEnCours);
            this.LesReponses = reponsesTrimestres.Union(this.LesReponses, comparer).ToList();
        }


        #endregion constructors

        #region private methods

        public List<ReponseHypothese> GetReponsesTrimestresCalcules(Hypothese hypothese, bool isCalculDepartAnticipe, Etude etudeEnCours)
        {
            var valReponse = new List<ReponseHypothese>();

            var comparer = new SameQuestionReponseHypotheseComparer();
            // True as soon as one year holds more than one entry in the listed regimes; for
            // example, 2010 with one RG and one CIPAV entry gives True, and two RG entries in the
            // same year would also give True because entries are counted, not distinct regimes.
            var nbCarDiff = this.LesAnneesCarrieres.Where(ConditionTousRegimesSaufAutresSituations).GroupBy(ac => ac.Annee).Select(g => new { Annee = g.Key, nbRegimes = g.Count() }).Any(g => g.nbRegimes > 1);
            // bool.ToString renders the flag as "True" or "False".
            valReponse.Add(new ReponseHypothese(788, nbCarDiff.ToString()));

            bool existeReponse = this.LesAnneesCarrieres.Any(ac => ac.Regime?.Acronyme == "CARCDSF-CD");
            valReponse.Add(new ReponseHypothese(1068, existeReponse.ToString()));

            existeReponse = this.LesAnneesCarrieres.Any(ac => ac.Regime?.Acronyme == "CARCDSF-SF");
            valReponse.Add(new ReponseHypothese(1069, existeReponse.ToString()));

            // The totals are on the left of the Union, so they win over the three flags if the
            // comparer finds a shared question.
            valReponse = this.GetReponsesTrimestresTotaux(this.LesAnneesCarrieres, hypothese, isCalculDepartAnticipe, etudeEnCours).Union(valReponse, comparer).ToList();

            return valReponse;
        }

        private bool ConditionPL(AnneeCarriere ac)
        {
            return ac.Regime.Acronyme == "CARCDSF-CD" || ac.Regime.Acronyme == "CARCDSF-SF" || ac.Regime.Acronyme == "CARMF" ||
                                             ac.Regime.Acronyme == "CARPIMKO" || ac.Regime.Acronyme == "CARPV" || ac.Regime.Acronyme == "CAVAMAC" || ac.Regime.Acronyme == "CAVEC" ||
                                             ac.Regime.Acronyme == "CAVOM" || ac.Regime.Acronyme == "CAVP" || ac.Regime.Acronyme == "CIPAV" ||
                                             ac.Regime.Acronyme == "MICROCIPAV" || ac.Regime.Acronyme == "CNBF" || ac.Regime.Acronyme == "CPRN";
        }

        private bool ConditionMSA(AnneeCarriere ac)
        {
            // A prefix match, so every acronym beginning with "MSA" qualifies, while "SA_MSA" does
            // not.
            return ac.Regime.Acronyme.StartsWith("MSA");
        }

        private bool ConditionLURA(AnneeCarriere ac)
        {
            // Entries without a regime return false here instead of being dereferenced.
            return ac.Regime != null && (ac.Regime.Acronyme == "RG" || ac.Regime.Acronyme == "SSIART" || ac.Regime.Acronyme == "SSICO" ||
                                             ac.Regime.Acronyme == "MICROSSI" || ac.Regime.Acronyme == "SA_MSA");
        }

        /// <summary>
        /// Covers the acronyms of ConditionPL, ConditionMSA and ConditionLURA together; a null
        /// regime gives false, so entries without a regime are never counted.
        /// </summary>
        private bool ConditionTousRegimesSaufAutresSituations(AnneeCarriere ac)
        {
            return ac.Regime != null && (ac.Regime.Acronyme == "CARCDSF-CD" || ac.Regime.Acronyme == "CARCDSF-SF" || ac.Regime.Acronyme == "CARMF" ||
                                             ac.Regime.Acronyme == "CARPIMKO" || ac.Regime.Acronyme == "CARPV" || ac.Regime.Acronyme == "CAVAMAC" || ac.Regime.Acronyme == "CAVEC" ||
                                             ac.Regime.Acronyme == "CAVOM" || ac.Regime.Acronyme == "CAVP" || ac.Regime.Acronyme == "CIPAV" ||
                                             ac.Regime.Acronyme == "MICROCIPAV" || ac.Regime.Acronyme == "CNBF" || ac.Regime.Acronyme == "CPRN" || ac.Regime.Acronyme.StartsWith("MSA") ||
                                             ac.Regime.Acronyme == "RG" || ac.Regime.Acronyme == "SSIART" || ac.Regime.Acronyme == "SSICO" ||
                                             ac.Regime.Acronyme == "MICROSSI" || ac.Regime.Acronyme == "SA_MSA");
        }

        public List<Reponse> GetReponsesReleveDeCarriere(List<AnneeCarriere> carriere, Client client, List<Reponse> reponses = null)
        {
            var comparer = new SameQuestionReponseComparer();

            // FindAll returns a new list, so the caller's list is not filtered; only years
            // strictly before the current year and with a regime are kept.
            carriere = carriere.FindAll(ac => ac.Annee < DateTime.Now.Year && ac.Regime != null);
            var reponsesCalculees = this.GetReponsesReleveDeCarriereRegimesPassé(carriere);
            reponsesCalculees = this.GetReponsesReleveDeCarriereTrimestres(carriere, client).Union(reponsesCalculees, comparer).ToList();
            reponsesCalculees = this.GetReponsesReleveDeCarrierePointsRéinitialisées().Union(reponsesCalculees, comparer).ToList();
            reponsesCalculees = this.GetReponsesReleveDeCarrierePointsRegimesAlignés(carriere).Union(reponsesCalculees, comparer).ToList();
            reponsesCalculees = this.GetReponsesReleveDeCarrierePointsMsa(carriere).Union(reponsesCalculees, comparer).ToList();
            reponsesCalculees = this.GetReponsesReleveDeCarrierePointsPL(carriere).Union(reponsesCalculees, comparer).ToList();

            return reponsesCalculees;
        }

        /// <summary>
        /// Obtient les réponses de trimestres totaux pour le relevé de carrière
        /// </summary>
        /// <param name="carriere">La carrière.</param>
        /// <param name="hypothese">L'hypothese</param>
        /// <returns>La liste des réponses associées à la carrière</returns>
        private List<ReponseHypothese> GetReponsesTrimestresTotaux(List<AnneeCarriere> carriere, Hypothese hypothese, bool isDepartAnticipe, Etude etudeEnCours)
        {
            List<ReponseHypothese> valReponse = new List<ReponseHypothese>();

            if (hypothese != null)
            {
                DateTime dateFinCarriere;
                // An early departure counts quarters up to the legal retirement date; otherwise
                // the count stops at the hypothesis start date.
                if (isDepartAnticipe)
                {
                    dateFinCarriere = hypothese.DateDepartRetraiteLegale;
                }
                else
                {
                    dateFinCarriere = hypothese.DateDebutHypothese;
                }

                // HasFlag keeps an entry only when every bit of its regime's quarter type is also
                // set in TypeTRG; the two listed MSA acronyms are excluded, and the groups are
                // sorted by year.
                List<IGrouping<int, AnneeCarriere>> carriereParAnneeTRG = carriere.Where(obj => obj.Regime != null && obj.Annee <= dateFinCarriere.Year && obj.Regime.Acronyme != "MSA_CES" && obj.Regime.Acronyme != "MSA_CC_S"
                                                                            && ETypeTrimestres.TypeTRG.HasFlag(obj.Regime.TypeTrimestresDuRegime))
                                                                     .GroupBy(obj => obj.Annee).OrderBy(obj => obj.Key).ToList();

                ReponseHypothese reponseTrimestresTotaux = new ReponseHypothese();
                double TrimestresTotalCotise = 0;
                TrimestresTotalCotise = GetTrimestresEcimes(carriereParAnneeTRG, etudeEnCours);
                reponseTrimestresTotaux.CodeQuestion = 807;
                reponseTrimestresTotaux.Valeur = TrimestresTotalCotise.ToString();
                valReponse.Add(reponseTrimestresTotaux);
                List<IGrouping<int, AnneeCarriere>> regimeParAnneeTRGJusqueHypoRetLeg = null;
                try
                {
                    // This query always stops at the hypothesis start year, whatever
                    // isDepartAnticipe says, and selects the regime group or the listed attachment
                    // identifiers; ToList runs the filter inside the try so that any exception it
                    // raises is logged.
                    regimeParAnneeTRGJusqueHypoRetLeg = carriere.Where(obj => obj.Regime != null &&
                                            (obj.Regime.IdGroupeRegimes == EGroupeRegimes.GPMAR ||
                                            obj.IdRegimeRattachementAutreSituation == 18 ||
                                            obj.IdRegimeRattachementAutreSituation == 19 ||
                                            obj.IdRegimeRattachementAutreSituation == 1 ||
                                            obj.IdRegimeRattachementAutreSituation == 2) &&
                                            ETypeTrimestres.TypeTRG.HasFlag(obj.Regime.TypeTrimestresDuRegime) && obj.Annee <= hypothese.DateDebutHypothese.Year)
                                            .GroupBy(obj => obj.Annee).ToList();
                }
                catch (Exception e)
                {
                    Helpers.LogHelper.MessageError(e);
                    Helpers.LogHelper.MessageFatal(e);
                    regimeParAnneeTRGJusqueHypoRetLeg = new List<IGrouping<int, AnneeCarriere>>();
                }
                ReponseHypothese reponseTrimestresTotauxGpmarTRG = new ReponseHypothese();
                double TrimestresTotalCotiseGpmarTRG = 0;
                TrimestresTotalCotiseGpmarTRG = GetTrimestresEcimes(regimeParAnneeTRGJusqueHypoRetLeg, etudeEnCours);
                reponseTrimestresTotauxGpmarTRG.CodeQuestion = 1447;
                reponseTrimestresTotauxGpmarTRG.Valeur = TrimestresTotalCotiseGpmarTRG.ToString();
                valReponse.Add(reponseTrimestresTotauxGpmarTRG);

                // Takes the groups of 1447 for years before the current year; because each year is
                // capped on its own, the values of 1448 and 1449 add up to that of 1447.
                ReponseHypothese reponseTrimestresTotauxGpmarTRGOrdreAsc = new ReponseHypothese
                {
                    CodeQuestion = 1448,
                    Valeur = GetTrimestresEcimes(regimeParAnneeTRGJusqueHypoRetLeg.Where(obj => obj.Key < DateTime.Now.Year).ToList(), etudeEnCours).ToString()
                };

                // Takes the remaining years, from the current year onward; with years 2020 to 2030
                // and a current year of 2025, 1448 covers 2020 to 2024 and this one 2025 to 2030.
                ReponseHypothese reponseTrimestresTotauxGpmarTRGOrdreDesc = new ReponseHypothese
                {
                    CodeQuestion = 1449,
                    Valeur = GetTrimestresEcimes(regimeParAnneeTRGJusqueHypoRetLeg.Where(obj => obj.Key >= DateTime.Now.Year).ToList(), etudeEnCours).ToString()
                };

                valReponse.Add(reponseTrimestresTotauxGpmarTRGOrdreAsc);
                valReponse.Add(reponseTrimestresTotauxGpmarTRGOrdreDesc);
            }
            return valReponse;
        }

        /// <summary>
        /// Sums each year's quarters across its entries and adds at most that year's cap, which is
        /// computed from the year's first entry only; for a year with 3 RG quarters and 2 SSICO
        /// quarters under a cap of 4, the sum is 5 and 4 is added. An empty list gives 0.
        /// </summary>
        private static double GetTrimestresEcimes(List<IGrouping<int, AnneeCarriere>> groupByAnnees, Etude etudeEnCours)
        {
            int valReponse = 0;
            groupByAnnees.ForEach(obj =>
            {
                var nbTrimestreMaxParAn = Helpers.RetraiteHelper.CalculerNombreTrimestresMax(obj.FirstOrDefault(), etudeEnCours);
                if (obj.Sum(obj2 => obj2.Trimestres) > nbTrimestreMaxParAn)
                {
                    valReponse += nbTrimestreMaxParAn;
                }
                else
                {
                    valReponse += obj.Sum(obj2 => obj2.Trimestres);
                }
            });
            return valReponse;
        }

        private List<Reponse> GetReponsesReleveDeCarriereTrimestres(List<AnneeCarriere> carriere, Client client)
        {
            List<Reponse> reponsesCalculees = new List<Reponse>();
            var comparer = new SameQuestionReponseComparer();

            // Starting from an empty list, each later call lands on the left of its Union, so the
            // other-situations answers win over the MSA, PL, LURA and age-related ones, in that
            // order.
            reponsesCalculees = this.GetReponsesReleveDeCarriereTrimestresLiesAlAge(carriere, client).Union(reponsesCalculees, comparer).ToList();
            reponsesCalculees = this.GetReponsesReleveDeCarriereTrimestresLURA(carriere).Union(reponsesCalculees, comparer).ToList();
            reponsesCalculees = this.GetReponsesReleveDeCarriereTrimestresPL(carriere).Union(reponsesCalculees, comparer).ToList();
            reponsesCalculees = this.GetReponsesReleveDeCarriereTrimestresMSA(carriere).Union(reponsesCalculees, comparer).ToList();
            reponsesCalculees = this.GetReponsesRelevesCarriereTrimestresAutresSituations(carriere).Union(reponsesCalculees, comparer).ToList();

            return reponsesCalculees;
        }
        #endregion private methods
    }
    #endregion CalculRetraiteJsonFormatter class
}
