Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports UglyToad.PdfPig.Core
Imports UglyToad.PdfPig.Writer
Imports Xunit
Imports Programme = Dordabex
Imports Commun = Dordabex.Communs.Communs

Namespace DordabexTests

    ''' <summary>
    ''' The career statement filled from a RIS PDF (J6) and the employment-plus-pension table (J16).
    ''' </summary>
    <Collection("Dordabex")>
    Public Class CarriereTests

        Private ReadOnly _dx As DordabexFixture

        Public Sub New(dx As DordabexFixture)
            _dx = dx
        End Sub

        Friend Shared Function NouveauClientEtEtude(ByVal nom As String) As ZendaTro.Client
            Dim client As New ZendaTro.Client() With {.Nom = nom, .DateNaissance = New Date(1980, 5, 1), .DateCreation = Now, .DateModification = Now}
            Assert.True(client.Insert() >= 0)
            Dim etude As New ZendaTro.Etude(client.Code, 0, Now, "", DordabexFixture.Login, "", True, True, 0, 0, "", Nothing, ZendaTro.Etude.eTypeEtude.DORDABEX, nom)
            Assert.Equal(1, etude.Insert())
            Commun.ClientEnCours = client
            Commun.EtudeCourante = etude
            Commun.EcranEnCours = Nothing
            Commun.monCalculateur.ReponsesAuxQuestions = New Dictionary(Of Integer, ZendaTro.Reponse)
            Return client
        End Function

        <Fact>
        Public Sub ImporterRIS_LeReleveReprendLesAnneesDuPdf()
            Dim cultureAvant As CultureInfo = Thread.CurrentThread.CurrentCulture
            Dim pdf As String = Path.Combine(Path.GetTempPath(), "ris-" & Guid.NewGuid().ToString("N") & ".pdf")
            Try
                Thread.CurrentThread.CurrentCulture = New CultureInfo("fr-FR")
                ' A statement in the layout FichierRIS reads (the pre-2021 RIS): the base scheme's section, one year
                ' with its employer, income and quarters; two spaces read as the statement's column breaks.
                Dim document As New PdfDocumentBuilder()
                Dim police = document.AddTrueTypeFont(File.ReadAllBytes("/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf"))
                Dim page = document.AddPage(595, 842)
                Dim y As Double = 800
                For Each ligne As String In {"RELEVE DE SITUATION INDIVIDUELLE", "RETRAITE DE BASE DES SALARIÉS DU SECTEUR PRIVÉ",
                                             "2019  01/01  31/12  l'Assurance retraite  SOCIETE DUPONT  32 000  €  4",
                                             "Total trimestres régime général", "*****"}
                    page.AddText(ligne, 9, New PdfPoint(20, y), police)
                    y -= 14
                Next
                File.WriteAllBytes(pdf, document.Build())

                Dim client As ZendaTro.Client = NouveauClientEtEtude("Ris")
                ' The statement runs from the client's 14th year to the full-rate date the client gave.
                Commun.monCalculateur.ReponsesAuxQuestions(1243) = New ZendaTro.Reponse("1243", client.Code, Commun.EtudeCourante.Numero, "01/05/2047", "", Now)
                Using f As New Form(), onglets As New Programme.ucOnglets()
                    Dim releve As New Programme.UcCarrieresReleves(CType(Commun.monCalculateur.HtListeRegimes("RG"), ZendaTro.Regimes), client, 800, 600,
                                                                  Drawing.Color.Empty, Drawing.Color.Empty, Drawing.Color.Empty, Drawing.Color.Empty, "", onglets)
                    f.Controls.Add(releve)
                    f.Show()
                    ' Mono's DataGridView raises CellValueChanged again when a handler writes back an equal value (.NET
                    ' does not), so the statement's handler, which writes back into its own column, never ends here:
                    ' the import runs with it detached.
                    Dim grille As DataGridView = CType(releve.Controls.Find("DGTableau", True)(0), DataGridView)
                    RemoveHandler grille.CellValueChanged, CType([Delegate].CreateDelegate(GetType(DataGridViewCellEventHandler), releve,
                        GetType(Programme.UcCarrieresReleves).GetMethod("DGTableau_CellValueChanged", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)), DataGridViewCellEventHandler)
                    Using minuterie As System.Windows.Forms.Timer = DordabexFixture.RepondreAuxDialogues(pdf)
                        CType(releve.Controls.Find("btnImporterRIS", True)(0), Button).PerformClick()
                        minuterie.Stop()
                    End Using
                    Dim ligne2019 As DataGridViewRow = grille.Rows(2019 - releve.AnneeDebut)
                    Assert.Equal("32000,00", CStr(ligne2019.Cells("Salaire").Value))
                    ' The statement's total of quarters, shown and handed to the calculator in the scheme's donnee.
                    Assert.Equal("4", releve.Controls.Find("tbNbTrimestres", True)(0).Text)
                    Assert.Equal(4.0, CDbl(Commun.monCalculateur.HtDonnees(releve.Regime.DonneeNbTrimestres.codeDonnee).valeurNumerique))
                End Using
            Finally
                Thread.CurrentThread.CurrentCulture = cultureAvant
                File.Delete(pdf)
            End Try
        End Sub

        <Fact>
        Public Sub Calculer_DonneLaPreconisationEtLePlafondDuRegimeCumule()
            Dim client As ZendaTro.Client = NouveauClientEtEtude("Cumul")
            Commun.EtudeSelectionnee = Commun.monLogiciel.First(Function(o) o.Type = "Simulation").Code
            ' The study's revenue and savings, whose total is the general scheme's cap.
            Commun.monCalculateur.ReponsesAuxQuestions(101) = New ZendaTro.Reponse("101", client.Code, Commun.EtudeCourante.Numero, "40000", "", Now)
            Commun.monCalculateur.ReponsesAuxQuestions(104) = New ZendaTro.Reponse("104", client.Code, Commun.EtudeCourante.Numero, "9000", "", Now)
            Using f As New Form(), ecran As New Programme.ucQuestions()
                f.Controls.Add(ecran)
                f.Show()
                EcransTests.FenetreNue(ecran)
                Commun.Lecteur.LireScenario("CER5", ecran)
                Commun.EcranEnCours = "CER5"
                ' The user ticks the general scheme's "same employer" box, then asks for the calculation.
                CType(ecran.Controls.Find("REP_105", False)(0).Controls.Find("CheckBox1", True)(0), CheckBox).Checked = True
                Dim tableau As Programme.ucTabCumulEmploiRetraite = ecran.Controls.OfType(Of Programme.ucTabCumulEmploiRetraite)().Single()
                CType(tableau.Controls.Find("BtnCalculer", True)(0), Button).PerformClick()

                Assert.Equal("Cumul intégral possible", tableau.Controls.Find("lblPreconisation", True)(0).Text)
                Assert.Equal("Vos revenus seront limités à 49000 €", tableau.Controls.Find("lblLimites", True)(0).Text)
                Assert.Equal(49000.0, CDbl(Commun.monCalculateur.HtDonnees(1095).valeurNumerique))
            End Using
        End Sub

    End Class

End Namespace
