Imports System.Windows.Forms
Imports ZendaTro
Imports Welvovo.Communs
Imports Welvovo.Model
Imports Dordabex.Communs.Communs
Imports Syncfusion.Windows.Forms.Grid

Partial Public Class ucCalcul
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Returns True when at least one of the two lists holds a strictly positive value, so the
    ''' caller can tell whether the death-capital chart has anything to show.
    ''' </summary>
    Private Function PreparerGraphiqueCS_DecesCapital(ByVal indexActuel As Integer _
                                                 , ByVal statutActuel As String _
                                                 , ByRef ucGraph As ucGraphCS_PrestationsWPF _
                                                 , ByVal suffixeEtape As String) As Boolean

        ucGraph.IndexPrestationsActuelles = indexActuel
        ucGraph.StatutActuel = statutActuel

        ' Thirteen secondary labels are added, while each point list holds fifteen values.
        ucGraph.LibellesSecondaires = New List(Of String)
        For index = 1 To 13
            ucGraph.LibellesSecondaires.Add("Capital décès")
        Next

        ' -1 is set here instead of a figure read from a rubric, which the revenue chart does read
        ' from ACTUEL.
        ucGraph.PrestationsActuelles = -1

        SelectionnerListespointsWPF(ucGraph, suffixeEtape)

        Dim retour = True
        ' This assignment replaces the initial True, so the result depends only on the two calls.
        retour = PreparerDonneesGraphiqueCS_Prestation(_listPoints_RO1, 726, 1069, "")
        ' The call is the left operand of OrElse, so it always runs; only the earlier result is
        ' short-circuited. If the first list is all zeros and this one has 1200, the method
        ' returns True.
        retour = PreparerDonneesGraphiqueCS_Prestation(_listPoints_PF1, 317301, 317304, "") OrElse retour

        ' Sixteen labels in four groups of four, with one named label at the start of each group.
        ucGraph.ListeLibellesSeries = New List(Of String)({"TNS", "", "", "", "Salarié", "", "", "", "Contrats facultatifs", "", "", "", "Contrats facultatifs", "", "", ""})

        Return retour
    End Function

    ''' <summary>
    ''' Same steps as the death-capital preparer, but it reads retirement rubrics. Its TNS and
    ''' salaried codes are not in consecutive order.
    ''' </summary>
    Private Function PreparerGraphiqueCS_Retraite(ByVal indexActuel As Integer _
                                                 , ByVal statutActuel As String _
                                                 , ByRef ucGraph As ucGraphCS_PrestationsWPF _
                                                 , ByVal suffixeEtape As String) As Boolean

        ucGraph.IndexPrestationsActuelles = indexActuel
        ucGraph.StatutActuel = statutActuel

        ucGraph.LibellesSecondaires = New List(Of String)
        For index = 1 To 13
            ucGraph.LibellesSecondaires.Add("Retraite annuelle")
        Next

        ucGraph.PrestationsActuelles = -1

        SelectionnerListespointsWPF(ucGraph, suffixeEtape)

        Dim retour = True
        retour = PreparerDonneesGraphiqueCS_Prestation(_listPoints_RO1, 317835, 1088, "")
        retour = PreparerDonneesGraphiqueCS_Prestation(_listPoints_PF1, 317851, 317852, "") OrElse retour

        ucGraph.ListeLibellesSeries = New List(Of String)({"TNS", "", "", "", "Salarié", "", "", "", "Contrats facultatifs", "", "", "", "Contrats facultatifs", "", "", ""})

        Return retour
    End Function

    ''' <summary>
    ''' Builds one 15-value list from a TNS rubric and a salaried rubric and returns whether any
    ''' value is above zero. A code of zero or below replaces that rubric with a synthetic rubric
    ''' whose state is OK and whose keys are all zero. One side can therefore be absent: with a
    ''' salaried code of 0, the SARLMIN and SA values become 0.
    ''' </summary>
    Private Function PreparerDonneesGraphiqueCS_Prestation(ByRef listeDePoints As List(Of Double), ByVal codeRubriquePrestationsTNS As Integer, ByVal codeRubriquePrestationsSalarie As Integer, ByVal suffixeEtape As String) As Boolean

        ' The list is cleared first. If either rubric is not OK, nothing is added, the list stays
        ' empty and the method returns False.
        listeDePoints.Clear()
        Dim prestationsTNS As DonneesRubriqueCalcul = Nothing
        Dim prestationsSalarie As DonneesRubriqueCalcul = Nothing

        If codeRubriquePrestationsTNS > 0 Then
            prestationsTNS = monCalculateur.renvoiRubrique(codeRubriquePrestationsTNS)
        Else
            ' The synthetic keys use the same names and suffix as the reads below, so every lookup
            ' finds a stored zero.
            prestationsTNS = New DonneesRubriqueCalcul(New DonneesRubriques)
            prestationsTNS.etat = ZendaTro.Dordabex.Calculateur.eEtatResultatCalcul.OK
            prestationsTNS.resultats = New Hashtable
            prestationsTNS.resultats.Add("ACTUEL_PHASE1", 0)
            prestationsTNS.resultats.Add("EI" & suffixeEtape, 0)
            prestationsTNS.resultats.Add("EIIS" & suffixeEtape, 0)
            prestationsTNS.resultats.Add("EURL" & suffixeEtape, 0)
            prestationsTNS.resultats.Add("EULARL" & suffixeEtape, 0)
            prestationsTNS.resultats.Add("SARLMAJ" & suffixeEtape, 0)
            prestationsTNS.resultats.Add("SELARLMAJ" & suffixeEtape, 0)
            prestationsTNS.resultats.Add("SARLMIN" & suffixeEtape, 0)
            prestationsTNS.resultats.Add("SA" & suffixeEtape, 0)
            prestationsTNS.resultats.Add("EIRLIS" & suffixeEtape, 0)
            prestationsTNS.resultats.Add("SCEAIS" & suffixeEtape, 0)
            prestationsTNS.resultats.Add("SCEAIR" & suffixeEtape, 0)
            prestationsTNS.resultats.Add("GAEC" & suffixeEtape, 0)
            prestationsTNS.resultats.Add("EARLIR" & suffixeEtape, 0)
            prestationsTNS.resultats.Add("EARLIS" & suffixeEtape, 0)
        End If

        If codeRubriquePrestationsSalarie > 0 Then
            prestationsSalarie = monCalculateur.renvoiRubrique(codeRubriquePrestationsSalarie)
        Else
            prestationsSalarie = New DonneesRubriqueCalcul(New DonneesRubriques)
            prestationsSalarie.etat = ZendaTro.Dordabex.Calculateur.eEtatResultatCalcul.OK
            prestationsSalarie.resultats = New Hashtable
            prestationsSalarie.resultats.Add("ACTUEL_PHASE1", 0)
            prestationsSalarie.resultats.Add("EI" & suffixeEtape, 0)
            prestationsSalarie.resultats.Add("EIIS" & suffixeEtape, 0)
            prestationsSalarie.resultats.Add("EURL" & suffixeEtape, 0)
            prestationsSalarie.resultats.Add("EULARL" & suffixeEtape, 0)
            prestationsSalarie.resultats.Add("SARLMAJ" & suffixeEtape, 0)
            prestationsSalarie.resultats.Add("SELARLMAJ" & suffixeEtape, 0)
            prestationsSalarie.resultats.Add("SARLMIN" & suffixeEtape, 0)
            prestationsSalarie.resultats.Add("SA" & suffixeEtape, 0)
            prestationsSalarie.resultats.Add("EIRLIS" & suffixeEtape, 0)
            prestationsSalarie.resultats.Add("SCEAIS" & suffixeEtape, 0)
            prestationsSalarie.resultats.Add("SCEAIR" & suffixeEtape, 0)
            prestationsSalarie.resultats.Add("GAEC" & suffixeEtape, 0)
            prestationsSalarie.resultats.Add("EARLIR" & suffixeEtape, 0)
            prestationsSalarie.resultats.Add("EARLIS" & suffixeEtape, 0)
        End If

        ' Both rubrics must be OK; one failed rubric leaves the whole chart without values.
        If prestationsTNS.etat = ZendaTro.Dordabex.Calculateur.eEtatResultatCalcul.OK AndAlso prestationsSalarie.etat = ZendaTro.Dordabex.Calculateur.eEtatResultatCalcul.OK Then
            ' ACTUEL_PHASE1 is read without the suffix, so the first value is the phase-1 current
            ' situation whatever the suffix is.
            listeDePoints.Add(CDbl(prestationsTNS.resultats("ACTUEL_PHASE1")))
            listeDePoints.Add(CDbl(prestationsTNS.resultats("EI" & suffixeEtape)))
            listeDePoints.Add(CDbl(prestationsTNS.resultats("EIIS" & suffixeEtape)))
            listeDePoints.Add(CDbl(prestationsTNS.resultats("EURL" & suffixeEtape)))
            listeDePoints.Add(CDbl(prestationsTNS.resultats("EULARL" & suffixeEtape)))
            listeDePoints.Add(CDbl(prestationsTNS.resultats("SARLMAJ" & suffixeEtape)))
            listeDePoints.Add(CDbl(prestationsTNS.resultats("SELARLMAJ" & suffixeEtape)))
            ' Only the SARLMIN and SA values, at positions 7 and 8, come from the salaried rubric;
            ' every other position comes from the TNS rubric.
            listeDePoints.Add(CDbl(prestationsSalarie.resultats("SARLMIN" & suffixeEtape)))
            listeDePoints.Add(CDbl(prestationsSalarie.resultats("SA" & suffixeEtape)))
            listeDePoints.Add(CDbl(prestationsTNS.resultats("EIRLIS" & suffixeEtape)))
            listeDePoints.Add(CDbl(prestationsTNS.resultats("SCEAIS" & suffixeEtape)))
            listeDePoints.Add(CDbl(prestationsTNS.resultats("SCEAIR" & suffixeEtape)))
            listeDePoints.Add(CDbl(prestationsTNS.resultats("GAEC" & suffixeEtape)))
            listeDePoints.Add(CDbl(prestationsTNS.resultats("EARLIR" & suffixeEtape)))
            listeDePoints.Add(CDbl(prestationsTNS.resultats("EARLIS" & suffixeEtape)))
        End If

        ' Only strictly positive values count. An empty list, or one like [0, -500, 0], returns
        ' False.
        Dim aucunPositif = True
        For Each coord As Double In listeDePoints
            If coord > 0 Then
                aucunPositif = False
                Exit For
            End If
        Next
        Return (Not aucunPositif)
    End Function

    ''' <summary>
    ''' With an empty suffix this fills UcGraphCS1 and the phase-1 list of UcGraphCS2. With any
    ''' other suffix it fills only the phase-2 list of UcGraphCS2. The status is set on both graphs
    ''' in either case.
    ''' </summary>
    Private Sub PreparerGraphiqueCSRevenus(ByVal statutActuel As String, ByVal formeJuridiqueActuelle As String, ByVal suffixeEtape As String)

        FenetrePrincipale.UcSyntheseCS1.UcGraphCS1.StatutActuel = statutActuel
        FenetrePrincipale.UcSyntheseCS1.UcGraphCS2.StatutActuel = statutActuel

        ' Only the lists chosen by the suffix are cleared here, because AlimenterPointsCS appends
        ' values rather than replacing them.
        If String.IsNullOrEmpty(suffixeEtape) Then
            FenetrePrincipale.UcSyntheseCS1.UcGraphCS1.ListeDePoints_RO1.Clear()
            FenetrePrincipale.UcSyntheseCS1.UcGraphCS2.ListeDePoints_RO1.Clear()
        Else
            FenetrePrincipale.UcSyntheseCS1.UcGraphCS2.ListeDePoints_RO1_Phase2.Clear()
        End If

        Dim rubRevenuDispo As DonneesRubriqueCalcul
        ' The rubric is looked up by name. If its state is not OK, nothing below runs and the
        ' cleared list stays empty.
        rubRevenuDispo = monCalculateur.renvoiRubrique("TAB_OptiCOM_Détaillé_RevenuDisponible1")
        If rubRevenuDispo.etat = ZendaTro.Dordabex.Calculateur.eEtatResultatCalcul.OK Then
            If String.IsNullOrEmpty(suffixeEtape) Then
                ' The key is "ACTUEL" plus the suffix, so phase 1 reads "ACTUEL" while the points
                ' below start from "ACTUEL_PHASE1".
                FenetrePrincipale.UcSyntheseCS1.UcGraphCS1.PrestationsActuelles = CDbl(rubRevenuDispo.resultats("ACTUEL" & suffixeEtape))


                FenetrePrincipale.UcSyntheseCS1.UcGraphCS1.IndexPrestationsActuelles = ObtenirIndexChoixStatutSituationActuelle(statutActuel, formeJuridiqueActuelle)

                AlimenterPointsCS(rubRevenuDispo, FenetrePrincipale.UcSyntheseCS1.UcGraphCS1.ListeDePoints_RO1, suffixeEtape)
                AlimenterPointsCS(rubRevenuDispo, FenetrePrincipale.UcSyntheseCS1.UcGraphCS2.ListeDePoints_RO1, suffixeEtape)
                FenetrePrincipale.UcSyntheseCS1.UcGraphCS1.ListeLibellesSeries = New List(Of String)({"TNS", "", "", "", "Salarié", "", "", "", "", "", "", "", "", "", "", ""})
            Else
                FenetrePrincipale.UcSyntheseCS1.UcGraphCS2.PrestationsActuelles = CDbl(rubRevenuDispo.resultats("ACTUEL" & suffixeEtape))
                FenetrePrincipale.UcSyntheseCS1.UcGraphCS2.IndexPrestationsActuelles = ObtenirIndexChoixStatutSituationActuelle(statutActuel, formeJuridiqueActuelle)

                ' An empty suffix is passed, so the phase-2 list is filled from the same
                ' unsuffixed keys as phase 1.
                AlimenterPointsCS(rubRevenuDispo, FenetrePrincipale.UcSyntheseCS1.UcGraphCS2.ListeDePoints_RO1_Phase2, "")
                FenetrePrincipale.UcSyntheseCS1.UcGraphCS2.ListeLibellesSeries = New List(Of String)({"TNS", "", "", "", "Salarié", "", "", "", "", "", "", "", "", "", "", ""})
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends 15 values in the same legal-form order as PreparerDonneesGraphiqueCS_Prestation, all
    ''' taken from a single rubric. A key missing from the Hashtable returns Nothing, which CDbl
    ''' turns into 0.
    ''' </summary>
    Private Sub AlimenterPointsCS(ByVal rubRevenuDispo As DonneesRubriqueCalcul, ByVal listPoints As List(Of Double), ByVal suffixeEtape As String)

        listPoints.Add(CDbl(rubRevenuDispo.resultats("ACTUEL_PHASE1")))
        listPoints.Add(CDbl(rubRevenuDispo.resultats("EI" & suffixeEtape)))
        listPoints.Add(CDbl(rubRevenuDispo.resultats("EIIS" & suffixeEtape)))
        listPoints.Add(CDbl(rubRevenuDispo.resultats("EURL" & suffixeEtape)))
        listPoints.Add(CDbl(rubRevenuDispo.resultats("EULARL" & suffixeEtape)))
        listPoints.Add(CDbl(rubRevenuDispo.resultats("SARLMAJ" & suffixeEtape)))
        listPoints.Add(CDbl(rubRevenuDispo.resultats("SELARLMAJ" & suffixeEtape)))
        listPoints.Add(CDbl(rubRevenuDispo.resultats("SARLMIN" & suffixeEtape)))
        listPoints.Add(CDbl(rubRevenuDispo.resultats("SA" & suffixeEtape)))
        listPoints.Add(CDbl(rubRevenuDispo.resultats("EIRLIS" & suffixeEtape)))
        listPoints.Add(CDbl(rubRevenuDispo.resultats("SCEAIS" & suffixeEtape)))
        listPoints.Add(CDbl(rubRevenuDispo.resultats("SCEAIR" & suffixeEtape)))
        listPoints.Add(CDbl(rubRevenuDispo.resultats("GAEC" & suffixeEtape)))
        listPoints.Add(CDbl(rubRevenuDispo.resultats("EARLIR" & suffixeEtape)))
        listPoints.Add(CDbl(rubRevenuDispo.resultats("EARLIS" & suffixeEtape)))

    End Sub

    ''' <summary>
    ''' Picks which screen's questions apply. Only the exact, case-sensitive status "TNS" gets the
    ''' TNS screen; any other value, including an empty one, gets the salaried screen.
    ''' </summary>
    Private Function ObtenirQuestionsPrestationsFacultatives(ByVal statutActuel As String) As List(Of Integer)
        If statutActuel = "TNS" Then
            Return Question.ObtenirQuestionsEcran("OPresPvTNS")
        Else
            Return Question.ObtenirQuestionsEcran("OPresPvSal")
        End If
    End Function
    ''' <summary>
    ''' Uses the same TNS rule as the benefits question lookup, but for the optional-contributions
    ''' screens.
    ''' </summary>
    Private Function ObtenirQuestionsCotisationsFacultatives(ByVal statutActuel As String) As List(Of Integer)
        If statutActuel = "TNS" Then
            Return Question.ObtenirQuestionsEcran("OCotFacTns")
        Else
            Return Question.ObtenirQuestionsEcran("OCotFacSal")
        End If
    End Function

    ''' <summary>
    ''' Maps a status and a legal-form label to the current-situation index given to the graphs.
    ''' Labels must match exactly, and unknown forms return -1. For example, TNS with "GAEC à l'IS"
    ''' gives 13, while a salaried status with the same form falls to Case Else and gives -1.
    ''' </summary>
    Private Function ObtenirIndexChoixStatutSituationActuelle(ByVal statutActuel As String, ByVal formeJuridiqueActuelle As String) As Integer
        Dim index As Integer
        If statutActuel = "TNS" Then
            Select Case formeJuridiqueActuelle
                ' Several income-tax forms share index 0.
                Case "Entreprise Individuelle à l'IR", "EULARL à l'IR", "EURL à l'IR", "EIRL à l'IR" : index = 0
                Case "Entreprise Individuelle à l'IS" : index = 1
                Case "EURL à l'IS" : index = 2
                Case "EULARL à l'IS" : index = 3
                Case "SARL à l'IS" : index = 4
                Case "SELARL" : index = 5
                Case "SARL de Famille (majo)" : index = -1
                Case "EIRL à l'IS" : index = 8
                Case "SCEA à l'IS", "EARL à l'IS", "GAEC à l'IS" : index = 13
                Case "SCEA à l'IR", "EARL à l'IR" : index = 12
                Case "GAEC à l'IR" : index = 11
                Case "SNC" : index = -1
                Case Else : index = -1
            End Select
        Else
            Select Case formeJuridiqueActuelle
                Case "SARL à l'IS", "SELARL" : index = 6
                Case "SA à l'IS", "SAS à l'IS", "SASU à l'IS", "SELAFA", "SELAS" : index = 7
                Case "SARL de Famille (mino)" : index = -1
                Case "SNC" : index = -1
                ' "EIRL à l'IR" gives 0 under either status.
                Case "EIRL à l'IR" : index = 0
                Case "SCEA à l'IS", "EARL à l'IS" : index = 9
                Case "SCEA à l'IR", "EARL à l'IR" : index = 10
                Case Else : index = -1
            End Select
        End If
        Return index
    End Function

    ''' <summary>
    ''' Runs on a worker thread and picks the calculation from the selected study's NoteInterne.
    ''' Phase-2 variants pass 2 to the same routine their phase-1 variant uses.
    ''' </summary>
    Private Sub ThrCalcul()
        ' Set before any calculation runs, so controls touched from this thread do not raise
        ' cross-thread InvalidOperationException. The property is Shared, so the setting applies
        ' to every control.
        Control.CheckForIllegalCrossThreadCalls = False
        Dim resOK As Boolean
        Dim etude = Lecteur.retourneObjet(EtudeSelectionnee)
        ' ToUpper makes the match case-insensitive. Any note not listed falls back to
        ' LancerLesCalculsDesRubriques.
        Select Case etude.NoteInterne.ToUpper
            Case "OPTIMUM"
                resOK = LancerLesCalculsOptimum()

            Case "OPTIMUM BONUS ENTREPRISE", "OPTIMUM BONUS DIRIGEANT"
                resOK = lancerlescalculsOptimumBonus()

            Case "CHOIX DU STATUT" : resOK = lancerlescalculsChoixDuStatut(1)
            Case "CHOIX DU STATUT - PHASE 2" : resOK = lancerlescalculsChoixDuStatut(2)

            Case "DIAGNOSTIC RETRAITE", "OPTIMISATION RETRAITE", "RETRAITE EXPRESS"
                resOK = lancerleCalculDiagnosticRetraite(1)

            Case "RETRAITE EXPRESS - PHASE 2"
                resOK = lancerleCalculDiagnosticRetraite(2)

            Case "AUDIT PREVOYANCE" : resOK = LancerLesCalculsAuditPrevoyance(1)
            Case "AUDIT PREVOYANCE - PHASE 2" : resOK = LancerLesCalculsAuditPrevoyance(2)

            Case "ERE" : resOK = lancerlescalculsERE()

            Case "RVC" : resOK = LancerLesCalculsRenteViagereParCapitalisation()

            Case Else : resOK = LancerLesCalculsDesRubriques()
        End Select


        ' BeginInvoke queues ThrCalculFin on Label1's UI thread, with resOK as the sender, and
        ' returns without waiting. Any exception from the call, for example a control without a
        ' handle, is caught and dropped, so the thread ends without a completion callback.
        Try
            Dim d As New SyncDelegate(AddressOf ThrCalculFin)
            Label1.BeginInvoke(d, resOK, EventArgs.Empty)
        Catch ex As Exception

        End Try
    End Sub

End Class
