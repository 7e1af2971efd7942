Option Compare Text

''' <summary>
''' Point d'entrée de fonctions habituellement appelées par la base de données.
''' </summary>
Namespace Dordabex
''' <summary>
''' Public entry points take the calculator and a temporairement flag and choose the answer
''' dictionaries to write; the private overloads of the same names do the work on a single
''' dictionary.
''' </summary>
Public Module Fonctions
    ''' <summary>
    ''' Ajoute un entier à la réponse associée à la question
    ''' Attention l'opération est executée sur la base temporaire et peut-être la base fige si temporairement = False
    ''' </summary>
    ''' <param name="calculateur"></param>
    ''' <param name="codeQuestion">Indentifiant de la question sous la forme de la base de données cad Q_numeroquestions</param>
    ''' <param name="nombreAAjouter">Nombre à ajouter</param>
    ''' <param name="temporairement"></param>
    ''' <param name="codeClient"></param>
    ''' <param name="numeroEtude"></param>
    ''' <param name="creerReponseSiInexistante"></param>
    Public Sub AjouteEntierAUneReponse(calculateur As Calculateur, codeQuestion As Integer, nombreAAjouter As Integer, temporairement As Boolean, codeClient As String, numeroEtude As Integer, creerReponseSiInexistante As Boolean)
        ' With temporairement only TempReponsesAuxQuestions changes; otherwise the same increment
        ' is applied to ReponsesAuxQuestions and then to TempReponsesAuxQuestions, so both copies
        ' see the change.
        If temporairement Then
            AjouteEntierAUneReponse(calculateur.TempReponsesAuxQuestions, calculateur, codeQuestion, nombreAAjouter, codeClient, numeroEtude, creerReponseSiInexistante)
        Else
            AjouteEntierAUneReponse(calculateur.ReponsesAuxQuestions, calculateur, codeQuestion, nombreAAjouter, codeClient, numeroEtude, creerReponseSiInexistante)
            AjouteEntierAUneReponse(calculateur.TempReponsesAuxQuestions, calculateur, codeQuestion, nombreAAjouter, codeClient, numeroEtude, creerReponseSiInexistante)
        End If
    End Sub

    ''' <summary>
    ''' Ajoute un entier à la réponse associée à la question
    ''' </summary>
    ''' <param name="calculateur">Calculateur courant, nécessaire pour créer la réponse dans le tableau</param>
    ''' <param name="codeQuestion">Identifiant de la question sous la forme de la base de données cad Q_numeroquestions</param>
    ''' <param name="nombreAAjouter">Nombre à ajouter</param>
    ''' <param name="codeClient">code du client propriétaire de la réponse</param>
    ''' <param name="numeroEtude">n° de l'étude en cours</param>
    Private Sub AjouteEntierAUneReponse(ht As Dictionary(Of Integer, Reponse), calculateur As Calculateur, codeQuestion As Integer, nombreAAjouter As Integer, codeClient As String, numeroEtude As Integer, creerReponseSiInexistante As Boolean)
        Dim valeurInitiale As Integer
        ' The answer is increased only when its text parses as an Integer, e.g. Libelle "12" with
        ' nombreAAjouter 4 becomes "16"; a missing key with creerReponseSiInexistante set gets a
        ' new Reponse whose text is the increment itself, with the question code padded to at
        ' least three digits (42 gives "042", 1405 stays "1405").
        If (ht.ContainsKey(codeQuestion) AndAlso Integer.TryParse(ht(codeQuestion).Libelle, valeurInitiale)) Then
            ht(codeQuestion).Libelle = CStr(valeurInitiale + nombreAAjouter)
        ElseIf creerReponseSiInexistante AndAlso Not ht.ContainsKey(codeQuestion) Then
            ht.Add(codeQuestion, New Reponse(codeQuestion.ToString("000"), codeClient, numeroEtude, nombreAAjouter.ToString, "", Now, "Admin", False, Nothing))
        End If
        ' modifie is set whenever the key is present after the step, whether the answer was
        ' updated, created or left as is; when the key is absent and creation is off, the
        ' dictionary is left untouched.
        If ht.ContainsKey(codeQuestion) Then
            ht(codeQuestion).modifie = True
        End If
    End Sub

    ''' <summary>
    ''' Affecte une valeur à la réponse associée à la question
    ''' Attention l'opération est executée sur la base temporaire et peut-être la base fige si temporairement = False
    ''' </summary>
    ''' <param name="calculateur"></param>
    ''' <param name="codeQuestion">Indentifiant de la question sous la forme de la base de données cad Q_numeroquestions</param>
    ''' <param name="valeurAAffecter">Valeur à affecter</param>
    ''' <param name="temporairement"></param>
    ''' <param name="codeClient"></param>
    ''' <param name="numeroEtude"></param>
    ''' <param name="creerReponseSiInexistante"></param>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub AffecterValeurAUneReponse(calculateur As Calculateur, codeQuestion As Integer, valeurAAffecter As String, temporairement As Boolean, codeClient As String, numeroEtude As Integer, creerReponseSiInexistante As Boolean)
        ' Same routing as AjouteEntierAUneReponse: the permanent case writes ReponsesAuxQuestions
        ' first, then the temporary copy.
        If temporairement Then
            AffecterValeurAUneReponse(calculateur.TempReponsesAuxQuestions, calculateur, codeQuestion, valeurAAffecter, codeClient, numeroEtude, creerReponseSiInexistante)
        Else
            AffecterValeurAUneReponse(calculateur.ReponsesAuxQuestions, calculateur, codeQuestion, valeurAAffecter, codeClient, numeroEtude, creerReponseSiInexistante)
            AffecterValeurAUneReponse(calculateur.TempReponsesAuxQuestions, calculateur, codeQuestion, valeurAAffecter, codeClient, numeroEtude, creerReponseSiInexistante)
        End If
    End Sub

    ''' <summary>
    ''' Affecte une valeur à la réponse associée à la question
    ''' </summary>
    ''' <param name="calculateur">Calculateur courant, nécessaire pour créer la réponse dans le tableau</param>
    ''' <param name="codeQuestion">Identifiant de la question sous la forme de la base de données cad Q_numeroquestions</param>
    ''' <param name="valeurAAffecter">Valeur à affecter</param>
    ''' <param name="codeClient">code du client propriétaire de la réponse</param>
    ''' <param name="numeroEtude">n° de l'étude en cours</param>
    Private Sub AffecterValeurAUneReponse(ht As Dictionary(Of Integer, Reponse), calculateur As Calculateur, codeQuestion As Integer, valeurAAffecter As String, codeClient As String, numeroEtude As Integer, creerReponseSiInexistante As Boolean)
        ' Unlike the increment, the new text overwrites the existing Libelle without any parsing,
        ' so any string is accepted.
        If ht.ContainsKey(codeQuestion) Then
            ht(codeQuestion).Libelle = valeurAAffecter
        ElseIf creerReponseSiInexistante Then
            ht.Add(codeQuestion, New Reponse(codeQuestion.ToString("000"), codeClient, numeroEtude, valeurAAffecter, "", Now, "Admin", False, Nothing))
        End If
        If ht.ContainsKey(codeQuestion) Then
            ht(codeQuestion).modifie = True
        End If
    End Sub


End Module

''' <summary>
''' Retirement helpers read the stored answers and calculator data and write back through the
''' Fonctions module; NbTrimestreSurcote is the only state shared between calls.
''' </summary>
Public Module FonctionsRetraite
    ''' <summary>
    ''' Module-wide counter of over-rate quarters; it is incremented by 4 in
    ''' SelectionnerReponsesPensionsDiagnosticRetraite and nothing in this module resets it, so it
    ''' keeps growing across calls and across clients (three calls give "12" in answer 1160).
    ''' </summary>
    Public NbTrimestreSurcote As Integer = 0
    ''' <summary>
    ''' Obtient la liste des régimes futurs des clients.
    ''' </summary>
    ''' <param name="calculateurCourant"></param>
    ''' <returns></returns>
    Public Function ObtenirRegimesFuturs(calculateurCourant As Calculateur) As List(Of Regimes)
        ' Both a missing calculator and the absence of any qualifying regime give Nothing rather
        ' than an empty list, so callers must test for Nothing.
        If calculateurCourant Is Nothing Then
            Return Nothing
        End If
        Dim regimesFuturs As List(Of Regimes) = Nothing

        ' A regime qualifies when it has a future question whose answer in ReponsesAuxQuestions
        ' (not the temporary copy) reads "Oui"; Option Compare Text makes that test
        ' case-insensitive, so "oui" also matches.
        For Each regime As Regimes In calculateurCourant.ArrayListeRegimes
            If calculateurCourant.ReponsesAuxQuestions IsNot Nothing Then
                If regime.QuestionFuture IsNot Nothing AndAlso calculateurCourant.ReponsesAuxQuestions.ContainsKey(CInt(regime.QuestionFuture.CodeQuestion)) Then
                    If calculateurCourant.ReponsesAuxQuestions.Item(CInt(regime.QuestionFuture.CodeQuestion)).Libelle = "Oui" Then
                        If regimesFuturs Is Nothing Then regimesFuturs = New List(Of Regimes)
                        regimesFuturs.Add(regime)
                        ' For the RG, ORGANIC, AVA and SA_MSA codes the LURA regime is appended
                        ' right after the first matching one only, so with RG and AVA both
                        ' answered "Oui" the list is RG, LURA, AVA.
                        If (regime.Code = "RG" OrElse regime.Code = "ORGANIC" OrElse regime.Code = "AVA" OrElse regime.Code = "SA_MSA") AndAlso Not regimesFuturs.Contains(CType(calculateurCourant.HtListeRegimes.Item("LURA"), Regimes)) Then
                            regimesFuturs.Add(CType(calculateurCourant.HtListeRegimes.Item("LURA"), Regimes))
                        End If
                    End If
                End If

            End If
        Next

        Return regimesFuturs
    End Function

    ''' <summary>
    ''' Order matters: the SAM for the target year is loaded first, then the gap in years
    ''' (anneeNPlus - indexPrecedent) feeds the answers, with quarters counted as years times 4;
    ''' e.g. anneeNPlus 3 and indexPrecedent 1 add 2 to 765, 8 to 807 only if it exists, and 8 to
    ''' 1405, creating it if needed.
    ''' </summary>
    Public Sub SelectionnerReponsesPensionsDiagnosticRetraite(calculateur As Calculateur, anneeNPlus As Integer, indexPrecedent As Integer, temporairement As Boolean, codeClient As String, numeroEtude As Integer, appliquerSurcote As Boolean)
        UtiliserSAMCorrespondant(calculateur, anneeNPlus, temporairement, codeClient, numeroEtude)
        AjouteEntierAUneReponse(calculateur, 765, (anneeNPlus - indexPrecedent), temporairement, codeClient, numeroEtude, True)
        AjouteEntierAUneReponse(calculateur, 807, ((anneeNPlus - indexPrecedent) * 4), temporairement, codeClient, numeroEtude, False)
        AjouteEntierAUneReponse(calculateur, 1405, ((anneeNPlus - indexPrecedent) * 4), temporairement, codeClient, numeroEtude, True)
        AugmenterTrimestresAAcquerir(calculateur, ((anneeNPlus - indexPrecedent) * 4), temporairement, codeClient, numeroEtude)
        ' The over-rate applies when the caller forces it or when rubrique 269963 computes true
        ' with a forced recompute; the OrElse skips that computation whenever appliquerSurcote is
        ' already True.
        If appliquerSurcote OrElse VerifierapplicationSurcote(calculateur, codeClient, numeroEtude, True) Then
            calculateur.AppliquerSurcote = True
            Dim DRC_surcote As DonneesRubriqueCalcul = calculateur.HtRubriques(269963)
            ' When the current result of rubrique 269963 is "1", the quarters of the gap are added
            ' to an existing answer 1160; otherwise the module counter grows by 4 whatever the gap
            ' and 1160 is overwritten with its total (gap of 2 years: first branch adds 8, second
            ' sets 4 on a fresh counter).
            If DRC_surcote.resultats IsNot Nothing AndAlso DRC_surcote.resultats("ACTUEL").ToString = "1" Then
                'Surcote demandée mais deja appliquée dans base de calcul
                AjouteEntierAUneReponse(calculateur, 1160, ((anneeNPlus - indexPrecedent) * 4), temporairement, codeClient, numeroEtude, False)
            Else
                NbTrimestreSurcote += 4
                AffecterValeurAUneReponse(calculateur, 1160, NbTrimestreSurcote.ToString, temporairement, codeClient, numeroEtude, True)
            End If
        Else
            ' Without over-rate, answer 1160 is forced to "0", but NbTrimestreSurcote keeps its
            ' value for later calls.
            AffecterValeurAUneReponse(calculateur, 1160, "0", temporairement, codeClient, numeroEtude, True)
        End If
    End Sub


    Public Function VerifierapplicationSurcote(calculateur As Calculateur, codeClient As String, numeroEtude As Integer, forcerReCalcul As Boolean) As Boolean
        Dim myResultat As String = String.Empty
        Dim DRC_surcote As DonneesRubriqueCalcul = Nothing
        calculateur.forcerrecalcul = forcerReCalcul
        ' The rubrique entry is read only when the calculation reports OK; any other state leaves
        ' DRC_surcote as Nothing and the function returns False.
        If calculateur.CalculRubrique(269963, myResultat, 269963, "", False) = Calculateur.eEtatResultatCalcul.OK Then
            DRC_surcote = calculateur.HtRubriques(269963)
        End If
        If forcerReCalcul Then calculateur.forcerrecalcul = False
        Return (DRC_surcote IsNot Nothing AndAlso CBool(DRC_surcote.resultat))
    End Function

    ''' <summary>
    ''' Ajoute un entier à l'année fiture des régimes futurs d'un client
    ''' </summary>
    ''' <param name="calculateur"></param>
    ''' <param name="nbAnnees">Nombre d'années à ajouter à l'année future</param>
    ''' <param name="anneeNPlus">Si renseignée, affecte également l'année future ; cette variable est la distance entre l'âge actuel du client et l'âge auquel il désire liquider ses pensions</param>
    Public Sub AjouterEntierAnneeFuture(calculateur As Calculateur, nbAnnees As Integer, anneeNPlus As Integer?)
        ' Each future regime that has a future-year data item gets nbAnnees added to its
        ' valeurNumerique; with anneeNPlus the new total is also stored under the key "N" plus
        ' that value (anneeNPlus 3 gives "N3"), overwriting an existing entry.
        Dim regimesFuturs As List(Of Regimes) = ObtenirRegimesFuturs(calculateur)
        If regimesFuturs IsNot Nothing Then
            For Each reg As Regimes In regimesFuturs
                If reg.DonneeAnneeFuture IsNot Nothing Then
                    calculateur.HtDonnees(reg.DonneeAnneeFuture.codeDonnee).valeurNumerique += nbAnnees
                    If anneeNPlus.HasValue Then
                        'si l'annéeNPlus a été fournie, il faut mettre à jour les valeurs numériques de l'année future
                        If calculateur.HtDonnees(reg.DonneeAnneeFuture.codeDonnee).ValeursNumeriques Is Nothing Then
                            calculateur.HtDonnees(reg.DonneeAnneeFuture.codeDonnee).ValeursNumeriques = New Dictionary(Of String, Double)
                        End If
                        Dim nouvelleValeur As Double = calculateur.HtDonnees(reg.DonneeAnneeFuture.codeDonnee).valeurNumerique
                        If calculateur.HtDonnees(reg.DonneeAnneeFuture.codeDonnee).ValeursNumeriques.ContainsKey("N" & anneeNPlus.Value) Then
                            calculateur.HtDonnees(reg.DonneeAnneeFuture.codeDonnee).ValeursNumeriques("N" & anneeNPlus.Value) = nouvelleValeur
                        Else
                            calculateur.HtDonnees(reg.DonneeAnneeFuture.codeDonnee).ValeursNumeriques.Add("N" & anneeNPlus.Value, nouvelleValeur)
                        End If

                    End If

                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Affecte à la SAM correspondante des régimes la valeur actuelle
    ''' </summary>
    ''' <param name="calculateur"></param>
    ''' <param name="anneeNPlus"></param>
    ''' <param name="temporairement"></param>
    ''' <param name="codeClient"></param>
    ''' <param name="numeroEtude"></param>
    Public Sub UtiliserSAMCorrespondant(calculateur As Calculateur, anneeNPlus As Integer, temporairement As Boolean, codeClient As String, numeroEtude As Integer)
        ' Loops over every regime from Regimes.ListeRegimes, not only the future ones; the year
        ' key is "N0" when anneeNPlus is zero or negative, else "N" plus anneeNPlus (2 gives
        ' "N2"), and that key must already exist in ValeursNumeriques.
        For Each reg As Regimes In Regimes.ListeRegimes(Nothing, Nothing, Nothing, False)
            If calculateur.HtDonnees(reg.DonneeSalaireAnnuelMoyen.codeDonnee) IsNot Nothing Then
                If calculateur.HtDonnees(reg.DonneeSalaireAnnuelMoyen.codeDonnee).ValeursNumeriques IsNot Nothing Then
                    Dim iSAM As Double
                    If anneeNPlus <= 0 Then
                        iSAM = calculateur.HtDonnees(reg.DonneeSalaireAnnuelMoyen.codeDonnee).ValeursNumeriques("N0")
                    Else
                        iSAM = calculateur.HtDonnees(reg.DonneeSalaireAnnuelMoyen.codeDonnee).ValeursNumeriques("N" & anneeNPlus)
                    End If
                    ' The chosen SAM is written to the regime's synthesis question without
                    ' creating it, formatted by CStr with the current culture, then copied to
                    ' valeurNumerique and to the "ACTUEL" key, so later reads of the current value
                    ' use the selected year.
                    AffecterValeurAUneReponse(calculateur, CInt(reg.QuestionSAMSynthese.CodeQuestion), CStr(iSAM), temporairement, codeClient, numeroEtude, False)
                    calculateur.HtDonnees(reg.DonneeSalaireAnnuelMoyen.codeDonnee).valeurNumerique = iSAM
                    calculateur.HtDonnees(reg.DonneeSalaireAnnuelMoyen.codeDonnee).ValeursNumeriques("ACTUEL") = iSAM
                Else
                    ' A SAM data item with no yearly values is reset to 0 rather than skipped.
                    calculateur.HtDonnees(reg.DonneeSalaireAnnuelMoyen.codeDonnee).valeurNumerique = 0
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds the quarters to each future regime's quarters-to-acquire answer, creating it when
    ''' missing; for the Reg_PL group, the group's own answer is increased only once per call,
    ''' guarded by trimCreditesIGPReportes, even when several of its regimes are future.
    ''' </summary>
    Private Sub AugmenterTrimestresAAcquerir(calculateur As Calculateur, nombreTrimestreAAjouter As Integer, temporairement As Boolean, codeClient As String, numeroEtude As Integer)
        Dim trimCreditesIGPReportes As Boolean = False
        Dim regimesFuturs As List(Of Regimes) = ObtenirRegimesFuturs(calculateur)
        If regimesFuturs IsNot Nothing Then
            For Each reg As Regimes In regimesFuturs
                If reg.QuestionTrimAAcquerirSynthese IsNot Nothing AndAlso Not String.IsNullOrEmpty(reg.QuestionTrimAAcquerirSynthese.CodeQuestion) Then
                    AjouteEntierAUneReponse(calculateur, CInt(reg.QuestionTrimAAcquerirSynthese.CodeQuestion), nombreTrimestreAAjouter, temporairement, codeClient, numeroEtude, True)
                End If
                If Not trimCreditesIGPReportes AndAlso reg.GroupeID = "Reg_PL" Then
                    trimCreditesIGPReportes = True

                    Dim regimesGroupes As RegimesGroupes = RegimesGroupes.ObtenirRegimesGroupes(reg.GroupeID)
                    If regimesGroupes.QuestionTrimAAcquerirSynthese IsNot Nothing AndAlso Not String.IsNullOrEmpty(regimesGroupes.QuestionTrimAAcquerirSynthese.CodeQuestion) Then
                        AjouteEntierAUneReponse(calculateur, CInt(regimesGroupes.QuestionTrimAAcquerirSynthese.CodeQuestion), nombreTrimestreAAjouter, temporairement, codeClient, numeroEtude, True)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Indique si le client peut prendre sa retraite au régime AUDIROSS directement via le LURA
    ''' </summary>
    ''' <param name="anneeNaissanceClient"></param>
    ''' <returns></returns>
    Public Function EstClientLURA(anneeNaissanceClient As Integer) As Boolean
        ' Born in 1953 or later returns True, 1952 returns False.
        Return anneeNaissanceClient >= 1953
    End Function

    ''' <summary>
    ''' Indique si le client est actuellement ou sera éligible à la retraite à taux plein
    ''' </summary>
    ''' <param name="monCalculateur"></param>
    ''' <returns></returns>
    Public Function EstOuSeraVieux(monCalculateur As Calculateur) As Boolean
        ' An unreadable or missing answer 1243 leaves the default Date, equal to Nothing, so the
        ' result is False; otherwise True when the full-rate year is this year or earlier, or when
        ' the full-rate date is not after the retirement date from answer 987 (a missing 987 gives
        ' the default date, and that second test is then false).
        Dim dateTauxPlein As Date = ObtenirDateDepartTauxPlein(monCalculateur)
        Dim dateRetraite As Date = ObtenirDateDepartRetraite(monCalculateur)

        If dateTauxPlein <> Nothing Then
            Return dateTauxPlein.Year <= Now.Year OrElse dateTauxPlein <= dateRetraite
        End If

        Return False
    End Function

    ''' <summary>
    ''' Indique si le client est éligible à la retraite taux plein
    ''' </summary>
    ''' <param name="monCalculateur"></param>
    ''' <returns></returns>
    Public Function EstVieux(monCalculateur As Calculateur) As Boolean
        ' Same full-rate date as EstOuSeraVieux, but only the year test against the current year,
        ' ignoring the planned retirement date.
        Dim dateDepartTauxPlein As Date = ObtenirDateDepartTauxPlein(monCalculateur)
        If dateDepartTauxPlein <> Nothing Then
            Return dateDepartTauxPlein.Year <= Now.Year
        End If

        Return False
    End Function

    ''' <summary>
    ''' Indique si le client peut prendre sa retraite
    ''' </summary>
    ''' <param name="monCalculateur">Calculateur devant être utilisé pour obtenir l'information</param>
    ''' <param name="reinit">Indiquer si le calculateur doit être réinitialisée</param>
    ''' <returns></returns>
    Public Function EstTropJeune(monCalculateur As Calculateur, Optional reinit As Boolean = False) As Boolean
        ' With reinit the calculator is prepared with -2 before the two rubriques are computed.
        If reinit Then
            monCalculateur.preparerCalculateur(-2)
        End If
        Dim myResultat As String = String.Empty
        Dim DRC_anneeNaissance As DonneesRubriqueCalcul = Nothing
        Dim anneeNaissance As Integer
        If monCalculateur.CalculRubrique(260771, myResultat, 260771, "", False) = Calculateur.eEtatResultatCalcul.OK Then
            DRC_anneeNaissance = monCalculateur.HtRubriques(260771)
        End If
        ' The year is taken only from a non-empty myResultat, whatever the calculation state; an
        ' empty result leaves 0, so with both results empty the comparison 0 < 0 returns False.
        If Not String.IsNullOrEmpty(myResultat) Then
            anneeNaissance = CInt(myResultat)
        End If
        ' myResultat is cleared so the first rubrique's text cannot be read as the second one's
        ' result.
        myResultat = String.Empty
        Dim DRC_dateRetraite As DonneesRubriqueCalcul = Nothing
        Dim anneeDepartAuRegimeGeneral As Integer
        If monCalculateur.CalculRubrique(260756, myResultat, 260756, "", False) = Calculateur.eEtatResultatCalcul.OK Then
            DRC_dateRetraite = monCalculateur.HtRubriques(260756)
        End If
        If Not String.IsNullOrEmpty(myResultat) Then
            anneeDepartAuRegimeGeneral = CInt(myResultat)
        End If
        Return anneeNaissance < anneeDepartAuRegimeGeneral
    End Function

    ''' <summary>
    ''' Obtient la date de départ à taux plein du client
    ''' </summary>
    ''' <param name="monCalculateur"></param>
    ''' <returns></returns>
    Public Function ObtenirDateDepartTauxPlein(monCalculateur As Calculateur) As Date
        ' Reads answer 1243 from ReponsesAuxQuestions only; Date.TryParse uses the current
        ' culture, and a failed parse leaves the default Date, which callers detect by comparing
        ' with Nothing.
        Dim dateTauxPlein As Date = Nothing
        Dim reponseDuClient As Reponse = Nothing
        If monCalculateur.ReponsesAuxQuestions IsNot Nothing Then
            If monCalculateur.ReponsesAuxQuestions.ContainsKey(1243) Then ' NUM_Q_DateDepartTauxPleinRenseigne
                reponseDuClient = monCalculateur.ReponsesAuxQuestions(1243)
            End If
        End If
        If reponseDuClient IsNot Nothing Then
            Date.TryParse(reponseDuClient.Libelle, dateTauxPlein)
        End If
        Return dateTauxPlein
    End Function
    ''' <summary>
    ''' Obtient la date de départ à la retraite du client
    ''' </summary>
    ''' <param name="monCalculateur"></param>
    ''' <returns></returns>
    Public Function ObtenirDateDepartRetraite(monCalculateur As Calculateur) As Date
        ' Same pattern as ObtenirDateDepartTauxPlein, applied to answer 987; a missing or
        ' unreadable answer returns the default Date.
        Dim dateTauxPlein As Date = Nothing
        Dim reponseDuClient As Reponse = Nothing
        If monCalculateur.ReponsesAuxQuestions IsNot Nothing Then
            If monCalculateur.ReponsesAuxQuestions.ContainsKey(987) Then '987 NUM_Q_DateRetraite
                reponseDuClient = monCalculateur.ReponsesAuxQuestions(987)
            End If
        End If
        If reponseDuClient IsNot Nothing Then
            Date.TryParse(reponseDuClient.Libelle, dateTauxPlein)
        End If
        Return dateTauxPlein
    End Function

    Public Function ObtenirIndexDepartRetraiteActuel(monCalculateur As Calculateur, nbAnneesPensions As Integer) As Integer
        Dim dateTauxPlein As Date = ObtenirDateDepartTauxPlein(monCalculateur)
        Dim dateDepart As Date = ObtenirDateDepartRetraite(monCalculateur)
        ' Only the years are compared; e.g. with full-rate year Y+3, departure year Y and
        ' nbAnneesPensions 5, the delta is 3 and the index returned is 2; with neither answer set
        ' both years are 1, the delta is 0 and nbAnneesPensions comes back unchanged.
        Dim deltaPourDepartAlaRetraite As Integer = dateTauxPlein.Year - dateDepart.Year
        Return nbAnneesPensions - deltaPourDepartAlaRetraite
    End Function

    Public Function ObtenirNbAnneesPensions(monCalculateur As Calculateur) As Integer
        ' Returns 0 for a client already or soon at full rate, or too young; EstTropJeune, which
        ' reinitialises the calculator, runs only when EstOuSeraVieux is False.
        If EstOuSeraVieux(monCalculateur) OrElse EstTropJeune(monCalculateur, True) Then
            Return 0
        End If
        Dim dateTauxPlein As Date = ObtenirDateDepartTauxPlein(monCalculateur)
        Dim dateDepart As Date = ObtenirDateDepartRetraite(monCalculateur)
        ' The gap in calendar years is capped at 5: a gap of 7 gives 5, a gap of 3 gives 3.
        Return Math.Min(5, dateTauxPlein.Year - dateDepart.Year)
    End Function

End Module
End Namespace
