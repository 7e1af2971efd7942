/*
 * Defines the enumerations that statement-reading code uses to tag a file's format, the currency
 * of an amount and the pension scheme an entry belongs to. Currency and scheme members carry a
 * Display attribute that pairs a readable description with the label printed on the statement, so
 * code can move between a member and the statement text. Formats are bit flags, so one value can
 * hold several of them, while currencies and schemes are single values. All three are stored as
 * Int16.
 */
using System;

namespace Welvovo.Shared.Utils.RIS
{
    /// <summary>
    /// Each format owns its own power of two, so formats can be combined with | and tested with
    /// &amp; or HasFlag; for example AncienRis | Ris2021 gives 3.
    /// </summary>
    [Flags]
    public enum ETypeFichierRis : Int16
    {
        /// <summary>
        /// Zero sets no bit, so it marks an unrecognised format, and HasFlag(Inconnu) returns true
        /// for every value.
        /// </summary>
        Inconnu = 0,
        /// <summary>
        /// Ancien format en vigueur jusqu'en 2018
        /// </summary>
        AncienRis = 1 << 0,

        /// <summary>
        /// Nouveau format en vigueur en 2021
        /// Ajout des sommes affectées par le plaf SS par régime
        /// </summary>
        Ris2021 = 1 << 1,

        /// <summary>
        /// Valeurs retournées par l'API de simulation de retraite.
        /// Pas réellement un RIS car pas de trimestres, juste les fondamentaux
        /// </summary>
        EstimationRetraite = 1 << 2,

        /// <summary>
        /// Format ancien du RIS pour les complémentaires ARRCO / AGIRC
        /// </summary>
        RelevéAgircArrco = 1 << 3,

        /// <summary>
        /// Novembre 2022 : nouveau format RIS valorisants avec 2 organismes ARRCO et AGIRC-ARRCO
        /// </summary>
        RelevéAgircArrco2023 = 1 << 4,

        /// <summary>
        /// Novembre 2022 : nouveau RIS sans le tableau des caisses complémentaires
        /// </summary>
        Ris2023 = 1 << 5
    }

    public enum Monnaies : Int16
    {
        /// <summary>
        /// Being zero, this is what default(Monnaies) and an uninitialised field hold.
        /// </summary>
        [Model.Extensions.Display(Description = "?", LibelleRIS = "")]
        Inconnue = 0,

        /// <summary>
        /// FRF and EUR take the implicit values 1 and 2, so reordering them changes the stored
        /// numbers.
        /// </summary>
        [Model.Extensions.Display(Description = "Franc", LibelleRIS = "FRF")]
        FRF,

        [Model.Extensions.Display(Description = "Euro", LibelleRIS = "€")]
        EUR
    }

    /// <summary>
    /// RG, SSICO and SSIART take 0, 1 and 2 implicitly, while later members have explicit numbers,
    /// so the values are not contiguous. SSICO and SSIART share the statement label "Indépendants",
    /// so that label alone cannot tell them apart.
    /// </summary>
    public enum RegimesDeRetraite : Int16
    {
        /// <summary>
        /// Régime Général des salariés
        /// </summary>
        [Model.Extensions.Display(Description = "Régime Général", LibelleRIS = "l'Assurance retraite")]
        RG = 0,

        /// <summary>
        /// SSI (commerçants, PL non réglementées)
        /// </summary>
        [Model.Extensions.Display(Description = "SSI(commerçants, PL non réglementées)", LibelleRIS = "Indépendants")]
        SSICO,

        /// <summary>
        /// SSI (artisans)
        /// </summary>
        [Model.Extensions.Display(Description = "SSI (artisans)", LibelleRIS = "Indépendants")]
        SSIART,

        /// <summary>
        /// Régimes spéciaux
        /// </summary>
        [Model.Extensions.Display(Description = "Régimes spéciaux", LibelleRIS = "Autres")]
        Autres = 15,
        /// <summary>
        /// The members from here to CARCDSF carry no Display attribute, so no description or
        /// statement label is attached to them.
        /// </summary>
        CIPAV = 16,
        CARPIMKO = 17,
        CAVEC = 18,
        CARMF = 19,
        CAVOM = 20,
        CNBF = 21,
        CPRN = 22,
        CAVP = 23,
        CARPV = 24,
        CAVAMAC = 25,
        CARCDSF = 26,
        /// <summary>
        /// Régime agricole mutualiste (exploitants)
        /// </summary>
        [Model.Extensions.Display(Description = "MSA (Exploitant agricole)", LibelleRIS = "MSA")]
        MSA = 27,

        /// <summary>
        /// Régime agricole mutualiste (salariés)
        /// </summary>
        [Model.Extensions.Display(Description = "MSA (Salarié agricole)", LibelleRIS = "SA_MSA")]
        SA_MSA = 28,

        /// <summary>
        /// Régime agricole mutualiste (Aidant familial esses agricole)
        /// </summary>
        [Model.Extensions.Display(Description = "MSA (Aide familial)", LibelleRIS = "MSA_AF")]
        MSA_AF = 29,

        /// <summary>
        /// Régime agricole mutualiste (Conjoint participant)
        /// </summary>
        [Model.Extensions.Display(Description = "MSA (Conjoint participant)", LibelleRIS = "MSA_CP")]
        MSA_CP = 30,

        /// <summary>
        /// Régime agricole mutualiste (Conjoint collaborateur principal)
        /// </summary>
        [Model.Extensions.Display(Description = "MSA (Conjoint collaborateur principal)", LibelleRIS = "MSA_CC_P")]
        MSA_CC_P = 31,

        /// <summary>
        /// Régime agricole mutualiste (Conjoint collaborateur secondaire)
        /// </summary>
        [Model.Extensions.Display(Description = "MSA (Conjoint collaborateur secondaire)", LibelleRIS = "MSA_CC_S")]
        MSA_CC_S = 32,
        /// <summary>
        /// Like the members from CIPAV to CARCDSF, IRCANTEC has no Display attribute.
        /// </summary>
        IRCANTEC = 33,
        ETRANGER = 34,
        AVPF = 35,
        CHOMAGE = 36,
        SERVICE = 37,
        MALADIE = 38,
        INVALIDITE = 39,
        RACHAT_TX_DUREE = 40,
        AF = 41,
        RACHAT_TX = 42,
    }
}
