/*
 * Defines shared enumerations, most with explicit numbers, so a member's value does not depend on
 * where it is declared. Labels mostly come from DataAnnotations Display descriptions, while
 * Monnaies uses Extensions.Display with extra label fields. Two enumerations are [Flags] and
 * define named combinations of their bits.
 */
using System;

using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Xml.Serialization;
using Welvovo.FontWelvovo;

namespace Welvovo.Model.Entity
{
    /// <summary>
    /// Mr and Mme share numbers with Homme and Femme in EGenre (2 and 1), so a cast between the two
    /// maps Mr to Homme and Mme to Femme; neither has a member for 0, which is the default value.
    /// </summary>
    public enum ETitre : short
    {
        [Display(Description = "Monsieur")]
        Mr = 2,

        [Display(Description = "Madame")]
        Mme = 1,
    }


    public enum EGenre : short
    {
        Homme = 2,
        Femme = 1,
    }

    /// <summary>
    /// Numbering starts at 1, so default(ESituationMatrimoniale) is 0 and matches no member.
    /// </summary>
    public enum ESituationMatrimoniale
    {
        [Display(Description = "Célibataire")]
        Seul = 1,
        [Display(Description = "Marié(e)")]
        Marié = 2,
        [Display(Description = "Pacsé(e)")]
        Pacsé = 3,
        [Display(Description = "Divorcé(e)")]
        Divorcé = 4,
        [Display(Description = "Veuf(ve)")]
        Veuf = 5
    }

    public enum ELogiciel
    {
        /// <summary>
        /// None is 0 and so the default; members without Display, such as RetraiteExpress, ERE and
        /// JT, carry no description.
        /// </summary>
        None = 0,
        [Display(Description = "Stratégie Retraite")]
        StrategieRetraite = 1,

        RetraiteExpress = 2,

        [Display(Description = "Stratégie de rémunération")]
        StrategieRemuneration = 3,

        [Display(Description = "Statut Social du Dirigeant")]
        StatutDirigeant = 4,

        StatutConjoint = 5,

        [Display(Description = "Bonus du Dirigeant")]
        Bonus = 6,

        ERE = 7,

        [Display(Description = "Audit Prévoyance")]
        AuditPrevoyance = 8,    

        [Display(Description = "Guide de la Protection Sociale")]
        Gps = 9,

        [Display(Description = "Alertes Infos Previssima")]
        AlertesInfosPrevissima = 10,

        [Display(Description = "Annuaie Previssima")]
        AnnuairePrevissima = 11,

        [Display(Description = "Club Welvovo")]
        LeClub = 12,

        [Display(Description = "Kit de commercialisation Retraite")]
        KitCoRetraite = 13,

        [Display(Description = "Kit de commercialisation Rémunération")]
        KitCoRemuneration = 14,

        [Display(Description = "Kit de commercialisation Statut du dirigeant")]
        KitCoDirigeant = 15,

        [Display(Description = "Kit de commercialisation Statut du conjoint")]
        KitCoConjoint = 16,

        [Display(Description = "Kit de réunion")]
        KitReunion = 17,

        JT = 18,

        [Display(Description = "Argumentaires commerciaux Retraite")]
        ArgusCoRetraite = 19,

        [Display(Description = "Argumentaires commerciaux Audit Prévoyance")]
        ArgusCoAuditPrevoyance = 20,

        [Display(Description = "Zoom Carrière")]
        ZoomCarriere = 21,

        [Display(Description = "Api Retraite")]
        ApiRetraite = 22,

        [Display(Description = "Api Audit Prévpyance")]
        ApiAuditPrevoyance = 23,

        [Display(Description = "Api Stratégie de rémunération")]
        ApiRemuneration = 24,

        [Display(Description = "Api Statut du dirigeant")]
        ApiStatutDuDirigeant = 25,

        [Display(Description = "StatutRém")]
        StatutRem = 26,

        [Display(Description = "Catalogue de webinaires")]
        CatalogueWebinaires = 27

    };

    /// <summary>
    /// Besides Description, each member sets LibelleRIS, and EUR also sets LibelleRISAlt; Inconnue
    /// is 0 and so the default.
    /// </summary>
    public enum Monnaies : short
    {
        [Extensions.Display(Description = "?", LibelleRIS = "")]
        Inconnue = 0,

        [Extensions.Display(Description = "Franc", LibelleRIS = "FRF")]
        FRF = 1,

        [Extensions.Display(Description = "Euro", LibelleRIS = "€", LibelleRISAlt = "EUR")]
        EUR = 2
    };

    public enum ETypesDeDocument
    {
        /// <summary>
        /// TypeInconnu is 0, so an unset value reads as unknown.
        /// </summary>
        TypeInconnu = 0,
        TypeWordComp = 1,
        TypePdfComp = 2,
        TypeRtfComp = 3,
        TypeExcel = 4,
        TypeCsv = 5,
        TypeHtmlComp = 6,
    };

    /// <summary>
    /// Values 1, 2, 4 and 8 are single bits, but without [Flags] ToString of a combined value
    /// prints the number rather than member names; Indetermine (0) is the default.
    /// </summary>
    public enum EContrainteRemuneration : short
    {
        Indetermine = 0,

        [Display(Description = "smic/h")]
        _600SmicH = 1,

        [Display(Description = "PASS")]
        PASS = 2,

        [Display(Description = "Choix libre")]
        ChoixLibre = 4,

        [Display(Description = "Iso coût")]
        IsoCout = 8

    }

    /// <summary>
    /// Values are 1, 2 and 4; Complète is its own member, not the sum of Passée and Future.
    /// </summary>
    public enum ETypeCarriere : short
    {
        Passée = 1,
        Future = 2,
        Complète = 4,
        RevenusAnnuels = 8
    }

    [Flags]
    public enum ETypeTrimestres : short
    {
        None = 0,
        Cotisés = 1,
        Assimilés = 2,
        Equivalents = 4,
        /// <summary>
        /// Acquis is 1+2 = 3 and All is 1+2+4 = 7, so HasFlag(Cotisés) is true for both, while
        /// Equivalents is set only in All.
        /// </summary>
        Acquis = Cotisés + Assimilés,
        All = Cotisés + Assimilés + Equivalents
    }

    [Flags]
    public enum EGroupeRegimes : short
    {
        [Display(Description = "")]
        None = 0,

        [Display(Description = "")]
        Reg_Aligné = 1,

        [Display(Description = "")]
        Reg_PL = 2,

        [Display(Description = "")]
        Reg_MSA = 4,

        [Display(Description = "")]
        Reg_Autres = 8,//SSI,SSA,CAVIMAC,CNBF

        [Display(Description = "Autres situations")]
        Divers = 16,

        /// <summary>
        /// Default is Divers + Reg_Aligné + Reg_Autres = 16+1+8 = 25, leaving out Reg_PL and
        /// Reg_MSA.
        /// </summary>
        Default =Divers+Reg_Aligné+Reg_Autres,

        /// <summary>
        /// TousSaufDivers is 1+2+4+8 = 15; each EtSpeciaux value pairs one group with Reg_Autres,
        /// e.g. LuraEtSpeciaux = 1+8 = 9, PLEtSpeciaux = 10, MsaEtSpeciaux = 12.
        /// </summary>
        TousSaufDivers = Reg_Aligné + Reg_PL + Reg_MSA + Reg_Autres,
        LuraEtSpeciaux = Reg_Aligné+Reg_Autres,
        PLEtSpeciaux = Reg_PL + Reg_Autres,
        MsaEtSpeciaux = Reg_MSA+ Reg_Autres,

        /// <summary>
        /// All is 31 with every bit set, equal to TousSaufDivers | Divers.
        /// </summary>
        [Display(Description = "Tous")]
        All = Divers + Reg_Aligné + Reg_PL + Reg_MSA + Reg_Autres
    }

    public enum ETypeRubrique : short
    {
        Principale = 1,
        Annexe = 2
    }

    /// <summary>
    /// Members take implicit values 0 to 13 in declaration order, so inserting one renumbers every
    /// member after it.
    /// </summary>
    public enum TypeTableau
    {
        RevenuDisponible,
        ImpotRevenu,
        CotisationSocialActuel,
        IndemnitesJournalieres,
        PrestationsInvalidite,
        PrestationsEnCasDeDeces,
        PrestationsDeRetraite,
        ResumePrestationObligatoire,
        RevenuDisponibleSansComparaison,
        ControleDividende,
        CotisationSocialOptimisee,
        CotisationSocialComparee,
        CotisationSocialCompareeOptimisee,
        CoutEntreprise,
    }

    public enum TypeLigneTableau : int
    {
        EnTete = 0,
        SousEnTete = 1,
        TitreAvecChiffre = 2,
        Normal = 3,
        LigneLibelleSansChiffre = 4,
        EnTeteCategorie = 5,
        EnTeteCategorieAvecChiffre = 6,
        LigneAvecChiffreFondColorTotal = 7,
        EnTeteAvecTypeSituation = 8,
        SousTotal = 9,
        LigneEntreTableau = 10,
        FormeJuridiqueEtFiscal = 11, 
        AvantEntete = 12,
    }

    public enum ETypeResultat : int
    {
        Rien = 0,
        Euros = 1,
        Pourcentage = 2,
        Entier = 3,
        Float = 4,
        Texte = 5,
        Date = 6,
        Booleen = 7,
        /// <summary>
        /// Numbers, not order, identify members: Tronc is 11 even though it is declared before
        /// FinImpossible at 9.
        /// </summary>
        Tronc = 11,
        FinImpossible = 9
    }

    public enum ETypeReponse : int
    {
        Etude = 1,
        Hypothese = 2
    }

    public enum EMission : short
	{
        [Display(Description = "Stratégie Retraite")]
        SR = 1,

        [Display(Description = "Statut du Conjoint")]
        Conjoint = 3,

        [Display(Description = "Epargne Retraite Entreprise")]
        ERE = 4,

        [Display(Description = "Bonus du Dirigeant")]
        Bonus = 5,

        [Display(Description = "Audit Prévoyance")]
        AP = 6,
        [Display(Description = "Retraite Express")]
        RetraiteExpress = 7,

        [Display(Description = "Statut REM")]
        SREM = 8,

        /// <summary>
        /// Indetermine (0) is the default even though it is declared near the end; None is a
        /// separate value, 9.
        /// </summary>
        Indetermine = 0,
        None= 9
    }

    public enum EType : short
    {
        Avantage = 1,
        Inconvenient = 2
    }
}
