Imports ZendaTro
Imports Welvovo.Model.Dordabex
Imports Welvovo.Model

Partial Public Class ucCalcul
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Fills the caller's lists in place for the provident-insurance audit charts in four domains:
    ''' daily allowances (IJ, five rows), disability (PI, three rows), personal protection (PD,
    ''' three rows) and general expenses (FG, five rows). Within each domain, the regime,
    ''' contract-question, need and ideal-coverage lists all receive the same number of entries, so
    ''' a given position lines up across them. The method only calls Add and never clears, so
    ''' passing lists that already hold entries, or calling it twice with the same lists, appends
    ''' after what is there.
    ''' </summary>
    Private Sub InitialiserDonneesGraphiquesAuditPrevoyance(ByVal estSalarie As Boolean, ByVal numeroEtape As Integer, _
                                                          ByVal listeRubRegimeObligatoireIJ As List(Of String), ByVal listeQuestionsContratsIJ As List(Of Integer), ByVal listeRubBesoinAGarantirIJ As List(Of String), _
                                                          ByVal listeRubRegimeObligatoirePI As List(Of String), ByVal listeQuestionsContratsPI As List(Of Integer), ByVal listeRubBesoinAGarantirPI As List(Of String), _
                                                          ByVal listeRubRegimeObligatoirePD As List(Of String), ByVal listeQuestionsContratsPD As List(Of Integer), ByVal listeRubBesoinAGarantirPD As List(Of String), _
                                                          ByVal listeRubRegimeObligatoireFG As List(Of String), ByVal listeQuestionsContratsFG As List(Of Integer), ByVal listeRubBesoinAGarantirFG As List(Of String), _
                                                          ByVal listeQuestionsContratNotrePropalIJ As List(Of Integer), ByVal listeQuestionsContratNotrePropalPI As List(Of Integer), _
                                                          ByVal listeQuestionsContratNotrePropalPD As List(Of Integer), ByVal listeQuestionsContratNotrePropalFG As List(Of Integer), _
                                                          ByVal listeRubCouverturesIdealesIJ As List(Of String), ByVal listeRubCouverturesIdealesPI As List(Of String), ByVal listeRubCouverturesIdealesPD As List(Of String), ByVal listeRubCouverturesIdealesFG As List(Of String))
        ' estSalarie picks the salaried rubric names and question numbers; otherwise the TNS set
        ' is used. The FG block after End If is filled the same way in both cases.
        If estSalarie Then
            'Remplissage des listes selon la situation du client (salarié ou TNS)
            'cas d'un salarié
            '1.Indemnités journalières
            'Régimes obligatoires
            listeRubRegimeObligatoireIJ.Add("AP_Sal_RO_IJ1")
            listeRubRegimeObligatoireIJ.Add("AP_Sal_RO_IJ2")
            listeRubRegimeObligatoireIJ.Add("AP_Sal_RO_IJ2")
            listeRubRegimeObligatoireIJ.Add("AP_Sal_RO_IJ2")
            listeRubRegimeObligatoireIJ.Add("AP_Sal_RO_IJ2")
            'Questions contrats
            listeQuestionsContratsIJ.Add(528)
            ' Contract questions 528 to 532 give one question per IJ row, in the same order as the
            ' regime and need rubrics.
            listeQuestionsContratsIJ.Add(529)
            listeQuestionsContratsIJ.Add(530)
            listeQuestionsContratsIJ.Add(531)
            listeQuestionsContratsIJ.Add(532)
            'Besoins à garantir
            listeRubBesoinAGarantirIJ.Add("AP_Sal_Besoin_IJ1")
            listeRubBesoinAGarantirIJ.Add("AP_Sal_Besoin_IJ2")
            listeRubBesoinAGarantirIJ.Add("AP_Sal_Besoin_IJ3")
            listeRubBesoinAGarantirIJ.Add("AP_Sal_Besoin_IJ4")
            listeRubBesoinAGarantirIJ.Add("AP_Sal_Besoin_IJ5")
            'Couvertures idéales
            listeRubCouverturesIdealesIJ.Add("AP_Sal_Couverture_Optimale_IJ")
            ' The same ideal-coverage rubric is repeated for each of the five IJ rows, so this
            ' list stays as long as the others for the domain.
            listeRubCouverturesIdealesIJ.Add("AP_Sal_Couverture_Optimale_IJ")
            listeRubCouverturesIdealesIJ.Add("AP_Sal_Couverture_Optimale_IJ")
            listeRubCouverturesIdealesIJ.Add("AP_Sal_Couverture_Optimale_IJ")
            listeRubCouverturesIdealesIJ.Add("AP_Sal_Couverture_Optimale_IJ")
            'Notre proposition : uniquement à partir de la phase 2
            If numeroEtape > 1 Then
                ' Reached for any step above 1, not only step 2. At step 1 the proposal list is
                ' left as passed, so it is shorter than the domain's other lists.
                listeQuestionsContratNotrePropalIJ.Add(1342)
                listeQuestionsContratNotrePropalIJ.Add(1343)
                listeQuestionsContratNotrePropalIJ.Add(1344)
                listeQuestionsContratNotrePropalIJ.Add(1345)
                listeQuestionsContratNotrePropalIJ.Add(1346)
            End If

            '2.Pension d'invalidité
            'Régimes obligatoires
            listeRubRegimeObligatoirePI.Add("")
            listeRubRegimeObligatoirePI.Add("AP_Sal_RO_Inval2")
            listeRubRegimeObligatoirePI.Add("AP_Sal_RO_Inval3")
            'Questions contrats
            listeQuestionsContratsPI.Add(535)
            listeQuestionsContratsPI.Add(536)
            listeQuestionsContratsPI.Add(537)
            'Besoins à garantir
            listeRubBesoinAGarantirPI.Add("AP_Sal_Besoin_Inval1")
            listeRubBesoinAGarantirPI.Add("AP_Sal_Besoin_Inval2")
            listeRubBesoinAGarantirPI.Add("AP_Sal_Besoin_Inval3")
            'Couvertures idéales
            listeRubCouverturesIdealesPI.Add("AP_Sal_Couverture_Optimale_Invalidité")
            ' One disability ideal-coverage rubric is repeated three times, matching the three PI
            ' rows.
            listeRubCouverturesIdealesPI.Add("AP_Sal_Couverture_Optimale_Invalidité")
            listeRubCouverturesIdealesPI.Add("AP_Sal_Couverture_Optimale_Invalidité")
            'Notre proposition : uniquement à partir de la phase 2
            If numeroEtape > 1 Then
                listeQuestionsContratNotrePropalPI.Add(1350)
                listeQuestionsContratNotrePropalPI.Add(1351)
                listeQuestionsContratNotrePropalPI.Add(1352)
            End If

            '3.Protection des personnes
            listeRubRegimeObligatoirePD.Add("AP_Sal_RO_DC")
            listeRubRegimeObligatoirePD.Add("")
            listeRubRegimeObligatoirePD.Add("")
            'Questions contrats
            listeQuestionsContratsPD.Add(522)
            listeQuestionsContratsPD.Add(524)
            listeQuestionsContratsPD.Add(526)
            'Besoins à garantir
            listeRubBesoinAGarantirPD.Add("AP_Sal_Besoin_DC")
            listeRubBesoinAGarantirPD.Add("AP_Sal_Besoin_Rente_Conjoint1")
            listeRubBesoinAGarantirPD.Add("AP_Sal_Besoin_Rente_Education")
            'Couvertures idéales
            listeRubCouverturesIdealesPD.Add("AP_Sal_Couverture_Optimale_DC")
            ' Unlike IJ and PI, each PD row has its own ideal-coverage rubric: death, spouse
            ' annuity and education annuity.
            listeRubCouverturesIdealesPD.Add("AP_Sal_Couverture_Optimale_Rente_Conjoint1")
            listeRubCouverturesIdealesPD.Add("AP_Sal_Couverture_Optimale_Rente_Education")
            'Notre proposition : uniquement à partir de la phase 2
            If numeroEtape > 1 Then
                ' The PD proposal questions step by two (1355, 1357, 1359), as the PD contract
                ' questions above do (522, 524, 526).
                listeQuestionsContratNotrePropalPD.Add(1355)
                listeQuestionsContratNotrePropalPD.Add(1357)
                listeQuestionsContratNotrePropalPD.Add(1359)
            End If
        Else
            'Remplissage des listes selon la situation du client (salarié ou TNS)
            'cas d'un TNS
            '1.Indemnités journalières
            'Régimes obligatoires
            listeRubRegimeObligatoireIJ.Add("AP_TNS_RO_IJ1")
            ' For a TNS client, each IJ row has its own mandatory-regime rubric.
            listeRubRegimeObligatoireIJ.Add("AP_TNS_RO_IJ2")
            listeRubRegimeObligatoireIJ.Add("AP_TNS_RO_IJ3")
            listeRubRegimeObligatoireIJ.Add("AP_TNS_RO_IJ4")
            listeRubRegimeObligatoireIJ.Add("AP_TNS_RO_IJ5")
            'Questions contrats
            listeQuestionsContratsIJ.Add(595)
            listeQuestionsContratsIJ.Add(596)
            listeQuestionsContratsIJ.Add(597)
            listeQuestionsContratsIJ.Add(598)
            listeQuestionsContratsIJ.Add(599)
            'Besoins à garantir
            listeRubBesoinAGarantirIJ.Add("AP_TNS_Besoin_IJ1")
            listeRubBesoinAGarantirIJ.Add("AP_TNS_Besoin_IJ2")
            listeRubBesoinAGarantirIJ.Add("AP_TNS_Besoin_IJ3")
            listeRubBesoinAGarantirIJ.Add("AP_TNS_Besoin_IJ4")
            listeRubBesoinAGarantirIJ.Add("AP_TNS_Besoin_IJ5")
            'Couvertures idéales
            listeRubCouverturesIdealesIJ.Add("AP_TNS_Couverture_Optimale_IJ")
            ' As in the salaried case, one TNS IJ ideal-coverage rubric is repeated for all five
            ' rows.
            listeRubCouverturesIdealesIJ.Add("AP_TNS_Couverture_Optimale_IJ")
            listeRubCouverturesIdealesIJ.Add("AP_TNS_Couverture_Optimale_IJ")
            listeRubCouverturesIdealesIJ.Add("AP_TNS_Couverture_Optimale_IJ")
            listeRubCouverturesIdealesIJ.Add("AP_TNS_Couverture_Optimale_IJ")
            'Notre proposition : uniquement à partir de la phase 2
            If numeroEtape > 1 Then
                listeQuestionsContratNotrePropalIJ.Add(1369)
                listeQuestionsContratNotrePropalIJ.Add(1370)
                listeQuestionsContratNotrePropalIJ.Add(1371)
                listeQuestionsContratNotrePropalIJ.Add(1372)
                listeQuestionsContratNotrePropalIJ.Add(1373)
            End If


            '2.Pension d'invalidité
            'Régimes obligatoires
            listeRubRegimeObligatoirePI.Add("AP_TNS_RO_Inval1")
            listeRubRegimeObligatoirePI.Add("AP_TNS_RO_Inval2")
            listeRubRegimeObligatoirePI.Add("AP_TNS_RO_Inval3")
            'Questions contrats
            listeQuestionsContratsPI.Add(600)
            listeQuestionsContratsPI.Add(601)
            listeQuestionsContratsPI.Add(602)
            'Besoins à garantir
            listeRubBesoinAGarantirPI.Add("AP_TNS_Besoin_Inval1")
            listeRubBesoinAGarantirPI.Add("AP_TNS_Besoin_Inval2")
            listeRubBesoinAGarantirPI.Add("AP_TNS_Besoin_Inval3")
            'Couvertures idéales
            listeRubCouverturesIdealesPI.Add("AP_TNS_Couverture_Optimale_Invalidité")
            listeRubCouverturesIdealesPI.Add("AP_TNS_Couverture_Optimale_Invalidité")
            listeRubCouverturesIdealesPI.Add("AP_TNS_Couverture_Optimale_Invalidité")
            'Notre proposition : uniquement à partir de la phase 2
            If numeroEtape > 1 Then
                listeQuestionsContratNotrePropalPI.Add(1375)
                listeQuestionsContratNotrePropalPI.Add(1376)
                listeQuestionsContratNotrePropalPI.Add(1377)
            End If

            '3.Protection des personnes
            'Régimes obligatoires
            listeRubRegimeObligatoirePD.Add("AP_TNS_RO_DC")
            ' For a TNS client, all three PD rows have a mandatory-regime rubric.
            listeRubRegimeObligatoirePD.Add("AP_TNS_RO_Rente_Conjoint2")
            listeRubRegimeObligatoirePD.Add("AP_TNS_RO_Rente_Education")
            'Questions contrats
            listeQuestionsContratsPD.Add(589)
            listeQuestionsContratsPD.Add(591)
            listeQuestionsContratsPD.Add(593)
            'Besoins à garantir
            listeRubBesoinAGarantirPD.Add("AP_TNS_Besoin_DC")
            listeRubBesoinAGarantirPD.Add("AP_TNS_Besoin_Rente_Conjoint1")
            listeRubBesoinAGarantirPD.Add("AP_TNS_Besoin_Rente_Education")
            'Couvertures idéales
            listeRubCouverturesIdealesPD.Add("AP_TNS_Couverture_Optimale_DC")
            ' The second TNS PD ideal-coverage entry is AP_TNS_Couverture_Optimale_Rente_Viagere,
            ' while the need rubric on the same row is AP_TNS_Besoin_Rente_Conjoint1.
            listeRubCouverturesIdealesPD.Add("AP_TNS_Couverture_Optimale_Rente_Viagere")
            listeRubCouverturesIdealesPD.Add("AP_TNS_Couverture_Optimale_Rente_Education")
            'Notre proposition : uniquement à partir de la phase 2
            If numeroEtape > 1 Then
                listeQuestionsContratNotrePropalPD.Add(1379)
                listeQuestionsContratNotrePropalPD.Add(1381)
                listeQuestionsContratNotrePropalPD.Add(1383)
            End If
        End If

        '4.Frais généraux
        'Régimes obligatoires
        listeRubRegimeObligatoireFG.Add("0")
        ' These FG regime entries are the literal text "0" rather than rubric names. Like the rest
        ' of the FG block, they do not depend on estSalarie.
        listeRubRegimeObligatoireFG.Add("0")
        listeRubRegimeObligatoireFG.Add("0")
        listeRubRegimeObligatoireFG.Add("0")
        listeRubRegimeObligatoireFG.Add("0")
        'Questions contrats
        listeQuestionsContratsFG.Add(1502)
        listeQuestionsContratsFG.Add(1503)
        listeQuestionsContratsFG.Add(1504)
        listeQuestionsContratsFG.Add(1505)
        listeQuestionsContratsFG.Add(1506)
        'Besoins à garantir
        listeRubBesoinAGarantirFG.Add("AP_Sal_Besoin_FG1")
        ' The FG need rubrics carry the AP_Sal_ names whatever the client's status.
        listeRubBesoinAGarantirFG.Add("AP_Sal_Besoin_FG2")
        listeRubBesoinAGarantirFG.Add("AP_Sal_Besoin_FG3")
        listeRubBesoinAGarantirFG.Add("AP_Sal_Besoin_FG4")
        listeRubBesoinAGarantirFG.Add("AP_Sal_Besoin_FG5")
        'Couvertures idéales
        listeRubCouverturesIdealesFG.Add("AP_Couverture_Idéale_FG")
        listeRubCouverturesIdealesFG.Add("AP_Couverture_Idéale_FG")
        listeRubCouverturesIdealesFG.Add("AP_Couverture_Idéale_FG")
        listeRubCouverturesIdealesFG.Add("AP_Couverture_Idéale_FG")
        listeRubCouverturesIdealesFG.Add("AP_Couverture_Idéale_FG")
        'Notre proposition : uniquement à partir de la phase 2
        If numeroEtape > 1 Then
            ' FG proposal questions 1510 to 1514 are added only from step 2 onward, matching the
            ' five FG rows.
            listeQuestionsContratNotrePropalFG.Add(1510)
            listeQuestionsContratNotrePropalFG.Add(1511)
            listeQuestionsContratNotrePropalFG.Add(1512)
            listeQuestionsContratNotrePropalFG.Add(1513)
            listeQuestionsContratNotrePropalFG.Add(1514)
        End If

    End Sub

    ''' <summary>
    ''' Runs the retirement diagnosis for the current client and study on the shared calculator. It
    ''' returns True when the run completes. It returns False when the early-retirement check fails
    ''' (after showing the rubric's comment to the user) or when any exception is logged. In
    ''' preliminary-diagnosis mode it stops after that check. Otherwise it also fills the pension
    ''' history chart and, for tool Dordabex7, the four need-versus-coverage charts.
    ''' </summary>
    Public Function lancerleCalculDiagnosticRetraite(ByVal numeroEtape As Integer) As Boolean
        Dim dateHeureCalcul As DateTime
        Dim dateHeureFinCalcul As DateTime
        Dim sufixeAgePCS As String = String.Empty

        Try
            ' The start time is taken before any loading, so the reported duration includes the
            ' career-statement loading and the chart filling.
            dateHeureCalcul = DateTime.Now

            ' Only step 2 gets the "_PHASE2" suffix. Steps 1 and 3 pass an empty suffix to
            ' CalculDiagnosticRetraite.
            If numeroEtape = 2 Then sufixeAgePCS = "_PHASE2"

            ' The comparison is case-insensitive because NoteInterne is upper-cased. It is
            ' repeated after the calculation to choose between the short preliminary path and the
            ' full path.
            If Communs.Communs.Lecteur.retourneObjet(Communs.Communs.EtudeSelectionnee).NoteInterne.ToUpper = "DIAGNOSTIC PRELIMINAIRE" Then
                Label2.Text = "Démarrage du diagnostic..."
            Else
                Label2.Text = "Démarrage des calculs..."
            End If

            'Chargement préalables AVANT calculs : Chargements des SAM et montants des pensions des régimes existants (si le releve de carriere a été renseigné)
            If ReleveCarriere.PossedeReleve(Communs.Communs.ClientEnCours.Code, Nothing) Then
                ' Each regime with a career statement is processed before CalculDiagnosticRetraite
                ' runs, using the client's birth year and the full-rate departure year read from
                ' the same calculator.
                For Each regime As ZendaTro.Regimes In ReleveCarriere.ObtenirRegimesAvecReleves(Communs.Communs.ClientEnCours.Code, Nothing)
                    ' Regimes with no display data, or whose display value is 1, are skipped and
                    ' get no SAM or pension calculation.
                    If regime.DonneeAffichageReleveCarriere Is Nothing OrElse regime.DonneeAffichageReleveCarriere.valeurNumerique = 1 Then
                        Continue For
                    End If
                    Dordabex.Communs.RetraiteHelper.CalculerSAMsPensions(Communs.Communs.monCalculateur, regime, Communs.Communs.ClientEnCours.DateNaissance.Year, Communs.Communs.ClientEnCours.Code, ZendaTro.Dordabex.FonctionsRetraite.ObtenirDateDepartTauxPlein(Communs.Communs.monCalculateur).Year, False, Communs.Communs.EtudeCourante.Numero)
                Next
            End If

            'La liste des questions pour le vérrouillage (Somme des questions communes Rente viagère et Assurances Temporaires)
            Dim qst As List(Of Integer) = ZendaTro.Question.ObtenirQuestionsEcran("EXP_Rente")
            ' The question lists of the "EXP_Rente" and "EXP_Assura" screens are joined into one
            ' list and passed to CalculDiagnosticRetraite together with the step suffix.
            qst.AddRange(ZendaTro.Question.ObtenirQuestionsEcran("EXP_Assura"))
            '++ Calcul de la phase ACTUEL et PHASE 1 fusionnés
            CType(Communs.Communs.monCalculateur, ZendaTro.Dordabex.CalculateurSR).CalculDiagnosticRetraite(Communs.Communs.ClientEnCours, Communs.Communs.EtudeCourante.Numero, Communs.Communs.NbAnneesPensionsEtudeEnCours, qst, sufixeAgePCS)

            If Communs.Communs.Lecteur.retourneObjet(Communs.Communs.EtudeSelectionnee).NoteInterne.ToUpper = "DIAGNOSTIC PRELIMINAIRE" Then
                Dim brce_anticipe_avant_60 As DonneesRubriqueCalcul = Communs.Communs.monCalculateur.renvoiRubrique("BRCE_Anticipation_avant_60_ans_ok")
                ' The rubric blocks the run when its ACTUEL result converts to 0. If it has no
                ' such result, the ElseIf below tests the single result value against "0" instead.
                If brce_anticipe_avant_60 IsNot Nothing AndAlso brce_anticipe_avant_60.resultats IsNot Nothing AndAlso brce_anticipe_avant_60.resultats.Item("ACTUEL") IsNot Nothing AndAlso CDbl(brce_anticipe_avant_60.resultats.Item("ACTUEL")) = 0 Then
                    ' A comment starting with "$IMP_" is shown without that five-character prefix.
                    ' For example, "$IMP_Départ impossible" is shown as "Départ impossible". Any
                    ' other comment is shown unchanged.
                    If brce_anticipe_avant_60.commentaire.StartsWith("$IMP_") Then
                        ZendaTro.Communs.MessageBoxONYX(brce_anticipe_avant_60.commentaire.Substring(5), "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        ZendaTro.Communs.MessageBoxONYX(brce_anticipe_avant_60.commentaire, "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    ' Returning False here skips the timing label, the charts and DoEvents. The
                    ' label keeps its start text.
                    Return False
                ElseIf brce_anticipe_avant_60 IsNot Nothing AndAlso brce_anticipe_avant_60.resultat IsNot Nothing AndAlso brce_anticipe_avant_60.resultat = "0" Then
                    If brce_anticipe_avant_60.commentaire.StartsWith("$IMP_") Then
                        ZendaTro.Communs.MessageBoxONYX(brce_anticipe_avant_60.commentaire.Substring(5), "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        ZendaTro.Communs.MessageBoxONYX(brce_anticipe_avant_60.commentaire, "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If

                    Return False
                End If
                ' In preliminary mode the run ends after the anticipation check: no pension chart
                ' and no Dordabex7 charts are filled.
                dateHeureFinCalcul = DateTime.Now
                Me.Label2.Text = "Diagnostic terminé en " & dateHeureFinCalcul.Subtract(dateHeureCalcul).TotalSeconds.ToString & " s"
            Else

                ' Same blocking check as in the preliminary branch, with the same messages and the
                ' same False result.
                Dim brce_anticipe_avant_60 As DonneesRubriqueCalcul = Communs.Communs.monCalculateur.renvoiRubrique("BRCE_Anticipation_avant_60_ans_ok")
                If brce_anticipe_avant_60 IsNot Nothing AndAlso brce_anticipe_avant_60.resultats IsNot Nothing AndAlso brce_anticipe_avant_60.resultats.Item("ACTUEL") IsNot Nothing AndAlso CDbl(brce_anticipe_avant_60.resultats.Item("ACTUEL")) = 0 Then
                    If brce_anticipe_avant_60.commentaire.StartsWith("$IMP_") Then
                        ZendaTro.Communs.MessageBoxONYX(brce_anticipe_avant_60.commentaire.Substring(5), "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        ZendaTro.Communs.MessageBoxONYX(brce_anticipe_avant_60.commentaire, "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    Return False
                ElseIf brce_anticipe_avant_60 IsNot Nothing AndAlso brce_anticipe_avant_60.resultat IsNot Nothing AndAlso brce_anticipe_avant_60.resultat = "0" Then
                    If brce_anticipe_avant_60.commentaire.StartsWith("$IMP_") Then
                        ZendaTro.Communs.MessageBoxONYX(brce_anticipe_avant_60.commentaire.Substring(5), "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        ZendaTro.Communs.MessageBoxONYX(brce_anticipe_avant_60.commentaire, "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    Return False
                End If

                'Génération du graphique des pensions de retraite
                Dim dateDepart_TP As DateTime = ZendaTro.Dordabex.FonctionsRetraite.ObtenirDateDepartTauxPlein(Communs.Communs.monCalculateur)
                ' A DateTime compared with Nothing is compared with DateTime.MinValue. If no
                ' full-rate date was found, the exception below is caught by this method's Catch,
                ' logged, and the method returns False.
                If dateDepart_TP <> Nothing Then
                    ' The theoretical age at the full-rate date is stored on the pension chart and
                    ' used to build the age labels.
                    Dim ageDepartTP As Communs.Communs.Age = Communs.RetraiteHelper.CalculerAgeTheorique(Communs.Communs.ClientEnCours.DateNaissance, dateDepart_TP)
                    Communs.Communs.FenetrePrincipale.ucSynthesePensionsRetraite1.UcGraphPensionsRetraite1.AgeDepartTauxPlein = ageDepartTP
                    ' One label per pension year starting at the full-rate age. The count depends
                    ' on NbAnneesPensionsEtudeEnCours.
                    Dim libellesAges As String() = Communs.Fonctions.RenvoyerLibellesAgesPensionsRetraite(ageDepartTP, Communs.Communs.NbAnneesPensionsEtudeEnCours)
                    If libellesAges IsNot Nothing AndAlso libellesAges.Length > 0 Then
                        ' The labels are written into rubric 306758 only if the calculator holds
                        ' it. Missing result and comment tables are created first, so the writes
                        ' below cannot hit Nothing.
                        If Communs.Communs.monCalculateur.HtRubriques.ContainsKey(306758) Then
                            If Communs.Communs.monCalculateur.renvoiRubrique(306758).resultats Is Nothing Then Communs.Communs.monCalculateur.renvoiRubrique(306758).resultats = New Hashtable
                            If Communs.Communs.monCalculateur.renvoiRubrique(306758).Commentaires Is Nothing Then Communs.Communs.monCalculateur.renvoiRubrique(306758).Commentaires = New Hashtable
                            ' ACTUEL and N0 both receive the first label. For labels {"62", "63",
                            ' "64"}, the result is ACTUEL = "62", N0 = "62", N1 = "63", N2 = "64".
                            Communs.Communs.monCalculateur.renvoiRubrique(306758).resultats.Item("ACTUEL") = libellesAges(0)
                            For ind As Integer = 0 To libellesAges.Length - 1
                                Communs.Communs.monCalculateur.renvoiRubrique(306758).resultats.Item("N" & ind) = libellesAges(ind)
                            Next
                        End If
                    End If
                Else
                    Throw New System.Exception("Aucune date de départ à taux plein : le graphique des pensions de retraite ne peut pas être généré.")
                End If

                ' The history series are rebuilt only for a client who is neither old nor too
                ' young, according to the two retirement tests. Otherwise both series keep their
                ' previous contents.
                If Not ZendaTro.Dordabex.FonctionsRetraite.EstOuSeraVieux(Communs.Communs.monCalculateur) AndAlso Not ZendaTro.Dordabex.FonctionsRetraite.EstTropJeune(Communs.Communs.monCalculateur, False) Then
                    Dim rubriqueAAfficherAncien As String = "BRCE_droits_personnels_TOTAL_Affichage"
                    Dim rubriqueAAfficherNouveau As String = "BRCE_droits_personnels_TOTAL_Affichage"
                    Dim pensionRetraiteFinancementExterneActuelTotal As Double
                    Dim pensionRetraiteFinancementExterneNNTotal As Double
                    ' Both series are emptied first, so a second run replaces the points instead
                    ' of appending to them.
                    Communs.Communs.FenetrePrincipale.ucSynthesePensionsRetraite1.UcGraphPensionsRetraite1.ucGraphWPF_Histo_PR.ListeDePoints.Clear()
                    Communs.Communs.FenetrePrincipale.ucSynthesePensionsRetraite1.UcGraphPensionsRetraite1.ucGraphWPF_Histo_PR.ListeDePoints2.Clear()
                    Dim droitsPersoPRActuels As DonneesRubriqueCalcul = Communs.Communs.monCalculateur.renvoiRubrique(rubriqueAAfficherAncien)
                    ' The first series repeats the ACTUEL total once for each year. If parsing
                    ' fails or the value is negative, this series stays empty and the total used
                    ' below stays at 0.
                    If droitsPersoPRActuels IsNot Nothing AndAlso [Double].TryParse(droitsPersoPRActuels.resultats("ACTUEL").ToString, pensionRetraiteFinancementExterneActuelTotal) AndAlso pensionRetraiteFinancementExterneActuelTotal >= 0 Then
                        ' The range 0 To NbAnneesPensionsEtudeEnCours is inclusive, so each series
                        ' gets NbAnneesPensionsEtudeEnCours + 1 points.
                        For index As Integer = 0 To Communs.Communs.NbAnneesPensionsEtudeEnCours
                            Communs.Communs.FenetrePrincipale.ucSynthesePensionsRetraite1.UcGraphPensionsRetraite1.ucGraphWPF_Histo_PR.ListeDePoints.Add(pensionRetraiteFinancementExterneActuelTotal)
                        Next
                    End If
                    ' Both variables name the same rubric: the ACTUEL entry gives the base series
                    ' and the N-indexed entries give the yearly series.
                    Dim droitsPersoPRN As DonneesRubriqueCalcul = Communs.Communs.monCalculateur.renvoiRubrique(rubriqueAAfficherNouveau)
                    If droitsPersoPRN IsNot Nothing Then
                        For index As Integer = 0 To Communs.Communs.NbAnneesPensionsEtudeEnCours
                            ' The second series holds each year's gain over the ACTUEL total. With
                            ' ACTUEL = 1200 and N3 = 1500, point 3 is 300.
                            If droitsPersoPRN.resultats("N" & index) IsNot Nothing AndAlso Double.TryParse(droitsPersoPRN.resultats("N" & index).ToString, pensionRetraiteFinancementExterneNNTotal) AndAlso pensionRetraiteFinancementExterneNNTotal > 0 Then
                                Communs.Communs.FenetrePrincipale.ucSynthesePensionsRetraite1.UcGraphPensionsRetraite1.ucGraphWPF_Histo_PR.ListeDePoints2.Add(pensionRetraiteFinancementExterneNNTotal - pensionRetraiteFinancementExterneActuelTotal)
                            Else
                                ' A missing, non-numeric or non-positive yearly value is plotted
                                ' as minus the ACTUEL total. With ACTUEL = 1200, the point is
                                ' -1200.
                                Communs.Communs.FenetrePrincipale.ucSynthesePensionsRetraite1.UcGraphPensionsRetraite1.ucGraphWPF_Histo_PR.ListeDePoints2.Add(-pensionRetraiteFinancementExterneActuelTotal)
                            End If
                        Next
                    End If
                End If

                ' The four need-versus-coverage charts are filled only when the current tool code
                ' is "Dordabex7". The phase is set and the old charts invalidated before they are
                ' filled.
                If Communs.Communs.CodeOutilEnCours = "Dordabex7" Then
                    Communs.Communs.FenetrePrincipale.AffecterPhaseRetraiteExpress(numeroEtape)
                    Communs.Communs.FenetrePrincipale.ucSyntheseRetExp1.InvaliderAffichageGraphiques()
                    ' Only the life-annuity chart gets an annual-retirement rubric, so it is the
                    ' only chart with a "Retraite annuelle" bar. Each Affichage_ flag receives
                    ' True when the chart has at least one positive value.
                    Communs.Communs.FenetrePrincipale.ucSyntheseRetExp1.Affichage_RV = AlimenterDonneesGraphique_RetExp(Communs.Communs.FenetrePrincipale.ucSyntheseRetExp1.ucGraphWPF_RetExp1, 324240, 1320, 322937, "Besoin en rente viagère", 1390, numeroEtape)
                    ' Passing Nothing as the annual-retirement rubric leaves out the first bar, so
                    ' this chart starts with "Régimes existants".
                    Communs.Communs.FenetrePrincipale.ucSyntheseRetExp1.Affichage_RT = AlimenterDonneesGraphique_RetExp(Communs.Communs.FenetrePrincipale.ucSyntheseRetExp1.ucGraphWPF_RetExp2, Nothing, 1322, 322940, "Besoin en rente temporaire", 1391, numeroEtape)
                    Communs.Communs.FenetrePrincipale.ucSyntheseRetExp1.Affichage_Dep = AlimenterDonneesGraphique_RetExp(Communs.Communs.FenetrePrincipale.ucSyntheseRetExp1.ucGraphWPF_RetExp3, Nothing, 1324, 322941, "Besoin en assurance dépendance", 1398, numeroEtape)
                    Communs.Communs.FenetrePrincipale.ucSyntheseRetExp1.Affichage_DC = AlimenterDonneesGraphique_RetExp(Communs.Communs.FenetrePrincipale.ucSyntheseRetExp1.ucGraphWPF_RetExp4, Nothing, 1325, 322942, "Besoin en assurance décès", 1399, numeroEtape)
                End If

                dateHeureFinCalcul = DateTime.Now
                ' The elapsed seconds are written with the default ToString of a Double, for
                ' example "Calculs Terminés en 2.4375 s".
                Me.Label2.Text = "Calculs Terminés en " & dateHeureFinCalcul.Subtract(dateHeureCalcul).TotalSeconds.ToString & " s"
                ' In development mode the timing is also shown in a message box. This blocks until
                ' the user closes it.
                If VariablesConstantesOnyx.ModeDeveloppementOnyx Then
                    ZendaTro.Communs.MessageBoxONYX(Me.Label2.Text, "Temps de calculs", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
            ' Processes pending window messages so the updated label is repainted before control
            ' returns to the caller.
            Application.DoEvents()

            Return True
        Catch exp As Exception
            ' Every exception, including the missing full-rate date, is logged under this method's
            ' name. The caller receives the same False as for a blocked early retirement.
            ZendaTro.Welvovo.Core.LoggingManager.LogException(exp, "lancerleCalculDiagnosticRetraite")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills one need-versus-coverage bar chart. The bars appear in this order: optional "Retraite
    ''' annuelle", "Régimes existants", "Notre proposition" (step 2 or later only), then "Besoin
    ''' annuel". Each bar adds one point, one label and one color, so the three lists stay aligned
    ''' by position. Returns True when at least one point is greater than 0.
    ''' </summary>
    Private Function AlimenterDonneesGraphique_RetExp(graph As ucGraphWPF_RetExp, ByVal codeRubriqueRetraiteAnnuelle As System.Nullable(Of Integer), _
                                                      ByVal codeQuestionRegimesExistants As Integer, ByVal codeRubriqueBesoinAnnuel As Integer, _
                                                      ByVal titreGraphique As String, ByVal codeQuestionNotreProposition As Integer, ByVal numeroEtape As Integer) As Boolean
        Dim rubrique As DonneesRubriqueCalcul = Nothing
        Dim donnees_EstNonVide As Boolean = True

        ' All three lists are cleared, so repeated calls rebuild the chart instead of appending
        ' bars.
        graph.Titre = titreGraphique
        graph.ListeDePoints.Clear()
        graph.ListeLibelles.Clear()
        graph.PaletteCouleurs.Clear()

        ' The annual-retirement bar is added only when a rubric code is given. Its label and color
        ' are added even when the value falls back to 0.
        If codeRubriqueRetraiteAnnuelle.HasValue Then
            rubrique = Communs.Communs.monCalculateur.renvoiRubrique(codeRubriqueRetraiteAnnuelle.Value)
            graph.ListeLibelles.Add("Retraite annuelle")
            graph.PaletteCouleurs.Add("#FFF18E00")
            ' A value is used only if the rubric exists, is in the CALCULE state and has results.
            ' Otherwise the bar is plotted as 0.
            If rubrique IsNot Nothing AndAlso rubrique.etat = ZendaTro.Dordabex.Calculateur.eEtatResultatCalcul.OK AndAlso rubrique.resultats IsNot Nothing Then
                graph.ListeDePoints.Add(CDbl(rubrique.resultats("ACTUEL")))
            Else
                graph.ListeDePoints.Add(0)
            End If
        End If

        ' Existing-regime coverage comes from the answer text to the question, not from a rubric.
        ' A missing or non-numeric answer is plotted as 0.
        If Communs.Communs.monCalculateur.RenvoiReponse(codeQuestionRegimesExistants) IsNot Nothing AndAlso IsNumeric(Communs.Communs.monCalculateur.RenvoiReponse(codeQuestionRegimesExistants).Libelle) Then
            graph.ListeDePoints.Add(CDbl(Communs.Communs.monCalculateur.RenvoiReponse(codeQuestionRegimesExistants).Libelle))
        Else
            graph.ListeDePoints.Add(0)
        End If
        graph.ListeLibelles.Add("Régimes existants")
        graph.PaletteCouleurs.Add("#FFC7D100")
        ' The proposal bar is added only from step 2 onward. At step 1 the chart has one bar
        ' fewer.
        If numeroEtape > 1 Then
            If Communs.Communs.monCalculateur.RenvoiReponse(codeQuestionNotreProposition) IsNot Nothing AndAlso IsNumeric(Communs.Communs.monCalculateur.RenvoiReponse(codeQuestionNotreProposition).Libelle) Then
                graph.ListeDePoints.Add(CDbl(Communs.Communs.monCalculateur.RenvoiReponse(codeQuestionNotreProposition).Libelle))
            Else
                graph.ListeDePoints.Add(0)
            End If
            graph.ListeLibelles.Add("Notre proposition")
            graph.PaletteCouleurs.Add("#FF00A19A")
        End If
        ' The annual need uses the same CALCULE-state test as the annual-retirement bar, with a 0
        ' fallback.
        rubrique = Communs.Communs.monCalculateur.renvoiRubrique(codeRubriqueBesoinAnnuel)
        If rubrique IsNot Nothing AndAlso rubrique.etat = ZendaTro.Dordabex.Calculateur.eEtatResultatCalcul.OK AndAlso rubrique.resultats IsNot Nothing Then
            graph.ListeDePoints.Add(CDbl(rubrique.resultats("ACTUEL")))
        Else
            graph.ListeDePoints.Add(0)
        End If
        graph.ListeLibelles.Add("Besoin annuel")
        graph.PaletteCouleurs.Add("#FFE3E3E3")

        ' The loop stops at the first positive point. Zero and negative values leave the flag at
        ' True.
        For Each valeur As Double In graph.ListeDePoints
            If valeur > 0 Then
                donnees_EstNonVide = False
                Exit For
            End If
        Next

        ' The flag is inverted on return. With points {0, 0, 3500} the result is True. With all
        ' points at 0, the result is False and the caller records that the chart has nothing to
        ' show.
        Return Not donnees_EstNonVide
    End Function

End Class
