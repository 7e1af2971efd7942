Imports System.IO
Imports System.Xml.Linq

Namespace Database

    ''' <summary>
    ''' Starts the SQL Server stand-in on new copies of the client and reference databases (the scripts of
    ''' 004_ZendaTro/sql), writes a Parametres.xml pointing at it from the sample one, and connects ZendaTro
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
            Dim racine As String = AppDomain.CurrentDomain.BaseDirectory
            While Not Directory.Exists(Path.Combine(racine, "stubs", "SqlServer"))
                racine = Path.GetDirectoryName(racine.TrimEnd(Path.DirectorySeparatorChar))
            End While
            Dim sql As String = Path.Combine(racine, "004_ZendaTro", "sql")
            Dossier = Path.Combine(Path.GetTempPath(), "zendatro-bd-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(Dossier)

            Dim xml As XDocument = XDocument.Load(Path.Combine(sql, "Parametres.xml"))
            Dim ns As XNamespace = xml.Root.Name.Namespace
            Dim bd As XElement = xml.Root.Element(ns + "ParametresBD")
            bd.Element(ns + "BDServeur").Value = "127.0.0.1," & Port
            bd.Element(ns + "BDServeur2").Value = "127.0.0.1," & Port
            bd.Element(ns + "BDServeur3").Value = "127.0.0.1," & Port
            For Each chemin As String In {"PathApplicationExe", "PathApplicationData", "PathApplicationMaj", "PathUserData"}
                bd.Add(New XElement(ns + chemin, Dossier & Path.DirectorySeparatorChar))
            Next
            xml.Save(Path.Combine(Dossier, "Parametres.xml"))

            Dim info As New ProcessStartInfo("mono", String.Format("""{0}"" {1} ""{2}"" ""WelvovoClient={3}"" ""Dordabex={4}""",
                Path.Combine(racine, "stubs", "SqlServer", "bin", "Debug", "SqlServer.exe"), Port, Path.Combine(Dossier, "donnees"),
                Path.Combine(sql, "client.sql"), Path.Combine(sql, "reference.sql")))
            info.UseShellExecute = False
            info.RedirectStandardOutput = True
            _serveur = Process.Start(info)
            Dim ligne As String = _serveur.StandardOutput.ReadLine()
            If ligne Is Nothing OrElse Not ligne.StartsWith("Listening") Then
                Throw New InvalidOperationException("Le serveur SQL de remplacement n'a pas démarré.")
            End If

            DorvoTor.InitialiseVariablesGlobalesDLL(Dossier & Path.DirectorySeparatorChar)
            ConnexionClient = DorvoTor.ConnexionBD()
            ConnexionReference = DorvoTor.ConnexionBD2()
            VersionAvantMiseAJour = DorvoTor.RetourneNumeroVersionBase()
            DorvoTor.MiseAJourBaseClient()
            ' As the programs do once the adviser is found: what is saved records who did it.
            DorvoTor.UtilisateurCourant = CType(Utilisateur.ListeUtilisateur("conseil", Nothing, Nothing, Nothing, False, Nothing, Nothing, DorvoTor.ObjGestionBDClient)(0), Utilisateur)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If DorvoTor.ObjGestionBDClient IsNot Nothing Then DorvoTor.ObjGestionBDClient.FermeBDD()
            If VariablesConstantesOnyx.ObjGestionBD IsNot Nothing Then VariablesConstantesOnyx.ObjGestionBD.FermeBDD()
            If Not _serveur.HasExited Then _serveur.Kill()
            _serveur.WaitForExit()
            Directory.Delete(Dossier, True)
        End Sub
    End Class

End Namespace
