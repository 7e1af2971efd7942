Public Class frmDebugAlgo

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#Region "General"
    ''' <summary>
    ''' Only Button1_Click sets these fields, so after Annuler or closing the window the caller
    ''' reads their defaults, False and 0, which match the "continue" choice.
    ''' </summary>
    Private _halte As Boolean
    Private _nbTours As Int32

#End Region
#Region "Propriétés d'entrée"
    Private _dividendes As String
    Private _prime As String

    ''' <summary>
    ''' Load copies Prime and Dividendes into the labels once, so both must be set before the dialog
    ''' is shown.
    ''' </summary>
    Public WriteOnly Property Prime() As String
        Set(ByVal Value As String)
            _prime = Value
        End Set
    End Property
    Public WriteOnly Property Dividendes() As String
        Set(ByVal Value As String)
            _dividendes = Value
        End Set
    End Property
#End Region
#Region "Propriétés de sortie"
    Public ReadOnly Property Halte() As Boolean
        Get
            Halte = _halte
        End Get
    End Property

    Public ReadOnly Property NbTours() As Int32
        Get
            NbTours = _nbTours
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Button1 closes the dialog with OK after this runs; choosing rdbAvance with 10 gives Halte
    ''' False and NbTours 10, while "continue" gives False and 0.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If rdbStop.Checked = True Then
            _halte = True
            _nbTours = 0
        ElseIf rdbAvance.Checked = True Then
            _halte = False
            ' nudTours holds whole numbers from 0 to 100000, so the conversion always fits an
            ' Int32.
            _nbTours = Convert.ToInt32(nudTours.Value)
        ElseIf rdbContinue.Checked = True Then
            _halte = False
            _nbTours = 0
        End If
    End Sub

    Private Sub frmDebugAlgo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.lblPrime.Text = _prime
        Me.lblDividendes.Text = _dividendes
    End Sub
End Class
