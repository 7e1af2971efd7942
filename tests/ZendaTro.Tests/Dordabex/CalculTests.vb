Imports Xunit
Imports Programme = Dordabex
Imports Commun = Dordabex.Communs.Communs

Namespace DordabexTests

    ''' <summary>
    ''' The generic calculation: ucCalcul computes the tool's rubriques from the study's answers.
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
        Public Sub LancerLesCalculsDesRubriques_CalculeLesRubriquesDesReponsesDeLEcran()
            CarriereTests.NouveauClientEtEtude("Calcul")
            Commun.EtudeSelectionnee = Commun.monLogiciel.First(Function(o) o.Type = "Simulation").Code
            Commun.EtudeSelectionneeParente = 0
            Using f As New Form(), ecran As New Programme.ucQuestions(), calcul As New Programme.ucCalcul()
                f.Controls.Add(ecran)
                f.Show()
                EcransTests.FenetreNue(ecran)
                Commun.Lecteur.LireScenario("ECR5", ecran)
                Commun.EcranEnCours = "ECR5"
                CType(ecran.Controls.Find("REP_102", False)(0), Programme.ucTextBox).Text = "45"
                ' The user types the revenue and savings on the study's first screen and moves on (the window keeps the
                ' screen's answers); the calculation screen clears the previous results (LancerCalculs), then computes.
                Dim calculer As Action(Of String, String) =
                    Sub(revenu, epargne)
                        CType(ecran.Controls.Find("REP_101", False)(0), Programme.ucTextBox).Text = revenu
                        CType(ecran.Controls.Find("REP_104", False)(0), Programme.ucTextBox).Text = epargne
                        Assert.True(Commun.Lecteur.EnregistrerReponses(Commun.EcranEnCours, Commun.ecranModifie))
                        Commun.monCalculateur.ReInitialiserResultatsHtRubriques()
                        Assert.True(calcul.LancerLesCalculsDesRubriques())
                    End Sub

                ' By hand: 15000 + 4200 = 19200, below the ceiling (donnee 1: 46368), so the IF gives its "Sinon", 0.
                calculer("15000", "4200")
                Assert.Equal("0", Commun.monCalculateur.renvoiRubrique(1002).resultat)
                ' 40000 + 9000 = 49000, above the ceiling: 1; at 45 the rate of the age table is 2.5.
                calculer("40000", "9000")
                Assert.Equal("1", Commun.monCalculateur.renvoiRubrique(1002).resultat)
                Assert.Equal(49000.0, CDbl(Commun.monCalculateur.renvoiRubrique(1001).resultat))
                Assert.Equal(2.5, CDbl(Commun.monCalculateur.renvoiRubrique(1003).resultat), 6)
            End Using
        End Sub

        ''' <summary>
        ''' A client answered as future in two of the schemes that settle under LURA has LURA once among his future schemes,
        ''' so its quarters to acquire and its future year grow once.
        ''' </summary>
        <Fact>
        Public Sub ObtenirRegimesFuturs_NeCompteLeLURAQuUneFois()
            Dim calculateur As New ZendaTro.Dordabex.CalculateurGenerique(False)
            Dim futur As Func(Of String, String, ZendaTro.Regimes) = Function(code, question) New ZendaTro.Regimes(code, MaQuestionFuture:=New ZendaTro.Question() With {.CodeQuestion = question})
            calculateur.ArrayListeRegimes = New ArrayList From {futur("RG", "201"), futur("AVA", "202")}
            calculateur.HtListeRegimes = New Hashtable From {{"LURA", New ZendaTro.Regimes("LURA")}}
            calculateur.ReponsesAuxQuestions = New Dictionary(Of Integer, ZendaTro.Reponse) From {
                {201, New ZendaTro.Reponse("201", "0", -2, "Oui", "", Now)},
                {202, New ZendaTro.Reponse("202", "0", -2, "Oui", "", Now)}}

            Assert.Equal({"RG", "LURA", "AVA"}, ZendaTro.Dordabex.FonctionsRetraite.ObtenirRegimesFuturs(calculateur).Select(Function(r) r.Code).ToArray())
        End Sub

    End Class

End Namespace
