Namespace Communs
Module NavigationHelper

    ''' <summary>
    ''' Returns the first tag, in key order, whose entry for the selected study is not equal to
    ''' "Vu". Returns an empty string when no entry passes or there is no reader or list.
    ''' </summary>
    Public Function RenvoyerEcranNonVu() As String
        Dim tag As String
        If Lecteur IsNot Nothing Then
            If Lecteur.ecranAvisiter(EtudeSelectionnee) IsNot Nothing Then
                For Each tag In Lecteur.ecranAvisiter(EtudeSelectionnee).Keys
                    If Not Object.Equals(Lecteur.ecranAvisiter(EtudeSelectionnee)(tag), "Vu") Then
                        Return tag
                    End If
                Next
            End If
        End If
        Return String.Empty
    End Function

    Public Sub NaviguerVersEcran(ByVal tagEcran As String, ByVal indexactuel As Integer)
        Dim index As Integer = indexactuel
        Dim lbldec As System.Windows.Forms.Label
        ' Searches backwards from indexactuel for a label whose Tag contains tagEcran and fires
        ' its menu click as if the user had clicked it; no match does nothing.
        Do While (index >= 0)
            lbldec = CType(FenetrePrincipale.ListeEcrans(index), System.Windows.Forms.Label)
            If Not lbldec.Tag Is Nothing AndAlso lbldec.Tag.ToString.IndexOf(tagEcran) <> -1 Then
                FenetrePrincipale.Menu_Click(lbldec, EventArgs.Empty)
                Exit Do
            End If
            index = index - 1
        Loop
    End Sub

    Public Function VerifierEtAvertirCalculOk(ByVal indexactuel As Integer) As Boolean
        If calculok(EtudeSelectionnee) Then
            Return True
        End If

        ' Warns the user, jumps back to the calculation screen and returns False so the caller
        ' stays put.
        ZendaTro.Communs.MessageBoxONYX("Vous devez lancer les calculs avant de continuer !", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
        NaviguerVersEcran("lblCalcul-Lancer les calculs", indexactuel)
        Return False
    End Function
End Module
End Namespace
