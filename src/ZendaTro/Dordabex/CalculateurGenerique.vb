Namespace Dordabex
Public Class CalculateurGenerique
    Inherits Calculateur

    Sub New(Optional ChargementDesDonnees As Boolean = True, Optional codeOutil As String = "")
        MyBase.New(ChargementDesDonnees, codeOutil)
    End Sub
    Sub New(CodeCalcul As Integer, typeCalcul As eTypeCalcul, label As Windows.Forms.Label, Optional codeOutil As String = "")
        MyBase.new(CodeCalcul, typeCalcul, label, codeOutil)
    End Sub

    ''' <summary>
    ''' Returns True only when the chosen calculation finishes as described per case below; any
    ''' exception is caught, logged and turned into False, so callers get a result instead of an
    ''' exception.
    ''' </summary>
    Public Overrides Function LancerCalcul(codeClient As String, numeroEtude As Integer, listeQuestionsPrestationsFacultatives As List(Of Integer)) As Boolean

        Dim reussi As Boolean = False
        Try

            ' These two status messages bracket the work; when an exception is thrown the closing
            ' "Calcul Terminé" message is never shown.
            AfficheInfos("Calcul en cours...")

            Select Case TypeCalcul
                Case eTypeCalcul.Calcul
                    ' A full run counts as a success as long as LancerTousLesCalculs returns
                    ' without throwing.
                    LancerTousLesCalculs()
                    reussi = True

                Case eTypeCalcul.Rubrique
                    ' CodeCalcul is passed both as the first and as the third argument, and the
                    ' result is also stored in ResultatDuCalcul for later reading.
                    ResultatDuCalcul = CalculRubrique(CodeCalcul, "", CodeCalcul, "", False)
                    ' Vrai and Faux both count as success, so a rubric that evaluates to false is
                    ' still a completed calculation; any other state returns False.
                    If ResultatDuCalcul = eEtatResultatCalcul.OK OrElse ResultatDuCalcul = eEtatResultatCalcul.Vrai OrElse ResultatDuCalcul = eEtatResultatCalcul.Faux Then
                        reussi = True
                    End If

                Case eTypeCalcul.Scenario

            End Select
            AfficheInfos("Calcul Terminé")
        Catch ex As Exception
            reussi = False
            Welvovo.Core.LoggingManager.LogException(ex, "CalculateurCS / LancerCalcul", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
        End Try

        Return reussi
    End Function

End Class
End Namespace
