Option Compare Text

Imports Rebex.Net
Imports System.IO
Imports System.Xml
Imports System.Runtime.InteropServices
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Net
Imports ZendaTro.Welvovo.Core
Imports ZendaTro.Welvovo.Core.Data
Imports ZendaTro.Welvovo.Logiciels
Imports ZendaTro.Welvovo.Core.Globals
Imports System.Configuration
Imports ZendaTro.Welvovo.Core.Utils

Partial Public Class DorvoTor
    ''' <summary>
    ''' Host names of the main, alternative and test download servers. They are compile-time
    ''' constants, so any assembly that reads them keeps the value it was built with until it is
    ''' rebuilt.
    ''' </summary>
    Public Const adresseServeurTL As String = "www.editeur-logiciels.example"
    Public Const adresseServeurTLAlternatif As String = "telechargements.editeur-logiciels.example"
    Public Const adresseServeurTLTests As String = "test.editeur-logiciels.example"

#Region "Propriétés publiques"
    Public Shared CmdArgs2 As String
    ''' <summary>
    ''' Name of the update list file. It is a shared field rather than a constant, so it can be
    ''' changed at run time.
    ''' </summary>
    Public Shared FichierXML As String = "maj.txt"
    Public Shared AbortMAJ As Boolean
    Public Shared myCredentialCache As System.Net.CredentialCache
    Public Shared thrMAJ As Threading.Thread
    Public Shared ServeurAlternatifActif As Boolean
    Public Shared ETAT_CONNEXION_INTERNET As eETAT_CONNEXION
    ''' <summary>
    ''' Starts unsignalled. Being an AutoResetEvent, each Set releases one waiting thread and then
    ''' resets by itself.
    ''' </summary>
    Public Shared EndThreadInternetEvent As New System.Threading.AutoResetEvent(False)
    Public Shared ObjestionBD As GestionBD
    Public Shared leCalculateur As ZendaTro.Dordabex.Calculateur
    ''' <summary>
    ''' Fixed absolute path with a trailing backslash, so file names can be appended to it directly.
    ''' </summary>
    Public Shared pathVODLocale As String = "C:\Welvovo\WELVOVO_VOD-LOCALE\"
#End Region

    ''' <summary>
    ''' Loaded from Parametres.xml by InitialiseVariablesGlobalesDLL. The three ConnexionBD
    ''' functions read their server, base and driver from it without a null check, so they must run
    ''' after that method has succeeded.
    ''' </summary>
    Public Shared ObjFichierConfig As FichierConfigWelvovo
    Public Shared ObjParametres As Parametres
    Public Shared ObjParametresClient As ParametresClient
    Public Shared ObjParametresEdition As ParametresEdition
    Public Shared ObjParametresXpeo As ParametresXpeo
    Public Shared objParametresOutilsDocs As ParametresOutilsDocs
    Public Shared objParametresDordabex As ParametresDordabex
    <CLSCompliant(False)> Public Shared WordSelection As Microsoft.Office.Interop.Word.Selection
    ''' <summary>
    ''' Client database handle, assigned only by ConnexionBD when a base opens. A failed attempt
    ''' leaves whatever handle was there before.
    ''' </summary>
    Public Shared ObjGestionBDClient As GestionBD
    ''' <summary>
    ''' Document database handle, assigned only by ConnexionBD3 when a base opens. A failed attempt
    ''' leaves the previous value untouched.
    ''' </summary>
    Public Shared ObjGestionBDDocs As GestionBD
    ''' <summary>
    ''' LanceApplication reads the login and password from this user, stamps a launch date on it and
    ''' saves it, so it must be set before any simulator is started.
    ''' </summary>
    Public Shared UtilisateurCourant As Utilisateur
    Public Shared ProfilCourant As Profil

    Public Shared ArretEnCours As Boolean
    Public Shared LogNoInternet As Integer
    Public Shared ENVIRONNEMENT_TSE As Boolean
    Public Shared PathApplicationExe As String

    ''' <summary>
    ''' Both folders are set by InitialiseVariablesGlobalesDLL under the local application data
    ''' folder, and both end with a backslash.
    ''' </summary>
    Public Shared PathRepertoireTemp As String
    Public Shared PathRepertoireLocal As String

    Public Shared PathApplicationData As String
    ''' <summary>
    ''' Set from the folder passed to InitialiseVariablesGlobalesDLL. "Parametres.xml" is appended
    ''' to it with nothing in between, so the value needs a trailing separator.
    ''' </summary>
    Public Shared PathParametres As String
    Private Shared _PathUserData As String

    Private Shared _PathApplicationMaj As String

    ''' <summary>
    ''' The stored path is rewritten on every read so that a per-user Documents path points into the
    ''' current user's own Documents folder. The setter stores the value unchanged.
    ''' </summary>
    Public Shared Property PathUserData As String
        Get
            ' The setter must have run first, because a Nothing value would throw on Contains.
            ' Contains and IndexOf are case-sensitive here, since Option Compare Text only affects
            ' the = and Like operators. The shared CommonDocuments folder is left as it is.
            If _PathUserData.Contains("Users") AndAlso _PathUserData.Contains("Documents") AndAlso _PathUserData <> System.Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments) Then
                ' The 9 skips the word "Documents" itself. For example, a stored
                ' "C:\Users\a\Documents\Welvovo\" read by user b becomes b's MyDocuments
                ' folder followed by "\Welvovo\".
                Return String.Format("{0}{1}", Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), _PathUserData.Substring(_PathUserData.IndexOf("Documents") + 9))
            End If
            Return _PathUserData
        End Get
        Set(ByVal value As String)
            _PathUserData = value
        End Set
    End Property

    Public Shared Property PathApplicationMaj() As String
        Get
            Return _PathApplicationMaj
        End Get
        Set(ByVal value As String)
            _PathApplicationMaj = value
        End Set
    End Property

    Public Shared VerifMAJFenetreVisible As Boolean = False

    ''' <summary>
    ''' Finds an entry by its code with a linear scan of a freshly built list and returns the first
    ''' match. With avecAnciensLogiciels, Sim2, Sim5, Sim7 and Sim8 come back in their older form.
    ''' </summary>
    Public Shared Function RetourneApplicationTorveren(ByVal code As eApplicationTorveren, Optional avecAnciensLogiciels As Boolean = False) As ApplicationsTorveren
        Dim lApplicationTorveren As ApplicationsTorveren
        Dim laListe As New ArrayList

        ' The list is rebuilt on every call, so each lookup gets the current development-mode
        ' setting and new copies of the entries.
        laListe = DorvoTor.ListeApplicationsTorveren(avecAnciensLogiciels)

        For Each lApp As ApplicationsTorveren In laListe
            If lApp.Code = code Then
                lApplicationTorveren = lApp
                Return lApplicationTorveren
            End If
        Next
        'On arrive ici c'est qu'on ne l'a pas trouvée
        ZendaTro.Welvovo.Core.LoggingManager.LogException(Nothing, "problème dans RetourneApplicationTorveren", ZendaTro.Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
        ' A missing code is only logged, never thrown. Callers receive the type's default value
        ' and must check for it themselves.
        lApplicationTorveren = Nothing
        Return lApplicationTorveren
    End Function

    ''' <summary>
    ''' Same lookup, matched on the display name. Under Option Compare Text the = comparison ignores
    ''' case, so "quiz" finds the "Quiz" entry.
    ''' </summary>
    Public Shared Function RetourneApplicationTorveren(nom As String, Optional avecAnciensLogiciels As Boolean = False) As ApplicationsTorveren
        Dim lApplicationTorveren As ApplicationsTorveren
        Dim laListe As New ArrayList

        laListe = DorvoTor.ListeApplicationsTorveren(avecAnciensLogiciels)

        For Each lApp As ApplicationsTorveren In laListe
            If lApp.Nom = nom Then
                lApplicationTorveren = lApp
                Return lApplicationTorveren
            End If
        Next
        'On arrive ici c'est qu'on ne l'a pas trouvée
        ZendaTro.Welvovo.Core.LoggingManager.LogException(Nothing, "problème dans RetourneApplicationTorveren", ZendaTro.Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
        lApplicationTorveren = Nothing
        Return lApplicationTorveren
    End Function

#Region " Les différentes applications Torveren "

    ''' <summary>
    ''' Builds the catalogue of launchable tools in a fixed order: development-mode entries, Quiz,
    ''' Sim1 to Sim8, then Prerequis and Kits. Each code appears once, and only Telechargement has
    ''' priority 1.
    ''' </summary>
    Public Shared Function ListeApplicationsTorveren(Optional avecAnciensLogiciels As Boolean = False) As System.Collections.ArrayList
        Dim resultat As New System.Collections.ArrayList
        Dim app As ApplicationsTorveren
        resultat.Clear()

        ' These four entries for the suite's own executables are added only in development mode,
        ' ahead of everything else.
        If VariablesConstantesOnyx.ModeDeveloppementOnyx Then
            ' The same app variable is filled in and added again and again. This works because
            ' each Add stores a copy. Every block sets all seven fields, since any field left
            ' unset would carry over from the previous entry.
            app.Code = eApplicationTorveren.Telechargement
            app.Nom = "Telechargement"
            app.Chemin = "\"
            app.NomExe = "Telechargement.exe"
            app.Priorite = 1
            app.BaseClient = String.Empty
            app.InfosCabinet = String.Empty
            resultat.Add(app)

            app.Code = eApplicationTorveren.TortaTix
            app.Nom = "TortaTix"
            app.Chemin = "\"
            app.NomExe = "TortaTix.exe"
            app.Priorite = 2
            app.BaseClient = String.Empty
            app.InfosCabinet = String.Empty
            resultat.Add(app)

            app.Code = eApplicationTorveren.Dordabex_Application
            app.Nom = "Dordabex_Application"
            app.Chemin = "\"
            app.NomExe = "Dordabex.exe"
            app.Priorite = 2
            app.BaseClient = String.Empty
            app.InfosCabinet = String.Empty
            resultat.Add(app)

            app.Code = eApplicationTorveren.GPS_Application
            app.Nom = "OutilsDocs_Application"
            app.Chemin = "\"
            app.NomExe = "GestionDoc.exe"
            app.Priorite = 2
            app.BaseClient = String.Empty
            app.InfosCabinet = String.Empty
            resultat.Add(app)
        End If

        ' From here on, every entry is always present whatever the mode. Sim1 to Sim8 each appear
        ' exactly once, whichever branch is taken.
        app.Code = eApplicationTorveren.Quiz
        app.Nom = "Quiz"
        app.Chemin = "Outils\Quizz\"
        app.NomExe = "quizz.mde"
        app.Priorite = 2
        app.BaseClient = String.Empty
        app.InfosCabinet = String.Empty
        resultat.Add(app)

        app.Code = eApplicationTorveren.Sim1
        app.Nom = "Simu 1 : Statut social du dirigeant"
        app.Chemin = String.Empty
        app.NomExe = "Dordabex.exe"
        app.Priorite = 2
        app.BaseClient = String.Empty
        app.InfosCabinet = String.Empty
        resultat.Add(app)

        ' Sim2, Sim5, Sim7 and Sim8 each come in two forms. With the flag, the entry is the older
        ' workbook or add-in under an Outils folder, with its client and firm files. Without it,
        ' the entry is Dordabex.exe with empty file names, like Sim1.
        If avecAnciensLogiciels Then
            app.Code = eApplicationTorveren.Sim2
            app.Nom = "Simu 2 : Stratégie retraite"
            app.Chemin = "Outils\bretraite\"
            app.NomExe = "Lanceret.xls"
            app.Priorite = 2
            app.BaseClient = "Retcl.xls"
            app.InfosCabinet = "Cab_Ret.xls"
            resultat.Add(app)
        Else
            app.Code = eApplicationTorveren.Sim2
            app.Nom = "Simu 2 : Stratégie retraite"
            app.Chemin = String.Empty
            app.NomExe = "Dordabex.exe"
            app.Priorite = 2
            app.BaseClient = String.Empty
            app.InfosCabinet = String.Empty
            resultat.Add(app)
        End If

        app.Code = eApplicationTorveren.Sim3
        app.Nom = "Simu 3 : Stratégie de rémunération du dirigeant"
        app.Chemin = String.Empty
        app.NomExe = "Dordabex.exe"
        app.Priorite = 2
        app.BaseClient = String.Empty
        app.InfosCabinet = String.Empty
        resultat.Add(app)

        ' Sim4 always keeps its add-in form with client and firm workbooks, whatever
        ' avecAnciensLogiciels is.
        app.Code = eApplicationTorveren.Sim4
        app.Nom = "Simu 4 : Statut social du conjoint"
        app.Chemin = "Outils\conjoint\"
        app.NomExe = "Conjoint.xla"
        app.Priorite = 2
        app.BaseClient = "CLCJT.XLS"
        app.InfosCabinet = "Cab_Cjt.xls"
        resultat.Add(app)

        If avecAnciensLogiciels Then
            app.Code = eApplicationTorveren.Sim5
            app.Nom = "Simu 5 : Epargne retraite entreprise"
            app.Chemin = "Outils\seretraite\"
            app.NomExe = "Strategie_Epargne_Retraite.xla"
            app.Priorite = 2
            app.BaseClient = "SER_Clients.XLS"
            app.InfosCabinet = "Cab_SER.xls"
            resultat.Add(app)
        Else
            app.Code = eApplicationTorveren.Sim5
            app.Nom = "Simu 5 : Epargne retraite entreprise"
            app.Chemin = String.Empty
            app.NomExe = "Dordabex.exe"
            app.Priorite = 2
            app.BaseClient = String.Empty
            app.InfosCabinet = String.Empty
            resultat.Add(app)
        End If

        app.Code = eApplicationTorveren.Sim6
        app.Nom = "Simu 6 : Bonus du dirigeant"
        app.Chemin = String.Empty
        app.NomExe = "Dordabex.exe"
        app.Priorite = 2
        app.BaseClient = String.Empty
        app.InfosCabinet = String.Empty
        resultat.Add(app)

        If avecAnciensLogiciels Then
            app.Code = eApplicationTorveren.Sim7
            app.Nom = "Simu 7 : Retraite Express"
            app.Chemin = "Outils\RetraiteExpress\"
            app.NomExe = "RetraiteExpress.xls"
            app.Priorite = 2
            app.BaseClient = "Retcl.xls"
            app.InfosCabinet = "Cab_Ret.xls"
            resultat.Add(app)
        Else
            app.Code = eApplicationTorveren.Sim7
            app.Nom = "Simu 7 : Retraite Express"
            app.Chemin = String.Empty
            app.NomExe = "Dordabex.exe"
            app.Priorite = 2
            app.BaseClient = String.Empty
            app.InfosCabinet = String.Empty
            resultat.Add(app)
        End If

        If avecAnciensLogiciels Then
            app.Code = eApplicationTorveren.Sim8
            app.Nom = "Simu 8 : Audit Prevoyance"
            app.Chemin = "Outils\AuditPrevoyance\"
            app.NomExe = "AccueilPrevoyance.xls"
            app.Priorite = 2
            app.BaseClient = "bd.xls"
            app.InfosCabinet = String.Empty
            resultat.Add(app)
        Else
            app.Code = eApplicationTorveren.Sim8
            app.Nom = "Simu 8 : Audit Prevoyance"
            app.Chemin = String.Empty
            app.NomExe = "Dordabex.exe"
            app.Priorite = 2
            app.BaseClient = String.Empty
            app.InfosCabinet = String.Empty
            resultat.Add(app)
        End If

        ' Prerequis and Kits have no executable, only a folder under Outils, which RetourneChemin
        ' maps onto the Dordabex folder.
        app.Code = eApplicationTorveren.Prerequis
        app.Nom = "Prerequis"
        app.Chemin = "Outils\Prerequis\"
        app.NomExe = String.Empty
        app.Priorite = 2
        app.BaseClient = String.Empty
        app.InfosCabinet = String.Empty
        resultat.Add(app)

        app.Code = eApplicationTorveren.Kits
        app.Nom = "Kits de commercialisation"
        app.Chemin = "Outils\Kits\"
        app.NomExe = String.Empty
        app.Priorite = 2
        app.BaseClient = String.Empty
        app.InfosCabinet = String.Empty
        resultat.Add(app)

        Return resultat
    End Function
#End Region

    ''' <summary>
    ''' Turns a destination name or a relative tool folder into an absolute path. Unknown input is
    ''' returned unchanged, and an empty string means an error was logged.
    ''' </summary>
    Public Shared Function RetourneChemin(ByVal Chemin As String) As String

        Try
            ' Enum names are compared after UCase, so "local_xpeo_donnees" matches too. The Xpeo,
            ' Opale and Dordabex data folders sit under PathApplicationData, which must end with a
            ' separator. StartsWith("Outils\") is case-sensitive, and the 7 characters of
            ' "Outils\" are replaced by CheminDordabex. For example, "Outils\Quizz\" becomes
            ' CheminDordabex followed by "Quizz\".
            If UCase(Chemin) = UCase(eDestination.LOCAL_XPEO_DONNEES.ToString) Then
                'Xpeo donnees
                Return String.Format("{0}Xpeo\Donnees\", PathApplicationData)
            ElseIf UCase(Chemin) = UCase(eDestination.LOCAL_DOCS_DONNEES.ToString) Then
                'Documents donnees
                Return String.Format("{0}Opale\Donnees\", PathApplicationData)
            ElseIf UCase(Chemin) = UCase(eDestination.LOCAL_DORDABEX_DONNEES.ToString) Then
                'Dordabex donnees
                Return String.Format("{0}Dordabex\Donnees\", PathApplicationData)
            ElseIf Chemin.StartsWith("Outils\") Then
                'Dordabex
                Return String.Format("{0}{1}", DorvoTor.ObjParametresClient.CheminDordabex, Chemin.Substring(7))
            Else
                'On arrive on ne sait comment ici ... donc tout retourner
                Return Chemin
            End If
        Catch ex As Exception
            ' Reached, for example, when Chemin is Nothing or ObjParametresClient has not been
            ' set. The exception is only logged.
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "DorvoTor.RetourneChemin", ZendaTro.Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
        End Try

        ' Only reached after an exception, since every branch above returns.
        Return String.Empty 'Erreur
    End Function

    ''' <summary>
    ''' Starts Dordabex.exe for the simulator given by its code. It then records the launch time on
    ''' the current user and saves the user. Errors are shown to the user and logged, not thrown.
    ''' </summary>
    Public Shared Sub LanceApplication(ByVal nom As eApplicationTorveren, Optional ByVal EtudeFlash As String = "")
        'Fonction déplacée dans DorvoTor
        Dim leLogiciel As ApplicationsTorveren

        Try
            leLogiciel = DorvoTor.RetourneApplicationTorveren(nom, True)
            If nom = eApplicationTorveren.Sim1 Then
                ' Each simulator that takes a study has its own default: CHOIX_DU_STATUT here,
                ' then OPTIMUM, ERE, BONUS and AUDIT_PREVOYANCE. A value given by the caller
                ' replaces the default.
                If String.IsNullOrEmpty(EtudeFlash) Then EtudeFlash = "CHOIX_DU_STATUT"
                ' The command line is "1", the Dordabex number, the login in double quotes so
                ' spaces survive, the password, then the study. For Sim3 with no study given, this
                ' ends in "... Dordabex3 "login" password OPTIMUM".
                Process.Start("Dordabex.exe", String.Concat("1 Dordabex1 ", Chr(34), UtilisateurCourant.Login, Chr(34), " ", UtilisateurCourant.Mdp, " ", EtudeFlash))
                UtilisateurCourant.DateLogiciel01 = Now
            ElseIf nom = eApplicationTorveren.Sim2 Then
                ' Sim2, and Sim7 below, always drop any study passed in. The command line then
                ' ends with a space after the password.
                If Not String.IsNullOrEmpty(EtudeFlash) Then EtudeFlash = String.Empty
                Process.Start("Dordabex.exe", String.Concat("1 Dordabex2 ", Chr(34), UtilisateurCourant.Login, Chr(34), " ", UtilisateurCourant.Mdp, " ", EtudeFlash))
                UtilisateurCourant.DateLogiciel02 = Now
            ElseIf nom = eApplicationTorveren.Sim3 Then
                If String.IsNullOrEmpty(EtudeFlash) Then EtudeFlash = "OPTIMUM"
                Process.Start("Dordabex.exe", String.Concat("1 Dordabex3 ", Chr(34), UtilisateurCourant.Login, Chr(34), " ", UtilisateurCourant.Mdp, " ", EtudeFlash))
                UtilisateurCourant.DateLogiciel03 = Now
            ElseIf nom = eApplicationTorveren.Sim4 Then
                ' Sim4 passes no study argument at all, and EtudeFlash is ignored.
                Process.Start("Dordabex.exe", String.Concat("1 Dordabex4 ", Chr(34), UtilisateurCourant.Login, Chr(34), " ", UtilisateurCourant.Mdp))
                UtilisateurCourant.DateLogiciel04 = Now
            ElseIf nom = eApplicationTorveren.Sim5 Then
                If String.IsNullOrEmpty(EtudeFlash) Then EtudeFlash = "ERE"
                Process.Start("Dordabex.exe", String.Concat("1 Dordabex5 ", Chr(34), UtilisateurCourant.Login, Chr(34), " ", UtilisateurCourant.Mdp, " ", EtudeFlash))
                UtilisateurCourant.DateLogiciel05 = Now
            ElseIf nom = eApplicationTorveren.Sim6 Then
                If String.IsNullOrEmpty(EtudeFlash) Then EtudeFlash = "BONUS"
                Process.Start("Dordabex.exe", String.Concat("1 Dordabex6 ", Chr(34), UtilisateurCourant.Login, Chr(34), " ", UtilisateurCourant.Mdp, " ", EtudeFlash))
                UtilisateurCourant.DateLogiciel06 = Now
            ElseIf nom = eApplicationTorveren.Sim7 Then
                If Not String.IsNullOrEmpty(EtudeFlash) Then EtudeFlash = String.Empty
                Process.Start("Dordabex.exe", String.Concat("1 Dordabex7 ", Chr(34), UtilisateurCourant.Login, Chr(34), " ", UtilisateurCourant.Mdp, " ", EtudeFlash))
                UtilisateurCourant.DateLogiciel07 = Now
            ElseIf nom = eApplicationTorveren.Sim8 Then
                If String.IsNullOrEmpty(EtudeFlash) Then EtudeFlash = "AUDIT_PREVOYANCE"
                Process.Start("Dordabex.exe", String.Concat("1 Dordabex8 ", Chr(34), UtilisateurCourant.Login, Chr(34), " ", UtilisateurCourant.Mdp, " ", EtudeFlash))
                UtilisateurCourant.DateLogiciel08 = Now
            Else
                ' An unknown code only shows an error box. The user is still saved below, with no
                ' launch date changed.
                MessageBox.Show("Le logiciel que vous tentez d'ouvrir semble inconnu. Merci de contacter l'assistance technique Welvovo.", "Logiciel inconnu", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            ' Runs after every branch, so each launch date set above is saved right away.
            UtilisateurCourant.Update()
        Catch ex As Exception

            ' The message is shown to the user and also logged. Execution then returns normally to
            ' the caller.
            Communs.MessageBoxONYX(ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "DorvoTor.LanceApplication", ZendaTro.Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
    End Sub

#Region "Variables globales"
    ''' <summary>
    ''' Must run before the rest of the library is used. It creates the local and temp folders,
    ''' records the parameters folder, loads Parametres.xml into ObjFichierConfig, starts the log
    ''' listeners and detects a terminal server session. Any other failure is only logged, so
    ''' callers should check ObjFichierConfig afterwards.
    ''' </summary>
    Public Shared Sub InitialiseVariablesGlobalesDLL(ByVal folderParametres As String)
        Dim pathFichierParametres As String
        Try
            'Répertoires Welvovo dans LocalApplicationData
            Try
                ' Creates %LOCALAPPDATA%\Welvovo\ if it is missing. The temp folder below
                ' lives inside it, so this one must come first.
                PathRepertoireLocal = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Welvovo\"
                If Not Directory.Exists(PathRepertoireLocal) Then Directory.CreateDirectory(PathRepertoireLocal)
            Catch ex3 As UnauthorizedAccessException
                MessageBox.Show(String.Format("InitialiseVariablesGlobalesDLL (création répertoire Welvovo local) : {0}{1}{1}{2}", PathRepertoireLocal, Environment.NewLine, ex3.ToString), _
                                "Erreur lors de la création du répertoire Welvovo local", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' Application.Exit asks the message loops to close and then returns, so the rest
                ' of this method still runs.
                Application.Exit()
            End Try
            Try
                PathRepertoireTemp = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Welvovo\Temp\"
                If Not Directory.Exists(PathRepertoireTemp) Then Directory.CreateDirectory(PathRepertoireTemp)
            Catch ex3 As UnauthorizedAccessException
                MessageBox.Show(String.Format("InitialiseVariablesGlobalesDLL (création répertoire Temp) : {0}{1}{1}{2}", PathRepertoireTemp, Environment.NewLine, ex3.ToString), _
                                "Erreur lors de la création du répertoire Temp", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Application.Exit()
            End Try

            'Check the path
            If (Not String.IsNullOrEmpty(folderParametres)) Then
                ' The folder is stored as given, so it needs a trailing separator for the file
                ' name appended below.
                DorvoTor.PathParametres = folderParametres
            Else
                ' Caught by the outer handler and only logged. ObjFichierConfig then stays unset,
                ' and the terminal server flag is not updated.
                Throw New ArgumentException("chemin du fichier de configuration manquant. ", "pathFichierParametres")
            End If

            ' For example, "C:\Welvovo\Config\" gives
            ' "C:\Welvovo\Config\Parametres.xml".
            pathFichierParametres = String.Format("{0}Parametres.xml", DorvoTor.PathParametres)
            If File.Exists(pathFichierParametres) Then
                DorvoTor.ObjFichierConfig = New FichierConfigWelvovo(pathFichierParametres)
                ' Log listeners are set up only once the configuration file has been loaded. If
                ' the file is missing, they are never initialised.
                ZendaTro.Welvovo.Core.LoggingManager.InitialiserListeners()
            Else
                MessageBox.Show(String.Format("Le fichier de configuration 'parametres.xml' est introuvable à l'emplacement prévu : {0}. L'application va être fermée.", PathParametres), "Fichier de configuration parametres.xml introuvable", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' The message shows the folder, not the full file path. Exit returns, so the lines
                ' below still run.
                Application.Exit()
            End If

            ' Recorded for other code to test. The stop flag is reset only when everything above
            ' ran without an exception.
            DorvoTor.ENVIRONNEMENT_TSE = SystemInformation.TerminalServerSession
            DorvoTor.ArretEnCours = False
        Catch ex As Exception
            ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "InitialiseVariablesGlobalesDLL", ZendaTro.Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
    End Sub
#End Region

#Region " Accès base de données "

    ''' <summary>
    ''' Opens the client database described by the configuration and keeps it in ObjGestionBDClient.
    ''' It returns True only if the base opened. SQL Server uses the configured user and password,
    ''' while Access uses a password fixed in this method.
    ''' </summary>
    Public Shared Function ConnexionBD() As Boolean

        Dim BaseOK As Boolean
        Dim resultatBase As GestionBD
        Dim pilote As VariablesConstantesOnyx.etypeBaseDonnees
        Dim nomserveur As String = String.Empty
        Dim user As String = String.Empty
        Dim mdp As String = String.Empty
        Dim nombase As String = String.Empty

        ' These reads throw if InitialiseVariablesGlobalesDLL did not load the configuration. No
        ' handler here catches that, so the exception reaches the caller.
        nomserveur = DorvoTor.ObjFichierConfig.BDServeur
        user = DorvoTor.ObjFichierConfig.BDUtilisateur
        mdp = DorvoTor.ObjFichierConfig.BDMotDePasse
        nombase = DorvoTor.ObjFichierConfig.BDNomBase
        pilote = DorvoTor.ObjFichierConfig.BDPilote
        Select Case pilote
            Case VariablesConstantesOnyx.etypeBaseDonnees.SQLSERVER
                resultatBase = New GestionBDSqlServer(nomserveur, nombase, user, mdp)
                If resultatBase.OuvreBDD() Then
                    DorvoTor.ObjGestionBDClient = resultatBase
                    BaseOK = True
                Else
                    BaseOK = False
                End If
            Case VariablesConstantesOnyx.etypeBaseDonnees.ACCESS
                Try
                    ' For Access, BDServeur holds the folder and BDNomBase the file name, so a
                    ' separator is added before joining them.
                    If Not nomserveur.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
                        nomserveur = nomserveur & System.IO.Path.DirectorySeparatorChar
                    End If
                    ' The database file's attributes are reset to Normal, clearing read-only among
                    ' others, before it is opened. A failure, such as a missing file, is only
                    ' logged, and the open is still attempted.
                    File.SetAttributes(nomserveur & nombase, FileAttributes.Normal)
                Catch ex As Exception
                    ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "DorvoTor.connexionBD (ACCESS)", ZendaTro.Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
                End Try
                ' For Access, the configured password is replaced by this fixed value.
                mdp = "MOT_DE_PASSE_BD_ACCESS"
                resultatBase = New GestionBDAccess(nomserveur, nombase, mdp)
                If resultatBase.OuvreBDD() Then
                    DorvoTor.ObjGestionBDClient = resultatBase
                    BaseOK = True
                Else
                    BaseOK = False
                End If
            ' Any other driver value fails at once, without touching the stored handle.
            Case Else
                Return False
        End Select
        ' BaseOK is only set inside the two handled cases, so this just returns the result of
        ' OuvreBDD.
        If BaseOK Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Opens the second configured base and stores it in VariablesConstantesOnyx.ObjGestionBD. It
    ''' follows the same steps as ConnexionBD, but reads BDServeur2 and BDNomBase2.
    ''' </summary>
    Public Shared Function ConnexionBD2() As Boolean

        Dim BaseOK As Boolean
        Dim resultatBase As GestionBD
        Dim pilote As VariablesConstantesOnyx.etypeBaseDonnees
        Dim nomserveur As String
        Dim user As String = String.Empty
        Dim mdp As String
        Dim nombase As String

        nomserveur = DorvoTor.ObjFichierConfig.BDServeur2
        nombase = DorvoTor.ObjFichierConfig.BDNomBase2
        user = String.Empty
        ' Unlike ConnexionBD, no user or password is read from the configuration. Both drivers get
        ' an empty user and the fixed password.
        mdp = "MOT_DE_PASSE_BD_ACCESS"

        ' All three connection functions share the single BDPilote setting, so every base uses the
        ' same driver.
        pilote = DorvoTor.ObjFichierConfig.BDPilote
        Select Case pilote
            Case VariablesConstantesOnyx.etypeBaseDonnees.SQLSERVER
                resultatBase = New GestionBDSqlServer(nomserveur, nombase, user, mdp)
                If resultatBase.OuvreBDD() Then
                    VariablesConstantesOnyx.ObjGestionBD = resultatBase
                    BaseOK = True
                Else
                    BaseOK = False
                End If
            Case VariablesConstantesOnyx.etypeBaseDonnees.ACCESS
                Try
                    If Not nomserveur.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
                        nomserveur = nomserveur & System.IO.Path.DirectorySeparatorChar
                    End If
                    File.SetAttributes(nomserveur & nombase, FileAttributes.Normal)
                Catch ex As Exception
                    ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "DorvoTor.connexionBD2 (ACCESS)", ZendaTro.Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
                End Try
                resultatBase = New GestionBDAccess(nomserveur, nombase, mdp)
                If resultatBase.OuvreBDD() Then
                    VariablesConstantesOnyx.ObjGestionBD = resultatBase
                    BaseOK = True
                Else
                    BaseOK = False
                End If
            Case Else
                Return False
        End Select
        If BaseOK Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Opens the document database from BDServeur3 and BDNomBase3 and keeps it in ObjGestionBDDocs.
    ''' It uses the same driver choice, attribute reset and fixed password as ConnexionBD2.
    ''' </summary>
    Public Shared Function ConnexionBD3() As Boolean

        Dim BaseOK As Boolean
        Dim resultatBase As GestionBD
        Dim pilote As VariablesConstantesOnyx.etypeBaseDonnees
        Dim nomserveur As String
        Dim user As String = String.Empty
        Dim mdp As String
        Dim nombase As String

        nomserveur = DorvoTor.ObjFichierConfig.BDServeur3
        nombase = DorvoTor.ObjFichierConfig.BDNomBase3
        user = String.Empty
        mdp = "MOT_DE_PASSE_BD_ACCESS"

        pilote = DorvoTor.ObjFichierConfig.BDPilote
        Select Case pilote
            Case VariablesConstantesOnyx.etypeBaseDonnees.SQLSERVER
                resultatBase = New GestionBDSqlServer(nomserveur, nombase, user, mdp)
                If resultatBase.OuvreBDD() Then
                    ' Assigned only on a successful open. A failure returns False and leaves any
                    ' earlier document handle in place.
                    DorvoTor.ObjGestionBDDocs = resultatBase
                    BaseOK = True
                Else
                    BaseOK = False
                End If
            Case VariablesConstantesOnyx.etypeBaseDonnees.ACCESS
                Try
                    If Not nomserveur.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
                        nomserveur = nomserveur & System.IO.Path.DirectorySeparatorChar
                    End If
                    File.SetAttributes(nomserveur & nombase, FileAttributes.Normal)
                Catch ex As Exception
                    ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "DorvoTor.connexionBD3 (ACCESS)", ZendaTro.Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
                End Try
                resultatBase = New GestionBDAccess(nomserveur, nombase, mdp)
                If resultatBase.OuvreBDD() Then
                    DorvoTor.ObjGestionBDDocs = resultatBase
                    BaseOK = True
                Else
                    BaseOK = False
                End If
            Case Else
                Return False
        End Select
        If BaseOK Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region

End Class
