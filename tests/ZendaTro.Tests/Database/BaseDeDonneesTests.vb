Imports Xunit
Imports ZendaTro.Dordabex

Namespace Database

    ''' <summary>
    ''' ZendaTro's database code against the SQL Server stand-in: connection and migration of the client
    ''' base, the user and the tool, a client and its study with answers, the generic calculation, an error.
    ''' The tests share one pair of databases; each makes the rows it reads. ZendaTro keeps its connections
    ''' in shared fields, so the classes that use them run one after another (collection DorvoTor).
    ''' </summary>
    <Collection("DorvoTor")>
    Public Class BaseDeDonneesTests
        Implements IClassFixture(Of BaseDeDonneesFixture)

        Private ReadOnly _bd As BaseDeDonneesFixture

        Public Sub New(bd As BaseDeDonneesFixture)
            _bd = bd
        End Sub

        <Fact>
        Public Sub Connexion_OuvreLesDeuxBasesEtMetLaBaseClientAJour()
            Assert.True(_bd.ConnexionClient)
            Assert.True(_bd.ConnexionReference)
            Assert.Equal("1.8", _bd.VersionAvantMiseAJour)
            Assert.True(DorvoTor.RetourneNumeroVersionBase() > "8")

            ' The migrations added the role column, set it for existing users and filled the profiles.
            Dim ds As New DataSet
            Assert.True(DorvoTor.ObjGestionBDClient.ExecuteSelect("SELECT ut_roleParDefaut FROM Utilisateurs WHERE ut_login = 'conseil'", ds, "U"))
            Assert.Equal(2, CInt(ds.Tables("U").Rows(0)(0)))
            Assert.Equal(3, CInt(DorvoTor.ObjGestionBDClient.ExecuteRequeteScalar("SELECT COUNT(*) FROM Profils")))
        End Sub

        <Fact>
        Public Sub Utilisateur_EtOutil_SontTrouves()
            Dim utilisateurs As ArrayList = Utilisateur.ListeUtilisateur("conseil", Nothing, Nothing, Nothing, False, Nothing, Nothing, DorvoTor.ObjGestionBDClient)
            Assert.Equal(1, utilisateurs.Count)
            Assert.Equal("Martin", CType(utilisateurs(0), Utilisateur).Nom)
            Assert.Equal(0, Utilisateur.ListeUtilisateur("inconnu", Nothing, Nothing, Nothing, False, Nothing, Nothing, DorvoTor.ObjGestionBDClient).Count)

            ' The tool's objects (tool, simulation, screen, results, cumul screen, career tab set, the career tab's screen)
            ' and the question screen's scenario.
            Dim objets As List(Of ObjetGraphique) = ObjetGraphique.ListeObjetGraphique(0, "Dordabex5")
            Assert.Equal({"Logiciel", "Simulation", "Ecran", "Editions", "Ecran", "Onglet", "Ecran"}, objets.Select(Function(o) o.Type).ToArray())
            Assert.Equal(1, Scenario.ListeScenario("Dordabex5", Scenario.eTypeScenario.OBJET).Count)
            Dim ecrans As ArrayList = Scenario.ListeScenario("ECR5", Scenario.eTypeScenario.SolEcranPermanent)
            Assert.Equal(1, ecrans.Count)
            Assert.Equal("Situation du client", CType(ecrans(0), Scenario).LibelleCourt)
        End Sub

        <Fact>
        Public Sub ObjetsSansClasse_NeRemplacentPasLObjetPrecedent()
            ' A screen, a career statement whose text names no regime code, then an element with no type.
            For Each objet As String() In {New String() {"1", "Écran", "Ecran"}, New String() {"2", "Régime général", "ReleveCarrieres"}, New String() {"3", "Note", ""}}
                Assert.NotEqual(-1, New ObjetGraphique(CInt(objet(0)), "TESTOG", Nothing, objet(1), objet(2), Nothing, Nothing, False, Nothing, Nothing, Nothing, False, Nothing, Nothing).Insert())
            Next

            Dim objets As List(Of ObjetGraphique) = ObjetGraphique.ListeObjetGraphique(0, "TESTOG")
            Assert.Equal({"1 Ecran", "3 "}, objets.Select(Function(o) o.Code & " " & o.Type).ToArray())
        End Sub

        <Fact>
        Public Sub Client_EstCreeModifieEtListe()
            Dim nouveau As New Client()
            nouveau.Nom = "Durand"
            nouveau.Prenom = "Paul"
            nouveau.Ville = "Lyon"
            nouveau.DateNaissance = New Date(1979, 4, 12)
            nouveau.UtilisateurCreation = "conseil"
            Assert.NotEqual(-1, nouveau.Insert())

            Dim trouves As ArrayList = Client.ListeClient(nouveau.Code)
            Assert.Equal(1, trouves.Count)
            Dim lu As Client = CType(trouves(0), Client)
            Assert.Equal("Durand", lu.Nom)
            Assert.Equal(New Date(1979, 4, 12), lu.DateNaissance)

            lu.Ville = "Grenoble"
            Assert.NotEqual(-1, lu.Update())
            Assert.Equal("Grenoble", CType(Client.ListeClient(nouveau.Code)(0), Client).Ville)
            Assert.Contains(Client.ListeClient(Nothing, Client.eChampsRecherche.Aucun, "Durand").Cast(Of Client)(), Function(c) c.Code = nouveau.Code)
            ' Read back from its row, the client (saved without a spouse) still has none.
            Assert.Null(Client.RetourneClient(Client.SelectClient(nouveau.Code).Tables("Clients").Rows(0)).Conjoint)
        End Sub

        ''' <summary>A client, a study and the four answers of the tool's screen.</summary>
        Private Shared Function CreerEtudeAvecReponses(ByRef codeClient As String) As Integer
            Dim unClient As New Client()
            unClient.Nom = "Bernard"
            unClient.Prenom = "Anne"
            Assert.NotEqual(-1, unClient.Insert())
            codeClient = unClient.Code

            Dim uneEtude As New Etude(codeClient, 0, Date.Now, "Étude de test", "conseil", "", True, True, 0, 0, "")
            Assert.NotEqual(-1, uneEtude.Insert())
            For Each reponse As String() In {New String() {"101", "30000"}, New String() {"102", "45"}, New String() {"103", "Marié"}, New String() {"104", "20000"}}
                Assert.NotEqual(-1, New Reponse(reponse(0), codeClient, uneEtude.Numero, reponse(1), "", Date.Now, "conseil", False).Insert())
            Next
            Return uneEtude.Numero
        End Function

        <Fact>
        Public Sub Etude_EnregistreSesReponses()
            Dim codeClient As String = Nothing
            Dim numero As Integer = CreerEtudeAvecReponses(codeClient)

            Assert.Equal(1, Etude.ListeEtude(codeClient).Count)
            Dim reponses As Dictionary(Of Integer, Reponse) = Reponse.ListeReponseHT(codeClient, numero)
            Assert.Equal(4, reponses.Count)
            Assert.Equal("Marié", reponses(103).Libelle)
            Assert.Equal("45", reponses(102).Libelle)
        End Sub

        <Fact>
        Public Sub CalculateurGenerique_CalculeLesRubriquesDeLOutil()
            Dim codeClient As String = Nothing
            Dim numero As Integer = CreerEtudeAvecReponses(codeClient)

            Dim calculateur As New CalculateurGenerique(0, Calculateur.eTypeCalcul.Calcul, Nothing, "Dordabex5")
            calculateur.ReponsesAuxQuestions = Reponse.ListeReponseHT(codeClient, numero)
            calculateur.preparerCalculateur(numero)
            Assert.True(calculateur.LancerCalcul(codeClient, numero, Nothing))

            ' By hand: 30000 + 20000 = 50000; 50000 > 46368 (the ceiling), so the condition (1004) holds and the
            ' rubrique gives 1; at 45 the rate is that of the 40-59 row, 2.5.
            Assert.Equal(50000.0, CDbl(calculateur.renvoiRubrique("GEN_TOTAL").resultat))
            Assert.Equal(Calculateur.eEtatResultatCalcul.Vrai, calculateur.renvoiRubrique(1004).etat)
            Dim depasse As String = ""
            Assert.True(calculateur.RenvoiValeur(calculateur.renvoiRubrique("GEN_DEPASSE_PLAFOND").codeRubrique, DonneesRubriques.eTypeChoix.Rubrique, depasse))
            Assert.Equal("1", depasse)
            Assert.Equal(2.5, CDbl(calculateur.renvoiRubrique("GEN_TAUX").resultat))
        End Sub

        ''' <summary>
        ''' The rows of a reader stay readable when another thread runs a query on the connection before they are read.
        ''' </summary>
        <Fact>
        Public Sub ExecuteReader_ResteLisibleQuandUnAutreThreadInterroge()
            Dim lecteur As Object = DorvoTor.ObjGestionBDClient.ExecuteReader("SELECT ut_nom FROM Utilisateurs WHERE ut_login = 'conseil'")
            Dim profils As Object = Threading.Tasks.Task.Run(Function() DorvoTor.ObjGestionBDClient.ExecuteRequeteScalar("SELECT COUNT(*) FROM Profils")).Result
            Assert.Equal(3, CInt(profils))
            Using donnees As IDataReader = CType(lecteur, IDataReader)
                Assert.True(donnees.Read())
                Assert.Equal("Martin", donnees.GetString(0))
            End Using
        End Sub

        <Fact>
        Public Sub RequeteEnErreur_RenvoieMoinsUnEtLeMessage()
            Dim message As String = ""
            Assert.Equal(-1, DorvoTor.ObjGestionBDClient.ExecuteRequete("UPDATE TableAbsente SET x = 1", message, 30, False))
            Assert.Contains("TableAbsente", message)
            Dim ds As New DataSet
            Assert.False(DorvoTor.ObjGestionBDClient.ExecuteSelect("SELECT colonne_absente FROM Clients", ds, "C", message))
            Assert.Contains("colonne_absente", message)
        End Sub

    End Class

End Namespace
