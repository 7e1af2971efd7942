' Checks retirement and answer helpers that need no database. The `EstClientLURA` theory pins the
' birth-year boundary. The two facts share `CalculateurSansBase`, a calculator whose answers are
' seeded in memory, so `AjouteEntierAUneReponse` and `AffecterValeurAUneReponse` can be checked by
' reading `TempReponsesAuxQuestions` back.
Imports Xunit
Imports ZendaTro
Imports ZendaTro.Dordabex

Namespace Bibliotheque

    ''' <summary>Retirement rules and answer helpers of Fonctions / FonctionsRetraite that need no database.</summary>
    <Collection("DorvoTor")>
    Public Class RetraiteTests

        ''' <summary>
        ''' 1952 and 1953 sit on each side of the boundary; 1970 shows later years stay true.
        ''' </summary>
        <Theory>
        <InlineData(1952, False)>
        <InlineData(1953, True)>
        <InlineData(1970, True)>
        Public Sub EstClientLURA_NesA_Partir_De_1953(annee As Integer, attendu As Boolean)
            Assert.Equal(attendu, FonctionsRetraite.EstClientLURA(annee))
        End Sub

        ''' <summary>
        ''' Seeds question 42 with a numeric answer ("12") and question 43 with a non-numeric one
        ''' ("douze"), so each helper meets both cases without a database.
        ''' </summary>
        Private Shared Function CalculateurSansBase() As Calculateur
            Dim calc As New CalculateurGenerique(False)
            calc.TempReponsesAuxQuestions = New Dictionary(Of Integer, Reponse) From {
                {42, New Reponse("042", "C1", 1, "12", "", Now, "Admin", False)},
                {43, New Reponse("043", "C1", 1, "douze", "", Now, "Admin", False)}}
            Return calc
        End Function

        <Fact>
        Public Sub AjouteEntierAUneReponse_AjouteOuCreeLaReponse()
            Dim calc As Calculateur = CalculateurSansBase()

            ' 42 holds "12"; adding 4 must give "16".
            Fonctions.AjouteEntierAUneReponse(calc, 42, 4, True, "C1", 1, False)
            Fonctions.AjouteEntierAUneReponse(calc, 43, 4, True, "C1", 1, False)
            ' With creation asked for, an existing answer that is no number is still left as it is.
            Fonctions.AjouteEntierAUneReponse(calc, 43, 4, True, "C1", 1, True)
            ' Question 7 has no answer, and the last argument is True, so the answer is created:
            ' its text is "4" and its code is "007", the number padded to three digits.
            Fonctions.AjouteEntierAUneReponse(calc, 7, 4, True, "C1", 1, True)
            ' Question 8 is also absent, but the last argument is False, so nothing may be added.
            Fonctions.AjouteEntierAUneReponse(calc, 8, 4, True, "C1", 1, False)

            Assert.Equal("16", calc.TempReponsesAuxQuestions(42).Libelle)
            Assert.Equal("douze", calc.TempReponsesAuxQuestions(43).Libelle)
            Assert.Equal("4", calc.TempReponsesAuxQuestions(7).Libelle)
            Assert.Equal("007", calc.TempReponsesAuxQuestions(7).CodeQuestion)
            Assert.False(calc.TempReponsesAuxQuestions.ContainsKey(8))
            ' The changed answer must be flagged as modified.
            Assert.True(calc.TempReponsesAuxQuestions(42).modifie)
        End Sub

        <Fact>
        Public Sub AffecterValeurAUneReponse_RemplaceLeTexte()
            Dim calc As Calculateur = CalculateurSansBase()

            ' The text is replaced as given, whether or not it is a number.
            calc.AffecterValeurAUneReponse(43, "treize", True, "C1", 1, False)
            ' Question 9 is absent, and the last argument is True, so the answer is created with
            ' the date text unchanged.
            calc.AffecterValeurAUneReponse(9, "01/01/2030", True, "C1", 1, True)

            Assert.Equal("treize", calc.TempReponsesAuxQuestions(43).Libelle)
            Assert.Equal("01/01/2030", calc.TempReponsesAuxQuestions(9).Libelle)
        End Sub

    End Class

End Namespace
