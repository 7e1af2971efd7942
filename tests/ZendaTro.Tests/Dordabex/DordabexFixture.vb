Imports System.IO
Imports System.Xml.Linq
Imports Xunit
Imports Programme = Dordabex
Imports Commun = Dordabex.Communs.Communs

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Namespace DordabexTests

    ''' <summary>
    ''' Starts the SQL Server stand-in on new copies of the client and reference databases (the scripts
    ''' of 004_ZendaTro/sql), writes Dordabex's Parametres.xml pointing at it in a new folder, points Dordabex's PathParametres
    ''' setting at its folder and runs Dordabex's own start for tool Dordabex5 and user "conseil":
    ''' InitDordabex, MiseAJourBaseClient, the user lookup and ChargeLogicielV2.
    ''' </summary>
    Public Class DordabexFixture
        Implements IDisposable

        Public Const Port As Integer = 14338
        Public Const Outil As String = "Dordabex5"
        Public Const Login As String = "conseil"
        Public ReadOnly Dossier As String
        Public ReadOnly InitOk As Boolean
        Public ReadOnly Utilisateurs As ArrayList
        Public ReadOnly LogicielCharge As Boolean
        Private ReadOnly _serveur As Process

        Public Sub New()
            Dim racine As String = AppDomain.CurrentDomain.BaseDirectory
            While Not Directory.Exists(Path.Combine(racine, "stubs", "SqlServer"))
                racine = Path.GetDirectoryName(racine.TrimEnd(Path.DirectorySeparatorChar))
            End While
            Dim sql As String = Path.Combine(racine, "004_ZendaTro", "sql")
            Dossier = Path.Combine(Path.GetTempPath(), "dordabex-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(Dossier)

            ' Dordabex's own Parametres.xml: PathApplicationData stays empty, since InitDordabex puts it in
            ' front of the server name.
            Dim xml As XDocument = XDocument.Load(Path.Combine(racine, "007_Dordabex", "config", "Parametres.xml"))
            Dim ns As XNamespace = xml.Root.Name.Namespace
            Dim bd As XElement = xml.Root.Element(ns + "ParametresBD")
            bd.Element(ns + "BDServeur").Value = "127.0.0.1," & Port
            bd.Element(ns + "BDServeur2").Value = "127.0.0.1," & Port
            For Each chemin As String In {"PathApplicationExe", "PathApplicationMaj", "PathUserData"}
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

            ' PathParametres is an application setting of Dordabex (read-only for its code): the test
            ' puts the folder in the settings object, as the program's .config file does.
            Dim reglages As Object = GetType(Programme.Start).Assembly.GetType("Dordabex.My.MySettings").GetProperty("Default").GetValue(Nothing)
            CType(reglages, System.Configuration.ApplicationSettingsBase)("PathParametres") = Dossier & Path.DirectorySeparatorChar

            ' What Start.Main does for "1 Dordabex5 conseil <mot de passe>", up to the main window.
            Commun.TypeLogiciel = Commun.ETypeLogiciel.Dordabex
            Commun.CodeOutilEnCours = Outil
            Commun.monCalculateur = New ZendaTro.Dordabex.CalculateurGenerique(False, Outil)
            InitOk = Commun.InitDordabex()
            ZendaTro.DorvoTor.MiseAJourBaseClient()
            Utilisateurs = ZendaTro.Utilisateur.ListeUtilisateur(Login, Nothing, Nothing, Nothing, False, Nothing, Nothing, ZendaTro.DorvoTor.ObjGestionBDClient)
            If Utilisateurs.Count > 0 Then ZendaTro.DorvoTor.UtilisateurCourant = CType(Utilisateurs(0), ZendaTro.Utilisateur)
            Commun.Lecteur = New Programme.LecteurScenario
            LogicielCharge = Commun.Lecteur.ChargeLogicielV2({"1", Outil, Login, "secret"})
            ' The main window's Load then loads the calculator's reference data (questions, rubriques).
            Commun.monCalculateur.ChargeDonnees()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If ZendaTro.DorvoTor.ObjGestionBDClient IsNot Nothing Then ZendaTro.DorvoTor.ObjGestionBDClient.FermeBDD()
            If ZendaTro.VariablesConstantesOnyx.ObjGestionBD IsNot Nothing Then ZendaTro.VariablesConstantesOnyx.ObjGestionBD.FermeBDD()
            If Not _serveur.HasExited Then _serveur.Kill()
            _serveur.WaitForExit()
        End Sub
    End Class

    ' Dordabex and ZendaTro keep their state in shared fields (DorvoTor, Communs): the test classes run one after the other.
    <CollectionDefinition("Dordabex")>
    Public Class DordabexCollection
        Implements ICollectionFixture(Of DordabexFixture)
    End Class

End Namespace
