Imports Xunit
Imports Programme = Dordabex
Imports Commun = Dordabex.Communs.Communs

Namespace DordabexTests

    ''' <summary>
    ''' The generic calculation (J7): ucCalcul computes the tool's rubriques from the study's answers.
    ''' </summary>
    <Collection("Dordabex")>
    Public Class CalculTests

        Private ReadOnly _dx As DordabexFixture

        Public Sub New(dx As DordabexFixture)
            _dx = dx
        End Sub

        Friend Shared Sub Repondre(ByVal code As Integer, ByVal valeur As String)
            Commun.monCalculateur.ReponsesAuxQuestions(code) = New ZendaTro.Reponse(code.ToString(), "0", -2, valeur, "", Now)
        End Sub

        <Fact>
        Public Sub LancerLesCalculsDesRubriques_CalculeLesRubriquesDesReponses()
            ' The study of the tool (its Simulation object) is the one being computed.
            Commun.EtudeSelectionnee = Commun.monLogiciel.First(Function(o) o.Type = "Simulation").Code
            Commun.monCalculateur.ReponsesAuxQuestions = New Dictionary(Of Integer, ZendaTro.Reponse)
            Repondre(101, "40000")
            Repondre(104, "9000")
            Repondre(102, "45")

            Using calcul As New Programme.ucCalcul()
                Assert.True(calcul.LancerLesCalculsDesRubriques())
            End Using

            ' By hand: revenue + savings = 40000 + 9000; at 45 the rate of the age table is 2.5.
            Assert.Equal(49000.0, CDbl(Commun.monCalculateur.renvoiRubrique(1001).resultat))
            Assert.Equal(2.5, CDbl(Commun.monCalculateur.renvoiRubrique(1003).resultat), 6)
        End Sub

    End Class

End Namespace
