Imports ZendaTro.Welvovo.Core


Public Class frm_TestTableauSaisie
    ''' <summary>
    ''' Table identifier, taken from the second command-line argument; it stays Nothing when fewer
    ''' than two arguments are passed.
    ''' </summary>
    Dim _IDTableau As String
    Public Sub New(Optional ByVal CmdArgs As String() = Nothing)

        ' Index 1 is read, so a one-element array leaves the identifier unset; it is stored here
        ' and read later by the Load handler.
        If Not CmdArgs Is Nothing Then If CmdArgs.Length >= 2 Then Me._IDTableau = CmdArgs(1)
        ' Cet appel est requis par le concepteur.
        InitializeComponent()

    End Sub

    Private Sub frm_TestTableauSaisie_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            Dim objTableauSaisie As UCSaisieTableau = New UCSaisieTableau(Me.UcQuestions1)
            Me.UcQuestions1.PictureBox1.Visible = False
            ' The identifier is passed to the graphic object with the type "Tableau"; the other
            ' arguments are left empty.
            objTableauSaisie.objet = New ZendaTro.ObjetGraphique(0, Nothing, Nothing, _IDTableau, "Tableau", Nothing, Nothing, False, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing)
            ' Fixed offset of 5,5, with an 800x600 size that fits inside the 842x616 panel.
            objTableauSaisie.objet.x = 5
            objTableauSaisie.objet.y = 5
            objTableauSaisie.Size = New System.Drawing.Size(800, 600)
            Me.UcQuestions1.Controls.Add(objTableauSaisie)
            objTableauSaisie.Show()

        Catch ex As Exception
            ' Any failure is logged rather than rethrown, so the window still opens, possibly
            ' without the table.
            LoggingManager.LogException(ex, "frm_TestTableauSaisie.frm_TestTableauSaisie_Load", LoggingManager.eTypeLogApplication.Defaut)

        End Try
    End Sub
End Class
