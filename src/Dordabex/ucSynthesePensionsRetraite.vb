''' <summary>
''' Synthesis of the pensions by retirement age: the pensions chart, drawn again at each show.
''' </summary>
Public Class ucSynthesePensionsRetraite

    Private Sub ucSynthesePensionsRetraite_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible AndAlso Communs.EcranEnCours IsNot Nothing Then
            UcGraphPensionsRetraite1.InitialiserGraphique()
        End If
    End Sub

End Class
