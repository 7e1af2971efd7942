Imports Xunit
Imports Programme = Dordabex
Imports Commun = Dordabex.Communs.Communs

Namespace DordabexTests

    ''' <summary>
    ''' A question screen read from the database (J5) and the client search (J2), on a client the test creates.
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
                ' Each question object of the screen gives the control of its type: QuestionValeur a ucTextBox,
                ' QuestionListe a ucComboBox, each bound to the object's question.
                Dim ds As New DataSet
                Assert.True(ZendaTro.VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect("SELECT og_codeQuestion, og_type FROM ObjGraphiques WHERE og_codeScenario = 'ECR5'", ds, "O"))
                Dim attendus As Func(Of String, String()) = Function(type) ds.Tables("O").Rows.Cast(Of DataRow)().Where(Function(r) CStr(r("og_type")) = type).Select(Function(r) CStr(r("og_codeQuestion"))).OrderBy(Function(x) x).ToArray()
                Assert.NotEmpty(attendus("QuestionValeur").Concat(attendus("QuestionListe")))
                Assert.Equal(attendus("QuestionValeur"), ecran.Controls.OfType(Of Programme.ucTextBox)().Select(Function(t) t.saquestion.CodeQuestion).OrderBy(Function(x) x).ToArray())
                Assert.Equal(attendus("QuestionListe"), ecran.Controls.OfType(Of Programme.ucComboBox)().Select(Function(t) t.saquestion.CodeQuestion).OrderBy(Function(x) x).ToArray())
            End Using
        End Sub

        <Fact>
        Public Sub Recherche_ListeLesClientsTrouves()
            Dim c As ZendaTro.Client = NouveauClient("Recherche")
            Using f As New Form(), recherche As New Programme.UCRecherche()
                f.Controls.Add(recherche)
                f.Show()
                CType(recherche.Controls.Find("txtNom", True)(0), Object).Text = "Recherche"
                recherche.charge(Nothing)
                Dim grille As Syncfusion.Windows.Forms.Grid.Grouping.GridGroupingControl = CType(recherche.Controls.Find("gridClients", True)(0), Syncfusion.Windows.Forms.Grid.Grouping.GridGroupingControl)
                Dim clients As DataTable = CType(grille.DataSource, DataTable)
                Assert.Equal("Clients", grille.TableDescriptor.Name)
                Assert.Equal({c.Code}, clients.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("cl_code"))).ToArray())
            End Using
        End Sub

    End Class

End Namespace
