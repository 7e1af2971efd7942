' Exercises backup and restore of the client database folder through the shared `DorvoTor` state.
' Each test builds a `FichierConfigWelvovo` and a `ParametresClient`, stores them in
' `DorvoTor.ObjFichierConfig` and `DorvoTor.ObjParametresClient`, and then calls
' `SauvegardeDonnees`. The `Collection("DorvoTor")` attribute keeps xUnit from running these tests
' in parallel with others in that collection, since they all overwrite the same shared fields.
' Each test runs inside a `Using` block on `EtatPartage`, whose `Dossier` holds every file it
' writes. An empty returned string means success; any other string is a message.
Imports System.IO
Imports Xunit
Imports ZendaTro

Namespace Bibliotheque

    ''' <summary>Backup of the folder of an Access client database into the backup folder, and its restore.</summary>
    <Collection("DorvoTor")>
    Public Class SauvegardeDonneesTests

        <Fact>
        Public Sub SauvegardeEtRestauration_AvecMotDePasse()
            Using etat As New EtatPartage()
                DorvoTor.ObjFichierConfig = New FichierConfigWelvovo(FichierConfigWelvovoTests.EcrireParametres(etat.Dossier))
                DorvoTor.ObjFichierConfig.BDPilote = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS
                ' A relative server path ending in a separator; the next line shows the test
                ' expects it to resolve under `PathApplicationData`.
                DorvoTor.ObjFichierConfig.BDServeur = "donnees" & Path.DirectorySeparatorChar
                Dim donnees As String = Path.Combine(DorvoTor.PathApplicationData, "donnees")
                Directory.CreateDirectory(donnees)
                ' Writes "version 1" before the backup so the restore can be shown to bring it
                ' back.
                File.WriteAllText(Path.Combine(donnees, "clients.bdo"), "version 1")
                Dim dossierSauvegarde As String = Path.Combine(etat.Dossier, "sauvegardes")
                Directory.CreateDirectory(dossierSauvegarde)
                DorvoTor.ObjParametresClient = New ParametresClient With {.SauvegardeChemin = dossierSauvegarde, .SauvegardeMotDePasse = "Pa55!"}

                Assert.Equal("", SauvegardeDonnees.Sauvegarder())
                ' The file is overwritten after the backup, so a correct restore is visible as a
                ' return to "version 1".
                File.WriteAllText(Path.Combine(donnees, "clients.bdo"), "version 2")
                ' Restores with the same password that the backup used.
                Assert.Equal("", SauvegardeDonnees.Restaurer(dossierSauvegarde, Nothing, Nothing, Nothing, "Pa55!"))

                Assert.Equal("version 1", File.ReadAllText(Path.Combine(donnees, "clients.bdo")))
                ' One backup must produce exactly one archive matching `Sauvegarde_*.zip`.
                Assert.Single(Directory.GetFiles(dossierSauvegarde, "Sauvegarde_*.zip"))
            End Using
        End Sub

        ''' <summary>The SQL Server base of the sample Parametres.xml is no folder: neither is made, and the restore touches nothing.</summary>
        <Fact>
        Public Sub BaseSqlServer_NiSauvegardeNiRestauration()
            Using etat As New EtatPartage()
                ' Writes a `Parametres.xml` from the repository's sample SQL Server configuration
                ' into the test folder, which the next line loads.
                Database.ServeurSql.EcrireParametres(Path.Combine(Database.ServeurSql.Racine(), "src", "ZendaTro", "sql", "Parametres.xml"), etat.Dossier, 14330,
                    {}, {"PathApplicationExe", "PathApplicationData", "PathApplicationMaj", "PathUserData"})
                DorvoTor.ObjFichierConfig = New FichierConfigWelvovo(Path.Combine(etat.Dossier, "Parametres.xml"))
                Dim dossierSauvegarde As String = Path.Combine(etat.Dossier, "sauvegardes")
                Directory.CreateDirectory(Path.Combine(etat.Dossier, "ancienne"))
                File.WriteAllText(Path.Combine(etat.Dossier, "ancienne", "clients.bdo"), "version 1")
                Directory.CreateDirectory(dossierSauvegarde)
                ' A valid archive is placed in the backup folder first, so a refused restore must
                ' come from the database type and not from a missing backup.
                Assert.True(ZipUnzip.ZipDirectory(Path.Combine(etat.Dossier, "ancienne"), Path.Combine(dossierSauvegarde, "Sauvegarde_20260101_120000.zip"), Nothing, "", Nothing, Nothing))
                DorvoTor.ObjParametresClient = New ParametresClient With {.SauvegardeChemin = dossierSauvegarde}

                Assert.StartsWith("La restauration des données n'est possible que pour une base de données Access", SauvegardeDonnees.Restaurer(dossierSauvegarde))
                ' The refused restore must not create the folder that the configured server path
                ' points to.
                Assert.False(Directory.Exists(DorvoTor.RenvoiCheminBase(DorvoTor.ObjFichierConfig.BDServeur)))
                Assert.StartsWith("La sauvegarde des données n'est possible que pour une base de données Access", SauvegardeDonnees.Sauvegarder())
                ' The folder still holds only the prepared archive, so the refused backup wrote
                ' nothing.
                Assert.Single(Directory.GetFiles(dossierSauvegarde))
            End Using
        End Sub

        <Fact>
        Public Sub Sauvegarder_SansDossierDeSauvegarde_RenvoieLeMessage()
            Using etat As New EtatPartage()
                DorvoTor.ObjFichierConfig = New FichierConfigWelvovo(FichierConfigWelvovoTests.EcrireParametres(etat.Dossier))
                DorvoTor.ObjFichierConfig.BDPilote = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS
                ' Points the backup path at a folder that is never created.
                DorvoTor.ObjParametresClient = New ParametresClient With {.SauvegardeChemin = Path.Combine(etat.Dossier, "absent")}

                Assert.StartsWith("Le dossier de sauvegarde n'existe pas", SauvegardeDonnees.Sauvegarder())
            End Using
        End Sub

    End Class

End Namespace
