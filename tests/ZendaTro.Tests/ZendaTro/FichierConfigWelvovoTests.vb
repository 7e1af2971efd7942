' Each test builds a Parametres.xml through the typed dataset XMLSchemaParametres. Some tests
' alter it and rewrite it under a second name. The file is then read through FichierConfigWelvovo
' or the DorvoTor start-up, and the tests check the connection settings, the paths, the decoded
' password, the trace level and the log outputs. The folders in the file point into the test's own
' EtatPartage folder. Reading the file sets DorvoTor globals such as PathApplicationData, and the
' EtatPartage puts them back.
Imports System.IO
Imports Xunit
Imports ZendaTro

Namespace Bibliotheque

    ''' <summary>Parametres.xml read by FichierConfigWelvovo, and changes written back to it.</summary>
    <Collection("DorvoTor")>
    Public Class FichierConfigWelvovoTests

        ''' <summary>A Parametres.xml of a SQL Server installation whose folders are under dossier.</summary>
        Friend Shared Function EcrireParametres(dossier As String) As String
            Dim ds As New XMLSchemaParametres
            Dim ligne As DataRow = ds.Tables("ParametresBD").NewRow()
            ligne("BDPilote") = "SQLSERVER"
            ligne("BDServeur") = "127.0.0.1"
            ligne("BDNomBase") = "Clients"
            ligne("BDServeur2") = "127.0.0.1"
            ligne("BDNomBase2") = "Dordabex"
            ligne("BDServeur3") = "127.0.0.1"
            ligne("BDNomBase3") = "Documents"
            ligne("BDUtilisateur") = "conseil"
            ' The password is stored encoded; the tests expect BDMotDePasse to return the plain
            ' text, which checks that reading reverses EncodeChaine.
            ligne("BDMotDePasse") = Communs.EncodeChaine("s3cret")
            ligne("NomUtilisateur") = "Poste 1"
            ligne("TraceSwitch") = "Warning"
            ' Each path keeps its trailing separator, because the assertions compare
            ' PathApplicationData with the separator included.
            ligne("PathApplicationExe") = Path.Combine(dossier, "exe") & Path.DirectorySeparatorChar
            ligne("PathApplicationData") = Path.Combine(dossier, "data") & Path.DirectorySeparatorChar
            ligne("PathApplicationMaj") = Path.Combine(dossier, "maj") & Path.DirectorySeparatorChar
            ligne("PathUserData") = Path.Combine(dossier, "user") & Path.DirectorySeparatorChar
            ds.Tables("ParametresBD").Rows.Add(ligne)
            Dim fichier As String = Path.Combine(dossier, "Parametres.xml")
            ds.WriteXml(fichier)
            Return fichier
        End Function

        <Fact>
        Public Sub Demarrage_LitParametresEtJournaliseDansLeFichier()
            Using etat As New EtatPartage()
                EcrireParametres(etat.Dossier)

                ' The folder is passed with a trailing separator and Parametres.xml sits directly
                ' inside it. The start-up is expected to read it there and to send the log to a
                ' file under the data folder.
                DorvoTor.InitialiseVariablesGlobalesDLL(etat.Dossier & Path.DirectorySeparatorChar)
                Try
                    Welvovo.Core.LoggingManager.LogException(New InvalidOperationException("panne"), "Essai du journal")
                Finally
                    ' The listener named Fichier is closed, so the log is written out before it is
                    ' read, and it is removed, so later tests do not log into a folder that
                    ' EtatPartage deletes.
                    Trace.Listeners("Fichier")?.Close()
                    Trace.Listeners.Remove("Fichier")
                End Try

                Assert.Equal("127.0.0.1", DorvoTor.ObjFichierConfig.BDServeur)
                Dim journal As String = File.ReadAllText(Welvovo.Core.LoggingManager.CheminFichierLog)
                Assert.StartsWith(Path.Combine(etat.Dossier, "data"), Welvovo.Core.LoggingManager.CheminFichierLog)
                Assert.Contains("Essai du journal", journal)
                Assert.Contains("panne", journal)
            End Using
        End Sub

        <Fact>
        Public Sub Lecture_DonneLaConnexionLesCheminsEtLeMotDePasseDecode()
            Using etat As New EtatPartage()
                Dim config As New FichierConfigWelvovo(EcrireParametres(etat.Dossier))

                Assert.Equal(VariablesConstantesOnyx.etypeBaseDonnees.SQLSERVER, config.BDPilote)
                Assert.Equal("127.0.0.1", config.BDServeur)
                Assert.Equal("Clients", config.BDNomBase)
                Assert.Equal("conseil", config.BDUtilisateur)
                Assert.Equal("s3cret", config.BDMotDePasse)
                Assert.Equal("Poste 1", config.NomUtilisateur)
                Assert.Equal(TraceLevel.Warning, config.TraceSwitch.Level)
                ' The file has no SortiesLogs rows, and the expected result is logging to a file
                ' alone.
                Assert.Equal(Welvovo.Core.LoggingManager.eTypeSortieLogs.File, config.SortiesLogs)
                Assert.Equal(Path.Combine(etat.Dossier, "data") & Path.DirectorySeparatorChar, DorvoTor.PathApplicationData)
                ' The test never creates the user folder, so reading the configuration is expected
                ' to create it.
                Assert.True(Directory.Exists(Path.Combine(etat.Dossier, "user")))
            End Using
        End Sub

        <Fact>
        Public Sub Modifications_SontEcritesDansLeFichier()
            Using etat As New EtatPartage()
                Dim fichier As String = EcrireParametres(etat.Dossier)
                Dim config As New FichierConfigWelvovo(fichier)

                ' An empty second server leaves BDServeur2 unchanged, as the assertions below
                ' expect, while the first and third servers are replaced.
                config.MajCheminsBases("SRVSQL2", "", "srv3")
                config.MAJCleValeur("NomUtilisateur", "Poste 2")

                ' A second instance reads the file again, so the checks prove the changes reached
                ' the disk, and that the password still decodes after the file is rewritten.
                Dim relu As New FichierConfigWelvovo(fichier)
                Assert.Equal("SRVSQL2", relu.BDServeur)
                Assert.Equal("127.0.0.1", relu.BDServeur2)
                Assert.Equal("srv3", relu.BDServeur3)
                Assert.Equal("Poste 2", relu.NomUtilisateur)
                Assert.Equal("s3cret", relu.BDMotDePasse)
            End Using
        End Sub

        <Fact>
        Public Sub DebugNumerique_LesEntreesSuivantesSontLues()
            Using etat As New EtatPartage()
                Dim ds As New XMLSchemaParametres
                ds.ReadXml(EcrireParametres(etat.Dossier))
                ' Debug holds the numeric string "1", which is expected to read as True without
                ' stopping the entries after it, NomUtilisateur and the paths, from being read.
                ds.Tables("ParametresBD").Rows(0)("Debug") = "1"
                Dim fichier As String = Path.Combine(etat.Dossier, "Parametres2.xml")
                ds.WriteXml(fichier)

                Dim config As New FichierConfigWelvovo(fichier)

                Assert.True(config.debug)
                Assert.Equal("Poste 1", config.NomUtilisateur)
                Assert.Equal(Path.Combine(etat.Dossier, "data") & Path.DirectorySeparatorChar, DorvoTor.PathApplicationData)
            End Using
        End Sub

        <Fact>
        Public Sub TypeSortieInconnu_DonneLeFichier()
            Using etat As New EtatPartage()
                Dim ds As New XMLSchemaParametres
                ds.ReadXml(EcrireParametres(etat.Dossier))
                ' The new SortiesLogs row is linked to the single ParametresBD row through the
                ' ParametresBD_Id key column of the typed dataset, and each TypeSortie row is
                ' linked to it through SortiesLogs_Id.
                Dim sorties As DataRow = ds.Tables("SortiesLogs").NewRow()
                sorties("ParametresBD_Id") = ds.Tables("ParametresBD").Rows(0)("ParametresBD_Id")
                ds.Tables("SortiesLogs").Rows.Add(sorties)
                ' Console is a known output name and Imprimante is not. The expected result,
                ' Console Or File, shows that an unknown name adds File rather than being dropped
                ' or raising an error.
                For Each nom As String In {"Console", "Imprimante"}
                    Dim type As DataRow = ds.Tables("TypeSortie").NewRow()
                    type("TypeSortie_Column") = nom
                    type("SortiesLogs_Id") = sorties("SortiesLogs_Id")
                    ds.Tables("TypeSortie").Rows.Add(type)
                Next
                Dim fichier As String = Path.Combine(etat.Dossier, "Parametres2.xml")
                ds.WriteXml(fichier)

                Dim config As New FichierConfigWelvovo(fichier)

                Assert.Equal(Welvovo.Core.LoggingManager.eTypeSortieLogs.Console Or Welvovo.Core.LoggingManager.eTypeSortieLogs.File, config.SortiesLogs)
            End Using
        End Sub

    End Class

End Namespace
