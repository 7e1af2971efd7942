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
        Veuf = 5,
        Concubin = 6,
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
        DocumentAdministratif = 7,
        DossierRetraite = 8,
        HTMLSR = 9,
        Idr = 10,
        Note = 11,
        Releve = 12,
        Ris = 13,
        Sierra = 14,
        WordAvecLogo = 15,
        ZOOMRIS = 16,
        Rapport = 17,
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
        IsoCout = 8,
        RienSaufSalaireActuel = 16,
    }

    /// <summary>
    /// Values are 1, 2 and 4; Complète is its own member, not the sum of Passée and Future.
    /// </summary>
    public enum ETypeCarriere : short
    {
        Passée = 1,
        Future = 2,
        Complète = 4,
        RevenusAnnuels = 8,
        ESTIMEE = 16,
        HYPOTHESEFUTURE = 32,
        Hypothese = 64,
        MIXTE = 128,
        Periodes = 256,
        REEL = 512,
        Rdc = 1024,
        Regime = 2048,
        SIMULEE = 4096,
        Simple = 8192,
        Simulation = 16384,
        PeriodeEtatCivil = -32768,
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
        All = Cotisés + Assimilés + Equivalents,
        RECLAMABLE = 8,
        REGIME_DE_BASE = 16,
        TrimestreAssurance = 32,
        TrimestreRetraite = 64,
        TrimestreValide = 128,
        TypeTRG = 256,
    }

    [Flags]
    public enum EGroupeRegimes : long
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
        All = Divers + Reg_Aligné + Reg_PL + Reg_MSA + Reg_Autres,
        ARRCO = 1L << 5,
        ARRCO_AGIRC = 1L << 6,
        ARRCO_AGIRC_CHOMAGE_MALADIE_GDE = 1L << 7,
        AutreSituation_doublon = 1L << 8,
        Autres = 1L << 9,
        CNAV = 1L << 10,
        Classique = 1L << 11,
        Fonctionnaires = 1L << 12,
        FonctionnairesTitulaire = 1L << 13,
        GARDE_ENFANTS = 1L << 14,
        GPMAR = 1L << 15,
        Independants = 1L << 16,
        MSA_REGIMES = 1L << 17,
        RFP = 1L << 18,
        RG = 1L << 19,
        Regime_de_Base = 1L << 20,
        RegimesDesSalaries = 1L << 21,
        RegimesGeneraux = 1L << 22,
        SALARIES = 1L << 23,
        SA_MSA = 1L << 24,
        SSI = 1L << 25,
        SSI_AGRICOLE = 1L << 26,
        SSI_TNS = 1L << 27,
        SSI_TNS_MICRO = 1L << 28,
        SSPL = 1L << 29,
        SS_out_Prive = 1L << 30,
        SYNTHESE = 1L << 31,
        Salaries_du_prive = 1L << 32,
        Salaries_non_contractuels = 1L << 33,
        Securite_Sociale = 1L << 34,
        RegimeComplementaire = 1L << 35,
        Independent = 1L << 36,
        RegimeDeBase = 1L << 37,
        ACRO = 1L << 38,
        RegimeVieillesseNonContributif = 1L << 39,
        RegimeDeBaseOuChomage = 1L << 40,
    }

    public enum ETypeRubrique : short
    {
        Principale = 1,
        Annexe = 2,
        Calculee = 3,
        Saisie = 4,
        Booleen = 5,
        Utilisateur = 6,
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
        Apec = 14,
        ChargeSociales = 15,
        CotisationRetraite = 16,
        Cotisations = 17,
        DroitReversionRetraiteComplémentaire = 18,
        PRETAXML = 19,
        Prevoyance = 20,
        RegimeSpecialCarriere = 21,
        RemunerationBrute = 22,
        RetraiteComplementaireBrut = 23,
        RetraiteComplementaireNet = 24,
        SituationActivitePrevoyance = 25,
        SituationActuelle = 26,
        SituationActuelleRetraiteComplementaire = 27,
        SituationCarriere = 28,
        SituationFamillePrevoyance = 29,
        TableauRevenuDisponibleM0 = 30,
        TableauRevenuDisponibleM1 = 31,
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
        ChiffreSousLigneAvecFondColor = 13,
        DoubleLigneVide = 14,
        EnTeteAvecFondColor = 15,
        EnTeteBoldCouvertureAuditAssuranceCollective = 16,
        EnTeteGestionFamille = 17,
        EnTeteSansFondColor = 18,
        FormeJuridique = 19,
        LigneChamp = 20,
        LigneColonneDernierAvecFondColor = 21,
        LigneFleche = 22,
        LigneResultat = 23,
        LigneSansFondColor = 24,
        LigneSousTotal = 25,
        LigneTitre = 26,
        LigneTitreColoration = 27,
        LigneTitreColoreeLarge = 28,
        LigneTitreNiveauMoins = 29,
        LigneTitreNiveauMoins2 = 30,
        LigneTitreNiveauMoins3 = 31,
        LigneVide = 32,
        SeparateurTotaux = 33,
        SousTitreAvecChiffre = 34,
        SousTitreAvecFondColor = 35,
        SoustitreCentreGras = 36,
        TitreCentreeObservation = 37,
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
        FinImpossible = 9,
        CaseACocher = 12,
        Commentaire = 13,
        ImpactEnEuro = 14,
        ImpactEnTaux = 15,
        ListeAValeur = 16,
        MontantMensuelEuros = 17,
        NombreRounded = 18,
        Quantite = 19,
        Ref = 20,
        HYPOTHESE = 21,
        TexteLibre = 22,
        NumeriqueEntier = 23,
    }

    /// <summary>
    /// Etude and Hypothese are the discriminator of Reponse and ReponseHypothese, and EF maps no other number.
    /// A member that is set on an answer or selects answers carries the number of the kind it stands on (a
    /// study's Reponse: Etude; a ReponseHypothese: Hypothese), so its answers are read back and its filters
    /// select them. The members used as list positions keep numbers of their own, and so does DateClient: the
    /// SREM calculation leaves DateClient answers out of a study's answers, and at Etude it would leave them all out.
    /// </summary>
    public enum ETypeReponse : int
    {
        Etude = 1,
        Hypothese = 2,
        AvecCouple = Etude,
        Booleen = Hypothese,
        CHARGEMENT_HYPO = Hypothese,
        CSPNRAC_NON = 6,
        Client = Etude,
        DateClient = 8,
        ERP_NO = 9,
        Financiere = Etude,
        Liste = Hypothese,
        Modifiee = Etude,
        MontantReponseSansReferentielValeurReel = Hypothese,
        NE_SAIS_PAS = 14,
        Problematique = Etude,
        QuestionPourSimulation = Hypothese,
        RAC_NO = 17,
        REGIME_BASE_PRIVE = 18,
        Reponses = Etude,
        test = Etude,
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
        None= 9,
        AnalyseDePatrimoine = 11,
        Audit = 12,
        Certification = 16,
        DonneesPatrimoniales = 19,
        DroitsConjugauxConcubins = 20,
        ExpatriationEtFiscaliteInternationale = 21,
        Mutualisation = 25,
        PriseDeRetraiteAnticipee = 27,
        RapportOptimisation = 28,
        RetraiteIndividuelleOuCollective = 29,
        RetraiteMadelin = 30,
        FORMALITE_SANTE = 34,
        FORMALITE_ADMINISTRATIVE = 35,
        PATRIMOINE = 36,
        INVESTISSEMENT = 37,
        PREVISION = 38,
        SuperRem = 39,
        ArgusCosociétaire = 40,
        KitRéunion = 41,
        EtudesCS = 44,
        Etudes = 45,
        CrossCheck = 46,
        AS = 47,
    }

    public enum EType : short
    {
        Avantage = 1,
        Inconvenient = 2
    }
}
