''' <summary>
''' Help window of a question: its label as title and its help text (plain or RTF).
''' </summary>
Public Class frmAide

    Public Property aide As String
    Public Property titre As String

    Private Sub frmAide_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = titre
        lblTitre.Text = titre
        If aide IsNot Nothing AndAlso aide.StartsWith("{\rtf1") Then
            rtbAide.Rtf = aide
        Else
            rtbAide.Text = aide
        End If
    End Sub

    Private Sub bFermer_Click(sender As Object, e As EventArgs) Handles bFermer.Click
        Me.Close()
    End Sub

End Class
