/*
 * Gathers the fixed codes that the rest of the application compares against, as int constants,
 * string constants and enums. Int and string consts are copied into every use site at compile
 * time, so changing one means rebuilding the code that uses it. Enum members here carry no
 * explicit values, so each takes its position in the list, starting at 0, and inserting or moving
 * a member shifts every number after it. The same int can mean different things in different
 * classes: 1 appears in QuestionId, QuestionConstants, RubConstant and StatutRemConstant, so a
 * bare number does not say which table it belongs to.
 */
namespace TortaTix.Wpf
{
    // Codes de questions, de rubriques et de régimes lus par l'application (référentiel de la base et de l'API).
    // Seuls les numéros que le nom porte (QuestionId ...Q632) et le maximum de 4 trimestres par an viennent du code ;
    // les autres suivent l'ordre de déclaration.

    /// <summary>Codes des questions des écrans STATUTREM.</summary>
    public static class QuestionId
    {
        /// <summary>
        /// Values are distinct but not in declaration order: 4 comes after 632, and 1995 sits
        /// between 4 and 5.
        /// </summary>
        public const int FormeJuridiqueCompare = 1;
        public const int RegimeAffiliationTns = 2;
        public const int RegimeFiscalCompare = 3;
        /// <summary>
        /// In the three members with a Q suffix, the suffix equals the value (625, 632, 1995).
        /// </summary>
        public const int MontantRemunerationBrutSc1Q625 = 625;
        public const int MontantRemunerationNetSc1Q632 = 632;
        public const int MontantDividendesBrutTns = 4;
        public const int MontantRemunerationBrutSc1Q1995 = 1995;
        public const int PartsSocialesDetenuesParChef = 5;
        public const int PartSalarieDansCapital = 6;
        /// <summary>
        /// FormeJuridiqueCompareRIS has its own code, 7, separate from FormeJuridiqueCompare at 1,
        /// so the two are not interchangeable.
        /// </summary>
        public const int FormeJuridiqueCompareRIS = 7;
    }

    /// <summary>Codes des questions du thème retraite envoyées au calcul.</summary>
    public enum ValeurConstanteTheme
    {
        /// <summary>
        /// The first member is 0 and each following member adds one, down to
        /// CODE_QUESTION_INDEPENDANT_POLUI_SEL at 49.
        /// </summary>
        QUESTION_J_AI_CHOISI_UN_AGE_DE_DEPART_ANTICIPE,
        QUESTION_SOUHAIT_MINTEGRER_LES_POINTS_RETRAITE_COMPLEMENTAIRE_EN_REPONSE_DE_RECUPERATION,
        QUESTION_SOUHAITEZ_VOUS_QUE_JUTILISE_UNIQUEMENT_LES_DONNEES_DE_MA_CARRIERE_MODIFIABLES,
        QUESTION_QUEL_EST_MON_PREMIER_REGIME_DE_CARRIERE,
        QUESTION_AF_PENDANT_PERIODES_CHOMAGE,
        QUESTION_AF_DUREE_DU_TRAVAIL,
        QUESTION_AF_TEMPS_PARTIEL,
        QUESTION_AF_MADELIN,
        QUESTION_AF_TRIMESTRES_DE_CHOMAGE,
        QUESTION_AF_TRIMESTRES_D_INVALIDITE,
        QUESTION_AF_TRIMESTRES_DE_MALADIE,
        QUESTION_AF_TRIMESTRES_DE_MATERNITE,
        QUESTION_AF_TRIMESTRES_RACHETES,
        QUESTION_PERI_MICROSSI_QUEL_EST_MON_NOMBRE_DE_TRIMESTRES_VALIDES,
        QUESTION_PERI_MICROCIPAV_QUEL_EST_MON_NOMBRE_DE_TRIMESTRES_VALIDES,
        QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUS_RATTACHE,
        QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUS_RATTACHE_ARTISAN,
        QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUS_RATTACHE_COMMERCANT,
        /// <summary>
        /// The digit in a member's name is not its position: INDEPENDANT_6 here is 18 while
        /// INDEPENDANT_1 just below is 19, and INDEPENDANT_3 comes after INDEPENDANT_9.
        /// </summary>
        QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUS_RATTACHE_INDEPENDANT_6,
        QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_1,
        QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_2,
        QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_4,
        QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_5,
        QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_7,
        QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_8,
        QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_9,
        QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_3,
        QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_CNBF,
        QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_CPRN,
        QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_ENSEIGNANT,
        QUESTION_A_QUELLE_CAISSE_DE_RETRAITE_DE_BASE_ETES_VOUSS_RATTACHE_INDEPENDANT_AUTRES,
        QUESTION_AF_AVPF,
        QUESTION_RG_MATERNITE,
        QUESTION_INDEPENDANT_RCM_MOYEN_SALARIE_RG,
        QUESTION_INDEPENDANT_RCM_SALARIE_NONCAGRI_SSIAR,
        QUESTION_INDEPENDANT_RCM_SALARIE_COMMERCANT,
        QUESTION_INDEPENDANT_RCM_SALARIE_AGRICOLE,
        /// <summary>
        /// The same ordering holds in this series: INDEPENDANT_6 is 37 and INDEPENDANT_1 is 38.
        /// </summary>
        QUESTION_INDEPENDANT_RCM_INDEPENDANT_6,
        QUESTION_INDEPENDANT_RCM_INDEPENDANT_1,
        QUESTION_INDEPENDANT_RCM_INDEPENDANT_2,
        QUESTION_INDEPENDANT_RCM_INDEPENDANT_4,
        QUESTION_INDEPENDANT_RCM_INDEPENDANT_5,
        QUESTION_INDEPENDANT_RCM_INDEPENDANT_7,
        QUESTION_INDEPENDANT_RCM_INDEPENDANT_8,
        QUESTION_INDEPENDANT_RCM_INDEPENDANT_9,
        QUESTION_INDEPENDANT_RCM_INDEPENDANT_3,
        QUESTION_INDEPENDANT_RCM_INDEPENDANT_CNBF,
        QUESTION_INDEPENDANT_RCM_INDEPENDANT_CPRN,
        /// <summary>
        /// SALARIE_MSA is 48, after the INDEPENDANT series, not next to the other SALARIE members
        /// at 34 to 36.
        /// </summary>
        QUESTION_INDEPENDANT_RCM_SALARIE_MSA,
        /// <summary>
        /// This is the only member with the CODE_ prefix, and its value is 49.
        /// </summary>
        CODE_QUESTION_INDEPENDANT_POLUI_SEL,
    }

    /// <summary>Codes des rubriques du calcul retraite.</summary>
    public enum ERubriquesRetraite
    {
        /// <summary>
        /// Members run from 0 here to 11 for RRC_DATE_PREMIERE_LIQUIDATION_SANS_CER. Question-style
        /// names such as QUESTION_RUPTURE_CONVENTIONNELLE (3) belong to this enum, not to
        /// ValeurConstanteTheme.
        /// </summary>
        RRC_FUTURE_ESTIMATION_SALAIRE,
        RRC_DATE_PREMIERE_LIQ_CER_RSA,
        RRC_DATE_PREMIERE_LIQ_CER,
        QUESTION_RUPTURE_CONVENTIONNELLE,
        DOSSIER_CER,
        EST_TNS,
        QUESTION_AUTRE_REGIME,
        RRC_DATE_PREMIERE_LIQ_CER_CET,
        RRC_DATE_PREMIERE_LIQ_CER_5_ANS,
        RRC_DATE_PREMIERE_LIQ_RGBASE_CA_CER_CALCULEE_SANS_CER,
        RRC_CA_CER,
        RRC_DATE_PREMIERE_LIQUIDATION_SANS_CER,
    }

    /// <summary>Régimes enfants (identifiants de régime de rattachement).</summary>
    public enum ERegimeEnfant
    {
        /// <summary>
        /// RG is 0, which is also default(ERegimeEnfant), so a field of this type that was never
        /// set reads as RG. Its name equals RegimeAcronymeConstants.RegimeRetraiteGeneral, so
        /// RG.ToString() gives the same text. The list ends with IEG at 24 and ETRANGER_AUTRES at
        /// 25.
        /// </summary>
        RG,
        SA_MARITIMES,
        MCC,
        MICROSSI,
        CARCDSF,
        CARCDSF_SF,
        CARMF,
        CARPIMKO,
        CARPV,
        CAVAMAC,
        CAVEC,
        CAVOM,
        CAVP,
        CIPAV,
        /// <summary>
        /// MICROCIPAV is 14, and its ToString() gives the same text as SACOSOC.MICROCIPAV.
        /// </summary>
        MICROCIPAV,
        CNBF,
        CPRN,
        MSA_AG,
        MSA_JR,
        MSA_EL,
        MSA_SYL,
        MSA_PRO,
        MSA_ME,
        MSA_CB,
        IEG,
        ETRANGER_AUTRES,
    }

    /// <summary>Rubriques communes des outils de calcul.</summary>
    public enum OutilCalCommonRubriques
    {
        /// <summary>
        /// Values run 0 to 15 in list order, from TRIMFUTURSALARIE to DUREEASSRETENUE.
        /// </summary>
        TRIMFUTURSALARIE,
        TRIMFUTURARTISAN,
        TRIMFUTURCOMMERCANT,
        TRIMFUTURLIBERAL,
        TRIMFUTURIRCANTEC,
        TRIMFUTUREXPLAGRICOLE,
        COTISSALFUTURESSALARIE,
        COTISSALFUTURAGIRCCEXT,
        COTISSALFUTURAGIRCCCONT,
        TOTAUXASVCOTISANTS,
        RFFUTURCOTISANT,
        AFFICHASV,
        AHNBTRIMSTAGESASSAD,
        ASSIMILNBTRIM,
        DUREEASSCOMMUN,
        DUREEASSRETENUE,
    }

    /// <summary>Identifiants de régimes.</summary>
    public enum EIdRegime
    {
        /// <summary>
        /// AGIRC is 0, ARRCO 1, RCI 2 and RSI 3.
        /// </summary>
        AGIRC,
        ARRCO,
        RCI,
        RSI,
    }

    /// <summary>Codes de questions.</summary>
    public enum ECodeQuestion
    {
        /// <summary>
        /// FUTURE_ESTIMATION_SALAIRE is 0, as is ERubriquesRetraite.RRC_FUTURE_ESTIMATION_SALAIRE.
        /// The enums are distinct types, so the compiler refuses one where the other is expected
        /// unless there is a cast.
        /// </summary>
        FUTURE_ESTIMATION_SALAIRE,
        ETUDE_REQUERANT_INAPTITUDE,
        ETUDE_CONJOINT_INAPTITUDE,
        TYPE_REGIME_RETRAITE_CER,
    }

    /// <summary>Questions de rattachement aux régimes.</summary>
    public enum ERegimesTheme
    {
        AFFILIE_VOLONTAIREMENT_MEDECINS,
        RATTACHE_INDEPENDANTS_MEDECINS,
    }

    /// <summary>Identifiants des régimes de base.</summary>
    public enum ERegimeRetraiteBase
    {
        /// <summary>
        /// The names contain an accented letter, so ToString returns non-ASCII text, and any text
        /// comparison must keep the accent.
        /// </summary>
        Base_du_privé,
        Base_du_privé_forcé,
    }

    /// <summary>Catégories d'écrans de questions.</summary>
    public enum ECategoriesEcranQuestion
    {
        /// <summary>
        /// BR is 0, which is the default value of this type.
        /// </summary>
        BR,
        INFOSTNS,
    }

    /// <summary>Rubriques de résultat retraite.</summary>
    public enum EnumRubriqueRetraite
    {
        /// <summary>
        /// With a single member at 0, every value of this type that was never set equals
        /// TOTAL_TRIM_VALIDES.
        /// </summary>
        TOTAL_TRIM_VALIDES,
    }

    /// <summary>Onglets de la page de connexion.</summary>
    public enum ESousPages
    {
        /// <summary>
        /// Login is 0, so a default ESousPages value selects Login.
        /// </summary>
        Login,
        Support,
    }

    /// <summary>Acronymes des régimes MSA et micro-entrepreneurs.</summary>
    public static class SACOSOC
    {
        /// <summary>
        /// Each string equals its own constant name, so nameof(SACOSOC.MSA) and SACOSOC.MSA give
        /// the same text.
        /// </summary>
        public const string MSA = "MSA";
        public const string MSA_CES = "MSA_CES";
        public const string MSA_AF = "MSA_AF";
        public const string MSA_AF1821 = "MSA_AF1821";
        public const string MSA_CC_P = "MSA_CC_P";
        public const string MSA_CC_S = "MSA_CC_S";
        public const string MICROCIPAV = "MICROCIPAV";
    }

    /// <summary>Constantes du calcul des trimestres.</summary>
    public static class EFConstantes
    {
        /// <summary>
        /// A year holds four quarters, so a quarter count over N years can reach at most 4 × N, for
        /// example 40 for 10 years.
        /// </summary>
        public const int MAX_TRIMESTRE_PAR_ANNEE = 4;
    }

    /// <summary>Codes des questions de l'hypothèse.</summary>
    public static class QuestionConstants
    {
        /// <summary>
        /// Codes 1 to 6 follow declaration order and overlap QuestionId values 1 to 6, so keep each
        /// code paired with its class.
        /// </summary>
        public const int Hypothese_DebutHypothese = 1;
        public const int Hypothese_TauxPlein = 2;
        public const int Hypothese_FinHypothese = 3;
        public const int Hypothese_CarriereCivil = 4;
        public const int Hypothese_CarriereCouranteConcerneCaisse = 5;
        public const int Hypothese_NomRegimeCarriereCourante = 6;
    }

    /// <summary>Rubriques STATUTREM.</summary>
    public static class RubConstant
    {
        public const int REVENU_DISPONIBLE = 1;
        public const int DIVIDENDE = 2;
    }

    /// <summary>Acronymes de régimes.</summary>
    public static class RegimeAcronymeConstants
    {
        /// <summary>
        /// "RG" matches the member name ERegimeEnfant.RG, while the second value is simply its own
        /// constant name.
        /// </summary>
        public const string RegimeRetraiteGeneral = "RG";
        public const string RegimeIndustrieCulturelleSF = "RegimeIndustrieCulturelleSF";
    }

    /// <summary>Clés des données de référence STATUTREM.</summary>
    public static class StatutRemConstant
    {
        public const int PASS = 1;
    }
}

namespace TortaTix.Commun
{
    /// <summary>
    /// Constants sit in nested static classes, so callers write
    /// CommunConstante.Question.NB_ANNEES_EXPLOITANT. Code in TortaTix.Wpf must import or qualify
    /// the TortaTix.Commun namespace to reach them.
    /// </summary>
    public static class CommunConstante
    {
        /// <summary>Codes des questions du calcul retraite.</summary>
        public static class Question
        {
            /// <summary>
            /// Codes run from 1 to 26 without gaps, in declaration order.
            /// </summary>
            public const int IRCANTEC_NB_POINTS_PASSE = 1;
            public const int IRCANTEC_RG_TRIMESTRES_PASSES_ESTIMES = 2;
            public const int NB_ANNEES_EXPLOITANT = 3;
            public const int WEBOKAGE_MSA_NBRE_ANNEES = 4;
            public const int LEGACY_MSA_REGIME_PRINCIPAL = 5;
            public const int WEBOKAGE_RG_FUTUR_NBRE_TRIMESTRES = 6;
            public const int WEBOKAGE_RSI_FUTUR_NBRE_TRIMESTRES = 7;
            public const int WEBOKAGE_RSI_FUTUR_ART_NBRE_TRIMESTRES = 8;
            public const int WEBOKAGE_RSI_FUTUR_IND_NBRE_TRIMESTRES = 9;
            public const int WEBOKAGE_AUTRE_CS_NBRE_TRIMESTRES = 10;
            public const int WEBOKAGE_RG_COTISES_FUTUR_NBRE_TRIMESTRES = 11;
            public const int WEBOKAGE_RSI_COTISES_FUTUR_NBRE_TRIMESTRES = 12;
            public const int WEBOKAGE_RSI_IND_COTISES_FUTUR_NBRE_TRIMESTRES = 13;
            public const int WEBOKAGE_RSI_ART_COTISES_FUTUR_NBRE_TRIMESTRES = 14;
            public const int WEBOKAGE_CAVAMAC_COTISES_FUTUR_NBRE_TRIMESTRES = 15;
            public const int WEBOKAGE_CIPAV_COTISES_FUTUR_NBRE_TRIMESTRES = 16;
            public const int WEBOKAGE_CARPIMKO_COTISES_FUTUR_NBRE_TRIMESTRES = 17;
            public const int WEBOKAGE_CNBF_COTISES_FUTUR_NBRE_TRIMESTRES = 18;
            public const int WEBOKAGE_CARCDSF_COTISES_FUTUR_NBRE_TRIMESTRES = 19;
            public const int WEBOKAGE_CAVEC_COTISES_FUTUR_NBRE_TRIMESTRES = 20;
            public const int WEBOKAGE_CARMF_COTISES_FUTUR_NBRE_TRIMESTRES = 21;
            public const int WEBOKAGE_CAVOM_COTISES_FUTUR_NBRE_TRIMESTRES = 22;
            public const int WEBOKAGE_CPRN_COTISES_FUTUR_NBRE_TRIMESTRES = 23;
            public const int WEBOKAGE_CAVP_COTISES_FUTUR_NBRE_TRIMESTRES = 24;
            public const int WEBOKAGE_CARPV_COTISES_FUTUR_NBRE_TRIMESTRES = 25;
            public const int WEBOKAGE_AUTRES_REGIMES_COTISES_FUTUR_NBRE_TRIMESTRES = 26;
        }

        /// <summary>Régimes MSA transmis au calcul.</summary>
        public static class MapMsaEnum
        {
            /// <summary>
            /// As in SACOSOC, each value is its constant's name.
            /// </summary>
            public const string MSA_REGIME_GENERAL = "MSA_REGIME_GENERAL";
            public const string MSA_COLLABORATEUR_EXPLOITATION = "MSA_COLLABORATEUR_EXPLOITATION";
            public const string MSA_EXPLOITATION_FORESTIERE = "MSA_EXPLOITATION_FORESTIERE";
            public const string MSA_PROPRIO_EXPLOITATION_AGRICOLE = "MSA_PROPRIO_EXPLOITATION_AGRICOLE";
            public const string MSA_CO_EXPLOIT_AGRICOLE = "MSA_CO_EXPLOIT_AGRICOLE";
        }
    }
}
