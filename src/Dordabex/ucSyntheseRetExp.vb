Public Class ucSyntheseRetExp

#Region "Membres / Propriétés"

    ''' <summary>
    ''' One flag per tab; True means that tab's chart must be drawn and its "PieStory" animation
    ''' started the next time the tab is shown. Each flag is cleared once its chart is drawn and set
    ''' back to True only by InvaliderAffichageGraphiques.
    ''' </summary>
    Private Property PremierAffichage_RV As Boolean = True
    Private Property PremierAffichage_RT As Boolean = True
    Private Property PremierAffichage_Dep As Boolean = True
    Private Property PremierAffichage_DC As Boolean = True

    Public Property GraphiquePhase2 As Boolean = False

    Public Property AffichageGraphique As Boolean
    Public Property AffichageTabSynthese As Boolean

    ''' <summary>
    ''' Set by the caller before the control is shown. visiblechanged copies these values to
    ''' PageVisible, and every draw step skips a tab whose value is False.
    ''' </summary>
    Public Property Affichage_RV As Boolean = True
    Public Property Affichage_RT As Boolean = True
    Public Property Affichage_Dep As Boolean = True
    Public Property Affichage_DC As Boolean = True

    Dim algorithme As String = String.Empty

#End Region


#Region "Méthodes"

    ''' <summary>
    ''' Runs on both show and hide, so the four summary tables are hidden every time. On a show
    ''' while a screen is current, only the life-annuity chart is drawn, because that tab is the one
    ''' selected at design time; the other charts wait for SelectedPageChanged.
    ''' </summary>
    Private Sub visiblechanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged

        AfficherCacherTableauxSynthesePrestations(False)

        If Me.Visible AndAlso Communs.Communs.EcranEnCours IsNot Nothing Then
            ' Writes the backing field directly and sets the same flag on the main window's
            ' UcSynthese1, so both hold the same value.
            _AffichageGraphique = True
            Communs.Communs.FenetrePrincipale.UcSynthese1.AffichageGraphique = True
            Me.HorizontalScroll.Visible = True
            Me.AutoScroll = True

            xtraTabPageRV.PageVisible = Affichage_RV
            xtraTabPageRT.PageVisible = Affichage_RT
            xtraTabPageDep.PageVisible = Affichage_Dep
            xtraTabPageDeces.PageVisible = Affichage_DC

            _AffichageTabSynthese = False
            Communs.Communs.FenetrePrincipale.UcSynthese1.AffichageTabSynthese = False

            If Affichage_RV AndAlso PremierAffichage_RV Then
                Me.ucGraphWPF_RetExp1.DessinerGraphiqueRetExp()
                ' The flag is cleared before the animation starts, so later shows of this tab keep
                ' the drawn chart and do not replay the animation.
                PremierAffichage_RV = False
                Me.ucGraphWPF_RetExp1.chartCtrl.BeginStoryboard(Me.ucGraphWPF_RetExp1.chartCtrl.TryFindResource("PieStory"))

            End If

        Else
            'Sinon on n'affiche rien du tout
            Me.AutoScrollPosition = New Point(0, 0)

        End If

    End Sub

    ''' <summary>
    ''' Passes the same visibility to each tab's ucTableaux, in the order RV, RT, Dep, DC.
    ''' </summary>
    Private Sub AfficherCacherTableauxSynthesePrestations(ByVal visible As Boolean)


        uctabSyntheseRV.AfficherCacherTableauSynthesePrestation(visible)

        uctabSyntheseRT.AfficherCacherTableauSynthesePrestation(visible)

        uctabSyntheseDep.AfficherCacherTableauSynthesePrestation(visible)

        uctabSyntheseDC.AfficherCacherTableauSynthesePrestation(visible)

    End Sub

    ''' <summary>
    ''' Only re-arms the flags; nothing is redrawn here. Each chart is rebuilt and animated the next
    ''' time the control is shown or its tab is selected.
    ''' </summary>
    Public Sub InvaliderAffichageGraphiques()

        PremierAffichage_RV = True
        PremierAffichage_RT = True
        PremierAffichage_Dep = True
        PremierAffichage_DC = True


    End Sub

#End Region

#Region "Evénements"

    ''' <summary>
    ''' Resize, SizeChanged and Scroll all invalidate the whole control, so the double-buffered
    ''' control repaints in full after a resize or scroll.
    ''' </summary>
    Private Sub ucSynthese_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        Me.Invalidate()

    End Sub

    Private Sub ucSynthese_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged

        Me.Invalidate()

    End Sub

    Private Sub ucSynthese_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles Me.Scroll

        Me.Invalidate()

    End Sub

    Private Sub xtraTabCtrlCS_SelectedPageChanged(ByVal sender As Object, ByVal e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles xtraTabCtrlRetExp.SelectedPageChanged

        ' The index follows the order of TabPages set in the designer: 0 RV, 1 RT, 2 Dep, 3 Deces.
        ' So case 2 drives ucGraphWPF_RetExp3 and case 3 drives ucGraphWPF_RetExp4.
        Select Case Me.xtraTabCtrlRetExp.SelectedTabPageIndex

            Case 0

                ' Same steps as in visiblechanged: draw the chart, clear the flag, then start the
                ' "PieStory" storyboard found in the chart's resources.
                If Affichage_RV AndAlso PremierAffichage_RV Then
                    Me.ucGraphWPF_RetExp1.DessinerGraphiqueRetExp()
                    PremierAffichage_RV = False
                    Me.ucGraphWPF_RetExp1.chartCtrl.BeginStoryboard(Me.ucGraphWPF_RetExp1.chartCtrl.TryFindResource("PieStory"))
                End If


            Case 1

                If Affichage_RT AndAlso PremierAffichage_RT Then
                    Me.ucGraphWPF_RetExp2.DessinerGraphiqueRetExp()
                    PremierAffichage_RT = False
                    Me.ucGraphWPF_RetExp2.chartCtrl.BeginStoryboard(Me.ucGraphWPF_RetExp2.chartCtrl.TryFindResource("PieStory"))
                End If

            Case 2

                If Affichage_Dep AndAlso PremierAffichage_Dep Then
                    Me.ucGraphWPF_RetExp3.DessinerGraphiqueRetExp()
                    PremierAffichage_Dep = False
                    Me.ucGraphWPF_RetExp3.chartCtrl.BeginStoryboard(Me.ucGraphWPF_RetExp3.chartCtrl.TryFindResource("PieStory"))

                End If


            Case 3

                If Affichage_DC AndAlso PremierAffichage_DC Then
                    Me.ucGraphWPF_RetExp4.DessinerGraphiqueRetExp()
                    PremierAffichage_DC = False
                    Me.ucGraphWPF_RetExp4.chartCtrl.BeginStoryboard(Me.ucGraphWPF_RetExp4.chartCtrl.TryFindResource("PieStory"))

                End If

        End Select

    End Sub

#End Region


End Class
