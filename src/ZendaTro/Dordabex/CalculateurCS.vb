Option Compare Text
Option Strict On
Imports ZendaTro.Welvovo.Core
Namespace Dordabex
''' <summary>
''' Runs the status-choice simulation. It computes the client's current situation, then replays the
''' rubric calculations once per candidate legal form by overwriting question answers. Every rubric
''' result is saved under a per-form key, and for each form the income tax is also computed with the
''' flat-tax option flipped. The overwritten answers are put back at the end and the current
''' situation is recomputed.
''' </summary>
Public Class CalculateurCS
    Inherits Calculateur
    ''' <summary>
    ''' Chooses the key suffix in LancerCalcul: 1 saves with no suffix and 2 with "_PHASE2"; any
    ''' other value runs no status calculation.
    ''' </summary>
    Public Property Phase As Integer = 1

    ''' <summary>
    ''' Codes into HtRubriques, HtDonnees and TempReponsesAuxQuestions used by the flat-tax step.
    ''' NumeroQuestionOptionPFU is a question number whose "Oui"/"Non" answer is flipped for a
    ''' while; the others key the IRPP amount rubric and the stored outputs.
    ''' </summary>
    Private ReadOnly CodeRubriqueMontantIRPP As Integer = 2803
    Private ReadOnly NumeroQuestionOptionPFU As Integer = 1461
    Private ReadOnly CodeDonneeReferenceLibelléPFU As Integer = 2482
    Private ReadOnly CodeDonneeReferenceDifferencePFU As Integer = 2483
    Private ReadOnly CodeRubriqueDifferencePFU As Integer = 427080
    Private ReadOnly CodeDonneeReferenceMontantIrppOptionInversePFU As Integer = 2484

    Public Sub New(Optional ChargementDesDonnees As Boolean = True, Optional codeOutil As String = "")
        MyBase.New(ChargementDesDonnees, codeOutil)
    End Sub

    ''' <summary>
    ''' Passes everything to the base constructor; CodeCalcul is later the rubric whose state is
    ''' read back in Rubrique mode.
    ''' </summary>
    Public Sub New(CodeCalcul As Integer, typeCalcul As eTypeCalcul, label As Label, Optional ByVal codeOutil As String = "")
        MyBase.New(CodeCalcul, typeCalcul, label, codeOutil)
    End Sub

    ''' <summary>
    ''' A full Calcul run returns True whatever the phase. In Rubrique mode it returns True only
    ''' when the requested rubric ends in state OK, Vrai or Faux. Any other type leaves the result
    ''' False, and an exception is logged and also gives False.
    ''' </summary>
    Public Overrides Function LancerCalcul(codeClient As String, numeroEtude As Integer, listeQuestionsPrestationsFacultatives As List(Of Integer)) As Boolean
        Dim resultatCalcul As Boolean = False

        Try
            AfficheInfos("Calcul en cours...")

            Select Case Me.TypeCalcul
                Case eTypeCalcul.Calcul
                    Select Case Me.Phase
                        Case 1
                            CalculChoixDuStatut(codeClient, numeroEtude, listeQuestionsPrestationsFacultatives, String.Empty)
                        Case 2
                            CalculChoixDuStatut(codeClient, numeroEtude, listeQuestionsPrestationsFacultatives, "_PHASE2")
                    End Select
                    resultatCalcul = True
                Case eTypeCalcul.Rubrique
                    Select Case Me.Phase
                        Case 1
                            CalculChoixDuStatut(codeClient, numeroEtude, listeQuestionsPrestationsFacultatives, String.Empty)
                            ' Read after CalculChoixDuStatut has recomputed the current situation
                            ' at its end, so the state reflects the client's own answers, not the
                            ' last candidate form.
                            Me.ResultatDuCalcul = HtRubriques(Me.CodeCalcul).etat
                        Case 2
                            CalculChoixDuStatut(codeClient, numeroEtude, listeQuestionsPrestationsFacultatives, "_PHASE2")
                            Me.ResultatDuCalcul = HtRubriques(Me.CodeCalcul).etat
                    End Select
                    If (ResultatDuCalcul = eEtatResultatCalcul.OK OrElse ResultatDuCalcul = eEtatResultatCalcul.Vrai OrElse ResultatDuCalcul = eEtatResultatCalcul.Faux) Then
                        resultatCalcul = True
                    End If
                Case eTypeCalcul.Scenario
            End Select


            AfficheInfos("Calcul Terminé")
        Catch ex As Exception
            resultatCalcul = False
            LoggingManager.LogException(ex, "CalculateurCS / LancerCalcul", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
        Return resultatCalcul
    End Function

    ''' <summary>
    '''   Deduire le calcul du statut en fonction des reponses
    ''' </summary>
    ''' <param name="codeClient">code du dossier</param>
    ''' <param name="numeroEtude">numero de l'etude</param>
    ''' <param name="listeQuestionsPrestationsFacultatives">liste des questions concernant les prestations facultatives</param>
    ''' <param name="suffixeEtape"> Permet d'indiquer la phase actuelle (par exemple "_PHASE2")</param>
    Public Sub CalculChoixDuStatut(codeClient As String,
                                   numeroEtude As Integer,
                                   listeQuestionsPrestationsFacultatives As List(Of Integer),
                                   suffixeEtape As String)

        ' Originals of answers 36, 146, 668, 1429 and the flat-tax option, kept so the replay below
        ' can overwrite them and they can be restored afterwards.
        Dim typeDAffaires As String = String.Empty
        Dim formeJuridiqueProspect As String = String.Empty
        Dim typeIntervenant As String = String.Empty
        Dim regimeFiscal As String = String.Empty
        Dim reponseOptionPFU As String = String.Empty
        Dim reponsesMemorisees As Boolean = False

        ' Cleared first so an early exit leaves no stale status or label from a previous run.
        StatutActuel = String.Empty
        LabelCalculSituationActuelle = String.Empty

        Try

            ' Stops before any answer is touched when this returns False, so nothing needs
            ' restoring.
            If Not CalculerEtMemoriserRAP(codeClient, numeroEtude) Then Exit Sub

            'Récupère le type d'intervenant 
            If Me.TempReponsesAuxQuestions.ContainsKey(36) Then typeIntervenant = Me.TempReponsesAuxQuestions(36).Libelle
            'Récupère le type d'affaires 
            If Me.TempReponsesAuxQuestions.ContainsKey(146) Then typeDAffaires = Me.TempReponsesAuxQuestions(146).Libelle
            'Récupère la forme juridique du prospect
            If Me.TempReponsesAuxQuestions.ContainsKey(668) Then formeJuridiqueProspect = Me.TempReponsesAuxQuestions(668).Libelle
            If Me.TempReponsesAuxQuestions.ContainsKey(1429) Then regimeFiscal = Me.TempReponsesAuxQuestions(1429).Libelle
            If Me.TempReponsesAuxQuestions.ContainsKey(NumeroQuestionOptionPFU) Then reponseOptionPFU = Me.TempReponsesAuxQuestions(NumeroQuestionOptionPFU).Libelle

            If Me.TempReponsesAuxQuestions.ContainsKey(145) Then StatutActuel = Me.TempReponsesAuxQuestions(145).Libelle
            reponsesMemorisees = True
            ' The answer to question 36 is what gets mapped to a form label here: status "TNS"
            ' with "EURL à l'IR" gives "EI", and an unmapped answer gives an empty label.
            LabelCalculSituationActuelle = ObtenirLabelCalculChoixStatutSituationActuelle(StatutActuel, typeIntervenant)

            ReinitDatatableRubrique()
            ' In Rubrique mode only the IRPP amount and the requested rubric are computed; the
            ' IRPP one is needed because the flat-tax step reads its saved results.
            If TypeCalcul = eTypeCalcul.Rubrique Then
                'Pour le calcul, on s'assure de calculer la rubrique Montant de IRPP
                CalculRubrique(CodeRubriqueMontantIRPP, "", CodeRubriqueMontantIRPP, "", False)
                CalculRubrique(CodeCalcul, "", CodeCalcul, "", False)    'On lance le calcul de la situation actuelle pour avoir le dernier calul de la situation actuelle
            Else
                LancerTousLesCalculs()
            End If
            ' The current results are saved under "ACTUEL" and under the current form's label,
            ' which is why the loop below can skip that form.
            DonneesRubriqueCalcul.SauverToutesLesValeursDans(Me.HtRubriques, "ACTUEL", "", False)
            DonneesRubriqueCalcul.SauverToutesLesValeursDans(Me.HtRubriques, LabelCalculSituationActuelle, "", False)
            'Si le suffixe est vide, on ajoute un suffixe supplémentaire pour avoir la valeur pour la situation APRES
            If String.IsNullOrEmpty(suffixeEtape) Then
                DonneesRubriqueCalcul.SauverToutesLesValeursDans(Me.HtRubriques, "ACTUEL_PHASE1", "", False)
                ReinitialiserReponsesQuestions(listeQuestionsPrestationsFacultatives)
            Else
                DonneesRubriqueCalcul.SauverToutesLesValeursDans(Me.HtRubriques, "ACTUEL" & suffixeEtape, "", False)
                DonneesRubriqueCalcul.SauverToutesLesValeursDans(Me.HtRubriques, LabelCalculSituationActuelle & suffixeEtape, "", False)
            End If
            ' True makes the flipped-option tax and the difference also go under "ACTUEL" plus the
            ' suffix.
            CalculerRubriquesSpecifiquesFlatTax2017(LabelCalculSituationActuelle, suffixeEtape, True)

            ' typeDAffaires was read before this overwrite, so the agricultural tests below still
            ' use the client's original answer 146.
            If StatutActuel <> "TNS" Then
                'Si la situation actuelle n'est pas un TNS, la question 146 reprend la réponse de la question 668
                TempReponsesAuxQuestions(146).Libelle = TempReponsesAuxQuestions(668).Libelle
            End If
            ' The TNS forms run first with question 146 kept. Only the later employee forms clear
            ' it, so this order matters.
            CalculChoixDuStatutUnitaire("EI", "Entreprise Individuelle à l'IR", "TNS", False, suffixeEtape, "IR")
            If StatutActuel <> "TNS" Then TempReponsesAuxQuestions(146).Libelle = TempReponsesAuxQuestions(668).Libelle
            CalculChoixDuStatutUnitaire("EIIS", "Entreprise Individuelle à l'IS", "TNS", False, suffixeEtape, "IS")
            CalculChoixDuStatutUnitaire("EURL", "EURL à l'IS", "TNS", False, suffixeEtape, "IS")
            CalculChoixDuStatutUnitaire("EULARL", "EULARL à l'IS", "TNS", False, suffixeEtape, "IS")
            CalculChoixDuStatutUnitaire("SARLMAJ", "SARL à l'IS", "TNS", False, suffixeEtape, "IS")
            CalculChoixDuStatutUnitaire("SELARLMAJ", "SELARL", "TNS", False, suffixeEtape, "IS")
            CalculChoixDuStatutUnitaire("EIRLIS", "EIRL à l'IS", "TNS", False, suffixeEtape, "IS")
            'Si le prospect est un exploitant agricole
            If typeDAffaires = "MSA (Exploitant agricole)" Then
                CalculChoixDuStatutUnitaire("GAEC", "GAEC à l'IR", "TNS", False, suffixeEtape, "IR")
                CalculChoixDuStatutUnitaire("EARLIR", "EARL à l'IR", "TNS", False, suffixeEtape, "IR")
                CalculChoixDuStatutUnitaire("EARLIS", "EARL à l'IS", "TNS", False, suffixeEtape, "IS")
            End If
            CalculChoixDuStatutUnitaire("SARLMIN", "SARL à l'IS", "Salarié", True, suffixeEtape, "IS")
            CalculChoixDuStatutUnitaire("SA", "SA à l'IS", "Salarié", True, suffixeEtape, "IS")
            If typeDAffaires = "MSA (Exploitant agricole)" Then
                CalculChoixDuStatutUnitaire("SCEAIS", "SCEA à l'IS", "Salarié", True, suffixeEtape, "IS")
                CalculChoixDuStatutUnitaire("SCEAIR", "SCEA à l'IR", "Salarié", True, suffixeEtape, "IR")
            End If

            'On restitue les réponses aux questions faites avant le calcul:
            If Me.TempReponsesAuxQuestions.ContainsKey(36) Then Me.TempReponsesAuxQuestions(36).Libelle = typeIntervenant
            ' Restored from the copies taken at the start; 145 comes back from StatutActuel, read
            ' before the loop.
            If Me.TempReponsesAuxQuestions.ContainsKey(146) Then Me.TempReponsesAuxQuestions(146).Libelle = typeDAffaires
            If Me.TempReponsesAuxQuestions.ContainsKey(668) Then Me.TempReponsesAuxQuestions(668).Libelle = formeJuridiqueProspect
            If Me.TempReponsesAuxQuestions.ContainsKey(145) Then Me.TempReponsesAuxQuestions(145).Libelle = Me.StatutActuel
            If Me.TempReponsesAuxQuestions.ContainsKey(1429) Then Me.TempReponsesAuxQuestions(1429).Libelle = regimeFiscal

            'On relance le calcul de la situation actuelle pour avoir les bonnes valeurs dans les rubriques après le calcul du choix du statut
            ReinitDatatableRubrique()
            ' The last replay and the flat-tax step left the rubric table holding another form's
            ' or the flipped option's values. This recompute leaves it on the client's real
            ' answers, which LancerCalcul then reads.
            If TypeCalcul = eTypeCalcul.Rubrique Then
                CalculRubrique(CodeCalcul, "", CodeCalcul, "", False)    'On lance le calcul de la situation actuelle pour avoir le dernier calul de la situation actuelle
            Else
                LancerTousLesCalculs()
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "Calculateur.CalculChoixDuStatut", LoggingManager.eTypeLogApplication.Log_Seul)
            If reponsesMemorisees Then
                If Me.TempReponsesAuxQuestions.ContainsKey(36) Then Me.TempReponsesAuxQuestions(36).Libelle = typeIntervenant
                If Me.TempReponsesAuxQuestions.ContainsKey(146) Then Me.TempReponsesAuxQuestions(146).Libelle = typeDAffaires
                If Me.TempReponsesAuxQuestions.ContainsKey(668) Then Me.TempReponsesAuxQuestions(668).Libelle = formeJuridiqueProspect
                If Me.TempReponsesAuxQuestions.ContainsKey(145) Then Me.TempReponsesAuxQuestions(145).Libelle = Me.StatutActuel
                If Me.TempReponsesAuxQuestions.ContainsKey(1429) Then Me.TempReponsesAuxQuestions(1429).Libelle = regimeFiscal
                If Me.TempReponsesAuxQuestions.ContainsKey(NumeroQuestionOptionPFU) Then Me.TempReponsesAuxQuestions(NumeroQuestionOptionPFU).Libelle = reponseOptionPFU
            End If
            Throw
        End Try
    End Sub

    ''' <summary>
    '''   Lancement du calcul pour une forme juridique donnée
    ''' </summary>
    Private Sub CalculChoixDuStatutUnitaire(libelleFormeJuridique As String,
                                            reponseQuestion36 As String,
                                            reponseQuestion145 As String,
                                            viderQuestion146 As Boolean,
                                            suffixeEtape As String,
                                            reponseQuestion1429 As String)
        ' The current form was already computed and saved before the loop, so it is skipped; for
        ' example, a current label of "EURL" skips the "EURL à l'IS" call. An empty current label
        ' matches no form, so then every form runs.
        If LabelCalculSituationActuelle <> libelleFormeJuridique Then
            ReinitDatatableRubrique()
            ' These keys must exist: a missing one throws, and the exception, caught in
            ' CalculChoixDuStatut, stops the remaining forms there.
            TempReponsesAuxQuestions(36).Libelle = reponseQuestion36
            TempReponsesAuxQuestions(145).Libelle = reponseQuestion145
            TempReponsesAuxQuestions(1429).Libelle = reponseQuestion1429
            ' Passed True only by the employee forms.
            If viderQuestion146 Then TempReponsesAuxQuestions(146).Libelle = String.Empty

            If TypeCalcul = eTypeCalcul.Rubrique Then
                ' On lance le calcul de la situation actuelle pour avoir le dernier calcul de la situation actuelle
                CalculRubrique(CodeCalcul, "", CodeCalcul, "", False)
            Else
                LancerTousLesCalculs()
            End If

            ' In phase 1 the suffix is empty, so both saves use the same key; in phase 2 the
            ' unsuffixed key ends up holding phase 2 values.
            DonneesRubriqueCalcul.SauverToutesLesValeursDans(Me.HtRubriques, libelleFormeJuridique & suffixeEtape, "", False)
            DonneesRubriqueCalcul.SauverToutesLesValeursDans(Me.HtRubriques, libelleFormeJuridique, "", False)
            ' Runs after the saves because it clears the rubric table and recomputes with the
            ' flat-tax answer flipped.
            CalculerRubriquesSpecifiquesFlatTax2017(libelleFormeJuridique, suffixeEtape, False)
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the IRPP amount with the flat-tax answer flipped and stores that amount and its
    ''' gap to the normal result under the form's key. It also sets the output label, then puts the
    ''' original answer back.
    ''' </summary>
    Private Sub CalculerRubriquesSpecifiquesFlatTax2017(libelleFormeJuridique As String, suffixeEtape As String, estFormeJuridiqueActuelle As Boolean)
        'Inversion de l'option PFU
        Dim reponseQuestion As String = Me.TempReponsesAuxQuestions(NumeroQuestionOptionPFU).Libelle
        ' Any answer other than "Oui", including an empty one, is flipped to "Oui".
        If reponseQuestion = "Oui" Then
            Me.TempReponsesAuxQuestions(NumeroQuestionOptionPFU).Libelle = "Non"
        Else
            Me.TempReponsesAuxQuestions(NumeroQuestionOptionPFU).Libelle = "Oui"
        End If
        Dim resultat As String = String.Empty
        Me.ReinitDatatableRubrique()

        ' If the rubric does not end OK, nothing is stored for this form, but the answer is still
        ' restored below.
        If CalculRubrique(CodeRubriqueMontantIRPP, resultat, CodeRubriqueMontantIRPP, "", False) = eEtatResultatCalcul.OK Then
            Me.HtDonnees(CodeDonneeReferenceMontantIrppOptionInversePFU).valeurNumerique = CDbl(resultat)

            If Me.HtDonnees(CodeDonneeReferenceMontantIrppOptionInversePFU).ValeursNumeriques Is Nothing Then
                Me.HtDonnees(CodeDonneeReferenceMontantIrppOptionInversePFU).ValeursNumeriques = New Dictionary(Of String, Double)()
            End If
            ' Keyed by form and phase so every form keeps its own value; the plain valeurNumerique
            ' holds only the latest one.
            Me.HtDonnees(CodeDonneeReferenceMontantIrppOptionInversePFU).ValeursNumeriques(libelleFormeJuridique & suffixeEtape) = CDbl(resultat)
            If estFormeJuridiqueActuelle Then
                Me.HtDonnees(CodeDonneeReferenceMontantIrppOptionInversePFU).ValeursNumeriques("ACTUEL" & suffixeEtape) = CDbl(resultat)
            End If

            'La rubrique économie réalisée par le PFU (différence entre les résultats du montant d’IRPP inclus le PFU et le montant d’IRPP hors PFU)
            If Me.HtRubriques(CodeRubriqueMontantIRPP).resultats.ContainsKey(libelleFormeJuridique & suffixeEtape) Then
                Me.HtDonnees(Me.CodeDonneeReferenceDifferencePFU).valeurNumerique = CDbl(Me.HtRubriques(Me.CodeRubriqueMontantIRPP).resultats(libelleFormeJuridique & suffixeEtape)) - CDbl(resultat)
                Me.HtRubriques(Me.CodeRubriqueDifferencePFU).resultat = Me.HtDonnees(Me.CodeDonneeReferenceDifferencePFU).valeurNumerique.ToString()
            End If
            If Me.HtDonnees(Me.CodeDonneeReferenceDifferencePFU).ValeursNumeriques Is Nothing Then
                Me.HtDonnees(Me.CodeDonneeReferenceDifferencePFU).ValeursNumeriques = New Dictionary(Of String, Double)()
            End If
            Me.HtDonnees(Me.CodeDonneeReferenceDifferencePFU).ValeursNumeriques(libelleFormeJuridique & suffixeEtape) = Me.HtDonnees(Me.CodeDonneeReferenceDifferencePFU).valeurNumerique
            ' Created on first use, as are the dictionaries above.
            If Me.HtRubriques(Me.CodeRubriqueDifferencePFU).resultats Is Nothing Then Me.HtRubriques(Me.CodeRubriqueDifferencePFU).resultats = New Hashtable()
            Me.HtRubriques(Me.CodeRubriqueDifferencePFU).resultats(libelleFormeJuridique & suffixeEtape) = Me.HtDonnees(Me.CodeDonneeReferenceDifferencePFU).valeurNumerique

            If estFormeJuridiqueActuelle Then
                Me.HtDonnees(Me.CodeDonneeReferenceDifferencePFU).ValeursNumeriques("ACTUEL" & suffixeEtape) = Me.HtDonnees(Me.CodeDonneeReferenceDifferencePFU).valeurNumerique
                Me.HtRubriques(Me.CodeRubriqueDifferencePFU).resultats("ACTUEL" & suffixeEtape) = Me.HtDonnees(Me.CodeDonneeReferenceDifferencePFU).valeurNumerique
            End If

            'Libellé de la donnée de sortie
            If reponseQuestion = "Oui" Then
                Me.HtDonnees(Me.CodeDonneeReferenceLibelléPFU).valeurText = "Montant de l'impôt sans PFU (à titre indicatif)"
            Else
                Me.HtDonnees(Me.CodeDonneeReferenceLibelléPFU).valeurText = "Montant de l'impôt avec PFU (à titre indicatif)"
            End If
        End If

        'On refixe NumeroQuestionOptionPFU dans son ètat original.
        Me.TempReponsesAuxQuestions(NumeroQuestionOptionPFU).Libelle = reponseQuestion
    End Sub

    ''' <summary>
    ''' Maps the status and the form answer to the label a candidate form is saved under.
    ''' Comparisons are case-insensitive under Option Compare Text, so "Entreprise Individuelle à
    ''' L'IS" also matches "l'IS". An empty result means no candidate is skipped.
    ''' </summary>
    Private Function ObtenirLabelCalculChoixStatutSituationActuelle(statutActuel As String, formeJuridiqueActuelle As String) As String
        Dim calculSituationActuelle As String

        If statutActuel = "TNS" Then
            Select Case formeJuridiqueActuelle
                ' Several IR forms share "EI", so for any of them the EI candidate is skipped in
                ' the loop.
                Case "Entreprise Individuelle à l'IR", "EULARL à l'IR", "EURL à l'IR", "EIRL à l'IR"
                    calculSituationActuelle = "EI"
                Case "Entreprise Individuelle à L'IS"
                    calculSituationActuelle = "EIIS"
                Case "EURL à l'IS"
                    calculSituationActuelle = "EURL"
                Case "EULARL à l'IS"
                    calculSituationActuelle = "EULARL"
                Case "SARL à l'IS"
                    calculSituationActuelle = "SARLMAJ"
                Case "SELARL"
                    calculSituationActuelle = "SELARLMAJ"
                Case "SARL de Famille (majo)"
                    'N'est plus autorisé à effectuer un choix de statut depuis l'instruction N°277-32 de 2018
                    calculSituationActuelle = String.Empty
                Case "EIRL à l'IS"
                    calculSituationActuelle = "EIRLIS"
                Case "SCEA à l'IS", "EARL à l'IS", "GAEC à l'IS"
                    calculSituationActuelle = "EARLIS"
                Case "SCEA à l'IR", "EARL à l'IR"
                    calculSituationActuelle = "EARLIR"
                Case "GAEC à l'IR"
                    calculSituationActuelle = "GAEC"
                Case "SNC"
                    'N'est plus autorisé à effectuer un choix de statut depuis l'instruction N°277-32 de 2018
                    calculSituationActuelle = String.Empty
                ' Unlisted forms, like those excluded above, give an empty label.
                Case Else
                    calculSituationActuelle = String.Empty
            End Select
        Else
            ' Any status other than "TNS", including an empty one, goes through this mapping.
            Select Case formeJuridiqueActuelle
                Case "SARL à l'IS", "SELARL"
                    calculSituationActuelle = "SARLMIN"
                Case "SA à l'IS", "SAS à l'IS", "SASU à l'IS", "SELAFA", "SELAS"
                    calculSituationActuelle = "SA"
                Case "SARL de Famille (mino)"
                    'N'est plus autorisé à effectuer un choix de statut depuis l'instruction N°277-32 de 2018
                    calculSituationActuelle = String.Empty
                Case "SNC"
                    'N'est plus autorisé à effectuer un choix de statut depuis l'instruction N°277-32 de 2018
                    calculSituationActuelle = String.Empty
                Case "EIRL à l'IR"
                    calculSituationActuelle = "EI"
                Case "SCEA à l'IS", "EARL à l'IS"
                    calculSituationActuelle = "SCEAIS"
                Case "SCEA à l'IR", "EARL à l'IR"
                    calculSituationActuelle = "SCEAIR"
                Case Else
                    calculSituationActuelle = String.Empty
            End Select
        End If
        Return calculSituationActuelle
    End Function

End Class
End Namespace
