''' <summary>
''' Plays an on-demand video: the browser shows the video page whose address (with its quality)
''' the caller gives.
''' </summary>
Public Class frmAffichageVOD

    Private ReadOnly _url As String

    Public Sub New(ByVal url As String)
        InitializeComponent()
        _url = url
    End Sub

    Private Sub frmAffichageVOD_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        wbVideo.Navigate(_url)
    End Sub

End Class
