''' <summary>
''' Shows a progress window with a title, a status line and a percentage bar. A caller sets Titre,
''' Etat and Avancement while it works, and each setter pumps pending Windows messages so the
''' changes repaint even inside a loop that never yields. EnabledFermer unlocks the close button.
''' </summary>
Public Class frmProgression
    WriteOnly Property Titre() As String
        Set(ByVal Value As String)
            lblTitre.Text = Value.Trim
            Call Application.DoEvents()
        End Set
    End Property

    WriteOnly Property Etat() As String
        Set(ByVal Value As String)
            lblEtat.Text = Value.Trim
            Call Application.DoEvents()
        End Set
    End Property

    WriteOnly Property Avancement() As Integer
        Set(ByVal Value As Integer)
            ' Value must lie within the bar's range (0 to 100 unless changed), or pbar1.Value
            ' throws after the label already shows the new figure.
            lblAvancement.Text = Value & " %"
            pbar1.Value = Value
            Call Application.DoEvents()
        End Set
    End Property

    WriteOnly Property EnabledFermer() As Boolean
        Set(ByVal Value As Boolean)
            btnFermer.Enabled = Value
            Call Application.DoEvents()
        End Set
    End Property

    Private Sub frmProgression_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The caption is copied from lblTitre at load, so Titre must be set before the form is
        ' shown.
        Me.Text = lblTitre.Text
        Me.BringToFront()
        Me.TopMost = True
        Me.CenterToParent()
        Call Application.DoEvents()
    End Sub

    Private Sub btnFermer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFermer.Click
        Me.Close()
    End Sub
End Class
