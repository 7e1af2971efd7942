/*
 * Shared numeric and string codes for the director status and pay study: company-type and
 * tax-regime ids, screen codes, questionnaire question codes and result-line codes. The values
 * serve as keys matched against ids, enum values and stored codes, so a value should only change
 * together with whatever it is matched against.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Helpers.STATUTREM
{
    public static class StatutRemConstants
    {
        /// <summary>
        /// Same number as TypeEntreprise.EI_IR, and the next constant (17) matches
        /// TypeEntreprise.EI_IS, so casting one of these ids to the enum gives the matching company
        /// type.
        /// </summary>
        public const int ID_EI_IR_16 = 16;
        public const int ID_EI_IS_17 = 17;
        public const int ID_LISTE_REGIME_AFFILIATION_4 = 4;
        public const int CODE_LISTE_REGIME_RETRAITE_TNS_MSA = 28;    // RETRTNSMSA
        public const string BRANCHE_MSA = "MSA";
        public const string BRANCHE_AUTRES = "AUTRES";

        /// <summary>
        /// Equal to EREGIME_FISCAUX.IS and EREGIME_FISCAUX.IR respectively, so both sets must stay
        /// in step.
        /// </summary>
        public const int ID_REGIME_FISCAL_IS_1 = 1;
        public const int ID_REGIME_FISCAL_IR_2 = 2;

        /// <summary>
        /// Screen codes are plain strings whose prefix casing varies (StatutREM_ versus
        /// StatutRem_). Default string equality is case-sensitive, so each code must be copied
        /// exactly as written.
        /// </summary>
        public const string CODE_ECRAN_STATUT_DIRIGEANT = "StatutREM_StatutDir";
        public const string CODE_ECRAN_COTISATION_DIRIGENT = "StatutREM_CotDir";
        public const string CODE_ECRAN_FISCALITE_DIRIGENT = "StatutRem_FiscDir";
        public const string CODE_ECRAN_ENTREPRISE_ET_FISCALITE = "StatutREM_EntEtFiscalite";

        public const string CODE_ECRAN_RECONSTITUTION_ENVELOPPE = "StatutREM_RecEnv";
        public const string CODE_ECRAN_SYNTHESE = "StatutRem_Synthese";

        #region REMUNERATION DES RIGEANTS

        /// <summary>
        /// Screen codes for the three pay views: the current situation, a compared situation, and a
        /// compared and optimised situation.
        /// </summary>
        public const string CODE_ECRAN_SITUATION_ACTUELLE_REMU = "StatutREM_RemuDir_SituationActuelle";
        public const string CODE_ECRAN_SITUATION_COMPAREE_REMU = "StatutREM_RemuDir_SituationComparee";
        public const string CODE_ECRAN_SITUATION_COMPAREE_OPTIMISEE_REMU = "StatutREM_RemuDir_SituationCompareeOptimisee";

        #endregion REMUNERATION DES RIGEANTS

        #region ARBRE SIMPLIFIE
        /// <summary>
        /// Question codes for the simplified-tree screen. Being int, they pass directly to
        /// IReponseRepository.GetReponse and widen implicitly to the long parameter of
        /// IQuestionRepository.GetQuestion.
        /// </summary>
        public const string NOM_ECRAN_ARBRE_SIMPLIFIE = "QuestionArbreSimplifie";
        public const int CODE_QUESTION_FORME_JURIDIQUE_36 = 36;
        public const int CODE_QUESTION_REGIME_AFFILIATION_145 = 145;
        public const int CODE_QUESTION_STATUT_SOCIAL_146 = 146;
        public const int CODE_QUESTION_CAISSE_TNS_668 = 668;
        public const int CODE_QUESTION_SALAIRE_SALARIE_632 = 632;
        public const int CODE_QUESTION_REMUNERATION_TNS_625 = 625;
        public const int CODE_QUESTION_MONTANT_EXPLOITANT_1981 = 1981;
        public const int CODE_QUESTION_MONTANT_SELARL_1995 = 1995;
        public const int CODE_QUESTION_PARTS_SA_472 = 472;
        public const int CODE_QUESTION_PARTS_EURL_SELARLU_473 = 473;
        public const int CODE_QUESTION_PARTS_Mino_SARL_474 = 474;
        public const int CODE_QUESTION_PARTS_SARL_1966 = 1966;
        public const int CODE_QUESTION_PARTS_CONJOINT_985 = 985;
        public const int CODE_QUESTION_PARTS_ENFANT_986 = 986;
        public const int CODE_QUESTION_PARTS_CONJOINT_ET_ENFANTS_1978 = 1978;
        public const int CODE_QUESTION_PARTS_FOYER_FISCAL_673 = 673;
        public const int CODE_QUESTION_CONJOINT_TNS_STE_984 = 984;
        public const int CODE_QUESTION_DISTRIBUTION_BENEFICE_450 = 450;
        public const int CODE_QUESTION_AUTRES_ACTIVITES_630 = 630;
        public const int CODE_QUESTION_REVENUS_NON_PRO_631 = 631;
        public const int CODE_QUESTION_RAP_479 = 479;
        public const int CODE_QUESTION_COTISATIONS_FACULTATIVES_647 = 647;
        public const int CODE_QUESTION_COTISATIONS_506 = 506;
        public const int CODE_QUESTION_COTISATIONS_963 = 963;
        public const int CODE_QUESTION_COTISATIONS_660 = 660;
        public const int CODE_QUESTION_REGIME_FISCAL_1429 = 1429;
        public const int CODE_QUESTION_COGERANCE_1968 = 1968;
        public const int CODE_QUESTION_OUTIL_SSD_687 = 687;
        public const int CODE_QUESTION_TAUX_ACCIDENTS_TRAVAIL_562 = 562;
        public const int CODE_QUESTION_TAUX_VERSEMENT_TRANSPORTS_563 = 563;
        #endregion

        #region Rubriques
        /// <summary>
        /// Result-line codes for available income, quarters, virtual rights, daily allowances,
        /// invalidity and death capital. All of them fit in int, the largest being 547543.
        /// </summary>
        public const int CODE_RUBRIQUE_REVENU_DISPONIBLE = 2234;
        public const int CODE_RUBRIQUE_NB_TRIMESTRES = 547539;
        public const int CODE_RUBRIQUE_DROITS_VIRTUELS_ACQUIS = 547543;
        public const int CODE_RUBRIQUE_IJ_3JOURS = 547305;
        public const int CODE_RUBRIQUE_IJ_90JOURS = 547312;
        public const int CODE_RUBRIQUE_INVALIDITE_PARTIELLE = 547419;
        public const int CODE_RUBRIQUE_INVALIDITE_TOTALE = 547397;
        public const int CODE_RUBRIQUE_CAPITAL_DECES = 547469;
        #endregion Rubriques
    }
}
