' Checks two ways Dordabex starts, against the shared fixture. The first test reads the state left
' by the normal start that DordabexFixture's constructor already ran: the user, the tool code, the
' loaded objects and the tool name. The second sets CodeTableauEnCours, then builds
' frm_TestTableauSaisie with the arguments "4", "1" and the login. It walks the window's control
' tree with Descendants and matches its cells and headers against table 1's SaisieCellule rows.
Imports Xunit
Imports Programme = Dordabex
Imports Commun = Dordabex.Communs.Communs

Namespace DordabexTests

    ''' <summary>
    ''' Dordabex's start up to the main window, and its mode 4: the window of the generator's input table.
    ''' </summary>
    <Collection("Dordabex")>
    Public Class DemarrageTests

        Private ReadOnly _dx As DordabexFixture

        Public Sub New(dx As DordabexFixture)
            _dx = dx
        End Sub

        <Fact>
        Public Sub Demarrage_TrouveLUtilisateurEtChargeLOutil()
            ' No start runs here: these values come from the fixture's Start.Main call, shared by
            ' every class in the "Dordabex" collection.
            Assert.Equal(DordabexFixture.Login, ZendaTro.DorvoTor.UtilisateurCourant.Login)
            Assert.Equal(DordabexFixture.Outil, Commun.CodeOutilEnCours)
            Dim logiciel As List(Of ZendaTro.ObjetGraphique) = Commun.monLogiciel
            Assert.Contains(logiciel, Function(o) o.Type = "Simulation")
            Assert.Contains(logiciel, Function(o) o.Type = "Ecran")
            ' The tool's name, which Start.Main gives just before it builds the main window.
            Assert.Equal(Commun.Lecteur.retourneObjet(logiciel(0).Code).Texte, Commun.NomLogicielEnCours)
        End Sub

        <Fact>
        Public Sub Mode4_LaFenetreMontreLesCellulesDuTableau()
            Commun.CodeTableauEnCours = "1"
            Using fenetre As New Programme.frm_TestTableauSaisie({"4", "1", DordabexFixture.Login})
                fenetre.Show()
                ' Lets the messages queued by Show run before the controls are searched.
                Application.DoEvents()
                Dim tableau As Programme.UCSaisieTableau = fenetre.Controls.Find("UcQuestions1", True)(0).Controls.OfType(Of Programme.UCSaisieTableau)().Single()
                Dim cellules As List(Of Programme.UcSaisieCellule) = Descendants(tableau).OfType(Of Programme.UcSaisieCellule)().ToList()
                Assert.Equal(2, cellules.Count)
                ' The table's headers are its row titles (sac_TitreX by line) and column titles (sac_Titrey by column).
                Dim ds As New DataSet
                Assert.True(ZendaTro.VariablesConstantesOnyx.ObjGestionBD.ExecuteSelect("SELECT sac_TitreX, sac_Titrey FROM SaisieCellule WHERE sac_IDTableau = 1", ds, "C"))
                ' Titles are trimmed before comparison, so surrounding spaces on a header do not
                ' fail the match.
                Dim entetes As List(Of String) = Descendants(tableau).OfType(Of Programme.UcSaisieEntete)().Select(Function(c) c.Titre.Trim()).ToList()
                For Each ligne As DataRow In ds.Tables("C").Rows
                    Assert.Contains(CStr(ligne("sac_TitreX")), entetes)
                Next
                ' Only the first row's column title is checked.
                Assert.Contains(CStr(ds.Tables("C").Rows(0)("sac_Titrey")), entetes)
                fenetre.Close()
            End Using
        End Sub

        ''' <summary>
        ''' Depth-first and pre-order: each child comes before its own descendants, c itself is left
        ''' out, and a control with no children gives an empty list.
        ''' </summary>
        Private Shared Function Descendants(ByVal c As Control) As IEnumerable(Of Control)
            Dim liste As New List(Of Control)
            For Each enfant As Control In c.Controls
                liste.Add(enfant)
                liste.AddRange(Descendants(enfant))
            Next
            Return liste
        End Function

    End Class

End Namespace
