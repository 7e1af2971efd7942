Imports System.IO
Imports UglyToad.PdfPig.Core
Imports UglyToad.PdfPig.Writer
Imports Xunit
Imports Programme = Dordabex
Imports Commun = Dordabex.Communs.Communs

Namespace DordabexTests

    ''' <summary>
    ''' The career statement of the study's career tab filled from a RIS PDF and the employment-plus-pension table.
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

        Private Const Prive As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance

        ''' <summary>
        ''' Opens the current study on the tool's main window as the user does, and leaves it on the study's first screen, ECR5.
        ''' The window is bare (EcransTests.FenetreNue) with its menu's labels, buttons, panels and pictures (the plain WinForms
        ''' part of its designer) and the start's arguments, its menu made as its Load makes it. Its screens are not all made:
        ''' ChargeFenetre, which shows one, fails on the WPF synthesis and logs it, so the click on the study's tile is followed
        ''' by what ChargeFenetre runs for it, DemarrerEtude: the study's menu, then its first screen.
        ''' </summary>
        Private Shared Function OuvrirLEtude(ByVal ecran As Programme.ucQuestions) As Programme.frmPrincipale
            Dim etude As ZendaTro.Scenario = CType(Commun.monLogiciel.Single(Function(o) o.Type = "Simulation"), ZendaTro.Scenario)
            Dim fenetre As Programme.frmPrincipale = EcransTests.FenetreNue(ecran)
            For Each partie As Reflection.PropertyInfo In GetType(Programme.frmPrincipale).GetProperties(Prive).Where(Function(p) {GetType(Label), GetType(Button), GetType(Panel), GetType(PictureBox)}.Contains(p.PropertyType))
                partie.SetValue(fenetre, Activator.CreateInstance(partie.PropertyType))
            Next
            GetType(Programme.frmPrincipale).GetField("_cmdArgs", Prive).SetValue(fenetre, New String() {"1", DordabexFixture.Outil, DordabexFixture.Login, "secret"})
            fenetre.InitMenu(True)
            Cliquer(CType(GetType(Programme.frmPrincipale).GetProperty("lblChoixScenario", Prive).GetValue(fenetre), Label))
            fenetre.InitialiserEtude(etude.Code, etude.LibelleCourt)
            Using fermeture As Timer = DordabexFixture.RepondreAuxDialogues()
                GetType(Programme.frmPrincipale).GetMethod("DemarrerEtude", Prive).Invoke(fenetre, {False})
            End Using
            Assert.Equal("ECR5", Commun.EcranEnCours)
            Return fenetre
        End Function

        ''' <summary>
        ''' A click on a control through its OnClick: under Mono the question panel stays hidden (ChargeFenetre fails before
        ''' it shows it), and PerformClick does nothing on a hidden button.
        ''' </summary>
        Private Shared Sub Cliquer(ByVal controle As Control)
            GetType(Control).GetMethod("OnClick", Prive).Invoke(controle, {EventArgs.Empty})
        End Sub

        ''' <summary>The window's Next button: the screen's answers kept, then the next entry of the study's menu.</summary>
        Private Shared Sub Suivant(ByVal fenetre As Programme.frmPrincipale)
            Cliquer(CType(GetType(Programme.frmPrincipale).GetProperty("bsuivant", Prive).GetValue(fenetre), Button))
        End Sub

        <Fact>
        Public Sub ImporterRIS_LOngletCarriereDeLEtudeReprendLesAnneesDuPdf()
            Dim pdf As String = Path.Combine(Path.GetTempPath(), "ris-" & Guid.NewGuid().ToString("N") & ".pdf")
            Try
                ' A statement in the layout FichierRIS reads (the pre-2021 RIS): the base scheme's section, three years
                ' with their employer, income and quarters; two spaces read as the statement's column breaks.
                Dim document As New PdfDocumentBuilder()
                Dim police = document.AddTrueTypeFont(File.ReadAllBytes("/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf"))
                Dim page = document.AddPage(595, 842)
                Dim y As Double = 800
                For Each ligne As String In {"RELEVE DE SITUATION INDIVIDUELLE", "RETRAITE DE BASE DES SALARIÉS DU SECTEUR PRIVÉ",
                                             "2016  01/01  31/12  l'Assurance retraite  SOCIETE DUPONT  5 000  €  3",
                                             "2019  01/01  31/12  l'Assurance retraite  SOCIETE DUPONT  32 000  €  4",
                                             "2020  01/01  31/12  l'Assurance retraite  SOCIETE DUPONT  3 500  €  2",
                                             "Total trimestres régime général", "*****"}
                    page.AddText(ligne, 9, New PdfPoint(20, y), police)
                    y -= 14
                Next
                File.WriteAllBytes(pdf, document.Build())

                Dim client As ZendaTro.Client = NouveauClientEtEtude("Ris")
                Using f As New Form(), ecran As New Programme.ucQuestions()
                    f.Controls.Add(ecran)
                    f.Show()
                    Dim fenetre As Programme.frmPrincipale = OuvrirLEtude(ecran)
                    ' The user answers the first screen, the full-rate date up to which the statement runs among its
                    ' answers, then moves on: the window keeps the screen's answers and shows the next entry of the study's
                    ' menu, its career tab set, whose tab holds the general scheme's statement.
                    CType(ecran.Controls.Find("REP_101", False)(0), Programme.ucTextBox).Text = "40000"
                    CType(ecran.Controls.Find("REP_102", False)(0), Programme.ucTextBox).Text = "45"
                    ecran.Controls.Find("REP_1243", False)(0).Controls.Find("txtdate", True)(0).Text = "01/05/2047"
                    Suivant(fenetre)
                    Dim onglets As Programme.ucOnglets = ecran.Controls.OfType(Of Programme.ucOnglets)().Single()
                    Dim releve As Programme.UcCarrieresReleves = CType(onglets.maListeUcQuestions(0), Programme.ucQuestions).Controls.OfType(Of Programme.UcCarrieresReleves)().Single()
                    Assert.Equal("RG", releve.Regime.Code)

                    ' Mono's DataGridView raises CellValueChanged again when a handler writes back an equal value (.NET
                    ' does not), so the statement's handler, which writes back into its own column, never ends here:
                    ' the import runs with it detached.
                    Dim grille As DataGridView = CType(releve.Controls.Find("DGTableau", True)(0), DataGridView)
                    RemoveHandler grille.CellValueChanged, CType([Delegate].CreateDelegate(GetType(DataGridViewCellEventHandler), releve,
                        GetType(Programme.UcCarrieresReleves).GetMethod("DGTableau_CellValueChanged", Prive)), DataGridViewCellEventHandler)
                    Using minuterie As System.Windows.Forms.Timer = DordabexFixture.RepondreAuxDialogues(pdf)
                        Cliquer(releve.Controls.Find("btnImporterRIS", True)(0))
                        minuterie.Stop()
                    End Using
                    ' Each year's quarters: its income over the salary that validates one quarter that year (table 30),
                    ' at most 4: 5000 / 1450,5, 32000 / 1504,5 and 3500 / 1522,5.
                    Assert.Equal({3, 4, 2}, {2016, 2019, 2020}.Select(Function(annee) CInt(grille.Rows(annee - releve.AnneeDebut).Cells("TrimTotaux").Value)).ToArray())
                    ' The statement's total of quarters, shown and handed to the calculator in the scheme's donnee.
                    Assert.Equal("9", releve.Controls.Find("tbNbTrimestres", True)(0).Text)
                    Assert.Equal(9.0, CDbl(Commun.monCalculateur.HtDonnees(releve.Regime.DonneeNbTrimestres.codeDonnee).valeurNumerique))

                    ' The user types the Arrco points of 2016 (not computed: its CalculAuto box is unticked); leaving the tab
                    ' saves the statement, which rebuilds the study's career periods from it: 2016 is a period of its own.
                    grille.Rows(2016 - releve.AnneeDebut).Cells("PointsArrcoTA").Value = 120
                    releve.SauvegarderReleve()
                    Dim periode As ZendaTro.CarrieresPeriodes = CType(Commun.monCalculateur.htCarrieres(client.Code & ":::RG:::2016:::" & Commun.EtudeCourante.Numero), ZendaTro.CarrieresPeriodes)
                    Assert.Equal(120.0, periode.PointsArrcoTA)
                End Using
            Finally
                File.Delete(pdf)
            End Try
        End Sub

        <Fact>
        Public Sub Calculer_DonneLaPreconisationEtLePlafondDuRegimeCumule()
            NouveauClientEtEtude("Cumul")
            Using f As New Form(), ecran As New Programme.ucQuestions()
                f.Controls.Add(ecran)
                f.Show()
                Dim fenetre As Programme.frmPrincipale = OuvrirLEtude(ecran)
                ' The study's revenue and savings, whose total is the general scheme's cap, typed on its first screen; Next
                ' leads to the career tab set, then to the cumul screen, the next entries of the study's menu.
                CType(ecran.Controls.Find("REP_101", False)(0), Programme.ucTextBox).Text = "40000"
                CType(ecran.Controls.Find("REP_104", False)(0), Programme.ucTextBox).Text = "9000"
                Suivant(fenetre)
                Suivant(fenetre)
                Assert.Equal("CER5", Commun.EcranEnCours)
                ' The user ticks the general scheme's "same employer" box, then asks for the calculation.
                CType(ecran.Controls.Find("REP_105", False)(0).Controls.Find("CheckBox1", True)(0), CheckBox).Checked = True
                Dim tableau As Programme.ucTabCumulEmploiRetraite = ecran.Controls.OfType(Of Programme.ucTabCumulEmploiRetraite)().Single()
                Cliquer(tableau.Controls.Find("BtnCalculer", True)(0))

                Assert.Equal("Cumul intégral possible", tableau.Controls.Find("lblPreconisation", True)(0).Text)
                Assert.Equal("Vos revenus seront limités à 49000 €", tableau.Controls.Find("lblLimites", True)(0).Text)
                Assert.Equal(49000.0, CDbl(Commun.monCalculateur.HtDonnees(1095).valeurNumerique))
            End Using
        End Sub

    End Class

End Namespace
