''' <summary>
''' Synthesis of the legal-status choice: the available income of each legal form (phase 1 and,
''' for phase 2, the optimised one) and one tab per benefit (daily allowances, disability, death,
''' death annuity, retirement), each shown when its flag of the phase asks for it.
''' </summary>
Public Class ucSyntheseCS

    Public Property GraphiquePhase2 As Boolean = False
    Public Property AffichageGraphique As Boolean
    Public Property AffichageTabSynthese As Boolean

    Public Property Affichage_IJ1 As Boolean = True
    Public Property Affichage_IJ2 As Boolean = True
    Public Property Affichage_Inval1 As Boolean = True
    Public Property Affichage_Inval2 As Boolean = True
    Public Property Affichage_DC1 As Boolean = True
    Public Property Affichage_DC2 As Boolean = True
    Public Property Affichage_DC21 As Boolean = True
    Public Property Affichage_DC22 As Boolean = True
    Public Property Affichage_Ret1 As Boolean = True
    Public Property Affichage_Ret2 As Boolean = True

    ''' <summary>
    ''' Columns (legal forms) chosen for display; empty means all of them, up to NbMaxColonnes.
    ''' </summary>
    Public Property ColonnesAAfficher As New List(Of Integer)
    Public Property NbMaxColonnes As Integer = 3

    Private Sub ucSyntheseCS_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible OrElse Communs.EcranEnCours Is Nothing Then Exit Sub
        tabPageIJ.PageVisible = Affichage_IJ1 OrElse (GraphiquePhase2 AndAlso Affichage_IJ2)
        tabPageInval.PageVisible = Affichage_Inval1 OrElse (GraphiquePhase2 AndAlso Affichage_Inval2)
        tabPageDC.PageVisible = Affichage_DC1 OrElse (GraphiquePhase2 AndAlso Affichage_DC2)
        tabPageDC2.PageVisible = Affichage_DC21 OrElse (GraphiquePhase2 AndAlso Affichage_DC22)
        tabPageRet.PageVisible = Affichage_Ret1 OrElse (GraphiquePhase2 AndAlso Affichage_Ret2)
        UcGraphCS2.Visible = GraphiquePhase2
        UcGraphCS_Prestations5.Visible = GraphiquePhase2
        UcGraphCS_Prestations6.Visible = GraphiquePhase2
        UcGraphCS_Prestations7.Visible = GraphiquePhase2
        UcGraphCS_Prestations10.Visible = GraphiquePhase2
        UcGraphCS_Prestations8.Visible = GraphiquePhase2
        DessinerPage(xtraTabCtrlCS.SelectedTabPage)
    End Sub

    Private Sub xtraTabCtrlCS_SelectedPageChanged(ByVal sender As Object, ByVal e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles xtraTabCtrlCS.SelectedPageChanged
        DessinerPage(e.Page)
    End Sub

    ''' <summary>
    ''' Draws the visible charts of a page.
    ''' </summary>
    Private Sub DessinerPage(ByVal page As DevExpress.XtraTab.XtraTabPage)
        If page Is Nothing Then Exit Sub
        For Each c As Control In page.Controls
            If TypeOf c Is ucGraphCS_PrestationsWPF AndAlso c.Visible Then CType(c, ucGraphCS_PrestationsWPF).DessinerGraphiqueCS()
        Next
    End Sub

End Class
