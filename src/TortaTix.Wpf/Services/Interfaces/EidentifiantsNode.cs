/*
 * Names the kinds of template node that ReplaceNode receives, paired with an HtmlNode in a tuple.
 * The kinds cover data blocks, client and user data, career statement pages, graphs, buyback
 * figures, a run of lower-case fund names from cavamac to exploitantsMsa, and the pay-status and
 * cover tables.
 */
namespace TortaTix.Wpf.Services.Interfaces
{
    /// <summary>
    /// No member has an explicit value, so members number from zero in declaration order. Inserting
    /// one in the middle shifts every later value, which matters wherever these numbers are stored
    /// or compared.
    /// </summary>
    public enum EidentifiantsNode
    {
        donnees,
        hypothese,
        resultathypothese,
        donneesHypothese,
        logo,
        donneesClient,
        donneesUtilisateur,
        rubrique,
        question,
        conditionAffichage,
        releveDeCarriere,
        zoomRISAnomaliesCarriere,
        zoomRISPointsAttention,
        zoomRISPointsAttentionSuitePageAnomalies,
        zoomRISPointsAttentionPageSeule,
        zoomRISRevenuEgalPASSPage1,
        zoomRISRevenuEgalPASSPage2,
        revenuEgauxPASS,
        zoomRISGraphTrimestres,
        zoomRISGraphPourcentageAnomalie,
        graphEvolPensions,
        graphFriseDeVie,
        graphDecrochagePa,
        cumulEmploiRetraite,
        syntheseHypothese,
        pageIntercalaireHypothese,
        rachatImpot,
        rachatTaux,
        rachatTrimestresRachetes,
        rachatTextTauxLiquidation,
        cavamac,
        cnbf,
        carmf,
        carpimko,
        carpv,
        cavec,
        cavom,
        cavp,
        cipav,
        cprn,
        salaries,
        carcdsf,
        artisanscommercants,
        exploitantsMsa,
        graphIJAP,
        graphInvalAP,
        graphDecesAPRenteOrphelin,
        graphDecesAPRenteConjoint,
        graphMontantBesoinDCAP,
        imageDeGarde,
        numerotation,
        tableauSremRevenuDisponibleM1,
        tableauSremRevenuDisponibleM2,
        tableauSremImpotRevenu,
        tableauIndemnitesJournalieres,
        tableauPrestationsInvalidite,
        tableauPrestationsEnCasDeDeces,
        tableauPrestationsDeRetraite,
        tableauPrestationsDuRegimeObligatoire,
        tableauControleDividende,
        tableauCotSocOb,
        tabCotSocSituationActuel,
        tabCotSocSituationOptimisee,
        tabCotSocSituationComparee,
        tabCotSocSituationCompareeOptimisee,
        tabCoutEntreprise,
        nSimComplet,
        nSimSansComparaison,
        nSimSituationCompEiIr,
        nSimSituationActuEiIr,
        nDeplacerTitreSrem
    }
}
