' Each test writes a letter template through Word automation, with two bookmarks and a text
' marker, and has GestionEditionsWord open it, read its bookmarks, fill or delete content, save it
' and close Word. The saved file is then opened in a fresh Word application to check the text on
' disk. Every test calls CreerDocument, LireSignets, the edits, SauverDocument and FermerWord in
' that order, and reads the output only after FermerWord. EtatPartage gives each test its own
' folder and restores the shared settings.
Imports System.IO
Imports Xunit
Imports ZendaTro
Imports Word = Microsoft.Office.Interop.Word

Namespace Bibliotheque

    ''' <summary>Reports filled by GestionEditionsWord in a Word document (the Office stand-in) and saved.</summary>
    <Collection("DorvoTor")>
    Public Class EditionsWordTests

        ''' <summary>A letter template with the bookmarks Civilite and Nom, and the marker $VILLE$.</summary>
        Private Shared Function EcrireModele(dossier As String) As String
            ' The template is built in a separate Word application that quits before the path is
            ' returned, so the file is saved before GestionEditionsWord opens it.
            Dim app As New Word.Application()
            Dim doc As Word.Document = app.Documents.Add()
            app.Selection.TypeText("Lettre à ")
            ' Bookmarks added with nothing selected are empty points at the cursor: Civilite lands
            ' after "Lettre à " and Nom after the next space, which is where InsererTexte later
            ' puts its text.
            app.Selection.Bookmarks.Add("Civilite")
            app.Selection.TypeText(" ")
            app.Selection.Bookmarks.Add("Nom")
            ' $VILLE$ is plain text, not a bookmark, so only InsererRubriquesRapport's hashtable
            ' replaces it; the paragraph with "Annexe" shows that text after the marker is kept.
            app.Selection.TypeText(", domicilié à $VILLE$." & vbCr & "Annexe")
            Dim fichier As String = Path.Combine(dossier, "modele.dotx")
            doc.SaveAs(fichier)
            app.Quit()
            Return fichier
        End Function

        Private Shared Function Relire(fichier As String) As Word.Document
            ' A new application reads the file as written to disk, not as GestionEditionsWord held
            ' it in memory.
            Return New Word.Application().Documents.Open(fichier)
        End Function

        <Fact>
        Public Sub Rapport_SignetsRemplisEtEnregistre()
            Using etat As New EtatPartage()
                Dim rapport As New GestionEditionsWord()
                Assert.True(rapport.CreerDocument(EcrireModele(etat.Dossier)))
                rapport.LireSignets()
                Assert.True(rapport.SignetExiste("Nom"))

                rapport.InsererTexte("Madame", "Civilite")
                rapport.InsererTexte("Durand", "Nom")
                ' Each hashtable key is a marker in the text and its value is the replacement, so
                ' $VILLE$ becomes Lyon.
                rapport.InsererRubriquesRapport(Nothing, "Etude 1", New Hashtable From {{"$VILLE$", "Lyon"}})
                ' The sortie subfolder is never created by the test, so SauverDocument is expected
                ' to save into a folder that does not exist yet.
                Dim sortie As String = Path.Combine(etat.Dossier, "sortie", "lettre.docx")
                Assert.True(rapport.SauverDocument(sortie))
                rapport.FermerWord(True)

                Dim doc As Word.Document = Relire(sortie)
                Assert.Equal("Lettre à Madame Durand, domicilié à Lyon." & vbCr & "Annexe", doc.Content.Text)
                ' Range.Text being "Durand" shows that the Nom bookmark encloses the inserted text
                ' rather than marking a point before it.
                Assert.Equal("Durand", doc.Bookmarks("Nom").Range.Text)
            End Using
        End Sub

        <Fact>
        Public Sub InsererTexte_AjouterEmpileLesTextesAuSignet()
            Using etat As New EtatPartage()
                Dim rapport As New GestionEditionsWord()
                rapport.CreerDocument(EcrireModele(etat.Dossier))
                rapport.LireSignets()

                ' With True as the third argument the second call appends inside the same
                ' bookmark, so Nom ends up holding both texts, joined in call order.
                rapport.InsererTexte("Régime général", "Nom", True)
                rapport.InsererTexte(" / Agirc-Arrco", "Nom", True)
                ' A bookmark that is not in the template must be skipped without an exception,
                ' because the test goes on to save.
                rapport.InsererTexte("ignoré", "Absent")
                Dim sortie As String = Path.Combine(etat.Dossier, "lettre.docx")
                rapport.SauverDocument(sortie)
                rapport.FermerWord(True)

                Assert.Equal("Régime général / Agirc-Arrco", Relire(sortie).Bookmarks("Nom").Range.Text)
            End Using
        End Sub

        <Fact>
        Public Sub SupprimerSelection_EnleveLeTexteEntreDeuxSignets()
            Using etat As New EtatPartage()
                Dim rapport As New GestionEditionsWord()
                rapport.CreerDocument(EcrireModele(etat.Dossier))
                rapport.LireSignets()
                rapport.InsererTexte("Madame", "Civilite")
                rapport.InsererTexte("Durand", "Nom")

                ' The expected text "Lettre à , domicilié" shows that Madame, the space and Durand
                ' are all deleted, while the comma after the Nom bookmark stays.
                rapport.SupprimerSelection("Civilite", "Nom")
                ' The Nom bookmark is removed separately; the check that it is absent from the
                ' saved file depends on this call.
                rapport.DeleteSignets("Nom")
                Dim sortie As String = Path.Combine(etat.Dossier, "lettre.docx")
                rapport.SauverDocument(sortie)
                rapport.FermerWord(True)

                Dim doc As Word.Document = Relire(sortie)
                Assert.StartsWith("Lettre à , domicilié", doc.Content.Text)
                Assert.False(doc.Bookmarks.Exists("Nom"))
            End Using
        End Sub

    End Class

End Namespace
