/*
 * Builds the flat list of coded answers that describes a scenario's future career years, with each
 * answer pairing a question code with a string value. The single method first writes the date and
 * first-scheme answers. It then merges in the quarter answers produced by sibling helpers of this
 * partial class, and when the shared comparer treats two answers as equal, the helper's answer is
 * kept. After that it appends quarter totals, True/False fund flags and average yearly incomes per
 * fund. Last, it merges in the answers from AddReponsesNbretrimestresLacunairesPourRachat when
 * some earlier answers of the scenario are missing.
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
        /// Returns a new list on every call. carrierePassee is used only by
        /// TraitementAnneesExploitant and by the final merge. ValeurValidationTrimestreCotiseFutur
        /// is passed unchanged to the contribution-quarter helper. The fund flags read every career
        /// year of the scenario, while the quarter totals and income averages read only the years
        /// up to the start year.
        /// </summary>
        public List<ReponseHypothese> GetReponsesReleveDeCarriereFutur(Hypothese hypothese, bool isDateDepartAnticipe, List<AnneeCarriere> carrierePassee, double ValeurValidationTrimestreCotiseFutur)
        {
            var reponses = new List<ReponseHypothese>();
            // One comparer instance decides answer equality for every Union below, so all merges
            // agree on which answers are the same.
            var comparer = new SameQuestionReponseHypotheseComparer();

            // With no scenario the caller gets an empty list, not null, so it can still enumerate
            // or merge the result.
            if (hypothese == null) return reponses;

            // The same question code receives the scenario start date when isDateDepartAnticipe is
            // false and the legal retirement date when it is true, always formatted as yyyy-MM-dd.
            if (!isDateDepartAnticipe)
                reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_J_AI_CHOISI_UN_AGE_DE_DEPART_ANTICIPE, $"{hypothese.DateDebutHypothese:yyyy-MM-dd}"));
            else
                reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_J_AI_CHOISI_UN_AGE_DE_DEPART_ANTICIPE, $"{hypothese.DateDepartRetraiteLegale:yyyy-MM-dd}"));

            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_SOUHAIT_MINTEGRER_LES_POINTS_RETRAITE_COMPLEMENTAIRE_EN_REPONSE_DE_RECUPERATION, $"{hypothese.DateFinHypothese:yyyy-MM-dd}"));

            // This is null when the scenario has no career years, which is why every later use
            // goes through ?. and compares against constants. A null then simply fails each
            // equality test.
            AnneeCarriere premiereAnneeCarriere = hypothese.AnneeCarrieres.OrderBy(ac => ac.Annee).FirstOrDefault();

            // The answer is "1" when the earliest year is tied to RG or SA_MSA, either by its
            // regime acronym or by its IdRegimeRattachementAutreSituation. Otherwise it is "2",
            // and that includes a scenario with no years, because every comparison with null is
            // false.
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_SOUHAITEZ_VOUS_QUE_JUTILISE_UNIQUEMENT_LES_DONNEES_DE_MA_CARRIERE_MODIFIABLES, premiereAnneeCarriere?.Regime?.Acronyme == "RG" || premiereAnneeCarriere?.IdRegimeRattachementAutreSituation == (long)ERegimeEnfant.RG || premiereAnneeCarriere?.Regime?.Acronyme == "SA_MSA" || premiereAnneeCarriere?.IdRegimeRattachementAutreSituation == (long)ERegimeEnfant.SA_MARITIMES ? "1" : "2"));

            Regime premierRegimeParCarriere = premiereAnneeCarriere?.Regime;
            // This uses the same four-way test as the previous answer, but the value is inverted:
            // an RG or SA_MSA start gives an empty string, and any other start gives the regime Id
            // as text. With no first year or no regime, the value is null.
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_QUEL_EST_MON_PREMIER_REGIME_DE_CARRIERE, premierRegimeParCarriere?.Acronyme == "RG" || premierRegimeParCarriere?.Acronyme == "SA_MSA" || premiereAnneeCarriere?.IdRegimeRattachementAutreSituation == (long)ERegimeEnfant.RG || premiereAnneeCarriere?.IdRegimeRattachementAutreSituation == (long)ERegimeEnfant.SA_MARITIMES ? string.Empty : premierRegimeParCarriere?.Id.ToString()));

            // HasFlag is true when every bit of the year's IdGroupeRegimes is also set in SA_MSA,
            // so a year whose group value is zero also matches. The earliest such year is picked
            // and may be null.
            AnneeCarriere premiereAnneeCarriereMSA = hypothese.AnneeCarrieres.Where(ac => ac.Regime != null && EGroupeRegimes.SA_MSA.HasFlag(ac.Regime.IdGroupeRegimes)).OrderBy(ac => ac.Annee).FirstOrDefault();

            // The list is passed by ref, so the helper may add to it or even replace it. The year
            // and its regime may both be null when no matching year exists.
            GetReponsesReleveDeCarriereFuturMsa(ref reponses, premiereAnneeCarriereMSA, premiereAnneeCarriereMSA?.Regime);

            // Only years that have a regime and whose Annee is no later than the start year are
            // kept. For a start of 2030-03-01, the years up to and including 2030 remain. The
            // totals and averages below dereference Regime on this list.
            var anneeCarrieres = hypothese.AnneeCarrieres.Where(ac => ac.Regime != null && ac.Annee <= hypothese.DateDebutHypothese.Year).ToList();

            // Union yields the helper's answers first and then only those existing answers the
            // comparer sees as new. A helper answer therefore replaces an equal earlier one, and
            // duplicates inside the helper's own output are dropped.
            reponses = GetReponsesReleveDeCarriereTrimestresFutursLURA(anneeCarrieres, hypothese).Union(reponses, comparer).ToList();
            reponses = GetReponsesReleveDeCarriereTrimestresFutursPL(anneeCarrieres).Union(reponses, comparer).ToList();
            reponses = GetReponsesReleveDeCarriereTrimestresFutursMSA(anneeCarrieres).Union(reponses, comparer).ToList();
            reponses = GetReponsesReleveDeCarriereTrimestresFutursPourCotisations(anneeCarrieres, ValeurValidationTrimestreCotiseFutur, hypothese).Union(reponses, comparer).ToList();
            // These two calls get the merged list without ref, so they can only change it in
            // place; they cannot swap it for a new list.
            TraitementAnneesExploitant(carrierePassee, reponses, anneeCarrieres);
            TraitementIrcantecFutur(hypothese, reponses, anneeCarrieres);

            // Sum gives 0 when no year has this acronym, so the answer is "0" rather than missing.
            // The same holds for each total below, which are all restricted to years up to the
            // start year.
            var nbTrimestres = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "AVPF").Sum(ac => ac.Trimestres);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_AF_PENDANT_PERIODES_CHOMAGE, nbTrimestres.ToString()));

            nbTrimestres = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "RACHAT_TX_DUREE").Sum(ac => ac.Trimestres);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_AF_DUREE_DU_TRAVAIL, nbTrimestres.ToString()));

            nbTrimestres = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "RACHAT_TX").Sum(ac => ac.Trimestres);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_AF_TEMPS_PARTIEL, nbTrimestres.ToString()));

            nbTrimestres = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "RACHAT_MADELIN").Sum(ac => ac.Trimestres);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_AF_MADELIN, nbTrimestres.ToString()));

            nbTrimestres = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "CHOMAGE").Sum(ac => ac.Trimestres);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_AF_TRIMESTRES_DE_CHOMAGE, nbTrimestres.ToString()));

            nbTrimestres = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "INVALIDITE").Sum(ac => ac.Trimestres);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_AF_TRIMESTRES_D_INVALIDITE, nbTrimestres.ToString()));

            nbTrimestres = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "MALADIE").Sum(ac => ac.Trimestres);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_AF_TRIMESTRES_DE_MALADIE, nbTrimestres.ToString()));

            nbTrimestres = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "MATERNITE").Sum(ac => ac.Trimestres);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_AF_TRIMESTRES_DE_MATERNITE, nbTrimestres.ToString()));

            nbTrimestres = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "AF").Sum(ac => ac.Trimestres);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_AF_TRIMESTRES_RACHETES, nbTrimestres.ToString()));

            // Unlike the totals, these flags scan every career year of the scenario, including
            // years after the start year. bool.ToString yields "True" or "False" with a capital
            // letter.
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_PERI_MICROSSI_QUEL_EST_MON_NOMBRE_DE_TRIMESTRES_VALIDES, HasAtLeastOneAnneeCarriere(hypothese.AnneeCarrieres, "MICROSSI", 25).ToString()));
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_PERI_MICROCIPAV_QUEL_EST_MON_NOMBRE_DE_TRIMESTRES_VALIDES, HasAtLeastOneAnneeCarriere(hypothese.AnneeCarrieres, "MICROCIPAV", 37).ToString()));

            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUS_RATTACHE, HasAtLeastOneAnneeCarriere(hypothese.AnneeCarrieres, "RG", (int)ERegimeEnfant.RG).ToString()));
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUS_RATTACHE_ARTISAN, HasAtLeastOneAnneeCarriere(hypothese.AnneeCarrieres, "SSIART", 2).ToString()));

            // Merchant membership pools two acronyms and two attachment ids into one flag, so a
            // MICROSSI year alone is enough to answer True.
            bool hasResult = hypothese.AnneeCarrieres.Any(ac => ac.Regime?.Acronyme == "SSICO" || ac.Regime?.Acronyme == "MICROSSI" || ac.IdRegimeRattachementAutreSituation == (long)ERegimeEnfant.MCC || ac.IdRegimeRattachementAutreSituation == (long)ERegimeEnfant.MICROSSI);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUS_RATTACHE_COMMERCANT, hasResult.ToString()));

            // Either CARCDSF variant, whether matched by acronym or by attachment id, sets this
            // single flag.
            hasResult = hypothese.AnneeCarrieres.Any(ac => ac.Regime?.Acronyme == "CARCDSF-CD" || ac.Regime?.Acronyme == "CARCDSF-SF" || ac.IdRegimeRattachementAutreSituation == (long)ERegimeEnfant.CARCDSF || ac.IdRegimeRattachementAutreSituation == (long)ERegimeEnfant.CARCDSF_SF);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUS_RATTACHE_INDEPENDANT_6, hasResult.ToString()));

            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_1, HasAtLeastOneAnneeCarriere(hypothese.AnneeCarrieres, "CARMF", (int)ERegimeEnfant.CARMF).ToString()));
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_2, HasAtLeastOneAnneeCarriere(hypothese.AnneeCarrieres, "CARPIMKO", (int)ERegimeEnfant.CARPIMKO).ToString()));
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_4, HasAtLeastOneAnneeCarriere(hypothese.AnneeCarrieres, "CARPV", (int)ERegimeEnfant.CARPV).ToString()));
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_5, HasAtLeastOneAnneeCarriere(hypothese.AnneeCarrieres, "CAVAMAC", (int)ERegimeEnfant.CAVAMAC).ToString()));
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_7, HasAtLeastOneAnneeCarriere(hypothese.AnneeCarrieres, "CAVEC", (int)ERegimeEnfant.CAVEC).ToString()));
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_8, HasAtLeastOneAnneeCarriere(hypothese.AnneeCarrieres, "CAVOM", (int)ERegimeEnfant.CAVOM).ToString()));
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_9, HasAtLeastOneAnneeCarriere(hypothese.AnneeCarrieres, "CAVP", (int)ERegimeEnfant.CAVP).ToString()));
            // CIPAV and MICROCIPAV years share one flag, just as they share one income average
            // further down.
            hasResult = hypothese.AnneeCarrieres.Any(ac => ac.Regime?.Acronyme == "CIPAV" || ac.Regime?.Acronyme == "MICROCIPAV" || ac.IdRegimeRattachementAutreSituation == (long)ERegimeEnfant.CIPAV || ac.IdRegimeRattachementAutreSituation == (long)ERegimeEnfant.MICROCIPAV);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_3, hasResult.ToString()));
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_CNBF, HasAtLeastOneAnneeCarriere(hypothese.AnneeCarrieres, "CNBF", (int)ERegimeEnfant.CNBF).ToString()));
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_CPRN, HasAtLeastOneAnneeCarriere(hypothese.AnneeCarrieres, "CPRN", (int)ERegimeEnfant.CPRN).ToString()));
            // StartsWith matches any acronym that begins with MSA, such as an MSA-prefixed one,
            // but not SA_MSA, because that acronym begins with SA. Each of the seven MSA
            // attachment ids also counts.
            hasResult = hypothese.AnneeCarrieres.Any(ac => ac.Regime?.Acronyme.StartsWith("MSA") == true || ac.IdRegimeRattachementAutreSituation == (long)ERegimeEnfant.MSA_AG || ac.IdRegimeRattachementAutreSituation == (long)ERegimeEnfant.MSA_JR || ac.IdRegimeRattachementAutreSituation == (long)ERegimeEnfant.MSA_EL || ac.IdRegimeRattachementAutreSituation == (long)ERegimeEnfant.MSA_SYL || ac.IdRegimeRattachementAutreSituation == (long)ERegimeEnfant.MSA_PRO || ac.IdRegimeRattachementAutreSituation == (long)ERegimeEnfant.MSA_ME || ac.IdRegimeRattachementAutreSituation == (long)ERegimeEnfant.MSA_CB);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_ENSEIGNANT, hasResult.ToString()));
            // The flag is True when either of the two helper checks finds a year.
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_AUTRES, (HasAtLeastOneAnneeCarriere(hypothese.AnneeCarrieres, "Autres", (int)ERegimeEnfant.IEG) || HasAtLeastOneAnneeCarriere(hypothese.AnneeCarrieres, "ETRANGER", (int)ERegimeEnfant.ETRANGER_AUTRES)).ToString()));
            // The AVPF and MATERNITE flags look at all years, while the quarter totals for the
            // same acronyms, computed above, count only years up to the start year. A future-only
            // AVPF year therefore gives True here but 0 quarters.
            hasResult = hypothese.AnneeCarrieres.Any(ac => ac.Regime?.Acronyme == "AVPF");
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_AF_AVPF, hasResult.ToString()));
            hasResult = hypothese.AnneeCarrieres.Any(ac => ac.Regime?.Acronyme == "MATERNITE");
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_RG_MATERNITE, hasResult.ToString()));

            // This averages yearly income over the kept RG years; for example, 30000 and 40000
            // give 35000. The Average overload depends on the type of RevenusAnnuel: the nullable
            // overload returns null when no year matches, while the plain double overload throws
            // on an empty sequence. ToString follows the current culture's number format.
            double? revenuMoyenSalarieAnnuel = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "RG").Average(ac => ac.RevenusAnnuel);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_INDEPENDANT_RCM_MOYEN_SALARIE_RG, revenuMoyenSalarieAnnuel.ToString()));

            double? revenuMoyenSalarieAnnuelSSIARTiste = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "SSIART").Average(ac => ac.RevenusAnnuel);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_INDEPENDANT_RCM_SALARIE_NONCAGRI_SSIAR, revenuMoyenSalarieAnnuelSSIARTiste.ToString()));

            // Merchant years under SSICO and MICROSSI are averaged together as one pool, not as
            // two separate means.
            double? revenuMoyenSalarieAnnuelCommercant = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "SSICO" || ac.Regime.Acronyme == "MICROSSI").Average(ac => ac.RevenusAnnuel);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_INDEPENDANT_RCM_SALARIE_COMMERCANT, revenuMoyenSalarieAnnuelCommercant.ToString()));

            double? revenuMoyenSalarieAnnuelSA_MSA = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "SA_MSA").Average(ac => ac.RevenusAnnuel);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_INDEPENDANT_RCM_SALARIE_AGRICOLE, revenuMoyenSalarieAnnuelSA_MSA.ToString()));

            // Both CARCDSF variants feed one average.
            double? revenuMoyenSalarieAnnuelCARCDSF = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "CARCDSF-CD" || ac.Regime.Acronyme == "CARCDSF-SF").Average(ac => ac.RevenusAnnuel);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_INDEPENDANT_RCM_INDEPENDANT_6, revenuMoyenSalarieAnnuelCARCDSF.ToString()));

            double? revenuMoyenSalarieAnnuelCARMF = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "CARMF").Average(ac => ac.RevenusAnnuel);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_INDEPENDANT_RCM_INDEPENDANT_1, revenuMoyenSalarieAnnuelCARMF.ToString()));

            double? revenuMoyenSalarieAnnuelCARPIMKO = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "CARPIMKO").Average(ac => ac.RevenusAnnuel);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_INDEPENDANT_RCM_INDEPENDANT_2, revenuMoyenSalarieAnnuelCARPIMKO.ToString()));

            double? revenuMoyenSalarieAnnuelCARPV = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "CARPV").Average(ac => ac.RevenusAnnuel);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_INDEPENDANT_RCM_INDEPENDANT_4, revenuMoyenSalarieAnnuelCARPV.ToString()));

            double? revenuMoyenSalarieAnnuelCAVAMAC = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "CAVAMAC").Average(ac => ac.RevenusAnnuel);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_INDEPENDANT_RCM_INDEPENDANT_5, revenuMoyenSalarieAnnuelCAVAMAC.ToString()));

            double? revenuMoyenSalarieAnnuelCAVEC = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "CAVEC").Average(ac => ac.RevenusAnnuel);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_INDEPENDANT_RCM_INDEPENDANT_7, revenuMoyenSalarieAnnuelCAVEC.ToString()));

            double? revenuMoyenSalarieAnnuelCAVOM = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "CAVOM").Average(ac => ac.RevenusAnnuel);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_INDEPENDANT_RCM_INDEPENDANT_8, revenuMoyenSalarieAnnuelCAVOM.ToString()));

            double? revenuMoyenSalarieAnnuelCAVP = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "CAVP").Average(ac => ac.RevenusAnnuel);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_INDEPENDANT_RCM_INDEPENDANT_9, revenuMoyenSalarieAnnuelCAVP.ToString()));

            // CIPAV and MICROCIPAV years are pooled into one average, matching the shared
            // membership flag.
            double? revenuMoyenSalarieAnnuelCIPAV = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "CIPAV" || ac.Regime.Acronyme == "MICROCIPAV").Average(ac => ac.RevenusAnnuel);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_INDEPENDANT_RCM_INDEPENDANT_3, revenuMoyenSalarieAnnuelCIPAV.ToString()));

            double? revenuMoyenSalarieAnnuelCNBF = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "CNBF").Average(ac => ac.RevenusAnnuel);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_INDEPENDANT_RCM_INDEPENDANT_CNBF, revenuMoyenSalarieAnnuelCNBF.ToString()));

            double? revenuMoyenSalarieAnnuelCPRN = anneeCarrieres.Where(ac => ac.Regime.Acronyme == "CPRN").Average(ac => ac.RevenusAnnuel);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_INDEPENDANT_RCM_INDEPENDANT_CPRN, revenuMoyenSalarieAnnuelCPRN.ToString()));

            // The year selection here comes from ConditionMSA instead of an acronym test.
            double? revenuMoyenSalarieAnnuelMSA = anneeCarrieres.Where(ac => ConditionMSA(ac)).Average(ac => ac.RevenusAnnuel);
            reponses.Add(new ReponseHypothese((int)ValeurConstanteTheme.QUESTION_INDEPENDANT_RCM_SALARIE_MSA, revenuMoyenSalarieAnnuelMSA.ToString()));

            // The merge below runs when any one of the three earlier answers is absent from the
            // scenario or has a null Valeur. It is skipped only when all three are present with a
            // value.
            if (hypothese?.Reponses?.FirstOrDefault(rep => rep.CodeQuestion == (long)ERegimesTheme.AFFILIE_VOLONTAIREMENT_MEDECINS)?.Valeur == null
                || hypothese?.Reponses?.FirstOrDefault(rep => rep.CodeQuestion == (int)ERegimesTheme.RATTACHE_INDEPENDANTS_MEDECINS)?.Valeur == null
                || hypothese?.Reponses?.FirstOrDefault(rep => rep.CodeQuestion == (int)ValeurConstanteTheme.CODE_QUESTION_INDEPENDANT_POLUI_SEL)?.Valeur == null)
            {
                // As with the merges above, the helper's answers come first and replace any
                // existing answer the comparer treats as equal.
                reponses = AddReponsesNbretrimestresLacunairesPourRachat(carrierePassee, hypothese.Reponses?.ToList() ?? new List<ReponseHypothese>()).Union(reponses, comparer).ToList();
            }

            // The list holds the last merged helper's answers first, followed by the surviving
            // earlier answers in their original order.
            return reponses;
        }
    }
}
