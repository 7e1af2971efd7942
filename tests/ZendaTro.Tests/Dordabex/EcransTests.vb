Imports Xunit
Imports Programme = Dordabex
Imports Commun = Dordabex.Communs.Communs

Namespace DordabexTests

    ''' <summary>
    ''' A question screen read from the database and its answers saved, the client search, the client
    ''' sheet and the study choice, on a client the test creates.
    ''' </summary>
    <Collection("Dordabex")>
    Public Class EcransTests

        Private ReadOnly _dx As DordabexFixture

        Public Sub New(dx As DordabexFixture)
            _dx = dx
        End Sub

        Private Shared Function NouveauClient(ByVal nom As String) As ZendaTro.Client
            Dim c As New ZendaTro.Client()
            c.Nom = nom
            c.Prenom = "Jeanne"
            c.Ville = "Lyon"
            c.CodePostal = "69003"
            c.DateNaissance = New Date(1970, 3, 14)
            c.DateCreation = Now
            c.DateModification = Now
            Assert.True(c.Insert() >= 0)
            Return c
        End Function

        ''' <summary>
        ''' The main window cannot be built under Mono (its synthesis holds WPF charts): a bare one, with only its form
        ''' part made and ecran as the panel it shows screens in, becomes the program's main window (FenetrePrincipale).
        ''' </summary>
        Friend Shared Function FenetreNue(ByVal ecran As Programme.ucQuestions) As Programme.frmPrincipale
            Dim fenetre As Programme.frmPrincipale = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(Programme.frmPrincipale)), Programme.frmPrincipale)
            GetType(Form).GetConstructor(Type.EmptyTypes).Invoke(fenetre, Nothing)
            GetType(Programme.frmPrincipale).GetProperty("UcQuestions1", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(fenetre, ecran)
            Commun.FenetrePrincipale = fenetre
            Return fenetre
        End Function

        <Fact>
        Public Sub LireScenario_ConstruitLesQuestionsDeLEcran()
            Commun.ClientEnCours = NouveauClient("Ecran")
            ' No study chosen: the screen is found by its code alone.
            Commun.EtudeSelectionnee = 0
            ' A new client has no answers yet: what the program loads when a client is chosen.
            Commun.monCalculateur.ReponsesAuxQuestions = New Dictionary(Of Integer, ZendaTro.Reponse)
            Using f As New Form(), ecran As New Programme.ucQuestions()
                f.Controls.Add(ecran)
                f.Show()
                Commun.Lecteur.LireScenario("ECR5", ecran)
                ' Each question object of the screen gives the control of its type: QuestionValeur a ucTextBox (a
                ' ucTextBoxDate for a date question), QuestionListe a ucComboBox, each bound to the object's question.
                Dim ds As New DataSet
                Assert.True(ZendaTro.VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect("SELECT og_codeQuestion, og_type FROM ObjGraphiques WHERE og_codeScenario = 'ECR5'", ds, "O"))
                Dim attendus As Func(Of String, String()) = Function(type) ds.Tables("O").Rows.Cast(Of DataRow)().Where(Function(r) CStr(r("og_type")) = type).Select(Function(r) CStr(r("og_codeQuestion"))).OrderBy(Function(x) x).ToArray()
                Assert.NotEmpty(attendus("QuestionValeur").Concat(attendus("QuestionListe")))
                Assert.Equal(attendus("QuestionValeur"), ecran.Controls.OfType(Of Programme.ucTextBox)().Select(Function(t) t.saquestion.CodeQuestion).Concat(ecran.Controls.OfType(Of Programme.ucTextBoxDate)().Select(Function(t) t.saquestion.CodeQuestion)).OrderBy(Function(x) x).ToArray())
                Assert.Equal(attendus("QuestionListe"), ecran.Controls.OfType(Of Programme.ucComboBox)().Select(Function(t) t.saquestion.CodeQuestion).OrderBy(Function(x) x).ToArray())
            End Using
        End Sub

        <Fact>
        Public Sub Recherche_ListeLesClientsTrouves()
            Dim c As ZendaTro.Client = NouveauClient("Recherche")
            Assert.Equal(1, New ZendaTro.Etude(c.Code, 0, Now, "", DordabexFixture.Login, "", True, True, 0, 0, "", Nothing, ZendaTro.Etude.eTypeEtude.DORDABEX, "").Insert())
            Using f As New Form(), recherche As New Programme.UCRecherche()
                f.Controls.Add(recherche)
                f.Show()
                recherche.Controls.Find("txtNom", True)(0).Text = "Recherche"
                recherche.charge(Nothing)
                Dim grille As Syncfusion.Windows.Forms.Grid.Grouping.GridGroupingControl = CType(recherche.Controls.Find("gridClients", True)(0), Syncfusion.Windows.Forms.Grid.Grouping.GridGroupingControl)
                Dim clients As DataTable = CType(grille.DataSource, DataTable)
                Assert.Equal({c.Code}, clients.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("cl_code"))).ToArray())
                ' Under each client, the studies that the program wrote for it.
                Assert.Single(clients.DataSet.Tables("Etudes").Rows.Cast(Of DataRow)().Where(Function(r) CStr(r("et_codeClient")) = c.Code))
            End Using
        End Sub

        <Fact>
        Public Sub Recherche_LEtudeDUnAutreClientRefuseeLaisseLEtudeEnCours()
            ' A study of one client is running; the search lists another client with its finished study.
            Dim enCours As ZendaTro.Client = CarriereTests.NouveauClientEtEtude("EnCours")
            Dim etudeEnCours As ZendaTro.Etude = Commun.EtudeCourante
            Commun.EtudeDemarree = True
            Dim autre As ZendaTro.Client = NouveauClient("AutreEtude")
            Assert.Equal(1, New ZendaTro.Etude(autre.Code, 0, Now, "", DordabexFixture.Login, "", False, False, 0, 0, "", Nothing, ZendaTro.Etude.eTypeEtude.DORDABEX, "").Insert())
            Try
                Using f As New Form(), recherche As New Programme.UCRecherche()
                    f.Controls.Add(recherche)
                    f.Show()
                    recherche.Controls.Find("txtNom", True)(0).Text = "AutreEtude"
                    recherche.charge(Nothing)
                    Application.DoEvents()
                    ' The user double-clicks the other client's study, then answers No when asked to interrupt the
                    ' running study.
                    Dim etudes As DataGridView = recherche.Controls.Find("gridClients", True)(0).Controls.OfType(Of SplitContainer)().Single().Panel2.Controls.OfType(Of DataGridView)().Single()
                    Using fermeture As Timer = DordabexFixture.RepondreAuxDialogues()
                        GetType(DataGridView).GetMethod("OnCellDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(etudes, {New DataGridViewCellEventArgs(0, 0)})
                    End Using
                End Using
                Assert.Same(enCours, Commun.ClientEnCours)
                Assert.Same(etudeEnCours, Commun.EtudeCourante)
            Finally
                Commun.EtudeDemarree = False
            End Try
        End Sub

        <Fact>
        Public Sub EnregistrerReponses_LesReponsesDeLEcranArriventDansReponses()
            Dim client As ZendaTro.Client = CarriereTests.NouveauClientEtEtude("Saisie")
            Dim etude As ZendaTro.Etude = Commun.EtudeCourante
            ' The tool's study is the one chosen: its screens are found among the simulation's.
            Commun.EtudeSelectionnee = Commun.monLogiciel.First(Function(o) o.Type = "Simulation").Code
            Commun.EtudeSelectionneeParente = 0
            Using f As New Form(), ecran As New Programme.ucQuestions()
                f.Controls.Add(ecran)
                f.Show()
                FenetreNue(ecran)
                Commun.Lecteur.LireScenario("ECR5", ecran)
                Commun.EcranEnCours = "ECR5"
                CType(ecran.Controls.Find("REP_101", False)(0), Programme.ucTextBox).Text = "41000"
                CType(ecran.Controls.Find("REP_104", False)(0), Programme.ucTextBox).Text = "9000"
                ' What the main window does when the user moves on: the screen's answers saved (False keeps the
                ' user on the screen), then the study in progress.
                Assert.True(Commun.Lecteur.EnregistrerReponses(Commun.EcranEnCours, Commun.ecranModifie))
                Commun.Lecteur.sauveEtudeEncours(False)
                ' The saved study goes to the finished ones: none is in progress any more.
                Assert.Null(Commun.EtudeCourante)
            End Using
            Dim reponses As DataSet = ZendaTro.Reponse.SelectReponse(Nothing, client.Code, etude.Numero, Nothing, Nothing, False, Nothing, False, False)
            Assert.Superset(New HashSet(Of String)({"101:41000", "104:9000"}), reponses.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("rp_codeQuestion")) & ":" & CStr(r("rp_reponse"))).ToHashSet())
        End Sub

        ''' <summary>
        ''' A mandatory date emptied by the user fails the screen's check: its answer goes back to the date it held.
        ''' </summary>
        <Fact>
        Public Sub ControleValidation_UneDateObligatoireVideeReprendSaReponse()
            CarriereTests.NouveauClientEtEtude("DateVidee")
            Commun.EtudeSelectionnee = Commun.monLogiciel.First(Function(o) o.Type = "Simulation").Code
            Commun.EtudeSelectionneeParente = 0
            CalculTests.Repondre(1243, "01/07/2045")
            Using f As New Form(), ecran As New Programme.ucQuestions()
                f.Controls.Add(ecran)
                f.Show()
                FenetreNue(ecran)
                Commun.Lecteur.LireScenario("ECR5", ecran)
                Commun.EcranEnCours = "ECR5"
                Dim dateTauxPlein As Programme.ucTextBoxDate = CType(ecran.Controls.Find("REP_1243", False)(0), Programme.ucTextBoxDate)
                Assert.Equal(New Date(2045, 7, 1), dateTauxPlein.LaDate)
                Dim obligatoire As Boolean = dateTauxPlein.saquestion.ReponseObligatoire
                Try
                    dateTauxPlein.saquestion.ReponseObligatoire = True
                    dateTauxPlein.Controls.Find("txtdate", True)(0).Text = ""
                    Using fermeture As Timer = DordabexFixture.RepondreAuxDialogues()
                        Assert.False(dateTauxPlein.controleValidation())
                    End Using
                Finally
                    dateTauxPlein.saquestion.ReponseObligatoire = obligatoire
                End Try
            End Using
            Assert.Equal("01/07/2045", Commun.monCalculateur.ReponsesAuxQuestions(1243).Libelle)
        End Sub

        <Fact>
        Public Sub FicheClient_CreeLeClientPuisLeMetAJour()
            Commun.ClientEnCours = Nothing
            Using f As New Form(), fiche As New Programme.ucFicheClient()
                f.Controls.Add(fiche)
                f.Show()
                Dim champ As Func(Of String, TextBox) = Function(nom) CType(fiche.Controls.Find(nom, True)(0), TextBox)
                champ("txtNom").Text = "Fiche"
                champ("txtVille").Text = "Lyon"
                ' On the "FicheClient" screen, EnregistrerReponses creates the client when none is current, and
                ' writes the sheet back to it otherwise.
                Assert.True(fiche.CreerNouveauClient(1))
                Assert.NotNull(Commun.ClientEnCours)
                champ("txtVille").Text = "Annecy"
                Assert.True(fiche.MettreAJourClient())
            End Using
            Dim lus As DataSet = ZendaTro.Client.SelectClient(Commun.ClientEnCours.Code)
            Assert.Equal({"Fiche:Annecy"}, lus.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("cl_nom")) & ":" & CStr(r("cl_ville"))).ToArray())
        End Sub

        <Fact>
        Public Sub ChoixEtude_ProposeLesEtudesDeLOutil()
            Commun.ClientEnCours = NouveauClient("Choix")
            Using f As New Form(), choix As New Programme.ucChoixEtude()
                f.Controls.Add(choix)
                f.Show()
                choix.AffichageListeEtude(False)
                ' One tile per study of the tool; its title, named after the study object, is what the user
                ' clicks to start it.
                Dim etude As ZendaTro.ObjetGraphique = Commun.monLogiciel.Single(Function(o) o.Type = "Simulation")
                Dim titre As Control = choix.Controls.Find("et_" & etude.CodeScenario & "_" & etude.Code, True).Single()
                Assert.Equal(CType(etude, ZendaTro.Scenario).LibelleCourt, titre.Text)
                Assert.Equal(1, choix.ListeEtude.Count)
            End Using
        End Sub

        <Fact>
        Public Sub DemarrerEtude_CreeLaLigneEtudesDuClient()
            Dim client As ZendaTro.Client = NouveauClient("Demarrage")
            Commun.ClientEnCours = client
            Commun.EtudeCourante = Nothing
            Commun.monCalculateur.ReponsesAuxQuestions = New Dictionary(Of Integer, ZendaTro.Reponse)
            ' A bare main window receives the study that the click on its tile chose, then starts it.
            Dim fenetre As Programme.frmPrincipale = FenetreNue(Nothing)
            Dim etude As ZendaTro.Scenario = CType(Commun.monLogiciel.Single(Function(o) o.Type = "Simulation"), ZendaTro.Scenario)
            fenetre.InitialiserEtude(etude.Code, etude.LibelleCourt)
            ' The menu and the first screen that follow need the rest of the window; their errors are logged.
            Using fermeture As Timer = DordabexFixture.RepondreAuxDialogues()
                GetType(Programme.frmPrincipale).GetMethod("DemarrerEtude", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(fenetre, {False})
            End Using
            Dim etudes As ArrayList = ZendaTro.Etude.ListeEtude(client.Code, 0, True, Nothing, Nothing, True, False, False, Nothing, ZendaTro.Etude.eTypeEtude.DORDABEX, Nothing)
            Assert.Equal(1, etudes.Count)
            Assert.Equal(CType(etudes(0), ZendaTro.Etude).Numero, Commun.EtudeCourante.Numero)
        End Sub

    End Class

End Namespace
