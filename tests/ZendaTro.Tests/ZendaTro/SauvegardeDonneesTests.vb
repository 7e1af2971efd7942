Imports System.IO
Imports Xunit
Imports ZendaTro

Namespace Bibliotheque

    ''' <summary>Backup of the client data folder into the backup folder, and its restore.</summary>
    <Collection("DorvoTor")>
    Public Class SauvegardeDonneesTests

        <Fact>
        Public Sub SauvegardeEtRestauration_AvecMotDePasse()
            Using etat As New EtatPartage()
                DorvoTor.ObjFichierConfig = New FichierConfigWelvovo(FichierConfigWelvovoTests.EcrireParametres(etat.Dossier))
                DorvoTor.ObjFichierConfig.BDServeur = "donnees" & Path.DirectorySeparatorChar
                Dim donnees As String = Path.Combine(DorvoTor.PathApplicationData, "donnees")
                Directory.CreateDirectory(donnees)
                File.WriteAllText(Path.Combine(donnees, "clients.bdo"), "version 1")
                Dim dossierSauvegarde As String = Path.Combine(etat.Dossier, "sauvegardes")
                Directory.CreateDirectory(dossierSauvegarde)
                DorvoTor.ObjParametresClient = New ParametresClient With {.SauvegardeChemin = dossierSauvegarde, .SauvegardeMotDePasse = "Pa55!"}

                Assert.Equal("", SauvegardeDonnees.Sauvegarder())
                File.WriteAllText(Path.Combine(donnees, "clients.bdo"), "version 2")
                Assert.Equal("", SauvegardeDonnees.Restaurer(dossierSauvegarde, Nothing, Nothing, Nothing, "Pa55!"))

                Assert.Equal("version 1", File.ReadAllText(Path.Combine(donnees, "clients.bdo")))
                Assert.Single(Directory.GetFiles(dossierSauvegarde, "Sauvegarde_*.zip"))
            End Using
        End Sub

        <Fact>
        Public Sub Sauvegarder_SansDossierDeSauvegarde_RenvoieLeMessage()
            Using etat As New EtatPartage()
                DorvoTor.ObjParametresClient = New ParametresClient With {.SauvegardeChemin = Path.Combine(etat.Dossier, "absent")}

                Assert.StartsWith("Le dossier de sauvegarde n'existe pas", SauvegardeDonnees.Sauvegarder())
            End Using
        End Sub

    End Class

End Namespace
