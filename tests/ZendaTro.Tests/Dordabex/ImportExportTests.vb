Imports System.IO
Imports System.Reflection
Imports Xunit
Imports ZendaTro.Tests.Database
Imports Programme = Dordabex

Namespace DordabexTests

    ''' <summary>
    ''' The client import/export: a client and its studies exported to XML through the folder dialog,
    ''' then read back through the file dialog and inserted as a second client, each study with its own answers.
    ''' </summary>
    <Collection("Dordabex")>
    Public Class ImportExportTests

        Private ReadOnly _dx As DordabexFixture

        Public Sub New(dx As DordabexFixture)
            _dx = dx
        End Sub

        <Theory>
        <InlineData(1)>
        <InlineData(2)>
        Public Sub ExporterPuisImporter_EcritLeFichierEtReinsereLeClient(exportees As Integer)
            Dim client As New ZendaTro.Client()
            client.Nom = "Exporte"
            client.Prenom = "Jean" & exportees
            client.CodePostal = "75001"
            client.DateNaissance = New Date(1965, 4, 12)
            client.DateCreation = Now
            client.DateModification = Now
            Assert.True(client.Insert() >= 0)
            ' One study more than are exported, each with an answer of its own: the first listed are exported.
            For Each libelle As String In {"Etude A", "Etude B", "Etude C"}.Take(exportees + 1)
                Dim etude As New ZendaTro.Etude(client.Code, 0, Now, "", DordabexFixture.Login, "", False, True, 0, 0, "", Nothing, ZendaTro.Etude.eTypeEtude.DORDABEX, libelle)
                Assert.Equal(1, etude.Insert())
                Assert.True(New ZendaTro.Reponse("101", client.Code, etude.Numero, CStr(41000 + etude.Numero), "", Now, DordabexFixture.Login).Insert() >= 0)
            Next
            ' As UCRecherche does before it opens the dialog: the profile of the adviser.
            If ZendaTro.DorvoTor.ProfilCourant Is Nothing Then ZendaTro.DorvoTor.ProfilCourant = ZendaTro.Profil.renvoiProfil(ZendaTro.DorvoTor.UtilisateurCourant.RoleParDefaut)

            Dim dossier As String = ServeurSql.NouveauDossier("export-")
            Dim dossierExport As String = Directory.CreateDirectory(Path.Combine(dossier, "export")).FullName
            Dim fichier As String = Nothing
            Dim numeros As New List(Of Integer)
            Dim messages As New List(Of String)
            Using f As New Programme.frmImportExportClient()
                Dim uc As Programme.ucImportExportClient = f.Controls.OfType(Of Programme.ucImportExportClient)().Single()
                uc.ObtenirClientEnCours(client)
                uc.InitNomClient()
                uc.ChargeEtudes()
                uc.FillListesEtudes()
                f.Show()
                Using veilleur As New Timer With {.Interval = 200}
                    Dim tours As Integer = 0
                    AddHandler veilleur.Tick, Sub() Repondre(dossierExport, fichier, messages, tours)
                    veilleur.Start()
                    ' The studies to export, each chosen in the list and moved across. (Mono's ListBox cannot be
                    ' rebound to a list emptied in place, which "export all" does: one study stays behind.)
                    Dim etudes As ListBox = CType(uc.Controls.Find("lbEtudes", True)(0), ListBox)
                    For i As Integer = 1 To exportees
                        etudes.SelectedIndex = 0
                        numeros.Add(CInt(CStr(etudes.Items(0)).Split("-"c)(0)))
                        CType(uc.Controls.Find("btVersExport", True)(0), Button).PerformClick()
                    Next
                    numeros.Sort()
                    Assert.Equal(numeros, uc.ListeEtudesAExporter.Select(Function(x) x.Numero).OrderBy(Function(x) x))
                    CType(uc.Controls.Find("btExport", True)(0), Button).PerformClick()

                    fichier = Directory.GetFiles(dossierExport, "Export_de_Exporte_*.xml").Single()
                    Dim xml As New DataSet()
                    xml.ReadXml(fichier)
                    Assert.Equal(client.Code, CStr(xml.Tables("Clients").Rows(0)("cl_code")))
                    Assert.Equal(numeros.Select(Function(n) CStr(41000 + n)), xml.Tables("Reponses").Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("rp_reponse"))).OrderBy(Function(x) x))

                    CType(uc.Controls.Find("btnRechercher", True)(0), Button).PerformClick()
                    CType(uc.Controls.Find("btImport", True)(0), Button).PerformClick()
                    veilleur.Stop()
                End Using
                Assert.True(uc.aImporte, String.Join(" | ", messages))
            End Using
            Directory.Delete(dossier, True)

            Dim clients As List(Of ZendaTro.Client) = ZendaTro.Client.ListeClient(Nothing, ZendaTro.Client.eChampsRecherche.Aucun, "Exporte", "Jean" & exportees, Nothing, "75001", False, Date.MinValue, Date.MinValue, Nothing, Nothing, Nothing, Date.MinValue, Date.MinValue, Nothing, True).Cast(Of ZendaTro.Client)().ToList()
            Dim copie As ZendaTro.Client = clients.Single(Function(c) c.Code <> client.Code)
            Assert.Equal(client.DateNaissance, copie.DateNaissance)
            Assert.Null(copie.Conjoint)
            ' The answer of each exported study, once, each on a copied study of its own.
            Dim reponses As DataSet = ZendaTro.Reponse.SelectReponse(Nothing, copie.Code, Nothing, Nothing, Nothing, False, Nothing, False, False)
            Assert.Equal(numeros.Select(Function(n) "101:" & CStr(41000 + n)), reponses.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("rp_codeQuestion")) & ":" & CStr(r("rp_reponse"))).OrderBy(Function(x) x))
            Assert.Equal(exportees, reponses.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("rp_numeroEtude"))).Distinct().Count())
        End Sub

        ''' <summary>
        ''' Answers Mono's dialogs as a user would: the folder dialog gets the export folder, the file
        ''' dialog the file's path, and the message boxes their "No" (insert as a second client) or OK.
        ''' After 30 s every dialog still open is closed, so that no wait lasts for ever.
        ''' </summary>
        Private Shared Sub Repondre(dossierExport As String, fichier As String, messages As List(Of String), ByRef tours As Integer)
            tours += 1
            For Each fenetre As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible).ToList()
                Dim type As Type = fenetre.GetType()
                If tours > 150 AndAlso (type.Name = "DialogForm" OrElse type.Name.Contains("MessageBox")) Then
                    fenetre.Close()
                ElseIf type.Name = "DialogForm" Then
                    Dim dialogue As Object = type.GetField("owner", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(fenetre)
                    If TypeOf dialogue Is FolderBrowserDialog Then
                        CType(dialogue, FolderBrowserDialog).SelectedPath = dossierExport
                        Champ(Of Button)(dialogue, "okButton").PerformClick()
                    ElseIf TypeOf dialogue Is OpenFileDialog Then
                        Champ(Of ComboBox)(dialogue, "fileNameComboBox").Text = fichier
                        Champ(Of Button)(dialogue, "openSaveButton").PerformClick()
                    End If
                ElseIf type.Name.Contains("MessageBox") Then
                    messages.Add(CStr(type.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(fenetre)))
                    Dim boutons As List(Of Button) = fenetre.Controls.OfType(Of Button)().ToList()
                    Dim bouton As Button = If(boutons.FirstOrDefault(Function(b) b.Text = "No"), boutons.FirstOrDefault())
                    If bouton Is Nothing Then fenetre.Close() Else bouton.PerformClick()
                End If
            Next
        End Sub

        Private Shared Function Champ(Of T)(dialogue As Object, nom As String) As T
            Dim type As Type = dialogue.GetType()
            While type.GetField(nom, BindingFlags.Instance Or BindingFlags.NonPublic) Is Nothing
                type = type.BaseType
            End While
            Return CType(type.GetField(nom, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(dialogue), T)
        End Function

    End Class

End Namespace
