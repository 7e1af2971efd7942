Imports System.IO
Imports System.Xml.Linq

Namespace Database

    ''' <summary>
    ''' Starts the SQL Server stand-in on new copies of the client and reference databases (the scripts of
    ''' src/ZendaTro/sql), writes a Parametres.xml pointing at it from the sample one, and connects ZendaTro
    ''' the way a program does: InitialiseVariablesGlobalesDLL, ConnexionBD, ConnexionBD2, MiseAJourBaseClient, then the adviser.
    ''' </summary>
    Public Class BaseDeDonneesFixture
        Implements IDisposable

        Public Const Port As Integer = 14339
        Public ReadOnly Dossier As String
        Public ReadOnly ConnexionClient As Boolean
        Public ReadOnly ConnexionReference As Boolean
        Public ReadOnly VersionAvantMiseAJour As String
        Private ReadOnly _serveur As Process

        Public Sub New()
            Dossier = ServeurSql.NouveauDossier("zendatro-bd-")
            ServeurSql.EcrireParametres(Path.Combine(ServeurSql.Racine, "src", "ZendaTro", "sql", "Parametres.xml"), Dossier, Port,
                {"BDServeur", "BDServeur2", "BDServeur3"}, {"PathApplicationExe", "PathApplicationData", "PathApplicationMaj", "PathUserData"})
            _serveur = ServeurSql.Demarrer(Port, Dossier)

            DorvoTor.InitialiseVariablesGlobalesDLL(Dossier & Path.DirectorySeparatorChar)
            ConnexionClient = DorvoTor.ConnexionBD()
            ConnexionReference = DorvoTor.ConnexionBD2()
            VersionAvantMiseAJour = DorvoTor.RetourneNumeroVersionBase()
            DorvoTor.MiseAJourBaseClient()
            ' As the programs do once the adviser is found: what is saved records who did it.
            DorvoTor.UtilisateurCourant = CType(Utilisateur.ListeUtilisateur("conseil", Nothing, Nothing, Nothing, False, Nothing, Nothing, DorvoTor.ObjGestionBDClient)(0), Utilisateur)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ServeurSql.Arreter(_serveur)
            Directory.Delete(Dossier, True)
        End Sub
    End Class

    ''' <summary>The SQL Server stand-in on new copies of the databases of src/ZendaTro/sql, for the fixtures.</summary>
    Friend Module ServeurSql

        ''' <summary>The repository folder, found above the test binaries.</summary>
        Friend Function Racine() As String
            Dim dossier As String = AppDomain.CurrentDomain.BaseDirectory
            While Not Directory.Exists(Path.Combine(dossier, "stubs", "SqlServer"))
                dossier = Path.GetDirectoryName(dossier.TrimEnd(Path.DirectorySeparatorChar))
            End While
            Return dossier
        End Function

        Friend Function NouveauDossier(prefixe As String) As String
            Dim dossier As String = Path.Combine(Path.GetTempPath(), prefixe & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dossier)
            Return dossier
        End Function

        ''' <summary>Writes a copy of the Parametres.xml modele in dossier, its servers pointing at the stand-in, its paths at dossier.</summary>
        Friend Sub EcrireParametres(modele As String, dossier As String, port As Integer, serveurs As String(), chemins As String())
            Dim xml As XDocument = XDocument.Load(modele)
            Dim ns As XNamespace = xml.Root.Name.Namespace
            Dim bd As XElement = xml.Root.Element(ns + "ParametresBD")
            For Each serveur As String In serveurs
                bd.Element(ns + serveur).Value = "127.0.0.1," & port
            Next
            For Each chemin As String In chemins
                bd.Add(New XElement(ns + chemin, dossier & Path.DirectorySeparatorChar))
            Next
            xml.Save(Path.Combine(dossier, "Parametres.xml"))
        End Sub

        Friend Function Demarrer(port As Integer, dossier As String) As Process
            Dim sql As String = Path.Combine(Racine(), "src", "ZendaTro", "sql")
            Return Lancer("SqlServer", String.Format("{0} ""{1}"" ""WelvovoClient={2}"" ""Dordabex={3}""",
                port, Path.Combine(dossier, "donnees"), Path.Combine(sql, "client.sql"), Path.Combine(sql, "reference.sql")))
        End Function

        ''' <summary>Starts the server stubs/nom (built with the tests) and waits until it listens.</summary>
        Friend Function Lancer(nom As String, arguments As String) As Process
            Dim info As New ProcessStartInfo("mono", String.Format("""{0}"" {1}", Path.Combine(Racine(), "stubs", nom, "bin", "Debug", nom & ".exe"), arguments))
            info.UseShellExecute = False
            info.RedirectStandardOutput = True
            Dim serveur As Process = Process.Start(info)
            Dim ligne As String = serveur.StandardOutput.ReadLine()
            If ligne Is Nothing OrElse Not ligne.StartsWith("Listening") Then
                Throw New InvalidOperationException("Le serveur de remplacement " & nom & " n'a pas démarré.")
            End If
            Return serveur
        End Function

        ''' <summary>Closes ZendaTro's connections, then the server.</summary>
        Friend Sub Arreter(serveur As Process)
            If DorvoTor.ObjGestionBDClient IsNot Nothing Then DorvoTor.ObjGestionBDClient.FermeBDD()
            If VariablesConstantesOnyx.ObjGestionBD IsNot Nothing Then VariablesConstantesOnyx.ObjGestionBD.FermeBDD()
            If Not serveur.HasExited Then serveur.Kill()
            serveur.WaitForExit()
        End Sub

    End Module

End Namespace
