Imports System.IO
Imports ZendaTro.Welvovo.Core

''' <summary>
''' Backup and restore of the client data: the folder holding the client database is zipped into
''' ParametresClient.SauvegardeChemin, with SauvegardeMotDePasse when one is set. Each function
''' returns an empty string on success, the message to show otherwise. As in the program's own copy
''' before an import, only an Access database (a folder of files) is backed up: other database
''' types get none, and no restore.
''' </summary>
Public NotInheritable Class SauvegardeDonnees

    Private Const PREFIXE As String = "Sauvegarde_"
    Private Const BASE_NON_ACCESS As String = " n'est possible que pour une base de données Access : la base de ce poste est sur le serveur "

    ''' <summary>The message that the operation cannot be made, when the client database is no Access folder.</summary>
    Private Shared Function BaseNonSauvegardable(ByVal operation As String) As String
        If DorvoTor.ObjFichierConfig.BDPilote = VariablesConstantesOnyx.etypeBaseDonnees.ACCESS Then Return String.Empty
        Return operation & BASE_NON_ACCESS & DorvoTor.ObjFichierConfig.BDServeur & "."
    End Function

    ''' <summary>Folder of the client database named by Parametres.xml.</summary>
    Private Shared Function DossierDonnees() As String
        Return DorvoTor.RenvoiCheminBase(DorvoTor.ObjFichierConfig.BDServeur)
    End Function

    Public Shared Function Sauvegarder() As String
        Try
            Dim message As String = BaseNonSauvegardable("La sauvegarde des données")
            If message <> String.Empty Then Return message
            Dim dossierCible As String = DorvoTor.ObjParametresClient.SauvegardeChemin
            If String.IsNullOrEmpty(dossierCible) Then Return "Aucun dossier de sauvegarde n'est défini."
            If Not Directory.Exists(dossierCible) Then Return "Le dossier de sauvegarde n'existe pas : " & dossierCible
            Dim fichier As String = Path.Combine(dossierCible, String.Format("{0}{1:yyyyMMdd_HHmmss}.zip", PREFIXE, Now))
            If ZipUnzip.ZipDirectory(DossierDonnees(), fichier, Nothing, DorvoTor.ObjParametresClient.SauvegardeMotDePasse, Nothing, Nothing) Then
                Return String.Empty
            End If
            Return "La sauvegarde des données a échoué."
        Catch ex As Exception
            LoggingManager.LogException(ex, "SauvegardeDonnees.Sauvegarder", LoggingManager.eTypeLogApplication.Log_Seul)
            Return "La sauvegarde des données a échoué : " & ex.Message
        End Try
    End Function

    ''' <summary>Backup at start or exit: a failure is only logged.</summary>
    Public Shared Sub SauvegarderSilencieusement()
        Dim message As String = Sauvegarder()
        If Not String.IsNullOrEmpty(message) Then LoggingManager.LogException(Nothing, message, LoggingManager.eTypeLogApplication.Log_Seul)
    End Sub

    ''' <summary>Whether the current Windows user is an administrator; logged when not.</summary>
    Public Shared Function TesterDroitsAdmin() As Boolean
        Dim admin As Boolean = False
        Try
            Dim principal As New System.Security.Principal.WindowsPrincipal(System.Security.Principal.WindowsIdentity.GetCurrent())
            admin = principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator)
        Catch ex As Exception
            LoggingManager.LogException(ex, "SauvegardeDonnees.TesterDroitsAdmin", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
        If Not admin Then LoggingManager.LogException(Nothing, "SauvegardeDonnees : l'utilisateur n'a pas les droits d'administrateur.", LoggingManager.eTypeLogApplication.Log_Seul)
        Return admin
    End Function

    ''' <summary>
    ''' Restores the most recent backup of dossierSauvegarde (or the zip file it names) into the
    ''' folder of the client database; the database must be closed first.
    ''' </summary>
    Public Shared Function Restaurer(ByVal dossierSauvegarde As String, Optional ByVal pbar As ProgressBar = Nothing,
                                     Optional ByVal pdHandler As EventHandler(Of ICSharpCode.SharpZipLib.Core.DirectoryEventArgs) = Nothing,
                                     Optional ByVal pfHandler As ICSharpCode.SharpZipLib.Core.ProcessFileHandler = Nothing,
                                     Optional ByVal motDePasse As String = "") As String
        Try
            Dim message As String = BaseNonSauvegardable("La restauration des données")
            If message <> String.Empty Then Return message
            Dim fichier As String = dossierSauvegarde
            If Directory.Exists(dossierSauvegarde) Then
                fichier = Directory.GetFiles(dossierSauvegarde, PREFIXE & "*.zip").OrderByDescending(Function(f) f).FirstOrDefault()
            End If
            If String.IsNullOrEmpty(fichier) OrElse Not File.Exists(fichier) Then Return "Aucune sauvegarde trouvée dans : " & dossierSauvegarde
            If ZipUnzip.UnZipDirectory(DossierDonnees(), fichier, pbar, motDePasse, pdHandler, pfHandler) Then Return String.Empty
            Return "La restauration des données a échoué."
        Catch ex As Exception
            LoggingManager.LogException(ex, "SauvegardeDonnees.Restaurer", LoggingManager.eTypeLogApplication.Log_Seul)
            Return "La restauration des données a échoué : " & ex.Message
        End Try
    End Function

End Class
