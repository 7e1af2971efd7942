Imports System.IO
Imports Xunit
Imports Programme = Dordabex
Imports Commun = Dordabex.Communs.Communs

Namespace DordabexTests

    ''' <summary>
    ''' The reports: the results screen that the RES_ menu builds into the report host, whose preview button
    ''' generates the ticked editions of a computed Dordabex5 study: a Word report and an Excel table.
    ''' </summary>
    <Collection("Dordabex")>
    Public Class EditionsTests

        Private ReadOnly _dx As DordabexFixture

        Public Sub New(dx As DordabexFixture)
            _dx = dx
        End Sub

        <Fact>
        Public Sub Apercu_EcritLeRapportWordEtLeTableauExcelDeLEtude()
            Dim client As New ZendaTro.Client() With {.Nom = "Marchand", .Prenom = "Lucie", .DateCreation = Now, .DateModification = Now}
            Assert.True(client.Insert() >= 0)
            Commun.ClientEnCours = client
            ' As the client search does when the adviser opens it.
            ZendaTro.DorvoTor.ProfilCourant = ZendaTro.Profil.renvoiProfil(ZendaTro.DorvoTor.UtilisateurCourant.RoleParDefaut)
            Commun.EtudeCourante = New ZendaTro.Etude(client.Code, 0, Now, "", DordabexFixture.Login, "", False, True, 0, 0, "", Nothing, ZendaTro.Etude.eTypeEtude.DORDABEX, "Etude")
            Assert.Equal(1, Commun.EtudeCourante.Insert())
            Commun.EtudeSelectionnee = Commun.monLogiciel.First(Function(o) o.Type = "Simulation").Code
            Commun.monCalculateur.ReponsesAuxQuestions = New Dictionary(Of Integer, ZendaTro.Reponse)
            ' The study computed from its answers.
            CalculTests.Repondre(101, "40000")
            CalculTests.Repondre(104, "9000")
            CalculTests.Repondre(102, "45")
            Using calcul As New Programme.ucCalcul()
                Assert.True(calcul.LancerLesCalculsDesRubriques())
            End Using
            Dim debut As Date = Now.AddSeconds(-1)

            ' The main window cannot be built under Mono (its synthesis holds WPF charts): the report host that it
            ' holds as UcRapports1 is given to an empty one, which is all the editions read from it.
            Commun.FenetrePrincipale = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(Programme.frmPrincipale)), Programme.frmPrincipale)
            Using f As New Form(), rapports As New Programme.ucRapports()
                GetType(Programme.frmPrincipale).GetProperty("UcRapports1", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Commun.FenetrePrincipale, rapports)
                f.Controls.Add(rapports)
                f.Show()
                ' What the RES_ menu does, then the user ticks both editions and clicks the preview button.
                Dim ecran As Programme.ucQuestions = CType(rapports.Controls.Find("panelRapports", True)(0), Programme.ucQuestions)
                Commun.Lecteur.LireScenario("RES5", ecran, False)
                Dim editions As List(Of Programme.ucEdition) = ecran.Controls.OfType(Of Programme.ucEdition)().ToList()
                Assert.Equal(2, editions.Count)
                For Each edition As Programme.ucEdition In editions
                    CType(edition.Controls.Find("chkEdition", True)(0), CheckBox).Checked = True
                Next
                ' A generation error ends on a message box: it is closed, and the report is then missing.
                Using fermeture As Timer = DordabexFixture.RepondreAuxDialogues()
                    ecran.AfficherEditions(Nothing, EventArgs.Empty)
                End Using
            End Using

            Dim ecrit As Func(Of String, String) = Function(motif) Directory.GetFiles(ZendaTro.DorvoTor.PathRepertoireTemp, motif).Single(Function(fichier) File.GetLastWriteTime(fichier) >= debut)
            ' The Word report: the client's bookmarks and the computed total (revenue 40000 + savings 9000).
            Using doc As DocumentFormat.OpenXml.Packaging.WordprocessingDocument = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Open(ecrit("RAP5_*.docx"), False)
                Dim texte As String = doc.MainDocumentPart.Document.Body.InnerText
                Assert.Contains("Lucie Marchand", texte)
                Assert.Matches("Revenu et épargne : +49 000 €", texte)
            End Using
            ' The Excel table: its cells name an answer and a rubrique, replaced by their values.
            Using classeur As New ClosedXML.Excel.XLWorkbook(ecrit("TAB5_*.xlsx"))
                Dim feuille As ClosedXML.Excel.IXLWorksheet = classeur.Worksheet(1)
                Assert.Equal("49 000", feuille.Cell("B3").GetString().Trim())
            End Using
        End Sub

        ''' <summary>
        ''' A report field naming a text rubrique gets its comment whole; a MEMO rubrique's result loses its decimals.
        ''' </summary>
        <Fact>
        Public Sub RenvoiValeur_RendLeTexteDUneRubriqueTexteEntier()
            Commun.EtudeSelectionnee = Commun.monLogiciel.First(Function(o) o.Type = "Simulation").Code
            Dim rubrique As ZendaTro.DonneesRubriqueCalcul = Commun.monCalculateur.renvoiRubrique(1002)
            Dim nature As ZendaTro.DonneesReferences.eNatureDonnee = rubrique.typeresultat
            Dim commentaire As String = rubrique.commentaire
            Dim resultat As String = rubrique.resultat
            Dim renvoiValeur As Reflection.MethodInfo = GetType(Programme.Start).Assembly.GetType("Dordabex.Communs.Fonctions").GetMethod("RenvoiValeur")
            Try
                rubrique.typeresultat = ZendaTro.DonneesReferences.eNatureDonnee.Texte
                rubrique.commentaire = "Oui, avec conjoint"
                Assert.Equal("Oui, avec conjoint", renvoiValeur.Invoke(Nothing, {"GEN_DEPASSE_PLAFOND", True, Nothing}))
                rubrique.typeresultat = ZendaTro.DonneesReferences.eNatureDonnee.MEMO
                rubrique.resultat = "7,9"
                Assert.Equal("7", CStr(renvoiValeur.Invoke(Nothing, {"GEN_DEPASSE_PLAFOND", True, Nothing})).Trim())
            Finally
                rubrique.typeresultat = nature
                rubrique.commentaire = commentaire
                rubrique.resultat = resultat
            End Try
        End Sub

        ''' <summary>
        ''' A report field naming a global datum: an integer zero prints "0" and a number below one keeps its leading zero,
        ''' in the Dordabex reports (Fonctions) as in the Word reports (GestionEditionsWord).
        ''' </summary>
        <Fact>
        Public Sub RenvoiValeur_EcritLeZeroDUneDonneeGlobale()
            Dim donnee As ZendaTro.DonneesReferences = Commun.monCalculateur.renvoiDonnee("GEN_PLAFOND")
            Dim nature As ZendaTro.DonneesReferences.eNatureDonnee = donnee.nature
            Dim valeur As Double = donnee.valeurNumerique
            Dim renvoiValeur As Reflection.MethodInfo = GetType(Programme.Start).Assembly.GetType("Dordabex.Communs.Fonctions").GetMethod("RenvoiValeur")
            Try
                donnee.nature = ZendaTro.DonneesReferences.eNatureDonnee.Entier
                donnee.valeurNumerique = 0
                Assert.Equal("0", CStr(renvoiValeur.Invoke(Nothing, {"GEN_PLAFOND", True, Nothing})).Trim())
                Assert.Equal("0", ZendaTro.GestionEditionsWord.RenvoiValeur("GEN_PLAFOND", Commun.monCalculateur, "Etude").Trim())
                donnee.nature = ZendaTro.DonneesReferences.eNatureDonnee.Euros
                Assert.Equal("0", ZendaTro.GestionEditionsWord.RenvoiValeur("GEN_PLAFOND", Commun.monCalculateur, "Etude").Trim())
                donnee.nature = ZendaTro.DonneesReferences.eNatureDonnee.float
                donnee.valeurNumerique = 0.5
                Assert.Equal("0,5", CStr(renvoiValeur.Invoke(Nothing, {"GEN_PLAFOND", True, Nothing})).Trim())
            Finally
                donnee.nature = nature
                donnee.valeurNumerique = valeur
            End Try
        End Sub

        ''' <summary>
        ''' A table fiche's HTML with no div, or with a div not centred, is rendered as it is; a centred div is aligned left.
        ''' </summary>
        <Fact>
        Public Sub GenereTableau_RendLeTableauSansDivCentree()
            Dim rendu As Func(Of String, String) = Function(html) Programme.Editions.GenereTableau(New ZendaTro.Fiche With {.Code = "TAB_HTML", .Type = ZendaTro.Fiche.eTypeFiche.TableauDordabex, .contenuHTML = html}, Programme.Editions.EModeSortiteFichier.StringHTML)
            Assert.Equal("<table><tr><td> </td></tr></table>", rendu("<table><tr><td> </td></tr></table>"))
            Assert.Equal("<div><table><tr><td> </td></tr></table></div>", rendu("<div><table><tr><td> </td></tr></table></div>"))
            Assert.Equal("<div align=left><table></table></div>", rendu("<div align=center><table></table></div>"))
        End Sub

        ''' <summary>
        ''' A table cell linking to a table that no fiche holds keeps its value, without a link, and the table is rendered.
        ''' </summary>
        <Fact>
        Public Sub GenereTableau_GardeSansLienLaValeurDUnLienVersUnTableauAbsent()
            Dim rendu As Func(Of String, String) = Function(cellule) Programme.Editions.GenereTableau(New ZendaTro.Fiche With {.Code = "TAB_LIEN", .Type = ZendaTro.Fiche.eTypeFiche.TableauDordabex, .contenuHTML = "<table><tr><td>" & cellule & "</td></tr></table>"}, Programme.Editions.EModeSortiteFichier.StringHTML)
            Assert.Equal(rendu("GEN_PLAFOND"), rendu("GEN_PLAFOND£TAB_ABSENT"))
        End Sub

        ''' <summary>
        ''' An intermediate edition of a fiche without RTF content whose template is missing fails, and no report row is
        ''' recorded for it.
        ''' </summary>
        <Fact>
        Public Sub EditionIntermediaire_SansModeleEchoueSansLigneDeRapport()
            CarriereTests.NouveauClientEtEtude("Intermediaire")
            ZendaTro.DorvoTor.ProfilCourant = ZendaTro.Profil.renvoiProfil(ZendaTro.DorvoTor.UtilisateurCourant.RoleParDefaut)
            Commun.FenetrePrincipale = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(Programme.frmPrincipale)), Programme.frmPrincipale)
            Using rapports As New Programme.ucRapports(), info As New Label(), barre As New ProgressBar()
                GetType(Programme.frmPrincipale).GetProperty("UcRapports1", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Commun.FenetrePrincipale, rapports)
                Dim fiche As New ZendaTro.Fiche With {.Code = "INT5", .Type = ZendaTro.Fiche.eTypeFiche.EditionsFusionnees, .CodeScenario = "RES5", .FichierWord = "Absent_Dordabex5.docx"}
                Dim edition As New Programme.Editions(ZendaTro.DorvoTor.PathRepertoireTemp, "INT5_Intermediaire.docx", info, barre, fiche, Programme.ucRapports.eTypeRapports.intermediaire, , , , Programme.Editions.ETypeRapport.EditionIntermediaire)
                Using fermeture As Timer = DordabexFixture.RepondreAuxDialogues()
                    Assert.False(edition.LanceEdition())
                End Using
                Assert.False(edition.ExisteDeja())
            End Using
        End Sub

        ''' <summary>
        ''' A report field naming an integer rubrique rounds a negative result away from zero, as a positive one,
        ''' in the Dordabex reports (Fonctions) as in the Word reports (GestionEditionsWord).
        ''' </summary>
        <Fact>
        Public Sub RenvoiValeur_ArronditLEntierNegatifLoinDeZero()
            Commun.EtudeSelectionnee = Commun.monLogiciel.First(Function(o) o.Type = "Simulation").Code
            Dim rubrique As ZendaTro.DonneesRubriqueCalcul = Commun.monCalculateur.renvoiRubrique(1002)
            Dim nature As ZendaTro.DonneesReferences.eNatureDonnee = rubrique.typeresultat
            Dim resultat As String = rubrique.resultat
            Dim renvoiValeur As Reflection.MethodInfo = GetType(Programme.Start).Assembly.GetType("Dordabex.Communs.Fonctions").GetMethod("RenvoiValeur")
            Try
                rubrique.typeresultat = ZendaTro.DonneesReferences.eNatureDonnee.Entier
                rubrique.resultat = "-12,7"
                ' The format's spaces stand between the sign and the digits ("-  13"): the value is read without them.
                Assert.Equal("-13", CStr(renvoiValeur.Invoke(Nothing, {"GEN_DEPASSE_PLAFOND", True, Nothing})).Replace(" ", ""))
                Assert.Equal("-13", ZendaTro.GestionEditionsWord.RenvoiValeur("GEN_DEPASSE_PLAFOND", Commun.monCalculateur, "Etude").Replace(" ", ""))
                rubrique.resultat = "12,7"
                Assert.Equal("13", CStr(renvoiValeur.Invoke(Nothing, {"GEN_DEPASSE_PLAFOND", True, Nothing})).Trim())
                Assert.Equal("13", ZendaTro.GestionEditionsWord.RenvoiValeur("GEN_DEPASSE_PLAFOND", Commun.monCalculateur, "Etude").Trim())
            Finally
                rubrique.typeresultat = nature
                rubrique.resultat = resultat
            End Try
        End Sub

        ''' <summary>
        ''' A report field naming a datum whose name begins with Q gets the datum's value, in the Dordabex reports (Fonctions)
        ''' as in the Word reports (GestionEditionsWord); "Q101" still names question 101.
        ''' </summary>
        <Fact>
        Public Sub RenvoiValeur_LitUneDonneeDontLeNomCommenceParQ()
            Dim index As Dictionary(Of String, Integer) = CType(GetType(ZendaTro.Dordabex.Calculateur).GetField("IndexDonneesCodeTorveren", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Commun.monCalculateur), Dictionary(Of String, Integer))
            Dim renvoiValeur As Reflection.MethodInfo = GetType(Programme.Start).Assembly.GetType("Dordabex.Communs.Fonctions").GetMethod("RenvoiValeur")
            Commun.monCalculateur.ReponsesAuxQuestions = New Dictionary(Of Integer, ZendaTro.Reponse)
            CalculTests.Repondre(101, "40000")
            ' The ceiling (donnee 1) as a tool would name it, QUOTITE_PLAFOND.
            index.Add("QUOTITE_PLAFOND", index("GEN_PLAFOND"))
            Try
                Assert.NotNull(renvoiValeur.Invoke(Nothing, {"GEN_PLAFOND", True, Nothing}))
                Assert.Equal(renvoiValeur.Invoke(Nothing, {"GEN_PLAFOND", True, Nothing}), renvoiValeur.Invoke(Nothing, {"QUOTITE_PLAFOND", True, Nothing}))
                Assert.NotEqual("", ZendaTro.GestionEditionsWord.RenvoiValeur("GEN_PLAFOND", Commun.monCalculateur, "Etude"))
                Assert.Equal(ZendaTro.GestionEditionsWord.RenvoiValeur("GEN_PLAFOND", Commun.monCalculateur, "Etude"), ZendaTro.GestionEditionsWord.RenvoiValeur("QUOTITE_PLAFOND", Commun.monCalculateur, "Etude"))
                Assert.Contains("40 000", ZendaTro.GestionEditionsWord.RenvoiValeur("Q101", Commun.monCalculateur, "Etude"))
            Finally
                index.Remove("QUOTITE_PLAFOND")
            End Try
        End Sub

        ''' <summary>
        ''' The $...$ tokens of a fiche's text are replaced by the answer or the datum they name.
        ''' </summary>
        <Fact>
        Public Sub InsereQuestionDonneesRubrique_RemplaceLesJetons()
            Commun.monCalculateur.ReponsesAuxQuestions = New Dictionary(Of Integer, ZendaTro.Reponse)
            CalculTests.Repondre(101, "40000")
            Dim texte As String = "Revenu : $Q101$, plafond : $GEN_PLAFOND$."
            Programme.Editions.InsereQuestionDonneesRubrique(texte, Commun.monCalculateur, "Etude")
            Assert.Equal("Revenu : 40000, plafond : 46368.", texte)
        End Sub

    End Class

End Namespace
