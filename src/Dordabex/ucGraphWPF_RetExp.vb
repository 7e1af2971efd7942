Imports Infragistics.Win.UltraWinTabControl
Imports DevExpress.Xpf.Charts
Imports ZendaTro.Welvovo.Core
Imports System.Windows

Partial Public Class ucGraphWPF_RetExp

    ''' <summary>
    ''' Assigned from the hosted WPF control in the Load handler and Nothing until then, so drawing
    ''' only works after the control has loaded.
    ''' </summary>
    Public WithEvents chartCtrl As ChartControl

#Region "Propriétés"

    Private _listeDePoints As List(Of Double)
    ''' <summary>
    ''' Created on first read, so callers always get a list to fill; it supplies the slice values.
    ''' </summary>
    ReadOnly Property ListeDePoints As List(Of Double)
        Get
            If _listeDePoints Is Nothing Then
                _listeDePoints = New List(Of Double)
            End If
            Return _listeDePoints
        End Get
    End Property

    Public _listeLibelles As List(Of String)
    ''' <summary>
    ''' Labels pair with ListeDePoints by index, so this list must be at least as long.
    ''' </summary>
    ReadOnly Property ListeLibelles As List(Of String)
        Get
            If _listeLibelles Is Nothing Then
                _listeLibelles = New List(Of String)
            End If
            Return _listeLibelles
        End Get
    End Property


    Private _titre As String
    WriteOnly Property Titre As String
        Set(ByVal value As String)
            _titre = value
        End Set
    End Property

    Private _CoefficientEchelle As Integer = 1
    ''' <summary>
    ''' Each point is divided by this before plotting: 2500 with a coefficient of 1000 gives a slice
    ''' of 2.5. The default of 1 leaves values unchanged.
    ''' </summary>
    Property CoefficientEchelle As Integer
        Get
            Return _CoefficientEchelle
        End Get
        Set(value As Integer)
            _CoefficientEchelle = value
        End Set
    End Property

    Private _PaletteCouleurs As List(Of String)
    Public ReadOnly Property PaletteCouleurs As List(Of String)
        Get
            If _PaletteCouleurs Is Nothing Then
                _PaletteCouleurs = New List(Of String)
            End If
            Return _PaletteCouleurs
        End Get
    End Property

    Private list1 As List(Of SeriesPoint)
    Dim ctrlWPF As ucGraphXAML_RetExp

#End Region

    Private Sub ucGraphWPF_RetExp_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Wrapping the WPF chart in the ElementHost lets it sit inside this Windows Forms control.
        ctrlWPF = New ucGraphXAML_RetExp()
        ElementHost1.Child = ctrlWPF
        chartCtrl = ctrlWPF.chartCtrl
    End Sub

    Private Sub ucGraphWPF_RetExp_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
        End If
    End Sub

    Private Sub CalculerCourbes()
        Try
            ' A fresh list on each call keeps earlier draws from leaving points behind.
            list1 = New List(Of DevExpress.Xpf.Charts.SeriesPoint)
            For i As Integer = 0 To ListeDePoints.Count - 1
                ' The division is done in Double, so a coefficient of 0 gives infinite or NaN
                ' values instead of an exception.
                list1.Add(New DevExpress.Xpf.Charts.SeriesPoint(Me.ListeLibelles(i), Me.ListeDePoints(i) / Me.CoefficientEchelle))
            Next

        Catch ex As Exception
            ' If the labels run out, the error is logged here and list1 keeps the points built so
            ' far, which are still drawn.
            LoggingManager.LogException(ex, "ucGraphCS_Prestations.CalculerCourbes", LoggingManager.eTypeLogApplication.Erreur)
        End Try
    End Sub


    Public Sub DessinerGraphiqueRetExp()
        Try
            CalculerCourbes()

            InitialiserElementsGraphique()

            ' Clearing first replaces the previous slices instead of adding to them.
            chartCtrl.Diagram.Series(0).Points.Clear()
            chartCtrl.Diagram.Series(0).Points.AddRange(list1.ToArray)
            ' This pulls the last slice out by 0.1. With no points the index is -1, so the call
            ' throws and the error is only logged.
            DevExpress.Xpf.Charts.PieSeries.SetExplodedDistance(chartCtrl.Diagram.Series(0).Points(chartCtrl.Diagram.Series(0).Points.Count - 1), 0.1)

        Catch ex As Exception
            LoggingManager.LogException(ex, "ucGraphCS_Prestations.DessinerGraphiqueRetExp", LoggingManager.eTypeLogApplication.Erreur)
        End Try
    End Sub
End Class
