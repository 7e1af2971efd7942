Imports ZendaTro.Welvovo.Core
Imports ZendaTro
Imports Dordabex.Communs

Partial Public Class ucCalcul
    Inherits System.Windows.Forms.UserControl

#Region "Optimum Bonus"
    ''' <summary>
    ''' Runs the bonus study in two passes on the shared calculator: first the director view
    ''' (simulation 1340), then the company-cost view (1341). Each pass is followed by a check on
    ''' three bonus results, and the pass stops with a message as soon as one is negative. Only when
    ''' both passes succeed are the histogram series filled. Returns False on a negative result or
    ''' on any exception, and True only after the chart update completes.
    ''' </summary>
    Public Function lancerlescalculsOptimumBonus() As Boolean

        ' Both lists are handed in the same order to the director calculation and then to the
        ' company-cost calculation.
        Dim listeSalairesCandidats As ArrayList
        Dim listeCotisPatronalesCompl As ArrayList

        ' Start time for the dev-mode duration message, so the measured span covers both passes
        ' and the final DoEvents.
        Dim dtMaintenant As System.DateTime = System.DateTime.Now()

        ' Holds the count returned by the last calculation call, so the dev-mode message reports
        ' the company-cost pass, whose assignment overwrites the director pass's count.
        Dim nbTours As Integer = 0

        Try

            ' These defaults apply outside debug and dev mode: no export, no brute force, empty
            ' file names and a step of 0.
            Dim numSimulation As Integer = 0
            Dim exporterResultats As Boolean = False
            Dim forceBrute As Boolean = False
            Dim nomFichierResultats As String = String.Empty
            Dim nomFichierResultatsForceBrute As String = String.Empty
            Dim forceBrutePasComparaison As Integer = 0

            ' The debug controls are read only when the config debug flag or the dev-mode constant
            ' is set; otherwise the defaults above are what reach the calculator.
            If DorvoTor.ObjFichierConfig.debug OrElse VariablesConstantesOnyx.ModeDeveloppementOnyx Then
                exporterResultats = ckbDebugBonusExporterResultats.Checked
                forceBrute = ckbDebugBonusForceBrute.Checked
                nomFichierResultats = tbDebugBonusNomFichierResultats.Text
                nomFichierResultatsForceBrute = tbDebugBonusNomFichierResultatsForceBrute.Text
                ' The TryParse result is not checked, and a failed parse leaves the step at 0:
                ' "25" gives 25, while "abc" or an empty box gives 0.
                Integer.TryParse(tbDebugBonusForceBrutePas.Text, forceBrutePasComparaison)
            End If

            ' The simulation number chooses the bonus setup applied below; the director pass is
            ' checked on the _DIR result keys.
            numSimulation = 1340

            ' The shared calculator must be a CalculateurBonus here; any other type throws
            ' InvalidCastException, which the catch below logs before returning False.
            CType(Dordabex.Communs.Communs.monCalculateur, ZendaTro.Dordabex.CalculateurBonus).AffecterBonusSuivantSimulation(numSimulation)
            'Réinitialise le calculateur
            Communs.monCalculateur.preparerCalculateur(-2)

            'lancement du calcul
            nbTours = CType(Communs.monCalculateur, ZendaTro.Dordabex.CalculateurBonus).CalculerBonusDirigeant(listeSalairesCandidats, listeCotisPatronalesCompl, Me, exporterResultats, nomFichierResultats, forceBrute, forceBrutePasComparaison, nomFichierResultatsForceBrute)

            ' Results of this rubric are read by column key; the same rubric name is read again
            ' after the second pass.
            Dim infoRub As DonneesRubriqueCalcul = Communs.monCalculateur.renvoiRubrique("TAB_OptiCOM_Détaillé_RésultatFiscal1_après_Bonus_en_dividendes_A22")

            ' A zero value passes and only a value below zero stops the study. For example,
            ' BONUS_DIVIDENDES_DIR = -1 shows the message and returns before the company-cost pass
            ' runs.
            If CDbl(infoRub.resultats("BONUS_REMUNERATION_DIR")) < 0 _
            OrElse CDbl(infoRub.resultats("BONUS_DIVIDENDES_DIR")) < 0 _
            OrElse CDbl(infoRub.resultats("BONUS_OPTIMISE_DIR")) < 0 Then
                ' The message text comes from the commentaire of a calculator data item, not from
                ' a literal.
                MessageBoxONYX(Communs.monCalculateur.renvoiDonnee("Bonus_MSG_Résultat_fiscal_nég").commentaire)
                Return False
            End If

            'fin du calcul
            Communs.monCalculateur.ReinitDatatableRubrique()

            ' The second pass resets in the same order as the first: the rubric table is cleared
            ' just above, then the bonus is assigned for 1341, then the calculator is prepared
            ' with -2.
            numSimulation = 1341

            CType(Dordabex.Communs.Communs.monCalculateur, ZendaTro.Dordabex.CalculateurBonus).AffecterBonusSuivantSimulation(numSimulation)
            'Réinitialise le calculateur
            Communs.monCalculateur.preparerCalculateur(-2)

            ' The company-cost calculation gets no brute-force arguments; only the export flag and
            ' file name are reused.
            nbTours = CType(Communs.monCalculateur, ZendaTro.Dordabex.CalculateurBonus).CalculerBonusCoutEntreprise(listeSalairesCandidats, listeCotisPatronalesCompl, Me, exporterResultats, nomFichierResultats)

            ' Same rubric as the first check, but this time the keys without the _DIR suffix are
            ' tested.
            infoRub = Communs.monCalculateur.renvoiRubrique("TAB_OptiCOM_Détaillé_RésultatFiscal1_après_Bonus_en_dividendes_A22")

            If CDbl(infoRub.resultats("BONUS_REMUNERATION")) < 0 _
                        OrElse CDbl(infoRub.resultats("BONUS_DIVIDENDES")) < 0 _
                        OrElse CDbl(infoRub.resultats("BONUS_OPTIMISE")) < 0 Then
                MessageBoxONYX(Communs.monCalculateur.renvoiDonnee("Bonus_MSG_Résultat_fiscal_nég").commentaire)
                Return False
            End If

            'fin du calcul

        Catch ex As Exception
            ' A failure in either pass is logged with the Optimum_Bonus tag. Because the chart
            ' lists are cleared only in the second block, the histogram keeps its earlier points
            ' in that case.
            LoggingManager.LogException(ex, "ucCalcul.lancerlescalculsOptimumBonus : Optimum_Bonus")
            Return False
        End Try

        ' A separate block lets chart failures be logged with their own tag, distinct from
        ' calculation failures.
        Try

            ' Pending window messages are processed before the end time is taken, so that time
            ' includes this processing.
            System.Windows.Forms.Application.DoEvents()
            Dim dtFin As System.DateTime = System.DateTime.Now()

            If VariablesConstantesOnyx.ModeDeveloppementOnyx Then
                ' Dev-mode only; the duration is shown in seconds and formatted with the current
                ' culture.
                MessageBoxONYX(nbTours.ToString & " tours en " & dtFin.Subtract(dtMaintenant).TotalSeconds.ToString() & "(s)")
            End If

            ' Both series are emptied first, so if the rubric below is missing the chart shows
            ' nothing rather than a previous study's values.
            Communs.FenetrePrincipale.UcSynthese1.UcGraphWPF_Histo1.ListeDePoints.Clear()
            Communs.FenetrePrincipale.UcSynthese1.UcGraphWPF_Histo1.ListeDePoints2.Clear()

            ' The chart reads a different rubric from the one checked for negative values.
            Dim rubr As DonneesRubriqueCalcul = Communs.monCalculateur.renvoiRubrique("Bonus_TAB_OptiCOM_Détaillé_RevenuDisponible1")

            ' When the rubric or its results are missing, the points are skipped, no exception is
            ' raised and the method still returns True.
            If Not rubr Is Nothing AndAlso Not rubr.resultats Is Nothing Then

                'graph bonus en barres qui "empile" les valeurs
                Communs.FenetrePrincipale.UcSynthese1.UcGraphWPF_Histo1.ListeDePoints.Add(rubr.resultats("BONUS_REMUNERATION"))
                Communs.FenetrePrincipale.UcSynthese1.UcGraphWPF_Histo1.ListeDePoints.Add(rubr.resultats("BONUS_DIVIDENDES"))
                Communs.FenetrePrincipale.UcSynthese1.UcGraphWPF_Histo1.ListeDePoints.Add(rubr.resultats("BONUS_OPTIMISE"))

                ' ListeDePoints2 gets the director values in the same order used above for
                ' ListeDePoints (remuneration, dividends, optimised), so index i refers to the
                ' same bonus component in both series.
                Communs.FenetrePrincipale.UcSynthese1.UcGraphWPF_Histo1.ListeDePoints2.Add(rubr.resultats("BONUS_REMUNERATION_DIR"))
                Communs.FenetrePrincipale.UcSynthese1.UcGraphWPF_Histo1.ListeDePoints2.Add(rubr.resultats("BONUS_DIVIDENDES_DIR"))
                Communs.FenetrePrincipale.UcSynthese1.UcGraphWPF_Histo1.ListeDePoints2.Add(rubr.resultats("BONUS_OPTIMISE_DIR"))

            End If

            If VariablesConstantesOnyx.ModeDeveloppementOnyx Then

                ' Dev-mode timing breakdown built from the calculator's Tp1 to Tp8 timestamps:
                ' seven intervals between consecutive stamps, then the total Tp8 minus Tp1.
                System.Windows.Forms.MessageBox.Show("Imformation sur le temps BONUS " & vbCr & vbCr & _
                                                    vbCr & "1 -> " & (Communs.monCalculateur.Tp2 - Communs.monCalculateur.Tp1).TotalSeconds & "s " & vbCr & _
                                                    vbCr & "2 -> " & (Communs.monCalculateur.Tp3 - Communs.monCalculateur.Tp2).TotalSeconds & "s " & vbCr & _
                                                    vbCr & "3 -> " & (Communs.monCalculateur.Tp4 - Communs.monCalculateur.Tp3).TotalSeconds & "s " & vbCr & _
                                                    vbCr & "4 -> " & (Communs.monCalculateur.Tp5 - Communs.monCalculateur.Tp4).TotalSeconds & "s " & vbCr & _
                                                    vbCr & "5 -> " & (Communs.monCalculateur.Tp6 - Communs.monCalculateur.Tp5).TotalSeconds & "s " & vbCr & _
                                                    vbCr & "6 -> " & (Communs.monCalculateur.Tp7 - Communs.monCalculateur.Tp6).TotalSeconds & "s " & vbCr & _
                                                    vbCr & "7 -> " & (Communs.monCalculateur.Tp8 - Communs.monCalculateur.Tp7).TotalSeconds & "s " & vbCr & _
                                                    vbCr & "Total " & (Communs.monCalculateur.Tp8 - Communs.monCalculateur.Tp1).TotalSeconds & "s " & vbCr, _
                                                    "Information", _
                                                    MessageBoxButtons.OK, _
                                                    MessageBoxIcon.Information)


            End If

            ' Reached only when both passes passed their checks and the chart update threw
            ' nothing.
            Return True
        Catch ex As Exception
            LoggingManager.LogException(ex, "ucCalcul.lancerlescalculsOptimumBonus : maj info graph")
            Return False
        End Try
    End Function
#End Region

#Region "EQUILIBRE RISQUES ENTREPRISE"

    ''' <summary>
    ''' Lance les calculs de la thématique ERE (Equilibre des risques)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function lancerlescalculsERE() As Boolean
        ' Runs a full calculation and feeds two points to the histogram: first the answer to
        ' question 1206 when it is numeric, then the global cost rubric when it is numeric.
        ' Progress and elapsed time are shown in Label2.
        Try

            ' This text is replaced at the end by the elapsed time.
            Me.Label2.Text = "Démarrage des calculs..."

            Dim t1 As DateTime = DateTime.Now
            Dim t2 As DateTime

            'Affichage dans les graphiques 

            'ERE_ENT_Coût_global
            Dim rubEntChoix1_1 As String = "ERE_ENT_Coût_global"
            ' The number is used as a question code for RenvoiReponse below.
            Dim rep As Integer = 1206  'Envergure de l'entreprise

            ' Unlike the bonus study, this runs every calculation after the -2 preparation instead
            ' of a specialised calculator call.
            Communs.monCalculateur.preparerCalculateur(-2)
            Communs.monCalculateur.LancerTousLesCalculs()

            ' Only the first series is cleared; ListeDePoints2, which the bonus study fills, is
            ' left untouched by this study.
            Communs.FenetrePrincipale.UcSynthese1.UcGraphWPF_Histo1.ListeDePoints.Clear()

            Dim rp As Reponse 'Envergure de l'entreprise (LFI)
            rp = Communs.monCalculateur.RenvoiReponse(rep)

            ' Point order depends on which values are numeric. If the answer is missing or not
            ' numeric, the global cost becomes the first point instead of the second.
            If Not rp Is Nothing AndAlso IsNumeric(rp.Libelle) Then Communs.FenetrePrincipale.UcSynthese1.UcGraphWPF_Histo1.ListeDePoints.Add(CDbl(rp.Libelle))

            ' The rubric is looked up by name; its single resultat value is added only when it is
            ' numeric.
            Dim rb As DonneesRubriqueCalcul
            rb = Communs.monCalculateur.renvoiRubrique(rubEntChoix1_1)

            If Not rb Is Nothing AndAlso IsNumeric(rb.resultat) Then Communs.FenetrePrincipale.UcSynthese1.UcGraphWPF_Histo1.ListeDePoints.Add(rb.resultat)

            t2 = DateTime.Now

            ' Elapsed seconds between t1 and t2. For example, 10:00:00.0 to 10:00:02.5 gives 2.5,
            ' shown with the current culture's decimal separator.
            Me.Label2.Text = "Calculs Terminés en " & t2.Subtract(t1).TotalSeconds.ToString() & " s"

            ' Lets the label update be processed before the method returns.
            System.Windows.Forms.Application.DoEvents()
            Return True
        Catch ex As Exception
            LoggingManager.LogException(ex, "ucCalcul.lancerlescalculsERE : maj info graph")
            Return False
        End Try
    End Function

#End Region

#Region "Choix du statut"

    ''' <summary>
    ''' Runs the legal-status study for one step, then fills the revenue and benefit graphs. Step 2
    ''' selects the _PHASE2 suffix and the graphs' phase-2 point lists; any other value uses the
    ''' plain ones. The main window's phase is set first, the calculator is reset, and the current
    ''' status and legal form are read from answers 145 and 36. Optional benefit and contribution
    ''' question codes for that status are gathered before CalculChoixDuStatut runs.
    ''' </summary>
    Public Function lancerlescalculsChoixDuStatut(ByVal numeroEtape As Integer) As Boolean
        Dim statutActuel As String = String.Empty
        Dim formeJuridiqueActuelle As String = String.Empty
        Dim listecodeQues As List(Of Integer) = Nothing
        Dim suffixeEtape As String = String.Empty

        Try

            Try

                ' Only exactly 2 changes the suffix, so steps 1, 3 or 0 all behave like step 1.
                If numeroEtape = 2 Then
                    suffixeEtape = "_PHASE2"
                End If

                ' The phase is set on the main window before the calculator is reset.
                Communs.FenetrePrincipale.AffecterPhaseChoixDuStatut(numeroEtape)

                'Réinitialise le calculateur
                Communs.monCalculateur.preparerCalculateur(-2)

                ' Libelle is read straight from the answer object; a missing answer throws, and
                ' the inner catch turns that into False.
                statutActuel = Communs.monCalculateur.RenvoiReponse(145).Libelle
                formeJuridiqueActuelle = Communs.monCalculateur.RenvoiReponse(36).Libelle

                ' The benefit question list comes first and the contribution codes are appended to
                ' that same list object.
                listecodeQues = ObtenirQuestionsPrestationsFacultatives(statutActuel)
                listecodeQues.AddRange(ObtenirQuestionsCotisationsFacultatives(statutActuel))
                '2 - Lancer le CALCUL

                CType(Communs.monCalculateur, ZendaTro.Dordabex.CalculateurCS).CalculChoixDuStatut(ClientEnCours.Code, Communs.EtudeCourante.Numero, listecodeQues, suffixeEtape)

                ' This study looks up its result rubric by numeric code, not by name.
                Dim infoRub As DonneesRubriqueCalcul = Communs.monCalculateur.renvoiRubrique(115881)

                ' When the rubric or its results are missing, the zero check is skipped and graph
                ' preparation goes ahead.
                If Not infoRub Is Nothing AndAlso Not infoRub.resultats Is Nothing Then
                    ' The study stops when any of the six status results equals exactly zero. For
                    ' example, EURL = 0 shows the message and returns False, while EURL = -5 does
                    ' not trigger this test.
                    If CDbl(infoRub.resultats("EI")) = 0 _
                    OrElse CDbl(infoRub.resultats("EURL")) = 0 _
                    OrElse CDbl(infoRub.resultats("SARLMAJ")) = 0 _
                    OrElse CDbl(infoRub.resultats("SARLMIN")) = 0 _
                    OrElse CDbl(infoRub.resultats("SA")) = 0 _
                    OrElse CDbl(infoRub.resultats("EIIS")) = 0 Then

                        MessageBoxONYX(Communs.monCalculateur.renvoiDonnee("CS_MSG_ResultatFiscalNegatif").commentaire)
                        Return False
                    End If
                End If

            Catch ex As Exception
                ' The inner catch tags calculation-stage failures separately from graph failures
                ' and from the outer catch.
                LoggingManager.LogException(ex, "ucCalcul.lancerlescalculsChoixDuStatut : CalculChoixDuStatut")
                Return False
            End Try

            ' Window messages are processed between the calculation and the graph preparation.
            System.Windows.Forms.Application.DoEvents()

            'Préparation des données des graphiques :
            '1 - PRESTATIONS 
            'Prestations selectionnées : "Indémnités Journalières, InvaliditPé, Décès (Rente + Capital), Retraite"
            Try
                ' Revenues are prepared before benefits, and both receive the same status, legal
                ' form and step suffix.
                PreparerGraphiqueCSRevenus(statutActuel, formeJuridiqueActuelle, suffixeEtape)
                PreparerGraphiqueCSPrestations(statutActuel, formeJuridiqueActuelle, suffixeEtape)

            Catch ex As Exception
                LoggingManager.LogException(ex, "ucCalcul.lancerlescalculsChoixDuStatut : Préparation des Graphiques")
                Return False
            End Try

            Return True
        Catch ex As Exception
            LoggingManager.LogException(ex, "ucCalcul.lancerlescalculsChoixDuStatut")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills the benefit graphs in pairs; in each pair the second graph is the one marked
    ''' PP-Cas-TNS. Each Affichage flag takes the Boolean returned by the matching preparation. All
    ''' graphs share the same current-situation index. Retirement graphs are always prepared,
    ''' whatever the regime.
    ''' </summary>
    Private Sub PreparerGraphiqueCSPrestations(ByVal statutActuel As String, ByVal formeJuridiqueActuelle As String, ByVal suffixeEtape As String)

        ' Computed once and passed to every graph, so all graphs mark the same current situation.
        Dim indexChoixStatutSituationActuelle As Integer = ObtenirIndexChoixStatutSituationActuelle(statutActuel, formeJuridiqueActuelle)

        ' The test compares the label of answer 146 with an exact string. For that label, the
        ' daily allowance, invalidity and death graphs are not prepared and their eight flags are
        ' forced to False.
        If Not Communs.monCalculateur.TempReponsesAuxQuestions.Item(146).Libelle = "MSA (Exploitant agricole)" Then
            'Indems journalières (non desactivé pour la MSA)
            Communs.FenetrePrincipale.UcSyntheseCS1.Affichage_IJ1 = PreparerGraphiqueCS_IJ(indexChoixStatutSituationActuelle, statutActuel, Communs.FenetrePrincipale.UcSyntheseCS1.UcGraphCS_Prestations1, suffixeEtape)
            Communs.FenetrePrincipale.UcSyntheseCS1.Affichage_IJ2 = PreparerGraphiqueCS_IJ(indexChoixStatutSituationActuelle, statutActuel, Communs.FenetrePrincipale.UcSyntheseCS1.UcGraphCS_Prestations5, suffixeEtape) 'PP-Cas-TNS

            'Invalidité totale ou Partielle (Permanente ou Temporaire) - Prestations 2 à 4 selon le statut du salarié (code_de_l_invalidité)
            Communs.FenetrePrincipale.UcSyntheseCS1.Affichage_Inval1 = PreparerGraphiqueCS_Inval(indexChoixStatutSituationActuelle, statutActuel, Communs.FenetrePrincipale.UcSyntheseCS1.UcGraphCS_Prestations2, suffixeEtape)
            Communs.FenetrePrincipale.UcSyntheseCS1.Affichage_Inval2 = PreparerGraphiqueCS_Inval(indexChoixStatutSituationActuelle, statutActuel, Communs.FenetrePrincipale.UcSyntheseCS1.UcGraphCS_Prestations6, suffixeEtape) 'PP-Cas-TNS

            'Deces vers Rente (prestations 5 à 7 )
            Communs.FenetrePrincipale.UcSyntheseCS1.Affichage_DC1 = PreparerGraphiqueCS_DecesRente(indexChoixStatutSituationActuelle, statutActuel, Communs.FenetrePrincipale.UcSyntheseCS1.UcGraphCS_Prestations3, suffixeEtape)
            Communs.FenetrePrincipale.UcSyntheseCS1.Affichage_DC2 = PreparerGraphiqueCS_DecesRente(indexChoixStatutSituationActuelle, statutActuel, Communs.FenetrePrincipale.UcSyntheseCS1.UcGraphCS_Prestations7, suffixeEtape) 'PP-Cas-TNS

            'Deces vers capital benef obligatoire 
            Communs.FenetrePrincipale.UcSyntheseCS1.Affichage_DC21 = PreparerGraphiqueCS_DecesCapital(indexChoixStatutSituationActuelle, statutActuel, Communs.FenetrePrincipale.UcSyntheseCS1.UcGraphCS_Prestations9, suffixeEtape)
            Communs.FenetrePrincipale.UcSyntheseCS1.Affichage_DC22 = PreparerGraphiqueCS_DecesCapital(indexChoixStatutSituationActuelle, statutActuel, Communs.FenetrePrincipale.UcSyntheseCS1.UcGraphCS_Prestations10, suffixeEtape) 'PP-Cas-TNS
        Else
            'Invalidité totale ou Partielle (Permanente ou Temporaire) - Prestations 2 à 4 selon le statut du salarié (code_de_l_invalidité)
            'Deces vers Rente (prestations 5 à 7 )
            'Deces vers capital benef obligatoire 
            'Indems journalières et retraites
            'seules les prestations retraite (RA1 - RA3 -PF3) sont visibilisées

            Communs.FenetrePrincipale.UcSyntheseCS1.Affichage_IJ1 = False
            Communs.FenetrePrincipale.UcSyntheseCS1.Affichage_IJ2 = False

            Communs.FenetrePrincipale.UcSyntheseCS1.Affichage_Inval1 = False
            Communs.FenetrePrincipale.UcSyntheseCS1.Affichage_Inval2 = False

            Communs.FenetrePrincipale.UcSyntheseCS1.Affichage_DC1 = False
            Communs.FenetrePrincipale.UcSyntheseCS1.Affichage_DC2 = False

            Communs.FenetrePrincipale.UcSyntheseCS1.Affichage_DC21 = False
            Communs.FenetrePrincipale.UcSyntheseCS1.Affichage_DC22 = False

        End If

        'Retraite
        Communs.FenetrePrincipale.UcSyntheseCS1.Affichage_Ret1 = PreparerGraphiqueCS_Retraite(indexChoixStatutSituationActuelle, statutActuel, Communs.FenetrePrincipale.UcSyntheseCS1.UcGraphCS_Prestations4, suffixeEtape)
        ' Lies outside the If, so both retirement graphs are prepared for every regime.
        Communs.FenetrePrincipale.UcSyntheseCS1.Affichage_Ret2 = PreparerGraphiqueCS_Retraite(indexChoixStatutSituationActuelle, statutActuel, Communs.FenetrePrincipale.UcSyntheseCS1.UcGraphCS_Prestations8, suffixeEtape) 'PP-Cas-TNS

    End Sub

    ''' <summary>
    ''' Points the eight shared fields at one graph's lists: a Nothing or empty suffix selects the
    ''' phase-1 lists, and any non-empty suffix such as "_PHASE2" selects the Phase2 lists.
    ''' </summary>
    Private Sub SelectionnerListespointsWPF(ByRef ucGraph As ucGraphCS_PrestationsWPF, ByVal suffixeEtape As String)
        If String.IsNullOrEmpty(suffixeEtape) Then
            _listPoints_RO1 = ucGraph.ListeDePoints_RO1
            _listPoints_RO2 = ucGraph.ListeDePoints_RO2
            _listPoints_RO3 = ucGraph.ListeDePoints_RO3
            _listPoints_RO4 = ucGraph.ListeDePoints_RO4
            _listPoints_PF1 = ucGraph.ListeDePoints_PF1
            _listPoints_PF2 = ucGraph.ListeDePoints_PF2
            _listPoints_PF3 = ucGraph.ListeDePoints_PF3
            _listPoints_PF4 = ucGraph.ListeDePoints_PF4
        Else
            _listPoints_RO1 = ucGraph.ListeDePoints_RO1_Phase2
            _listPoints_RO2 = ucGraph.ListeDePoints_RO2_Phase2
            _listPoints_RO3 = ucGraph.ListeDePoints_RO3_Phase2
            _listPoints_RO4 = ucGraph.ListeDePoints_RO4_Phase2
            _listPoints_PF1 = ucGraph.ListeDePoints_PF1_Phase2
            _listPoints_PF2 = ucGraph.ListeDePoints_PF2_Phase2
            _listPoints_PF3 = ucGraph.ListeDePoints_PF3_Phase2
            _listPoints_PF4 = ucGraph.ListeDePoints_PF4_Phase2
        End If
    End Sub

    ''' <summary>
    ''' Prepares one daily-allowance graph: it sets the current index and status, builds 52
    ''' secondary labels (13 groups of four), sets PrestationsActuelles to -1, and fills eight
    ''' series from pairs of codes. Of the 16 series labels, index 0 reads TNS, index 4 reads
    ''' Salarié and indexes 8 to 15 read Contrats facultatifs; the rest are blank.
    ''' </summary>
    Private Function PreparerGraphiqueCS_IJ(ByVal indexActuel As Integer, ByVal statutActuel As String, ByRef ucGraph As ucGraphCS_PrestationsWPF, ByVal suffixeEtape As String) As Boolean
        'Prepare les variables qui serviront d'arguments pour la préparation des données graphiques
        ucGraph.IndexPrestationsActuelles = indexActuel
        ucGraph.StatutActuel = statutActuel

        'IJ (Indemnites Journalieres)
        ucGraph.LibellesSecondaires = New System.Collections.Generic.List(Of String)
        ' 13 passes of four labels give 52 entries, in a repeating 3rd day, 31st day, 91st day,
        ' 365–1095 day pattern.
        For i As Integer = 1 To 13
            ucGraph.LibellesSecondaires.Add("IJ dès le 3ème j.")
            ucGraph.LibellesSecondaires.Add("IJ dès le 31ème j.")
            ucGraph.LibellesSecondaires.Add("IJ dès le 91ème j.")
            ucGraph.LibellesSecondaires.Add("de 365 j. à 1095 j.")
        Next

        ucGraph.PrestationsActuelles = -1

        'Récupère les listesdePoints
        SelectionnerListespointsWPF(ucGraph, suffixeEtape)

        ' The first call below assigns ok directly, so this starting True is always replaced.
        Dim ok As Boolean = True

        ' Every later call sits to the left of OrElse, so it always runs; ok ends True if at least
        ' one of the eight calls returned True. For example, False from all but PF3 still gives
        ' True.
        ok = PreparerDonneesGraphiqueCS_Prestation(_listPoints_RO1, 316877, 316880, "") '12	IJ à échoir - TNS

        ok = PreparerDonneesGraphiqueCS_Prestation(_listPoints_RO2, 316878, 316881, "") OrElse ok '16	IJ à échoir - Cadre
        ok = PreparerDonneesGraphiqueCS_Prestation(_listPoints_RO3, 316879, 316881, "") OrElse ok '20	IJ à échoir - Non-Cadre
        ' The second code is 0 for this series, unlike the others, which pass two non-zero codes.
        ok = PreparerDonneesGraphiqueCS_Prestation(_listPoints_RO4, 327098, 0, "") OrElse ok '21	Complément IJ Maladie Non Cadre		
        'PP-Cas-TNS

        ok = PreparerDonneesGraphiqueCS_Prestation(_listPoints_PF1, 317289, 317292, "") OrElse ok '30	IJ Maladie Contrats facultatifs  - TNS
        ok = PreparerDonneesGraphiqueCS_Prestation(_listPoints_PF2, 317290, 317293, "") OrElse ok '31	IJ Maladie Contrats facultatifs  - Cadre
        ok = PreparerDonneesGraphiqueCS_Prestation(_listPoints_PF3, 317291, 317294, "") OrElse ok '32	IJ Maladie Contrats facultatifs  - Non-Cadre
        ok = PreparerDonneesGraphiqueCS_Prestation(_listPoints_PF4, 330611, 330612, "") OrElse ok '33 IJ Maladie Contrats facultatifs  - Sans niveau de salaire


        'Labels

        ucGraph.ListeLibellesSeries = New System.Collections.Generic.List(Of String)(New String() {"TNS", "", "", "", "Salarié", "", "", "", "Contrats facultatifs", "Contrats facultatifs", "Contrats facultatifs", "Contrats facultatifs", "Contrats facultatifs", "Contrats facultatifs", "Contrats facultatifs", "Contrats facultatifs"})

        ' The caller stores this value in the graph's Affichage flag.
        Return ok
    End Function

    ''' <summary>
    ''' Prepares one invalidity graph the same way as the daily-allowance graph, with 39 secondary
    ''' labels (13 groups of three) and six series. RO4 and PF4 are selected but not filled here.
    ''' Its series labels use the same 16-entry layout as the daily-allowance graph.
    ''' </summary>
    Private Function PreparerGraphiqueCS_Inval(ByVal indexActuel As Integer, ByVal statutActuel As String, ByRef ucGraph As ucGraphCS_PrestationsWPF, ByVal suffixeEtape As String) As Boolean
        'Prepare les variables qui serviront d'arguments pour la préparation des données graphiques
        ucGraph.IndexPrestationsActuelles = indexActuel
        ucGraph.StatutActuel = statutActuel

        'Inval (Invalidites Partielles Temporaires / Permanentes / Totales / Inaptitude par accident
        ucGraph.LibellesSecondaires = New System.Collections.Generic.List(Of String)
        ' 13 passes of three labels give 39 entries: 33–66%, 66–99%, then total invalidity.
        For i As Integer = 1 To 13
            ucGraph.LibellesSecondaires.Add("Inval. de 33% à 66%")
            ucGraph.LibellesSecondaires.Add("Inval. de 66% à 99%")
            ucGraph.LibellesSecondaires.Add("Invalidité totale")
        Next

        ucGraph.PrestationsActuelles = -1

        'Récupère les listesdePoints
        SelectionnerListespointsWPF(ucGraph, suffixeEtape)

        ' The first call below assigns ok without OrElse, so this starting True is discarded; note
        ' that the first two series share second code 1065.
        Dim ok As Boolean = True

        'PP-Cas-TNS  [Numero_du_risque_sur_lequel_on_souhaite_faire_porter_la_protection] pour le TNS
        ok = PreparerDonneesGraphiqueCS_Prestation(_listPoints_RO1, 317015, 1065, "")
        ok = PreparerDonneesGraphiqueCS_Prestation(_listPoints_RO2, 317048, 1065, "") OrElse ok
        ok = PreparerDonneesGraphiqueCS_Prestation(_listPoints_RO3, 722, 1066, "") OrElse ok

        ok = PreparerDonneesGraphiqueCS_Prestation(_listPoints_PF1, 317295, 317298, "") OrElse ok '35	Invalidité de à % - TNS
        ok = PreparerDonneesGraphiqueCS_Prestation(_listPoints_PF2, 317296, 317299, "") OrElse ok '36	Invalidité de à % - Cadre
        ok = PreparerDonneesGraphiqueCS_Prestation(_listPoints_PF3, 317297, 317300, "") OrElse ok '37	Invalidité de à % - Non-Cadre

        'Labels

        ucGraph.ListeLibellesSeries = New System.Collections.Generic.List(Of String)(New String() {"TNS", "", "", "", "Salarié", "", "", "", "Contrats facultatifs", "Contrats facultatifs", "Contrats facultatifs", "Contrats facultatifs", "Contrats facultatifs", "Contrats facultatifs", "Contrats facultatifs", "Contrats facultatifs"})

        Return ok
    End Function

    ''' <summary>
    ''' Prepares one death-annuity graph: 26 secondary labels (13 pairs of spouse and education
    ''' annuity) and four series, RO1, RO2, PF1 and PF2. The two RO series pass 0 as their second
    ''' code.
    ''' </summary>
    Private Function PreparerGraphiqueCS_DecesRente(ByVal indexActuel As Integer, ByVal statutActuel As String, ByRef ucGraph As ucGraphCS_PrestationsWPF, ByVal suffixeEtape As String) As Boolean
        'Prepare les variables qui serviront d'arguments pour la préparation des données graphiques
        ucGraph.IndexPrestationsActuelles = indexActuel
        ucGraph.StatutActuel = statutActuel

        ucGraph.LibellesSecondaires = New System.Collections.Generic.List(Of String)
        For i As Integer = 1 To 13
            ucGraph.LibellesSecondaires.Add("Rente conjoint")
            ucGraph.LibellesSecondaires.Add("Rente éducation")
        Next
        'Deces vers Rente avec et sans contraintes de ressources (Chols 85635 et 85636)
        ucGraph.PrestationsActuelles = -1

        'Récupère les listesdePoints
        SelectionnerListespointsWPF(ucGraph, suffixeEtape)

        ' As in the other graphs, the first assignment below replaces this True, and the result is
        ' True if any of the four calls returned True.
        Dim ok As Boolean = True

        ok = PreparerDonneesGraphiqueCS_Prestation(_listPoints_RO1, 729, 0, "")
        ok = PreparerDonneesGraphiqueCS_Prestation(_listPoints_RO2, 730, 0, "") OrElse ok
        ok = PreparerDonneesGraphiqueCS_Prestation(_listPoints_PF1, 317302, 317305, "") OrElse ok
        ok = PreparerDonneesGraphiqueCS_Prestation(_listPoints_PF2, 317303, 317306, "") OrElse ok

        ' Unlike the other graphs, only indexes 8, 9, 12 and 13 read Contrats facultatifs here;
        ' indexes 10, 11, 14 and 15 are blank.
        ucGraph.ListeLibellesSeries = New System.Collections.Generic.List(Of String)(New String() {"TNS", "", "", "", "Salarié", "", "", "", "Contrats facultatifs", "Contrats facultatifs", "", "", "Contrats facultatifs", "Contrats facultatifs", "", ""})

        ' The caller stores this in the matching DC display flag.
        Return ok
    End Function

#End Region

End Class
