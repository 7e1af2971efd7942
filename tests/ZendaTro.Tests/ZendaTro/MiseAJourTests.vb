Imports System.IO
Imports Xunit
Imports ZendaTro
Imports DT = ZendaTro.DorvoTor

Namespace Bibliotheque

    ''' <summary>
    ''' The update download: Telechargement fetches the update manifest over FTP (FTPOnyx, the Rebex stand-in) from the
    ''' update server, here stubs/FtpServer on 127.0.0.1 and on the port the code uses, serving a manifest of the test's own.
    ''' </summary>
    <Collection("DorvoTor")>
    Public Class MiseAJourTests

        Private Const Manifeste As String =
            "<GestionMAJ><MAJ dateGeneration=""2024-05-02T08:00:00"">" &
            "<APPLICATION nom=""TortaTix"" version=""6.2.0"" priorite=""1"" description=""Bilan retraite"" dateMAJ=""2024-05-02T00:00:00"">" &
            "<FICHIER nom=""TortaTix.exe"" type=""EXE"" destination=""Exe"" version=""62"" Date=""2024-04-30T00:00:00"" aExecuter=""N"" taille=""524288"" />" &
            "<FICHIER nom=""Rapports.zip"" type=""ZIP"" destination=""Rapports"" version=""7"" Date=""2024-04-29T00:00:00"" aExecuter=""N"" taille=""80000"" />" &
            "</APPLICATION>" &
            "<APPLICATION nom=""Dordabex"" version=""5.1.3"" priorite=""2"" description=""Calculateurs"" dateMAJ=""2024-04-15T00:00:00"">" &
            "<FICHIER nom=""Dordabex.exe"" type=""EXE"" destination=""Exe"" version=""513"" Date=""2024-04-15T00:00:00"" aExecuter=""O"" taille=""1048576"" />" &
            "</APPLICATION></MAJ></GestionMAJ>"

        <Fact>
        Public Sub RecupFichierXML_LeManifesteEstLuSousUnNomProvisoireQuiLuiEstRenduEnsuite()
            Using etat As New EtatPartage()
                ' No local update folder: the manifest comes from the server.
                DT.ObjParametresClient = Nothing
                Dim racine As String = Path.Combine(etat.Dossier, "serveur")
                Directory.CreateDirectory(racine)
                File.WriteAllText(Path.Combine(racine, DT.FichierXML), Manifeste)
                Dim serveur As Process = Database.ServeurSql.Lancer("FtpServer", String.Format("21 ""{0}"" maj secret", racine))
                Try
                    Dim temp As String = Path.Combine(etat.Dossier, "temp")
                    Dim maj As New Telechargement(temp) With {.FtpSite = "127.0.0.1", .FtpLogin = "maj", .FtpMotdePasse = "secret", .FtpRepertoire = ""}

                    Assert.True(maj.RecupFichierXML(modif:=True))
                    ' While the update is in progress the manifest bears its provisional name on the server.
                    Assert.Equal({DT.FichierXML & ".enCours"}, Directory.GetFiles(racine).Select(AddressOf Path.GetFileName))

                    Dim recu As New GestionMAJ()
                    recu.ReadXml(Path.Combine(temp, DT.FichierXML & ".enCours"))
                    Assert.Equal({"TortaTix", "Dordabex"}, recu.MAJ(0).GetAPPLICATIONRows().Select(Function(a) a.nom))
                    Assert.Equal({"TortaTix.exe", "Rapports.zip"}, recu.APPLICATION(0).GetFICHIERRows().Select(Function(f) f.nom))
                    Assert.Equal({513}, recu.APPLICATION(1).GetFICHIERRows().Select(Function(f) f.version))

                    maj.RenommeMAJTXT()
                    Assert.Equal({DT.FichierXML}, Directory.GetFiles(racine).Select(AddressOf Path.GetFileName))
                Finally
                    serveur.Kill()
                    serveur.WaitForExit()
                End Try
            End Using
        End Sub

    End Class

End Namespace
