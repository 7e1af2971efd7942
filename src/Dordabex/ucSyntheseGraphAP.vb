Imports ZendaTro
Imports ZendaTro.Welvovo.Core
Imports Dordabex.Communs.Communs

''' <summary>
''' Shows four tab pages (daily allowances, disability, death, overheads), each with a bar chart and
''' a vertical 0–100 slider; the death page holds three charts driven by one slider. A page draws
''' its chart(s) each time it becomes visible, so the figures reflect the shared calculator at that
''' moment. Each drawing method first applies DessinerGraphiqueAP's common settings and then its
''' own, so that order matters. Moving a slider rescales the needs series of the selected tab's
''' chart(s) by value/100. MemoriserDonneesAuditPrevoyance later copies all four slider values into
''' the calculator's answers and reruns every calculation.
''' </summary>
Public Class ucSyntheseGraphAP
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' These four flags are read only in the control's VisibleChanged handler, so changing them
    ''' takes effect the next time the control is shown.
    ''' </summary>
    Public Property Affichage_IJ As Boolean = True
    Public Property Affichage_Inval As Boolean = True
    Public Property Affichage_DC As Boolean = True
    Public Property Affichage_FG As Boolean = True
    ''' <summary>
    ''' Chooses between a four-colour and a three-colour palette in DessinerGraphiqueAP and is
    ''' passed to each chart as EnPhase2.
    ''' </summary>
    Public Property GraphiquePhase2 As Boolean = False

    ''' <summary>
    ''' Acts only when the control becomes visible and EcranEnCours is set; hiding the control
    ''' changes nothing.
    ''' </summary>
    Private Sub ucSyntheseGraphAP_VisibleChanged(sender As System.Object, e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible AndAlso EcranEnCours IsNot Nothing Then
            Me.UltraTabPageControl1.PageVisible = Affichage_IJ
            Me.UltraTabPageControl2.PageVisible = Affichage_Inval
            Me.UltraTabPageControl3.PageVisible = Affichage_DC
            Me.UltraTabPageControl4.PageVisible = Affichage_FG

            ' With all four pages hidden, nothing would be shown, so the main window's
            ' bsuivant_Click handler is called directly with Nothing for sender and arguments.
            If Not Affichage_IJ AndAlso Not Affichage_Inval AndAlso Not Affichage_DC AndAlso Not Affichage_FG Then
                FenetrePrincipale.bsuivant_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Paramétrage commun du graphique en barres d'Audit Prévoyance
    ''' </summary>
    ''' <param name="ucGraphWPF_Histo_AP">objet ucGraphWPF_Histo_AP</param>
    Public Sub DessinerGraphiqueAP(ucGraphWPF_Histo_AP As ucGraphWPF_Histo_AP)
        ' Every chart gets these settings first; callers apply their own after this call because
        ' it resets CoefficientEchelle to 1 and LegendeVisible to True, which would overwrite
        ' earlier values.
        Try
            ucGraphWPF_Histo_AP.YAxisLabel = String.Empty
            ucGraphWPF_Histo_AP.ModeleGraphique = New DevExpress.Xpf.Charts.GlassCylinderBar2DModel()

            ' Four series titles are always set; only the palette length depends on
            ' GraphiquePhase2.
            If GraphiquePhase2 Then
                ucGraphWPF_Histo_AP.PaletteCouleurs = New List(Of String)(New String() {"#FF92918B", "#FFCCD004", "#FF00A19A", "#FFFA8F00"})
            Else
                ucGraphWPF_Histo_AP.PaletteCouleurs = New List(Of String)(New String() {"#FF92918B", "#FFCCD004", "#FFFA8F00"})
            End If

            ucGraphWPF_Histo_AP.UneCouleurParBarre = False
            ucGraphWPF_Histo_AP.CoefficientEchelle = 1
            ucGraphWPF_Histo_AP.LegendeVisible = True

            ucGraphWPF_Histo_AP.TitreSerie1 = "Régime Obligatoire"
            ucGraphWPF_Histo_AP.TitreSerie2 = "Contrats déjà souscrits"
            ucGraphWPF_Histo_AP.TitreSerie3 = "Notre proposition"
            ucGraphWPF_Histo_AP.TitreSerie4 = "Besoins à garantir"

            ucGraphWPF_Histo_AP.EnPhase2 = GraphiquePhase2

        Catch ex As Exception
            ' The exception is logged and not rethrown, so the calling method carries on with a
            ' partly configured chart.
            LoggingManager.LogException(ex, "ucSyntheseGraphAP.DessinerGraphiqueAP")
        End Try
    End Sub

    ''' <summary>
    ''' Dessine le graphique des indemnités journalières à partir des données du module
    ''' </summary>
    Public Sub DessinerGraphIJ()
        Try
            ' Only an OK result equal to "1" for rubric 289975 adds the asterisk to the second
            ' label and shows the footnote label; a missing result, any other state or any other
            ' value hides the footnote.
            Dim r = monCalculateur.renvoiRubrique(289975)
            'Répartition sur sinistralité en délai mensuel
            If (r IsNot Nothing AndAlso
                    r.etat = ZendaTro.Dordabex.Calculateur.eEtatResultatCalcul.OK AndAlso
                    r.resultat = "1"
            ) Then
                lblPrecisionsRSI.Visible = True
                UcGraphWPF_Histo_AP_IJ.XAxisLabels = New List(Of String)(New String() {"3 premiers jours", "4 à 30 jours *",
                                                                                        "31 à 60 jours", "61 à 90 jours",
                                                                                        "3 à 12 mois", "12 à 36 mois"})
            Else
                lblPrecisionsRSI.Visible = False
                UcGraphWPF_Histo_AP_IJ.XAxisLabels = New List(Of String)(New String() {"3 premiers jours", "4 à 30 jours",
                                                                                        "31 à 60 jours", "61 à 90 jours",
                                                                                        "3 à 12 mois", "12 à 36 mois"})
            End If

            ' The axis labels were set before this call, which works because the common settings
            ' do not touch XAxisLabels.
            DessinerGraphiqueAP(UcGraphWPF_Histo_AP_IJ)

            UcGraphWPF_Histo_AP_IJ.Titre = "Montant des indemnités journalières maladie"

            UcGraphWPF_Histo_AP_IJ.DessinerGraphique()
        Catch ex As Exception
            LoggingManager.LogException(ex, "ucSyntheseGraphAP.DessinerGraphIJ")
        End Try
    End Sub

    ''' <summary>
    ''' Dessine le graphique des prestations d'invalidité à partir des données du module
    ''' </summary>
    Public Sub DessinerGraphPI()
        Try
            DessinerGraphiqueAP(UcGraphWPF_Histo_AP_PI)

            ' Must come after DessinerGraphiqueAP, which sets the coefficient back to 1; the title
            ' expresses the amounts in thousands.
            UcGraphWPF_Histo_AP_PI.CoefficientEchelle = 1000

            UcGraphWPF_Histo_AP_PI.XAxisLabels = New List(Of String)(New String() {"Invalidité de 33% à 66%", "Invalidité de 66% à 99%", "Invalidité totale"})

            UcGraphWPF_Histo_AP_PI.Titre = "Montant des prestations d'invalidité (k€)"

            UcGraphWPF_Histo_AP_PI.DessinerGraphique()
        Catch ex As Exception
            LoggingManager.LogException(ex, "ucSyntheseGraphAP.DessinerGraphPI")
        End Try
    End Sub

    ''' <summary>
    ''' Dessine les graphiques des prestations décès à partir des données du module
    ''' </summary>
    Public Sub DessinerGraphPD()
        Try
            DessinerGraphiqueAP(UcGraphWPF_Histo_AP_PD)

            ' Sizes are computed from the tab control rather than left to anchoring. With an
            ' 850×574 tab control this chart is (850−110)/2 = 370 wide and 574−144 = 430 high. PD2
            ' sits at x = 370+14 = 384, y = 100, with a height of (574−154)/2 = 210. PD3 sits at y
            ' = 210+110 = 320.
            UcGraphWPF_Histo_AP_PD.Size = New Drawing.Size(CInt((uTabCtlGraphiquesAP.Width - 110) / 2), uTabCtlGraphiquesAP.Height - 144)
            UcGraphWPF_Histo_AP_PD.Type100Pourcent = False
            UcGraphWPF_Histo_AP_PD.TypePourcent = True
            UcGraphWPF_Histo_AP_PD.AbscisseEnZero = True
            UcGraphWPF_Histo_AP_PD.LegendeDansLeGraphique = True
            UcGraphWPF_Histo_AP_PD.XAxisLabels = New List(Of String)(New String() {"Besoins en capitaux décès" & System.Environment.NewLine & "(en % de la couverture idéale)"})
            UcGraphWPF_Histo_AP_PD.Titre = String.Empty

            UcGraphWPF_Histo_AP_PD.DessinerGraphique()

            DessinerGraphiqueAP(UcGraphWPF_Histo_AP_PD2)

            UcGraphWPF_Histo_AP_PD2.Location = New Drawing.Point(CInt((uTabCtlGraphiquesAP.Width - 110) / 2) + 14, 100)
            UcGraphWPF_Histo_AP_PD2.Size = New Drawing.Size(CInt((uTabCtlGraphiquesAP.Width - 110) / 2), CInt((uTabCtlGraphiquesAP.Height - 154) / 2))
            UcGraphWPF_Histo_AP_PD2.Type100Pourcent = False
            UcGraphWPF_Histo_AP_PD2.TypePourcent = True
            UcGraphWPF_Histo_AP_PD2.AbscisseEnZero = True
            ' Only the first death chart keeps its legend; this line must follow
            ' DessinerGraphiqueAP, which turns the legend back on.
            UcGraphWPF_Histo_AP_PD2.LegendeVisible = False
            UcGraphWPF_Histo_AP_PD2.LegendeDansLeGraphique = True
            UcGraphWPF_Histo_AP_PD2.XAxisLabels = New List(Of String)(New String() {"Besoins en rente conjoint" & System.Environment.NewLine & "(en % de la couverture idéale)"})
            UcGraphWPF_Histo_AP_PD2.Titre = String.Empty

            UcGraphWPF_Histo_AP_PD2.DessinerGraphique()

            DessinerGraphiqueAP(UcGraphWPF_Histo_AP_PD3)

            UcGraphWPF_Histo_AP_PD3.Location = New Drawing.Point(CInt((uTabCtlGraphiquesAP.Width - 110) / 2) + 14, CInt((uTabCtlGraphiquesAP.Height - 154) / 2) + 110)
            UcGraphWPF_Histo_AP_PD3.Size = New Drawing.Size(CInt((uTabCtlGraphiquesAP.Width - 110) / 2), CInt((uTabCtlGraphiquesAP.Height - 154) / 2))
            UcGraphWPF_Histo_AP_PD3.Type100Pourcent = False
            UcGraphWPF_Histo_AP_PD3.TypePourcent = True
            UcGraphWPF_Histo_AP_PD3.AbscisseEnZero = True
            UcGraphWPF_Histo_AP_PD3.LegendeVisible = False
            UcGraphWPF_Histo_AP_PD3.LegendeDansLeGraphique = True
            UcGraphWPF_Histo_AP_PD3.XAxisLabels = New List(Of String)(New String() {"Besoins en rente orphelin" & System.Environment.NewLine & "(en % de la couverture idéale)"})
            UcGraphWPF_Histo_AP_PD3.Titre = String.Empty

            UcGraphWPF_Histo_AP_PD3.DessinerGraphique()

        Catch ex As Exception
            LoggingManager.LogException(ex, "ucSyntheseGraphAP.DessinerGraphPD")
        End Try
    End Sub

    ''' <summary>
    ''' Dessine le graphique des frais généraux à partir des données du module
    ''' </summary>
    Public Sub DessinerGraphFG()
        Try
            ' Uses the same six period labels as the daily-allowance chart, but never adds the
            ' asterisk.
            UcGraphWPF_Histo_AP_FG.XAxisLabels = New List(Of String)(New String() {"3 premiers jours", "4 à 30 jours", "31 à 60 jours", "61 à 90 jours", "3 à 12 mois", "12 à 36 mois"})
            DessinerGraphiqueAP(UcGraphWPF_Histo_AP_FG)

            UcGraphWPF_Histo_AP_FG.Titre = "Montant des frais généraux"

            UcGraphWPF_Histo_AP_FG.DessinerGraphique()
        Catch ex As Exception
            LoggingManager.LogException(ex, "ucSyntheseGraphAP.DessinerGraphFG")
        End Try
    End Sub

    ''' <summary>
    ''' Redrawing on every show means a page always draws after its data may have changed, for
    ''' example after MemoriserDonneesAuditPrevoyance reran the calculations.
    ''' </summary>
    Private Sub UltraTabPageControl1_VisibleChanged(sender As Object, e As EventArgs) Handles UltraTabPageControl1.VisibleChanged
        If DirectCast(sender, DevExpress.XtraTab.XtraTabPage).Visible Then
            DessinerGraphIJ()
        End If
    End Sub

    Private Sub UltraTabPageControl2_VisibleChanged(sender As Object, e As EventArgs) Handles UltraTabPageControl2.VisibleChanged
        If DirectCast(sender, DevExpress.XtraTab.XtraTabPage).Visible Then
            DessinerGraphPI()
        End If
    End Sub

    Private Sub UltraTabPageControl3_VisibleChanged(sender As Object, e As EventArgs) Handles UltraTabPageControl3.VisibleChanged
        If DirectCast(sender, DevExpress.XtraTab.XtraTabPage).Visible Then
            DessinerGraphPD()
        End If
    End Sub

    Private Sub UltraTabPageControl4_VisibleChanged(sender As Object, e As EventArgs) Handles UltraTabPageControl4.VisibleChanged
        If DirectCast(sender, DevExpress.XtraTab.XtraTabPage).Visible Then
            DessinerGraphFG()
        End If
    End Sub

    ''' <summary>
    ''' The death charts' positions and sizes are computed in DessinerGraphPD, so a resize needs a
    ''' full redraw to keep the three charts aligned; the redraw happens only while that page (index
    ''' 2) is selected.
    ''' </summary>
    Private Sub UltraTabPageControl3_SizeChanged(sender As Object, e As EventArgs) Handles UltraTabPageControl3.SizeChanged
        If DirectCast(sender, DevExpress.XtraTab.XtraTabPage).Visible AndAlso uTabCtlGraphiquesAP.SelectedTabPage IsNot Nothing AndAlso uTabCtlGraphiquesAP.SelectedTabPageIndex = 2 Then
            DessinerGraphPD()
        End If
    End Sub


    ''' <summary>
    ''' Each slider handler acts only when its own tab is selected; indexes 0 to 3 follow the order
    ''' of the pages in the tab control. A value of 75 passes 0.75, because / on integers yields a
    ''' Double in Visual Basic.
    ''' </summary>
    Private Sub GTrackBarIJ_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GTrackBarIJ.ValueChanged
        If uTabCtlGraphiquesAP.SelectedTabPage IsNot Nothing AndAlso uTabCtlGraphiquesAP.SelectedTabPageIndex = 0 Then
            UcGraphWPF_Histo_AP_IJ.ModifierDonneesSerieBesoin(GTrackBarIJ.Value / 100)
        End If

    End Sub

    Private Sub GTrackBarPI_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GTrackBarPI.ValueChanged
        If uTabCtlGraphiquesAP.SelectedTabPage IsNot Nothing AndAlso uTabCtlGraphiquesAP.SelectedTabPageIndex = 1 Then
            UcGraphWPF_Histo_AP_PI.ModifierDonneesSerieBesoin(GTrackBarPI.Value / 100)
        End If
    End Sub

    ''' <summary>
    ''' One slider rescales all three death charts by the same factor.
    ''' </summary>
    Private Sub GTrackBarPD_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GTrackBarPD.ValueChanged
        If uTabCtlGraphiquesAP.SelectedTabPage IsNot Nothing AndAlso uTabCtlGraphiquesAP.SelectedTabPageIndex = 2 Then
            UcGraphWPF_Histo_AP_PD.ModifierDonneesSerieBesoin(GTrackBarPD.Value / 100)
            UcGraphWPF_Histo_AP_PD2.ModifierDonneesSerieBesoin(GTrackBarPD.Value / 100)
            UcGraphWPF_Histo_AP_PD3.ModifierDonneesSerieBesoin(GTrackBarPD.Value / 100)
        End If

    End Sub

    Private Sub GTrackBarFG_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GTrackBarFG.ValueChanged
        If uTabCtlGraphiquesAP.SelectedTabPage IsNot Nothing AndAlso uTabCtlGraphiquesAP.SelectedTabPageIndex = 3 Then
            UcGraphWPF_Histo_AP_FG.ModifierDonneesSerieBesoin(GTrackBarFG.Value / 100)
        End If
    End Sub

    ''' <summary>
    ''' Sets each slider back to 100, its starting value in the designer. Only the selected tab's
    ''' handler updates a chart; the other charts pick up the change when their page is next shown.
    ''' </summary>
    Public Sub ReinitialiserLesCurseurs()
        Try
            GTrackBarIJ.Value = 100
            GTrackBarPD.Value = 100
            GTrackBarPI.Value = 100
            GTrackBarFG.Value = 100
        Catch ex As Exception
            LoggingManager.LogException(ex, "ucSyntheseGraphAP.ReinitialiserLesCurseurs")
        End Try
    End Sub

    ''' <summary>
    ''' Stores the slider values as answers keyed 1203 (daily allowances), 1204 (disability), 1205
    ''' (death) and 1518 (overheads) in the calculator's answer collection.
    ''' </summary>
    Public Sub MemoriserDonneesAuditPrevoyance()
        Try
            Dim madonnee As Reponse
            ' An existing answer has its Libelle overwritten and is removed before being re-added
            ' below; otherwise a new answer is built for the current client. Either way Add never
            ' meets a duplicate key.
            If monCalculateur.ReponsesAuxQuestions.ContainsKey(1203) Then
                madonnee = monCalculateur.ReponsesAuxQuestions.Item(1203)
                madonnee.Libelle = GTrackBarIJ.Value
                monCalculateur.ReponsesAuxQuestions.Remove(1203)
            Else
                madonnee = New Reponse("1203", ClientEnCours.Code, -1, GTrackBarIJ.Value, "", Now, "", False, Nothing)
            End If
            ' Marking the answer as modified applies to both the reused and the new answer.
            madonnee.modifie = True
            monCalculateur.ReponsesAuxQuestions.Add(1203, madonnee)

            If monCalculateur.ReponsesAuxQuestions.ContainsKey(1204) Then
                madonnee = monCalculateur.ReponsesAuxQuestions.Item(1204)
                madonnee.Libelle = GTrackBarPI.Value
                monCalculateur.ReponsesAuxQuestions.Remove(1204)
            Else
                madonnee = New Reponse("1204", ClientEnCours.Code, -1, GTrackBarPI.Value, "", Now, "", False, Nothing)
            End If
            madonnee.modifie = True
            monCalculateur.ReponsesAuxQuestions.Add(1204, madonnee)

            If monCalculateur.ReponsesAuxQuestions.ContainsKey(1205) Then
                madonnee = monCalculateur.ReponsesAuxQuestions.Item(1205)
                madonnee.Libelle = GTrackBarPD.Value
                monCalculateur.ReponsesAuxQuestions.Remove(1205)
            Else
                madonnee = New Reponse("1205", ClientEnCours.Code, -1, GTrackBarPD.Value, "", Now, "", False, Nothing)
            End If
            madonnee.modifie = True
            monCalculateur.ReponsesAuxQuestions.Add(1205, madonnee)

            If monCalculateur.ReponsesAuxQuestions.ContainsKey(1518) Then
                madonnee = monCalculateur.ReponsesAuxQuestions.Item(1518)
                madonnee.Libelle = GTrackBarFG.Value
                monCalculateur.ReponsesAuxQuestions.Remove(1518)
            Else
                madonnee = New Reponse("1518", ClientEnCours.Code, -1, GTrackBarFG.Value, "", Now, "", False, Nothing)
            End If
            madonnee.modifie = True
            monCalculateur.ReponsesAuxQuestions.Add(1518, madonnee)

            ' Runs only after all four answers are stored, so the calculations see every slider
            ' value together. If an exception occurs earlier, the answers already written stay in
            ' place but no calculation runs.
            monCalculateur.ReinitDatatableRubrique()
            monCalculateur.preparerCalculateur(-2)
            monCalculateur.LancerTousLesCalculs()

        Catch ex As Exception
            LoggingManager.LogException(ex, "ucSyntheseGraphAP.MemoriserDonneesAuditPrevoyance")
        End Try
    End Sub

    Private Sub uTabCtlGraphiquesAP_SizeChanged(sender As Object, e As EventArgs) Handles uTabCtlGraphiquesAP.SizeChanged
    End Sub
End Class
