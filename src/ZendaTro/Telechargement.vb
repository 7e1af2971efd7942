' Polls for software updates, downloads them and installs them, and can also pull and push the
' server's update list over FTP. thrMAJStart, on a worker thread, refreshes account data over
' HTTP, reads the server list into objGestionMAJ, and lets Test_MAJ_ZIP queue files newer than the
' local list and start Telecharger with thrMAJStart_FIN as callback. TelechargementEtape1 and
' TelechargementSuite then consume _fichiersResteATelecharger one file per round. thrMAJStart_FIN
' unzips, copies and rewrites the local list, then either launches the external updater and exits,
' or sleeps and re-enters thrMAJStart. A repeated test chooses between remote transfer and copying
' from the shared folder _repMAJ.
Option Compare Text

Imports System.IO
Imports System.ComponentModel
Imports System.Threading
Imports System.Management
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core
Imports ZendaTro.VariablesConstantesOnyx
Imports ZendaTro.Welvovo.Core
Imports System.Net.Mail

''' <summary>
''' Holds the state shared by the polling thread, the download or upload chain and the completion
''' callback: the file lists, the server and local update lists, the FTP settings and display
''' controls assigned from outside. The FTP session in _myFTPOnyx is created anew by every Connexion
''' call, so Telechargement_STOP, DeConnexion, UploadSuite, TelechargementSuite and RenommeMAJTXT
''' act on the session created last. Option Compare Text makes the =, &lt;&gt; and Select Case
''' string tests of this class ignore case.
''' </summary>
Public Class Telechargement
    ' Variables de transfert FTP
    Private _myFTPOnyx As FTPOnyx
    ''' <summary>
    ''' Set by Telecharger from its modif argument. TelechargementSuite uses it to end a pending
    ''' operation with EndRETR instead of EndDownloadHTTP.
    ''' </summary>
    Private _FTP As Boolean

    ''' <summary>
    ''' Server update list as loaded by RecupFichierXML. Test_MAJ_ZIP walks its APPLICATION rows,
    ''' and thrMAJStart_FIN reads the dateGeneration of its first MAJ row when no local list exists
    ''' yet.
    ''' </summary>
    Private objGestionMAJ As GestionMAJ
    ''' <summary>
    ''' Working folder kept without a trailing separator. Every path in this class is built as
    ''' _repertoireTemp &amp; "\" &amp; name, and the DeZip and maj subfolders are recreated under
    ''' it at install time.
    ''' </summary>
    Private _repertoireTemp As String
    Private _ftpSite As String
    Private _ftpLogin As String
    Private _ftpMotdePasse As String
    Private _ftpPassif As Boolean
    Private _ftpRepertoire As String
    ''' <summary>
    ''' Relative names of the files in the current transfer. Its Count is the total shown in the "n
    ''' sur N" labels and used to size the install bar.
    ''' </summary>
    Private _fichiersATelecharger As ArrayList
    ''' <summary>
    ''' Copy of _fichiersATelecharger taken when a transfer starts. Each round of the download or
    ''' upload chain removes its first entry, so its Count is always the number of files still to
    ''' handle, and its first entry is the file being worked on.
    ''' </summary>
    Private _fichiersResteATelecharger As ArrayList

    ''' <summary>
    ''' FICHIER rows of the queued files, in the same order as the names. It never holds the list
    ''' file that Test_MAJ_ZIP may append to the names, which is why thrMAJStart_FIN iterates these
    ''' rows and not the names.
    ''' </summary>
    Private _fichierRowsATelecharger As ArrayList

    ''' <summary>
    ''' Local update list read by Test_MAJ_ZIP, or Nothing when the local file is missing.
    ''' thrMAJStart_FIN merges the installed rows into it and writes it back to the same path.
    ''' </summary>
    Private _oldGestionMAJ As GestionMAJ

    ''' <summary>
    ''' True when the current cycle was started for priority 1 files only. thrMAJStart_FIN then
    ''' starts the external updater with one more argument.
    ''' </summary>
    Private _majProgTelechargement As Boolean
    ''' <summary>
    ''' Set when Test_MAJ_ZIP queues files, and cleared at the end of thrMAJStart_FIN or after a
    ''' lost connection. While it is set, the polling loop in thrMAJStart starts no new check and
    ''' shows a busy message instead.
    ''' </summary>
    Private _majEnCours As Boolean
    Private _installRTACCESS As Boolean
    ''' <summary>
    ''' Shared source folder for local mode, always ending with a separator when set. The second
    ''' constructor leaves it unset, and so does the first one when local mode does not apply.
    ''' </summary>
    Private _repMAJ As String

    ''' <summary>
    ''' Only ever assigned False in the code shown.
    ''' </summary>
    Private _CDAbsent As Boolean

    ''' <summary>
    ''' Completion callback stored by Telecharger or Uploader. It is invoked once the last file of
    ''' the chain is done, and is Nothing for the synchronous calls.
    ''' </summary>
    Private _methodeRetour As AsyncCallback


    Public ReadOnly Property CDAbsent As Boolean
        Get
            Return _CDAbsent
        End Get
    End Property

#Region " Déclaration des variables pour l'affichage "
    ''' <summary>
    ''' Display controls assigned by the owning form after construction. Most uses test for Nothing
    ''' first. thrMAJStart and thrMAJStart_FIN use pbInstall, pbTelechargement and lblTelechPourc
    ''' directly, so those three must be set before a cycle starts.
    ''' </summary>
    Public lblInformation As Label
    Public pbTelechargement As ProgressBar
    Public pbInstall As ProgressBar
    Public lblInformation2 As Label
    Public lblTelechPourc As Label

    Public lvInfo As ListView
    Public TexDescription As TextBox
    ''' <summary>
    ''' Shown and focused by Test_MAJ_ZIP when files are queued, and hidden again by thrMAJStart and
    ''' thrMAJStart_FIN between checks. thrMAJStart uses it without a Nothing check unless
    ''' VerifMAJFenetreVisible is set.
    ''' </summary>
    Public FenetrePrincipale As Form

#End Region

#Region " Propriétés "

    Public Property FtpSite() As String
        Get
            Return _ftpSite
        End Get
        Set(ByVal value As String)
            _ftpSite = value.Trim
        End Set
    End Property

    Public Property FtpLogin() As String
        Get
            Return _ftpLogin
        End Get
        Set(ByVal value As String)
            _ftpLogin = value.Trim
            ' Keeps the HTTP helper's Login in step with the FTP login.
            ' RecupererInfoCompteClientInternet writes both fields directly rather than going
            ' through this setter.
            oTransfertsHTTP.Login = value.Trim
        End Set
    End Property

    Public Property FtpMotdePasse() As String
        Get
            Return _ftpMotdePasse
        End Get
        Set(ByVal value As String)
            ' Same pairing as FtpLogin: the trimmed password is stored and also copied into the
            ' HTTP helper's Mdp.
            _ftpMotdePasse = value.Trim
            oTransfertsHTTP.Mdp = value.Trim
        End Set
    End Property

    Public Property FtpRepertoire() As String
        Get
            Return _ftpRepertoire
        End Get
        Set(ByVal value As String)
            ' Connexion later rewrites this field in place with '/' separators, and GetUrl appends
            ' it directly to the site.
            _ftpRepertoire = value.Trim
        End Set
    End Property

    Public Property FichiersATelecharger() As ArrayList
        Get
            Return _fichiersATelecharger
        End Get
        Set(ByVal value As ArrayList)
            ' Replaced wholesale by RecupFichierXML, EnvoiFichierXML and Test_MAJ_ZIP, so a list
            ' set here lasts only until the next of those calls.
            _fichiersATelecharger = value
        End Set
    End Property

    ''' <summary>
    ''' Field initialisers run before any constructor body, so the two controls passed here are
    ''' whatever pbTelechargement and lblTelechPourc hold at that moment, not values assigned to
    ''' those public fields later.
    ''' </summary>
    Private oTransfertsHTTP As New TransfertsHTTP(pbTelechargement, lblTelechPourc)
    Public Property ObjTransfertHTTP() As TransfertsHTTP
        Get
            Return oTransfertsHTTP
        End Get
        Set(ByVal value As TransfertsHTTP)
            oTransfertsHTTP = value
        End Set
    End Property

    Public ReadOnly Property MajEnCours() As Boolean
        Get
            Return _majEnCours
        End Get
    End Property

#End Region

#Region " Méthodes publiques "

    ''' <summary>
    ''' Prepares the working folder under the application data path and, in local mode, the shared
    ''' folder that files are copied from instead of being downloaded.
    ''' </summary>
    Public Sub New()
        _CDAbsent = False

        ' Clears the abort flag that TelechargementSuite checks after the last file, so a freshly
        ' built instance does not begin with a pending abort.
        DorvoTor.AbortMAJ = False

        _repertoireTemp = PathApplicationData & "Telechargement\Temp"
        ' FichierXML may carry a '/' sub-path. After it is turned into '\' and reduced to its
        ' directory part, the Temp folder and any subfolder that the list file will be saved into
        ' are both created.
        If Not Directory.Exists(Path.GetDirectoryName(_repertoireTemp & "\" & FichierXML.Replace("/", "\"))) Then
            Directory.CreateDirectory(Path.GetDirectoryName(_repertoireTemp & "\" & FichierXML.Replace("/", "\")))
        End If

        If Not ObjParametresClient Is Nothing Then
            ' Local copying applies to a normal station with MajLocales, or to the referent
            ' station with ReferentMajLocales. In any other case _repMAJ stays unset.
            If (ObjParametresClient.MajLocales AndAlso Not ObjFichierConfig.PosteReferent) OrElse _
                (ObjFichierConfig.PosteReferent AndAlso ObjParametresClient.ReferentMajLocales) Then
                If Not String.IsNullOrEmpty(ObjParametresClient.CheminMAJ) Then
                    ' The trailing separator is added on the shared parameters object itself.
                    ' Later CheminMAJ & fileName joins in this class therefore also get a
                    ' well-formed path.
                    If Not ObjParametresClient.CheminMAJ.EndsWith(Path.DirectorySeparatorChar) Then ObjParametresClient.CheminMAJ += Path.DirectorySeparatorChar
                    _repMAJ = ObjParametresClient.CheminMAJ
                Else : _repMAJ = String.Empty
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Uses a folder given by the caller as working folder. Unlike the first constructor, it
    ''' neither resets AbortMAJ nor sets _repMAJ.
    ''' </summary>
    Public Sub New(ByVal CheminDestination As String)

        ' Drops one trailing separator so that later joins with "\" do not double it; for example
        ' "D:\dest\" becomes "D:\dest".
        If CheminDestination.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
            _repertoireTemp = CheminDestination.Substring(0, CheminDestination.Length - 1)
        Else : _repertoireTemp = CheminDestination
        End If
        If Not Directory.Exists(Path.GetDirectoryName(_repertoireTemp & "\" & FichierXML.Replace("/", "\"))) Then
            Directory.CreateDirectory(Path.GetDirectoryName(_repertoireTemp & "\" & FichierXML.Replace("/", "\")))
        End If

    End Sub

#End Region


    ''' <summary>
    ''' Polling loop run on the update thread. It applies an optional start-up delay from CmdArgs2,
    ''' then repeats the account check, list download and Test_MAJ_ZIP calls, separated by sleeps
    ''' measured in hours of FrequenceRechercheMAJ. It returns as soon as Test_MAJ_ZIP has started a
    ''' download, because thrMAJStart_FIN calls this method again once the installation is done.
    ''' </summary>
    Public Sub thrMAJStart()
        Dim res As Integer
        ' Set after the first complete check and never reset, so every later end-of-pass sleep
        ' uses the halved interval. A successful pass therefore waits both halves: 3 h + 3 h for a
        ' frequency of 5.
        Dim PasserDess As Boolean = False
        Dim CmdArgs2 As String = DorvoTor.CmdArgs2

        ' Turns off the cross-thread call check, so that this worker thread can write to labels
        ' and progress bars created on the form's thread.
        Control.CheckForIllegalCrossThreadCalls = False

        Control.CheckForIllegalCrossThreadCalls = False

        ' Unless the visible-check option is set, the window stays hidden until Test_MAJ_ZIP finds
        ' something to install.
        If Not DorvoTor.VerifMAJFenetreVisible Then
            FenetrePrincipale.Hide()
        End If

        ' In VB a String compared with Nothing equals the empty string, so both Nothing and ""
        ' skip this start-up block.
        If CmdArgs2 <> Nothing Then

            'Mise à jour du fichier INI
            If Not DorvoTor.ObjParametresClient Is Nothing Then
                DorvoTor.ObjParametresClient.DateDerniereConnexionOK = Now()
                DorvoTor.ObjParametresClient.UpdateParametresClient(False)
            End If

            ' A numeric argument is a start-up delay in seconds. TelechargementSuite sets "3600"
            ' before restarting this thread after a lost connection, which gives 3600 × 1000 =
            ' 3,600,000 ms, one hour.
            If IsNumeric(CmdArgs2) Then
                If Not DorvoTor.ObjParametresClient Is Nothing Then
                    ' With local updates and no shared path, or on a referent station that uses
                    ' local updates, the run ends here with a completion message and
                    ' Application.Exit, and no check is made.
                    If (DorvoTor.ObjParametresClient.MajLocales AndAlso String.IsNullOrEmpty(DorvoTor.ObjParametresClient.CheminMAJ)) _
                        OrElse _
                    (DorvoTor.ObjFichierConfig.PosteReferent AndAlso DorvoTor.ObjParametresClient.ReferentMajLocales) Then
                        Communs.MessageBoxONYX("L'installation est terminée.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        LoggingManager.LogException(Nothing, "thrMAJSart : install finie", LoggingManager.eTypeLogApplication.Log_Seul)
                        System.Windows.Forms.Application.Exit()
                        Return
                    End If
                End If
                If Not lblInformation Is Nothing Then
                    ' Keeps the lost-connection messages written by TelechargementSuite visible
                    ' during the delay. Any other text is replaced.
                    If Not lblInformation.Text.StartsWith("Perte") Then lblInformation.Text = "Aucune nouvelle mise à jour"
                End If
                If Not lblInformation2 Is Nothing Then
                    If Not lblInformation2.Text.StartsWith("Le logiciel") Then lblInformation2.Text = String.Empty
                End If
                ' CInt rounds half to even, so "2.5" waits 2000 ms. The product must stay within
                ' Integer, which holds up to 2,147,483 seconds.
                System.Threading.Thread.Sleep(CInt(CmdArgs2) * 1000)
            End If
        End If
        DorvoTor.AbortMAJ = False

        ' Called once here, not on each pass, before the loop reads ETAT_CONNEXION_INTERNET.
        TransfertsHTTP.TestConnexionInternet()
        Do
            ' Resets the three transfer displays at every pass. These controls are used here
            ' without a Nothing check.
            pbInstall.Value = 0
            pbTelechargement.Value = 0
            lblTelechPourc.Text = String.Empty
            ' A check runs only when no cycle is in progress and one of three cases holds: a
            ' non-referent station with local updates, an Internet connection reported as
            ' CONNECTE, or the referent station with ReferentMajLocales.
            If (Not DorvoTor.ObjParametresClient Is Nothing AndAlso _
                DorvoTor.ObjParametresClient.MajLocales AndAlso _
                Not _majEnCours AndAlso _
                Not DorvoTor.ObjFichierConfig.PosteReferent) OrElse _
                (DorvoTor.ETAT_CONNEXION_INTERNET = DorvoTor.eETAT_CONNEXION.CONNECTE _
                AndAlso Not _majEnCours) OrElse _
                (Not DorvoTor.ObjParametresClient Is Nothing AndAlso _
                DorvoTor.ObjFichierConfig.PosteReferent AndAlso _
                DorvoTor.ObjParametresClient.ReferentMajLocales AndAlso Not _majEnCours) Then

                ' Any result other than "OK" is an error text, such as "NOTOK" or the password
                ' message, and it is displayed in lblInformation2 in the Else branch below.
                Dim resultInfoClient As String = RecupereInfoCompteClient(DorvoTor.ObjFichierConfig.TestProduction)
                If resultInfoClient = "OK" AndAlso Not DorvoTor.ObjParametresClient Is Nothing Then
                    ' Reports each user's installation to the server before the list is fetched.
                    ' Its Boolean result is not used here.
                    MAJInfoInstallClient(DorvoTor.ObjParametresClient.CodeClient)

                    If RecupFichierXML Then
                        ' The first pass queues priority 1 applications only. A positive result
                        ' means Telecharger has started and thrMAJStart_FIN will run when the
                        ' files are in, so this thread ends here after recording the contact time.
                        res = Test_MAJ_ZIP(1, -1)

                        If res > 0 Then
                            DorvoTor.ObjParametresClient.DateDerniereConnexionOK = Now()
                            DorvoTor.ObjParametresClient.UpdateParametresClient(False)
                            Exit Sub
                        End If

                        ' The second pass takes every priority (-1). A positive result leaves the
                        ' loop, and with it the method, for the same reason. 0 means there is
                        ' nothing to install, and -1 means Test_MAJ_ZIP caught an exception, which
                        ' is logged below.
                        res = Test_MAJ_ZIP(-1, 1)

                        If res > 0 Then
                            Exit Do
                        ElseIf res <> 0 Then
                            LoggingManager.LogException(Nothing, "problème lors de la MAJ_BDD et/ou des fichiers.", LoggingManager.eTypeLogApplication.Log_Seul)
                        End If

                        'Mise à jour du fichier INI
                        DorvoTor.ObjParametresClient.DateDerniereConnexionOK = Now()
                        DorvoTor.ObjParametresClient.UpdateParametresClient(False)

                        If Not lblInformation Is Nothing Then
                            lblInformation.Text = "Aucune nouvelle mise à jour"
                        End If
                        If Not lblInformation2 Is Nothing Then
                            lblInformation2.Text = String.Empty
                        End If

                        'A AUGMENTER UNE FOIS INSTALLE...
                        If VariablesConstantesOnyx.ModeDeveloppementOnyx Then
                            System.Threading.Thread.Sleep(60000)
                        Else
                            ' Waits half the configured interval rounded up, in hours. With
                            ' FrequenceRechercheMAJ = 5, Ceiling(2.5) = 3 gives 3 × 3,600,000 =
                            ' 10,800,000 ms. The Integer product stays in range only for values up
                            ' to 596.
                            System.Threading.Thread.Sleep((1000 * 60 * 60) * CInt(Math.Ceiling(DorvoTor.ObjFichierConfig.FrequenceRechercheMAJ / 2)))
                        End If
                        PasserDess = True

                    Else
                        LoggingManager.LogException(Nothing, "problème pour récupérer le fichier XML.", _
                            LoggingManager.eTypeLogApplication.Log_Seul)
                    End If
                Else
                    If Not lblInformation Is Nothing Then
                        lblInformation.Text = "Problème d'accès à votre compte client."
                    End If
                    If Not lblInformation2 Is Nothing Then
                        ' Shows the error text returned by RecupereInfoCompteClient next to the
                        ' account-access message.
                        lblInformation2.Text = resultInfoClient
                    End If
                    Windows.Forms.Application.DoEvents()
                End If
            Else
                ' With no usable connection, the status line says so and adds the current time.
                ' While _majEnCours is set, a busy message is shown instead.
                If Not _majEnCours Then
                    If Not lblInformation2 Is Nothing Then
                        lblInformation2.Text = "Pas de connexion à Internet ou connexion non détectée (" & Now.ToString & ")."
                    End If
                    If Not lblInformation Is Nothing Then
                        lblInformation.Text = String.Empty
                    End If
                    Windows.Forms.Application.DoEvents()
                Else
                    If Not lblInformation2 Is Nothing Then
                        lblInformation2.Text = "Mise à jour du serveur en cours... Bientôt des nouveautés !"
                    End If
                    If Not lblInformation Is Nothing Then
                        lblInformation.Text = String.Empty
                    End If
                    Windows.Forms.Application.DoEvents()
                End If
            End If

            ' End-of-pass wait: 5 s in development mode, otherwise the full interval in hours, or
            ' half of it rounded up once PasserDess is set. For example, FrequenceRechercheMAJ = 4
            ' gives 4 h, or 2 h.
            If VariablesConstantesOnyx.ModeDeveloppementOnyx Then
                System.Threading.Thread.Sleep(5000)
            Else
                If PasserDess Then
                    System.Threading.Thread.Sleep((1000 * 60 * 60) * CInt(Math.Ceiling(DorvoTor.ObjFichierConfig.FrequenceRechercheMAJ / 2)))
                Else : System.Threading.Thread.Sleep((1000 * 60 * 60) * DorvoTor.ObjFichierConfig.FrequenceRechercheMAJ)
                End If
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Completion callback of the download chain. It waits for named processes to close, unzips
    ''' each downloaded file, copies the results into place, merges the installed rows into the
    ''' local list and saves it. If the maj subfolder received files, it launches the external
    ''' updater and exits the application; otherwise it runs the collected executables and either
    ''' exits or sleeps and calls thrMAJStart again on the thread that ran this callback.
    ''' </summary>
    Public Sub thrMAJStart_FIN(ByVal asyncResult As IAsyncResult)
        ' Flags for the merge into the local list. FichIniModif stays True when the application is
        ' missing locally, and FichAppFacModif stays True when the file is missing from that
        ' application.
        Dim FichIniModif As Boolean = True
        Dim FichAppFacModif As Boolean = True
        Dim fichierSource As String
        Dim fichierDestination As String

        Try
            Try
                ' Blocks until no process with that name runs, asking again every 2 s. The message
                ' box in each round also pauses the loop until the user clicks OK.
                While Process.GetProcessesByName("TortaTix").Length <> 0
                    If ENVIRONNEMENT_TSE Then
                        Communs.MessageBoxONYX("Vous devez fermer TortaTix dans toutes les sessions TSE, avant de lancer la mise à jour !" & vbCr & "Fermez TortaTix dans toutes les sessions TSE, puis cliquez sur OK.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        Communs.MessageBoxONYX("Vous devez fermer TortaTix avant de lancer la mise à jour !" & vbCr & "Fermez TortaTix puis cliquez sur OK.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    System.Threading.Thread.Sleep(2000)
                End While
            Catch ex As Exception
                ' If the process query itself fails, the user is asked once and the update
                ' continues without checking again.
                LoggingManager.LogException(ex, "Telechargement.thrMAJStart_FIN : Test des process 'welvovo' en cours...", LoggingManager.eTypeLogApplication.Log_Seul)
                Communs.MessageBoxONYX("Veuillez vérifier qu'aucune applications Welvovo n'est ouverte." & vbCr & "Fermez les applications Welvovo ouvertes puis cliquez sur OK pour continuer.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try

            Try
                ' In TSE environments these two process waits are skipped entirely.
                If Not DorvoTor.ENVIRONNEMENT_TSE Then
                    While Process.GetProcessesByName("EXCEL").Length <> 0
                        Communs.MessageBoxONYX("Vous devez fermer Excel avant de lancer la mise à jour !" & vbCr & "Fermez toutes les fenêtres Excel puis cliquez sur OK.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        System.Threading.Thread.Sleep(2000)
                    End While
                    While Process.GetProcessesByName("MSACCESS").Length <> 0
                        Communs.MessageBoxONYX("Vous devez fermer Access avant de lancer la mise à jour !" & vbCr & "Fermez toutes les fenêtres Access puis cliquez sur OK.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        System.Threading.Thread.Sleep(2000)
                    End While
                End If
            Catch ex As Exception
                ' il arrive que pour certains environements le process "EXCEL" n'arrive pas à se terminer, et le demarrage de MAJ est cours de 2 minutes a plusieurs minutes
            End Try

            If Not lblInformation2 Is Nothing Then
                lblInformation2.Text = "Decompression des données"
            End If
            If Not lvInfo Is Nothing Then
                lvInfo.Items.Clear()
            End If
            Windows.Forms.Application.DoEvents()

            Dim fichiersAExecuter As New ArrayList

            Try
                ' Removes what a previous run left: DeZip receives unpacked content, and maj
                ' receives the files whose destination is "\" and is handed to the external
                ' updater. The archives downloaded into the Temp folder itself are kept, since the
                ' loop below reads them.
                If Directory.Exists(_repertoireTemp & "\") Then
                    If Directory.Exists(_repertoireTemp & "\DeZip\") Then
                        Directory.Delete(_repertoireTemp & "\DeZip\", True)
                    End If
                    If Directory.Exists(_repertoireTemp & "\maj\") Then
                        Directory.Delete(_repertoireTemp & "\maj\", True)
                    End If
                Else : Directory.CreateDirectory(_repertoireTemp & "\")
                End If

                If Not Directory.Exists(_repertoireTemp & "\maj\") Then
                    Directory.CreateDirectory(_repertoireTemp & "\maj\")
                End If

            Catch ex As Exception
                LoggingManager.LogException(ex, "creation des repertoires temporaires", LoggingManager.eTypeLogApplication.Log_Seul)
            End Try

            ' Resizes the bar for the install phase. Maximum still holds the file count set by
            ' TelechargementEtape1; each row then adds 1 while unzipping and 1 while copying, plus
            ' 1 at the end. With 3 rows and the list file, Maximum 4 becomes 9 and the steps add 3
            ' + 3 + 1 = 7.
            pbInstall.Maximum = pbInstall.Maximum * 2 + 1

            pbInstall.Value = 0
            Dim cpt As Integer = 0
            For Each fichierRow As GestionMAJ.FICHIERRow In _fichierRowsATelecharger
                pbInstall.Value += 1
                ' ZIP and SIMU rows were fetched under their own name, and other types as name +
                ' ".zip", matching the names Test_MAJ_ZIP queued.
                If fichierRow.type = "ZIP" Or fichierRow.type = "SIMU" Then
                    fichierSource = _repertoireTemp & "\" & fichierRow.nom
                Else : fichierSource = _repertoireTemp & "\" & fichierRow.nom & ".zip"
                End If
                ' A row whose archive did not arrive is skipped here without a log entry. Its copy
                ' step below then finds no unpacked source either.
                If File.Exists(fichierSource) Then
                    Try
                        ' Destination "\" unpacks into the maj folder for the external updater,
                        ' and any other destination unpacks under DeZip\destination. If reading
                        ' the column throws, the content goes to DeZip\DestinationInconnue.
                        If fichierRow.destination = "\" Then
                            fichierDestination = _repertoireTemp & "\maj\"
                        Else : fichierDestination = _repertoireTemp & "\DeZip\" & fichierRow.destination.ToString
                        End If
                    Catch ex As Exception
                        fichierDestination = _repertoireTemp & "\DeZip\DestinationInconnue\"
                    End Try
                    Try
                        cpt += 1
                        If Not lblInformation2 Is Nothing Then
                            lblInformation2.Text = "Decompression des données " & cpt & "/" & _fichierRowsATelecharger.Count
                        End If
                        If Not lvInfo Is Nothing Then
                            ' The ListView row has an empty first column, then the name, the size
                            ' in thousands of bytes (taille 2500 shows as "3"), then the
                            ' description.
                            Dim item As New ListViewItem("", 0)
                            item.SubItems.Add(fichierRow.APPLICATIONRow.nom)
                            item.SubItems.Add((fichierRow.taille / 1000).ToString("0"))
                            item.SubItems.Add(fichierRow.APPLICATIONRow.description)
                            lvInfo.Items.AddRange(New ListViewItem() {item})

                            lvInfo.Items(lvInfo.Items.Count - 1).Selected = True
                            lvInfo.Items(lvInfo.Items.Count - 1).EnsureVisible()
                        End If
                    Catch ex As Exception
                        LoggingManager.LogException(ex, "Exception de l'affichage lors du dézippage du fichier : " & fichierSource & " vers " & fichierDestination, LoggingManager.eTypeLogApplication.Log_Seul)
                    End Try
                    Try
                        ' A False result is only logged, and installation goes on with the next
                        ' row.
                        If Not ZipUnzip.UnzipFile(fichierSource, fichierDestination, "<MOT_DE_PASSE_ZIP>") Then
                            LoggingManager.LogException(Nothing, "Problème au dézippage du fichier : " & fichierSource & " vers " & fichierDestination, LoggingManager.eTypeLogApplication.Log_Seul)
                        End If
                    Catch ex As Exception
                        LoggingManager.LogException(ex, "Exception lors du dézippage du fichier : " & fichierSource & " vers " & fichierDestination, LoggingManager.eTypeLogApplication.Log_Seul)
                    End Try
                    ' The referent station also copies each downloaded archive into the shared
                    ' CheminMAJ folder, overwriting, where local-mode stations later look for it
                    ' under the same file name.
                    If DorvoTor.ObjFichierConfig.PosteReferent Then
                        Try
                            System.IO.File.Copy(fichierSource, DorvoTor.ObjParametresClient.CheminMAJ & Path.GetFileName(fichierSource), True)
                        Catch ex As Exception
                            LoggingManager.LogException(ex, "Exception lors de la copie du fichier : " & fichierSource & " vers " & fichierDestination & " pour les MAJ des postes clients!!!", LoggingManager.eTypeLogApplication.Log_Seul)
                        End Try
                    End If

                End If
            Next

            If Not lblInformation2 Is Nothing Then
                lblInformation2.Text = "Copie des données"
            End If
            If Not lvInfo Is Nothing Then
                lvInfo.Items.Clear()
            End If
            Windows.Forms.Application.DoEvents()
            cpt = 0
            For Each FichierRow As GestionMAJ.FICHIERRow In _fichierRowsATelecharger
                ' Copy phase: rows with destination "\" get an empty source, so nothing is copied
                ' for them. SIMU rows take the whole DeZip\destination folder, and other rows take
                ' DeZip\destination\nom.
                If FichierRow.destination = "\" Then
                    fichierSource = String.Empty
                ElseIf FichierRow.type = "SIMU" Then
                    fichierSource = _repertoireTemp & "\DeZip\" & FichierRow.destination
                Else : fichierSource = _repertoireTemp & "\DeZip\" & FichierRow.destination & "\" & FichierRow.nom
                End If
                pbInstall.Value += 1
                If FichierRow.type = "ZIP" Or FichierRow.type = "SIMU" Then
                    ' Executables are collected only from ZIP and SIMU rows. They are run after
                    ' the install, and only when the maj folder is empty.
                    If Not String.IsNullOrEmpty(FichierRow.aExecuter) Then
                        fichiersAExecuter.Add(FichierRow.aExecuter)
                    End If
                    If FichierRow.type = "SIMU" Then
                        ' The result of RetourneChemin is used as a folder prefix: SIMU rows merge
                        ' into that folder, and other types are copied to that folder plus the
                        ' file name.
                        fichierDestination = RetourneChemin(FichierRow.destination)
                    Else : fichierDestination = RetourneChemin(FichierRow.destination) & FichierRow.nom
                    End If
                Else
                    fichierDestination = RetourneChemin(FichierRow.destination) & FichierRow.nom
                End If
                Try
                    cpt += 1
                    If Not lblInformation2 Is Nothing Then
                        lblInformation2.Text = "Copie des données " & cpt & "/" & _fichierRowsATelecharger.Count
                    End If
                    If Not lvInfo Is Nothing Then
                        Dim item As New ListViewItem("", 0)
                        item.SubItems.Add(FichierRow.APPLICATIONRow.nom)
                        item.SubItems.Add((FichierRow.taille / 1000).ToString("0"))
                        item.SubItems.Add(FichierRow.APPLICATIONRow.description)
                        lvInfo.Items.AddRange(New ListViewItem() {item})

                        lvInfo.Items(lvInfo.Items.Count - 1).Selected = True
                        lvInfo.Items(lvInfo.Items.Count - 1).EnsureVisible()
                    End If

                Catch ex As Exception
                    LoggingManager.LogException(ex, "Exception de l'affichage lors du dézippage du fichier : " & fichierSource & " vers " & fichierDestination, LoggingManager.eTypeLogApplication.Log_Seul)
                End Try
                If FichierRow.type = "SIMU" Then


                    ' The application object supplies the two file names that
                    ' MiseAJourLogicielsSIMU must not overwrite.
                    Dim ObjAppliTorveren As ApplicationsTorveren = RetourneApplicationTorveren(FichierRow.APPLICATIONRow.nom, True)

                    MiseAJourLogicielsSIMU(fichierSource, fichierDestination, ObjAppliTorveren)


                Else
                    If File.Exists(fichierSource) Then
                        ' A failed delete is logged and the copy still runs with overwrite, which
                        ' logs its own failure if the target stays locked.
                        If File.Exists(fichierDestination) Then
                            Try
                                File.Delete(fichierDestination)
                            Catch ex As Exception
                                LoggingManager.LogException(ex, " probleme de suppression du fichier : " & fichierDestination, LoggingManager.eTypeLogApplication.Log_Seul)
                            End Try
                        End If
                        If Not Directory.Exists(Path.GetDirectoryName(fichierDestination)) Then
                            Directory.CreateDirectory(Path.GetDirectoryName(fichierDestination))
                        End If
                        Try
                            File.Copy(fichierSource, fichierDestination, True)
                        Catch ex As Exception
                            LoggingManager.LogException(ex, " probleme de copie du fichier : " & fichierSource & " vers " & fichierDestination, LoggingManager.eTypeLogApplication.Log_Seul)
                        End Try
                    End If
                End If
            Next
            ' Final step of the bar, counted in the resize above.
            pbInstall.Value += 1

            ' Without a local list, a new one is started with a single MAJ row dated like the
            ' server list, so that MAJ(0) exists for the lookups below.
            If _oldGestionMAJ Is Nothing Then
                _oldGestionMAJ = New GestionMAJ
                _oldGestionMAJ.MAJ.AddMAJRow(objGestionMAJ.MAJ(0).dateGeneration)
            End If

            ' Only the rows queued in this cycle are merged. Applications and files are matched by
            ' name and updated in place, or added when missing, so unchanged local entries stay as
            ' they were.
            For Each FichierRow As GestionMAJ.FICHIERRow In _fichierRowsATelecharger
                '' RECUPERE LA DERNIERE VERSION DU FICHIER (celui teleché plus haut) ET AJOUT DANS L'ANCIEN
                '' AJOUTER SI C'EST UN NOUVEAU LOGICIEL
                Try
                    FichIniModif = True
                    FichAppFacModif = True
                    ' Only the applications under the first MAJ row are searched.
                    For Each appRow As GestionMAJ.APPLICATIONRow In _oldGestionMAJ.MAJ(0).GetAPPLICATIONRows
                        If appRow.nom = FichierRow.APPLICATIONRow.nom Then
                            FichIniModif = False

                            CopieGestionMAJRow("APP", FichierRow.APPLICATIONRow, appRow)
                            For Each ficRow As GestionMAJ.FICHIERRow In appRow.GetFICHIERRows
                                If ficRow.nom = FichierRow.nom Then
                                    FichAppFacModif = False
                                    CopieGestionMAJRow("FIC", FichierRow, ficRow)
                                    Exit For
                                End If
                            Next
                            Try
                                If FichAppFacModif Then
                                    ' The file is new to an application already known locally, so
                                    ' it is added under that local application row.
                                    _oldGestionMAJ.FICHIER.AddFICHIERRow(FichierRow.nom, FichierRow.type, FichierRow.destination, FichierRow.version, FichierRow.Date, FichierRow.aExecuter, FichierRow.taille, appRow)
                                End If
                            Catch ex As Exception
                                LoggingManager.LogException(ex, "thMAJStart_Fin - Mise à jour du fichier XML local - (Insertion d'un nouveau fichier " & FichierRow.nom & " )", LoggingManager.eTypeLogApplication.Log_Seul)
                            End Try
                            Exit For
                        End If
                    Next
                    ' The application is new locally, so both its application row and its file row
                    ' are added.
                    If FichIniModif Then
                        Try
                            Dim newApprow As GestionMAJ.APPLICATIONRow = _oldGestionMAJ.APPLICATION.AddAPPLICATIONRow(FichierRow.APPLICATIONRow.nom, FichierRow.APPLICATIONRow.version, FichierRow.APPLICATIONRow.priorite, FichierRow.APPLICATIONRow.description, FichierRow.APPLICATIONRow.dateMAJ, FichierRow.APPLICATIONRow.MAJRow)
                            _oldGestionMAJ.FICHIER.AddFICHIERRow(FichierRow.nom, FichierRow.type, FichierRow.destination, FichierRow.version, FichierRow.Date, FichierRow.aExecuter, FichierRow.taille, newApprow)
                        Catch ex As Exception
                            LoggingManager.LogException(ex, "thMAJStart_Fin - Mise à jour du fichier XML local - (Insertion d'une nouvelle application " & FichierRow.APPLICATIONRow.nom & "  et d'un nouveau fichier " & FichierRow.nom & " )", LoggingManager.eTypeLogApplication.Log_Seul)
                        End Try
                    End If
                Catch ex As Exception
                    LoggingManager.LogException(ex, "thMAJStart_Fin (Mise à jour du fichier XML local)", LoggingManager.eTypeLogApplication.Log_Seul)
                End Try
            Next

            Try
                ' Saved to the application data path, the same file that Test_MAJ_ZIP reads as the
                ' local list at the next check.
                _oldGestionMAJ.WriteXml(PathApplicationData & FichierXML)
            Catch ex As Exception
                LoggingManager.LogException(ex, "thMAJStart_Fin (Ecriture du fichier XML local)", LoggingManager.eTypeLogApplication.Log_Seul)
            End Try

            If DorvoTor.ObjFichierConfig.PosteReferent Then
                Try
                    ' The referent station republishes the merged list in the shared folder, where
                    ' Telecharger in local mode copies it by file name.
                    System.IO.File.Copy(PathApplicationData & FichierXML, DorvoTor.ObjParametresClient.CheminMAJ & FichierXML, True)
                Catch ex As Exception
                    LoggingManager.LogException(ex, "Exception lors de la copie du fichier XML pour les MAJ des postes clients!!!", LoggingManager.eTypeLogApplication.Log_Seul)
                End Try
                Try
                    If System.IO.File.Exists(DorvoTor.ObjParametresClient.CheminMAJ & "cle.txt") Then
                        System.IO.File.Delete(DorvoTor.ObjParametresClient.CheminMAJ & "cle.txt")
                    End If
                    ' cle.txt holds three lines in this order: licence string, client code,
                    ' password. RecupererInfoCompteClientLocal reads them back in the same order.
                    Dim sw As New System.IO.StreamWriter(DorvoTor.ObjParametresClient.CheminMAJ & "cle.txt")
                    sw.WriteLine(RenvoiLicencesClient(True))
                    sw.WriteLine(DorvoTor.ObjParametresClient.CodeClient)
                    sw.WriteLine(DorvoTor.ObjParametresClient.Mdp)
                    sw.Flush()
                    sw.Close()
                Catch ex As Exception
                    LoggingManager.LogException(ex, "Exception lors de la création du fichier cle.txt pour les MAJ des postes clients!!!", LoggingManager.eTypeLogApplication.Log_Seul)
                End Try
            End If


            ' When maj holds files, installation is handed over to the external updater: the new
            ' copy of that updater is first moved next to the application executable, then it is
            ' started on the maj folder, and this application exits.
            If Directory.GetFileSystemEntries(_repertoireTemp & "\maj\").Length <> 0 Then
                If File.Exists(_repertoireTemp & "\maj\WelvovoTelechargementsMaj.exe") Then
                    Try
                        ' Copied before launch, so the updater that runs is the one just
                        ' downloaded, and it is removed from maj.
                        File.Copy(_repertoireTemp & "\maj\WelvovoTelechargementsMaj.exe", PathApplicationExe & "WelvovoTelechargementsMaj.exe", True)
                        File.Delete(_repertoireTemp & "\maj\WelvovoTelechargementsMaj.exe")
                    Catch ex As Exception
                        LoggingManager.LogException(ex, "Erreur lors de la maj de WelvovoTelechargementsMaj.exe", LoggingManager.eTypeLogApplication.Log_Seul)
                    End Try
                End If
                ' No launch while ArretEnCours is set; the application still exits below.
                If Not DorvoTor.ArretEnCours Then
                    If _majProgTelechargement Then
                        Try
                            ' Priority 1 cycles pass the extra "MOI" argument.
                            Process.Start(PathApplicationExe & "WelvovoTelechargementsMaj.exe", "Telechargement\Temp\maj\ \ MOI")
                        Catch ex As Exception
                            LoggingManager.LogException(ex, "lancement de WelvovoTelechargementsMaj.exe 1 : " & ex.Source & vbCrLf & ex.StackTrace & vbCrLf & ex.Message, LoggingManager.eTypeLogApplication.Log_Seul)
                        End Try
                    Else
                        Try
                            Process.Start(PathApplicationExe & "WelvovoTelechargementsMaj.exe", "Telechargement\Temp\maj\ \")
                        Catch ex As Exception
                            LoggingManager.LogException(ex, "lancement de WelvovoTelechargementsMaj.exe 2 : " & ex.Source & vbCrLf & ex.StackTrace & vbCrLf & ex.Message, LoggingManager.eTypeLogApplication.Log_Seul)
                        End Try
                    End If
                End If
                If Not lblInformation2 Is Nothing Then
                    lblInformation2.Text = "Terminé"
                End If
                Windows.Forms.Application.DoEvents()
                _majEnCours = False

                ' _majEnCours is cleared just before the exit.
                Windows.Forms.Application.Exit()
            Else
                If Not lblInformation2 Is Nothing Then
                    lblInformation2.Text = "Terminé"
                End If
                Windows.Forms.Application.DoEvents()

                ' Each collected file is started from the maj folder and waited for, one after
                ' another. A start failure is logged and the next file still runs.
                For Each fichierExecuted As String In fichiersAExecuter
                    Try
                        System.Diagnostics.Process.Start(_repertoireTemp & "\maj\" & fichierExecuted).WaitForExit()
                    Catch ex As Exception
                        LoggingManager.LogException(ex, "lancement du fichier " & fichierExecuted, LoggingManager.eTypeLogApplication.Log_Seul)
                    End Try
                Next

                _majEnCours = False
                If Not lblInformation Is Nothing Then
                    lblInformation.Text = "Aucune mise à jour à télécharger"
                End If
                If Not lblInformation2 Is Nothing Then
                    lblInformation2.Text = String.Empty
                End If
                If Not pbInstall Is Nothing Then
                    pbInstall.Value = 0
                End If
                If Not pbTelechargement Is Nothing Then
                    ' The download bar is left full and the install bar empty as the idle display.
                    pbTelechargement.Value = pbTelechargement.Maximum
                End If
                System.Windows.Forms.Application.DoEvents()

                System.Threading.Thread.Sleep(1000)
                'Mise à jour du fichier INI
                DorvoTor.ObjParametresClient.DateDerniereConnexionOK = Now()
                DorvoTor.ObjParametresClient.UpdateParametresClient(False)

                ' Same end condition as the start of thrMAJStart: local updates without a shared
                ' path, or a referent station using local updates, end with a message and an exit.
                If Not DorvoTor.ObjParametresClient Is Nothing AndAlso _
                    ((DorvoTor.ObjParametresClient.MajLocales AndAlso String.IsNullOrEmpty(DorvoTor.ObjParametresClient.CheminMAJ)) OrElse _
                    (DorvoTor.ObjFichierConfig.PosteReferent AndAlso DorvoTor.ObjParametresClient.ReferentMajLocales)) Then
                    Communs.MessageBoxONYX("L'installation des logiciels Welvovo est terminée.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Windows.Forms.Application.Exit()
                Else
                    FenetrePrincipale.Hide()
                    'A AUGMENTER UNE FOIS INSTALLE...
                    If VariablesConstantesOnyx.ModeDeveloppementOnyx Then
                        System.Threading.Thread.Sleep(10000)
                    Else
                        ' Otherwise waits 6 hours (10 s in development mode), then re-enters
                        ' thrMAJStart on this same thread, which keeps polling from here on.
                        System.Threading.Thread.Sleep(New TimeSpan(6, 0, 0))
                    End If
                    thrMAJStart()
                End If
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Telechargement.thrMAJStart_FIN", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try

    End Sub

    ''' <summary>
    ''' Merges a folder tree into destination, recursing into subfolders. Both arguments must end
    ''' with a separator: the folder read is Path.GetDirectoryName(source), which is X\Y for "X\Y\"
    ''' but X for "X\Y", and file names are appended to destination directly.
    ''' </summary>
    Private Sub MiseAJourLogicielsSIMU(ByVal source As String, ByVal destination As String, ByVal appliTorveren As ApplicationsTorveren)

        Try
            Dim filesStatic() As String = Nothing
            Dim dirStatic() As String = Nothing

            If Not Directory.Exists(destination) Then Directory.CreateDirectory(destination)

            filesStatic = Directory.GetFiles(Path.GetDirectoryName(source))
            dirStatic = Directory.GetDirectories(Path.GetDirectoryName(source))

            Dim nomFichier As String
            For Each fichierSource As String In filesStatic
                nomFichier = Path.GetFileName(fichierSource)
                ' Ordinary files are overwritten. The two files named by BaseClient and
                ' InfosCabinet are copied only when absent, so copies already at the destination
                ' are kept.
                If nomFichier <> appliTorveren.BaseClient _
                    AndAlso nomFichier <> appliTorveren.InfosCabinet Then

                    File.Copy(fichierSource, destination & nomFichier, True)

                ElseIf Not File.Exists(destination & nomFichier) Then
                    File.Copy(fichierSource, destination & nomFichier, True)
                End If
            Next

            For Each dossierSource As String In dirStatic
                ' Each subfolder's last path segment is appended to destination with a separator;
                ' for example, source subfolder ...\DeZip\app\data goes to destination & "data\".
                MiseAJourLogicielsSIMU(dossierSource & Path.DirectorySeparatorChar, destination & dossierSource.Substring(dossierSource.LastIndexOf(Path.DirectorySeparatorChar) + 1) & Path.DirectorySeparatorChar, appliTorveren)
            Next
        Catch ex As Exception
            ' Errors are caught per level, so a failure ends only that folder's recursion and the
            ' parent goes on with its next subfolder.
            LoggingManager.LogException(ex, "Telechargement.MiseAJourLogicielsSIMU" & vbCrLf & "Probleme de copie du répertoire : " & Path.GetDirectoryName(source) & " vers " & Path.GetDirectoryName(destination), LoggingManager.eTypeLogApplication.Log_Seul)
        End Try

    End Sub


    ''' <summary>
    ''' Copies the column values of a server row onto a local row of the same kind, chosen by the
    ''' code "APP" or "FIC". An unknown code is logged and nothing is copied; a row of the wrong
    ''' typed class makes the cast throw, which is logged.
    ''' </summary>
    Private Sub CopieGestionMAJRow(ByVal type As String, ByVal rowSource As DataRow, ByVal rowDestination As DataRow)
        Try
            Select Case type
                Case "APP"
                    CType(rowDestination, GestionMAJ.APPLICATIONRow).dateMAJ = CType(rowSource, GestionMAJ.APPLICATIONRow).dateMAJ
                    CType(rowDestination, GestionMAJ.APPLICATIONRow).description = CType(rowSource, GestionMAJ.APPLICATIONRow).description
                    CType(rowDestination, GestionMAJ.APPLICATIONRow).nom = CType(rowSource, GestionMAJ.APPLICATIONRow).nom
                    CType(rowDestination, GestionMAJ.APPLICATIONRow).priorite = CType(rowSource, GestionMAJ.APPLICATIONRow).priorite
                    CType(rowDestination, GestionMAJ.APPLICATIONRow).version = CType(rowSource, GestionMAJ.APPLICATIONRow).version
                Case "FIC"
                    CType(rowDestination, GestionMAJ.FICHIERRow).aExecuter = CType(rowSource, GestionMAJ.FICHIERRow).aExecuter
                    CType(rowDestination, GestionMAJ.FICHIERRow).destination = CType(rowSource, GestionMAJ.FICHIERRow).destination
                    CType(rowDestination, GestionMAJ.FICHIERRow).nom = CType(rowSource, GestionMAJ.FICHIERRow).nom
                    CType(rowDestination, GestionMAJ.FICHIERRow).type = CType(rowSource, GestionMAJ.FICHIERRow).type
                    CType(rowDestination, GestionMAJ.FICHIERRow).version = CType(rowSource, GestionMAJ.FICHIERRow).version
                    CType(rowDestination, GestionMAJ.FICHIERRow).taille = CType(rowSource, GestionMAJ.FICHIERRow).taille
                    CType(rowDestination, GestionMAJ.FICHIERRow).Date = CType(rowSource, GestionMAJ.FICHIERRow).Date
                Case Else
                    LoggingManager.LogException(Nothing, "Erreur dans CopieGestionMAJRow", LoggingManager.eTypeLogApplication.Log_Seul)
            End Select
        Catch ex As Exception
            LoggingManager.LogException(ex, "Exception dans CopieGestionMAJRow", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
    End Sub

    ''' <summary>
    ''' Aborts and closes the current FTP session in remote mode. In local mode, or with no session,
    ''' it does nothing, and any error is swallowed.
    ''' </summary>
    Public Sub Telechargement_STOP()
        Try
            If DorvoTor.ObjParametresClient Is Nothing OrElse Not DorvoTor.ObjParametresClient.MajLocales OrElse _
                (DorvoTor.ObjFichierConfig.PosteReferent AndAlso Not DorvoTor.ObjParametresClient.ReferentMajLocales) Then
                If Not _myFTPOnyx Is Nothing Then
                    _myFTPOnyx.ABORT()
                    _myFTPOnyx.QUIT()
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Validates the cle.txt that the referent station writes into the shared folder. The three
    ''' lines must pass VerifClesControle, using the last 4 characters of the licence, and then
    ''' InterpreteNumLicenceClient on the licence with its dashes removed. Failures are appended to
    ''' TexDescription and logged.
    ''' </summary>
    <Obsolete()>
    Private Sub RecupererInfoCompteClientLocal()
        If DorvoTor.ObjParametresClient.MajLocales AndAlso Not String.IsNullOrEmpty(DorvoTor.ObjParametresClient.CheminMAJ) AndAlso Not DorvoTor.ObjFichierConfig.PosteReferent Then
            Dim Retour As String = String.Empty
            If System.IO.File.Exists(DorvoTor.ObjParametresClient.CheminMAJ & "cle.txt") Then
                Dim sr As New System.IO.StreamReader(DorvoTor.ObjParametresClient.CheminMAJ & "cle.txt")
                Try
                    Dim num_licence As String = sr.ReadLine.Trim
                    Dim codeClient As String = sr.ReadLine.Trim
                    Dim mdp As String = sr.ReadLine.Trim
                    ' A licence shorter than 4 characters, or a missing line (ReadLine returns
                    ' Nothing, so Trim throws), lands in the Catch with the interpretation
                    ' message.
                    If VerifClesControle(num_licence.Substring(num_licence.Length - 4, 4), codeClient, mdp) Then
                        If InterpreteNumLicenceClient(num_licence.Replace("-", ""), False) Then
                            Retour = "OK"
                        Else
                            Retour = "le numéro de licence du fichier cle.txt n'est pas valide" & vbCrLf
                        End If
                    Else : Retour = "Le numéro de licence ne concorde pas avec le code client et le mot de passe" & vbCrLf
                    End If
                Catch ex As Exception
                    Retour = "Erreur lors de l'interprétation de la cle du fichier cle.txt" & vbCrLf
                    LoggingManager.LogException(Nothing, "Telechargement.RecupereInfoCompteClient : " & Retour & " " & ex.Message, LoggingManager.eTypeLogApplication.Log_Seul)
                Finally
                    sr.Close()
                End Try
            Else : Retour = "le fichier cle.txt est absent du répertoire de mise à jour." & vbCrLf
            End If
            If Retour <> "OK" Then
                TexDescription.Text &= Retour
                LoggingManager.LogException(Nothing, "Telechargement.RecupereInfoCompteClient : " & Retour, LoggingManager.eTypeLogApplication.Log_Seul)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks the account service for the client's record and copies its fields into
    ''' ObjParametresClient and the FTP settings. Returns "OK", a readable error text, or "NOTOK"
    ''' after an exception; in that last case ObjParametresClient is replaced by a fresh
    ''' ListeParametresClient result.
    ''' </summary>
    Public Function RecupererInfoCompteClientInternet(ByVal Test As String) As String
        Dim strUrlASP As String = String.Empty
        Dim resultat As String = "OK"
        Dim strClef As String
        Dim strcodeClient As String
        Dim strmdp As String
        Dim strUrl1 As String
        Dim strUrl2 As String

        Dim StrResultat As String = String.Empty
        Dim MyArray() As String

        Try
            ' ServeurAlternatifActif ends True only when the primary host returned nothing and the
            ' alternate host answered.
            DorvoTor.ServeurAlternatifActif = False
            If Not lblInformation2 Is Nothing Then
                lblInformation2.Text = String.Empty
            End If
            If Not lblInformation Is Nothing Then
                lblInformation.Text = "Connexion au site Welvovo"
            End If

            If ObjParametresClient Is Nothing Then
                strcodeClient = String.Empty
            Else : strcodeClient = ObjParametresClient.CodeClient
            End If

            strClef = "<CLE_SERVICE>"
            strUrl1 = "http://www.editeur.example/"
            strUrl2 = "http://telechargements.editeur.example/"

            ' Test is passed through unchanged as a query value; thrMAJStart gives it the
            ' TestProduction setting.
            strUrlASP = "InfoCompte.asp?Cle=" & strClef & "&Numero=" & strcodeClient & "&Test=" & Test

            StrResultat = TransfertsHTTP.RecupeValeurWeb(strUrl1 & strUrlASP, False, Nothing)

            ' An empty answer from the primary host, whatever the cause, triggers one retry on the
            ' alternate host.
            If String.IsNullOrEmpty(StrResultat) Then
                StrResultat = TransfertsHTTP.RecupeValeurWeb(strUrl2 & strUrlASP, False, Nothing)
                DorvoTor.ServeurAlternatifActif = True

            End If

            If String.IsNullOrEmpty(StrResultat) Then
                DorvoTor.ServeurAlternatifActif = False
                LoggingManager.LogException("RecupererInfoCompteClientInternet : on ne récupère rien de infoCompte.asp", ObjParametresClient)
                resultat = "Problème : On ne récupère rien de infoCompte.asp"
            End If
            If resultat = "OK" Then
                ' The answer is a ';'-separated record read by position, so a field cannot contain
                ' ';'. A record with fewer fields than an index used below throws, and the method
                ' returns "NOTOK".
                MyArray = StrResultat.Split(";")

                ' Without client parameters, only fields 9 to 13 are taken: site, login, password,
                ' folder, and a passive flag that must read "OUI".
                If ObjParametresClient Is Nothing Then
                    _ftpSite = MyArray(9)
                    _ftpLogin = MyArray(10)
                    _ftpMotdePasse = MyArray(11)
                    _ftpRepertoire = MyArray(12)
                    If UCase(MyArray(13)) = "OUI" Then
                        _ftpPassif = True
                    Else : _ftpPassif = False
                    End If

                    oTransfertsHTTP.Login = MyArray(10)
                    oTransfertsHTTP.Mdp = MyArray(11)
                Else

                    ' The password check runs only on records with at least 19 fields. Fields 0
                    ' and 1 must then match the stored client code and password, ignoring case.
                    If MyArray.Length >= 19 Then
                        strcodeClient = MyArray(0)
                        strmdp = MyArray(1)
                        If TestMotDePasse(strcodeClient, strmdp) = False Then
                            LoggingManager.LogException("RecupererInfoCompteClientInternet : Test du mot de passe échoué. (" & strcodeClient & ")", ObjParametresClient)
                            resultat = "Mot de passe incorrect !"
                        End If
                    End If
                    If resultat = "OK" Then
                        ObjParametresClient.Nom = MyArray(2)
                        ' Field 3 "ASSURANCE" (in any case) makes the client an Assureur; anything
                        ' else makes it an Expert.
                        If UCase(MyArray(3)) = "ASSURANCE" Then
                            ObjParametresClient.Type = ParametresClient.eTypeClient.Assureur
                        Else : ObjParametresClient.Type = ParametresClient.eTypeClient.Expert
                        End If
                        ' Numeric and date fields are assigned only when they parse, so an empty
                        ' or malformed field leaves the previous value in place.
                        If IsNumeric(MyArray(4)) Then ObjParametresClient.NombreUtilisateurs = MyArray(4)
                        If IsDate(MyArray(5)) Then ObjParametresClient.DateExpirationLicence = MyArray(5)
                        ObjParametresClient.NumeroLicenceActuelle = MyArray(6)


                        If IsNumeric(MyArray(7)) Then ObjParametresClient.ValiditeMAJ = MyArray(7)
                        If IsNumeric(MyArray(8)) Then ObjParametresClient.DureeRappel = MyArray(8)
                        _ftpSite = MyArray(9)
                        _ftpLogin = MyArray(10)
                        _ftpMotdePasse = MyArray(11)
                        _ftpRepertoire = MyArray(12)
                        If UCase(MyArray(13)) = "OUI" Then
                            _ftpPassif = True
                        Else : _ftpPassif = False
                        End If

                        oTransfertsHTTP.Login = MyArray(10)
                        oTransfertsHTTP.Mdp = MyArray(11)

                        ' Field 32 is used twice: here for AffecterLicencesPacPerformance2015, and
                        ' below as Logiciel19.
                        If IsNumeric(MyArray(32)) Then
                            AffecterLicencesPacPerformance2015(MyArray(32))
                        End If

                        ' Fields 14 to 33 fill Logiciel01 to Logiciel20 in order; for example,
                        ' field 17 goes to Logiciel04.
                        If IsNumeric(MyArray(14)) Then ObjParametresClient.Logiciel01 = CInt(MyArray(14))
                        If IsNumeric(MyArray(15)) Then ObjParametresClient.Logiciel02 = CInt(MyArray(15))
                        If IsNumeric(MyArray(16)) Then ObjParametresClient.Logiciel03 = CInt(MyArray(16))
                        If IsNumeric(MyArray(17)) Then ObjParametresClient.Logiciel04 = CInt(MyArray(17))
                        If IsNumeric(MyArray(18)) Then ObjParametresClient.Logiciel05 = CInt(MyArray(18))
                        If IsNumeric(MyArray(19)) Then ObjParametresClient.Logiciel06 = CInt(MyArray(19))
                        If IsNumeric(MyArray(20)) Then ObjParametresClient.Logiciel07 = CInt(MyArray(20))
                        If IsNumeric(MyArray(21)) Then ObjParametresClient.Logiciel08 = CInt(MyArray(21))
                        If IsNumeric(MyArray(22)) Then ObjParametresClient.Logiciel09 = CInt(MyArray(22))
                        If IsNumeric(MyArray(23)) Then ObjParametresClient.Logiciel10 = CInt(MyArray(23))
                        If IsNumeric(MyArray(24)) Then ObjParametresClient.Logiciel11 = CInt(MyArray(24))
                        If IsNumeric(MyArray(25)) Then ObjParametresClient.Logiciel12 = CInt(MyArray(25))
                        If IsNumeric(MyArray(26)) Then ObjParametresClient.Logiciel13 = CInt(MyArray(26))
                        If IsNumeric(MyArray(27)) Then ObjParametresClient.Logiciel14 = CInt(MyArray(27))
                        If IsNumeric(MyArray(28)) Then ObjParametresClient.Logiciel15 = CInt(MyArray(28))
                        If IsNumeric(MyArray(29)) Then ObjParametresClient.Logiciel16 = CInt(MyArray(29))
                        If IsNumeric(MyArray(30)) Then ObjParametresClient.Logiciel17 = CInt(MyArray(30))
                        If IsNumeric(MyArray(31)) Then ObjParametresClient.Logiciel18 = CInt(MyArray(31))
                        If IsNumeric(MyArray(32)) Then ObjParametresClient.Logiciel19 = CInt(MyArray(32))
                        If IsNumeric(MyArray(33)) Then ObjParametresClient.Logiciel20 = CInt(MyArray(33))

                        ' Field 34 "VRAI" means a network install. While the install type is still
                        ' Inconnu, it sets both install types. After that it only updates
                        ' TypeInstallPossible, so a type already chosen is kept.
                        If ObjParametresClient.TypeInstallXpeo = ParametresClient.eTypeInstallXpeo.Inconnu Then
                            If UCase(MyArray(34)) = "VRAI" Then
                                ObjParametresClient.TypeInstallXpeo = ParametresClient.eTypeInstallXpeo.Reseau
                                ObjParametresClient.TypeInstallDordabex = ParametresClient.eTypeInstallDordabex.Reseau
                            Else
                                ObjParametresClient.TypeInstallXpeo = ParametresClient.eTypeInstallXpeo.Monoposte
                                ObjParametresClient.TypeInstallDordabex = ParametresClient.eTypeInstallDordabex.Monoposte
                            End If

                        Else
                            If UCase(MyArray(34)) = "VRAI" Then
                                ObjParametresClient.TypeInstallPossible = ParametresClient.eTypeInstallXpeo.Reseau
                            Else
                                ObjParametresClient.TypeInstallPossible = ParametresClient.eTypeInstallXpeo.Monoposte
                            End If
                        End If

                        ' Field 35 must be "VRAI" for the account to be active;
                        ' MAJInfoInstallClient reports the station as blocked from this flag.
                        ObjParametresClient.Actif = (UCase(MyArray(35)) = "VRAI")

                        ObjParametresClient.Commentaires = MyArray(36)

                        ' Fields 37 to 56 fill Logiciel01w to Logiciel20w, 57 to 66 fill
                        ' Logiciel21 to Logiciel30, and 67 to 76 fill Logiciel21w to Logiciel30w,
                        ' so a complete record has 77 fields.
                        If IsNumeric(MyArray(37)) Then ObjParametresClient.Logiciel01w = CInt(MyArray(37))
                        If IsNumeric(MyArray(38)) Then ObjParametresClient.Logiciel02w = CInt(MyArray(38))
                        If IsNumeric(MyArray(39)) Then ObjParametresClient.Logiciel03w = CInt(MyArray(39))
                        If IsNumeric(MyArray(40)) Then ObjParametresClient.Logiciel04w = CInt(MyArray(40))
                        If IsNumeric(MyArray(41)) Then ObjParametresClient.Logiciel05w = CInt(MyArray(41))
                        If IsNumeric(MyArray(42)) Then ObjParametresClient.Logiciel06w = CInt(MyArray(42))
                        If IsNumeric(MyArray(43)) Then ObjParametresClient.Logiciel07w = CInt(MyArray(43))
                        If IsNumeric(MyArray(44)) Then ObjParametresClient.Logiciel08w = CInt(MyArray(44))
                        If IsNumeric(MyArray(45)) Then ObjParametresClient.Logiciel09w = CInt(MyArray(45))
                        If IsNumeric(MyArray(46)) Then ObjParametresClient.Logiciel10w = CInt(MyArray(46))
                        If IsNumeric(MyArray(47)) Then ObjParametresClient.Logiciel11w = CInt(MyArray(47))
                        If IsNumeric(MyArray(48)) Then ObjParametresClient.Logiciel12w = CInt(MyArray(48))
                        If IsNumeric(MyArray(49)) Then ObjParametresClient.Logiciel13w = CInt(MyArray(49))
                        If IsNumeric(MyArray(50)) Then ObjParametresClient.Logiciel14w = CInt(MyArray(50))
                        If IsNumeric(MyArray(51)) Then ObjParametresClient.Logiciel15w = CInt(MyArray(51))
                        If IsNumeric(MyArray(52)) Then ObjParametresClient.Logiciel16w = CInt(MyArray(52))
                        If IsNumeric(MyArray(53)) Then ObjParametresClient.Logiciel17w = CInt(MyArray(53))
                        If IsNumeric(MyArray(54)) Then ObjParametresClient.Logiciel18w = CInt(MyArray(54))
                        If IsNumeric(MyArray(55)) Then ObjParametresClient.Logiciel19w = CInt(MyArray(55))
                        If IsNumeric(MyArray(56)) Then ObjParametresClient.Logiciel20w = CInt(MyArray(56))

                        If IsNumeric(MyArray(57)) Then ObjParametresClient.Logiciel21 = CInt(MyArray(57))
                        If IsNumeric(MyArray(58)) Then ObjParametresClient.Logiciel22 = CInt(MyArray(58))
                        If IsNumeric(MyArray(59)) Then ObjParametresClient.Logiciel23 = CInt(MyArray(59))
                        If IsNumeric(MyArray(60)) Then ObjParametresClient.Logiciel24 = CInt(MyArray(60))
                        If IsNumeric(MyArray(61)) Then ObjParametresClient.Logiciel25 = CInt(MyArray(61))
                        If IsNumeric(MyArray(62)) Then ObjParametresClient.Logiciel26 = CInt(MyArray(62))
                        If IsNumeric(MyArray(63)) Then ObjParametresClient.Logiciel27 = CInt(MyArray(63))
                        If IsNumeric(MyArray(64)) Then ObjParametresClient.Logiciel28 = CInt(MyArray(64))
                        If IsNumeric(MyArray(65)) Then ObjParametresClient.Logiciel29 = CInt(MyArray(65))
                        If IsNumeric(MyArray(66)) Then ObjParametresClient.Logiciel30 = CInt(MyArray(66))

                        If IsNumeric(MyArray(67)) Then ObjParametresClient.Logiciel21w = CInt(MyArray(67))
                        If IsNumeric(MyArray(68)) Then ObjParametresClient.Logiciel22w = CInt(MyArray(68))
                        If IsNumeric(MyArray(69)) Then ObjParametresClient.Logiciel23w = CInt(MyArray(69))
                        If IsNumeric(MyArray(70)) Then ObjParametresClient.Logiciel24w = CInt(MyArray(70))
                        If IsNumeric(MyArray(71)) Then ObjParametresClient.Logiciel25w = CInt(MyArray(71))
                        If IsNumeric(MyArray(72)) Then ObjParametresClient.Logiciel26w = CInt(MyArray(72))
                        If IsNumeric(MyArray(73)) Then ObjParametresClient.Logiciel27w = CInt(MyArray(73))
                        If IsNumeric(MyArray(74)) Then ObjParametresClient.Logiciel28w = CInt(MyArray(74))
                        If IsNumeric(MyArray(75)) Then ObjParametresClient.Logiciel29w = CInt(MyArray(75))
                        If IsNumeric(MyArray(76)) Then ObjParametresClient.Logiciel30w = CInt(MyArray(76))

                        ' Persists the updated parameters before the referent station rewrites
                        ' cle.txt.
                        ObjParametresClient.UpdateParametresClient(False)

                        ' Same three-line cle.txt as written by thrMAJStart_FIN, refreshed here
                        ' every time the account is read on the referent station.
                        If ObjFichierConfig.PosteReferent Then
                            Try
                                If System.IO.File.Exists(ObjParametresClient.CheminMAJ & "cle.txt") Then
                                    System.IO.File.Delete(ObjParametresClient.CheminMAJ & "cle.txt")
                                End If
                                Dim sw As New System.IO.StreamWriter(ObjParametresClient.CheminMAJ & "cle.txt")
                                sw.WriteLine(RenvoiLicencesClient(True))
                                sw.WriteLine(ObjParametresClient.CodeClient)
                                sw.WriteLine(ObjParametresClient.Mdp)
                                sw.Flush()
                                sw.Close()
                            Catch ex As Exception
                                LoggingManager.LogException(ex, "Exception lors de la création du fichier cle.txt pour les MAJ des postes clients!!! (RecupereInfoClient)", LoggingManager.eTypeLogApplication.Log_Seul)
                            End Try
                        End If

                    End If
                End If


            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "frmPrincipale.RecupererInfoCompteClientInternet ", LoggingManager.eTypeLogApplication.Log_Seul)
            If Not ObjParametresClient Is Nothing Then
                ObjParametresClient = ParametresClient.ListeParametresClient()
            End If
            resultat = "NOTOK"
        End Try

        Return resultat

    End Function

    ''' <summary>
    ''' Turns any exception escaping the Internet lookup into "NOTOK", the same value that lookup
    ''' returns for its own caught errors.
    ''' </summary>
    Public Function RecupereInfoCompteClient(ByVal Test As String) As String
        Try
            Return RecupererInfoCompteClientInternet(Test)
        Catch ex As Exception
            LoggingManager.LogException(ex, "frmPrincipale.RecupereInfoCompteClient : ", LoggingManager.eTypeLogApplication.Log_Seul)
            Return "NOTOK"
        End Try
    End Function

    ''' <summary>
    ''' Reports every user's station, licences and dates to the install-information service, one
    ''' request per user. Returns False if any user's request fails on both hosts, or if an
    ''' exception occurs.
    ''' </summary>
    Public Function MAJInfoInstallClient(ByVal codeClient As String) As Boolean
        Dim strUrl1, strUrl2, strUrlASP As String
        Dim strCodeAppli As String
        Dim ResultatOK As Boolean = True
        Dim UpdateUtilisateur As Boolean = False

        strUrl1 = "http://www.editeur.example/"
        strUrl2 = "http://telechargements.editeur.example/"

        Try
            Dim aUtilisateur As ArrayList = Utilisateur.ListeUtilisateur(Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing)
            ' The same framework version string is sent with every user.
            Dim vFrmwkVersion As String = DorvoTor.VersionMaxFrameworkDotNet().ToString
            For Each user As Utilisateur In aUtilisateur
                ' A missing station name or Windows login is filled from the current machine and
                ' user and saved, so the report carries them.
                If String.IsNullOrEmpty(user.NomPoste) Then
                    user.NomPoste = Environment.MachineName
                    UpdateUtilisateur = True
                End If

                If String.IsNullOrEmpty(user.LoginWindows) Then
                    user.LoginWindows = Environment.UserName
                    UpdateUtilisateur = True
                End If
                If UpdateUtilisateur Then user.Update()

                strUrlASP = "InfoInstall.asp?codeClient=" & codeClient & _
                    "&identPoste=" & user.NomPoste & _
                    "&nomUtilisateur=" & user.LoginWindows & _
                    "&loginEspace=" & user.Login
                If VariablesConstantesOnyx.ModeDeveloppementOnyx Then
                    strUrlASP &= "&Dev=OUI"
                End If

                ' Only enabled licences are added, each as logicielNN=1.
                If user.Logiciel01 Then strUrlASP &= "&logiciel01=1"
                If user.Logiciel02 Then strUrlASP &= "&logiciel02=1"
                If user.Logiciel03 Then strUrlASP &= "&logiciel03=1"
                If user.Logiciel04 Then strUrlASP &= "&logiciel04=1"
                If user.Logiciel05 Then strUrlASP &= "&logiciel05=1"
                If user.Logiciel06 Then strUrlASP &= "&logiciel06=1"
                If user.Logiciel07 Then strUrlASP &= "&logiciel07=1"
                If user.Logiciel08 Then strUrlASP &= "&logiciel08=1"
                If user.Logiciel09 Then strUrlASP &= "&logiciel09=1"
                If user.Logiciel10 Then strUrlASP &= "&logiciel10=1"
                If user.Logiciel11 Then strUrlASP &= "&logiciel11=1"
                If user.Logiciel12 Then strUrlASP &= "&logiciel12=1"
                If user.Logiciel13 Then strUrlASP &= "&logiciel13=1"
                If user.Logiciel14 Then strUrlASP &= "&logiciel14=1"
                If user.Logiciel15 Then strUrlASP &= "&logiciel15=1"
                If user.Logiciel16 Then strUrlASP &= "&logiciel16=1"
                If user.Logiciel17 Then strUrlASP &= "&logiciel17=1"
                If user.Logiciel18 Then strUrlASP &= "&logiciel18=1"
                If user.Logiciel19 Then strUrlASP &= "&logiciel19=1"
                If user.Logiciel20 Then strUrlASP &= "&logiciel20=1"
                If user.Logiciel21 Then strUrlASP &= "&logiciel21=1"
                If user.Logiciel22 Then strUrlASP &= "&logiciel22=1"
                If user.Logiciel23 Then strUrlASP &= "&logiciel23=1"
                If user.Logiciel24 Then strUrlASP &= "&logiciel24=1"
                If user.Logiciel25 Then strUrlASP &= "&logiciel25=1"
                If user.Logiciel26 Then strUrlASP &= "&logiciel26=1"
                If user.Logiciel27 Then strUrlASP &= "&logiciel27=1"
                If user.Logiciel28 Then strUrlASP &= "&logiciel28=1"
                If user.Logiciel29 Then strUrlASP &= "&logiciel29=1"
                If user.Logiciel30 Then strUrlASP &= "&logiciel30=1"


                ' Nothing for a Date is its default (minimum) value, so only dates that were
                ' actually set are sent. CStr formats them with the current culture.
                If user.DateLogiciel01 > Nothing Then strUrlASP &= "&dateLogiciel01=" & CStr(user.DateLogiciel01)
                If user.DateLogiciel02 > Nothing Then strUrlASP &= "&dateLogiciel02=" & CStr(user.DateLogiciel02)
                If user.DateLogiciel03 > Nothing Then strUrlASP &= "&dateLogiciel03=" & CStr(user.DateLogiciel03)
                If user.DateLogiciel04 > Nothing Then strUrlASP &= "&dateLogiciel04=" & CStr(user.DateLogiciel04)
                If user.DateLogiciel05 > Nothing Then strUrlASP &= "&dateLogiciel05=" & CStr(user.DateLogiciel05)
                If user.DateLogiciel06 > Nothing Then strUrlASP &= "&dateLogiciel06=" & CStr(user.DateLogiciel06)
                If user.DateLogiciel07 > Nothing Then strUrlASP &= "&dateLogiciel07=" & CStr(user.DateLogiciel07)
                If user.DateLogiciel08 > Nothing Then strUrlASP &= "&dateLogiciel08=" & CStr(user.DateLogiciel08)
                If user.DateLogiciel09 > Nothing Then strUrlASP &= "&dateLogiciel09=" & CStr(user.DateLogiciel09)
                If user.DateLogiciel10 > Nothing Then strUrlASP &= "&dateLogiciel10=" & CStr(user.DateLogiciel10)
                If user.DateLogiciel11 > Nothing Then strUrlASP &= "&dateLogiciel11=" & CStr(user.DateLogiciel11)
                If user.DateLogiciel12 > Nothing Then strUrlASP &= "&dateLogiciel12=" & CStr(user.DateLogiciel12)
                If user.DateLogiciel13 > Nothing Then strUrlASP &= "&dateLogiciel13=" & CStr(user.DateLogiciel13)
                If user.DateLogiciel14 > Nothing Then strUrlASP &= "&dateLogiciel14=" & CStr(user.DateLogiciel14)
                If user.DateLogiciel15 > Nothing Then strUrlASP &= "&dateLogiciel15=" & CStr(user.DateLogiciel15)
                If user.DateLogiciel16 > Nothing Then strUrlASP &= "&dateLogiciel16=" & CStr(user.DateLogiciel16)
                If user.DateLogiciel17 > Nothing Then strUrlASP &= "&dateLogiciel17=" & CStr(user.DateLogiciel17)
                If user.DateLogiciel18 > Nothing Then strUrlASP &= "&dateLogiciel18=" & CStr(user.DateLogiciel18)
                If user.DateLogiciel19 > Nothing Then strUrlASP &= "&dateLogiciel19=" & CStr(user.DateLogiciel19)
                If user.DateLogiciel20 > Nothing Then strUrlASP &= "&dateLogiciel20=" & CStr(user.DateLogiciel20)
                If user.DateLogiciel21 > Nothing Then strUrlASP &= "&dateLogiciel21=" & CStr(user.DateLogiciel21)
                If user.DateLogiciel22 > Nothing Then strUrlASP &= "&dateLogiciel22=" & CStr(user.DateLogiciel22)
                If user.DateLogiciel23 > Nothing Then strUrlASP &= "&dateLogiciel23=" & CStr(user.DateLogiciel23)
                If user.DateLogiciel24 > Nothing Then strUrlASP &= "&dateLogiciel24=" & CStr(user.DateLogiciel24)
                If user.DateLogiciel25 > Nothing Then strUrlASP &= "&dateLogiciel25=" & CStr(user.DateLogiciel25)
                If user.DateLogiciel26 > Nothing Then strUrlASP &= "&dateLogiciel26=" & CStr(user.DateLogiciel26)
                If user.DateLogiciel27 > Nothing Then strUrlASP &= "&dateLogiciel27=" & CStr(user.DateLogiciel27)
                If user.DateLogiciel28 > Nothing Then strUrlASP &= "&dateLogiciel28=" & CStr(user.DateLogiciel28)
                If user.DateLogiciel29 > Nothing Then strUrlASP &= "&dateLogiciel29=" & CStr(user.DateLogiciel29)
                If user.DateLogiciel30 > Nothing Then strUrlASP &= "&dateLogiciel30=" & CStr(user.DateLogiciel30)

                strUrlASP &= "&versionFRMWK=" & vFrmwkVersion
                strUrlASP &= "&nom=" & user.Nom
                strUrlASP &= "&prenom=" & user.Prenom
                If user.DateEspace > Nothing Then strUrlASP &= "&dateEspace=" & CStr(user.DateEspace)

                ' CInt(True) is -1 in VB, so an inactive account sends posteBloque=-1 and an
                ' active one sends posteBloque=0.
                strUrlASP &= "&posteBloque=" & CStr(CInt(DorvoTor.ObjParametresClient.Actif <> True))

                strCodeAppli = TransfertsHTTP.RecupeValeurWeb(strUrl1 & strUrlASP, False, Nothing)

                ' The primary answer counts as success when it ends in "OK"; the alternate answer
                ' must be exactly "OK".
                If Right(strCodeAppli, 2) <> "OK" Then
                    strCodeAppli = TransfertsHTTP.RecupeValeurWeb(strUrl2 & strUrlASP, False, Nothing)
                    If strCodeAppli <> "OK" Then
                        ResultatOK = False
                    End If
                End If
            Next
            If ResultatOK Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "frmPrincipale.MAJInfoInstallClient : ", LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks the mail service to send a message for the client. With no typeMail, the alternate host
    ''' is tried after a primary failure and the user is told the outcome. With a typeMail, both
    ''' tests are False because of the AndAlso, so only the primary host is called and True is
    ''' returned whatever it answers.
    ''' </summary>
    Public Function EnvoiMailInfoClient(ByVal codeClient As String, Optional ByVal typeMail As String = "") As Boolean
        Dim strUrl1, strUrl2, strUrlASP As String

        strUrl1 = "http://www.editeur.example/"
        strUrl2 = "http://telechargements.editeur.example/"

        strUrlASP = "InfoMail.asp?codeClient=" & codeClient
        If Not String.IsNullOrEmpty(typeMail) Then
            strUrlASP &= "&type=" & typeMail
        End If
        If VariablesConstantesOnyx.ModeDeveloppementOnyx Then
            strUrlASP &= "&Dev=OUI"
        End If
        ' TestProduction must equal "OUI", ignoring case under Option Compare Text.
        If DorvoTor.ObjFichierConfig.TestProduction = "OUI" Then
            strUrlASP &= "&Test=OUI"
        End If

        Try
            If TransfertsHTTP.RecupeValeurWeb(strUrl1 & strUrlASP, False, Nothing) <> "OK" AndAlso String.IsNullOrEmpty(typeMail) Then
                If TransfertsHTTP.RecupeValeurWeb(strUrl2 & strUrlASP, False, Nothing) <> "OK" AndAlso String.IsNullOrEmpty(typeMail) Then
                    Communs.MessageBoxONYX("Problème lors de l'envoi automatique de votre demande de CD à Welvovo." & vbCrLf & "Veuillez contacter Welvovo pour obtenir un CD de mise à jour.", "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    LoggingManager.LogException(Nothing, "le fichier asp d'envoi de mail ne renvoi pas OK (Telechargement.EnvoiMailInfoClient)", LoggingManager.eTypeLogApplication.Log_Seul)
                    Return False
                Else
                    If String.IsNullOrEmpty(typeMail) Then
                        Communs.MessageBoxONYX("Votre demande de CD a bien été envoyée à Welvovo.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return True
                    ElseIf Not String.IsNullOrEmpty(typeMail) Then
                        Return True
                    End If
                End If
            Else
                If String.IsNullOrEmpty(typeMail) Then
                    Communs.MessageBoxONYX("Votre demande de CD a bien été envoyée à Welvovo.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return True
                ElseIf Not String.IsNullOrEmpty(typeMail) Then
                    Return True
                End If
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "frmPrincipale.EnvoiMailInfoClient : ", LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Compares the code and password with the stored client values, ignoring case.
    ''' ObjParametresClient must be set.
    ''' </summary>
    Private Function TestMotDePasse(ByVal CodeClient As String, ByVal MotDePasse As String) As Boolean
        If (UCase(CodeClient) = UCase(DorvoTor.ObjParametresClient.CodeClient)) AndAlso _
            (UCase(MotDePasse) = UCase(DorvoTor.ObjParametresClient.Mdp)) Then
            Return True
        Else : Return False
        End If
    End Function

    ''' <summary>
    ''' Downloads the update list into the working folder and loads it into objGestionMAJ. With
    ''' modif, the file is fetched over FTP under its .enCours name, and that copy is read. Returns
    ''' False when the transfer or the XML read fails.
    ''' </summary>
    Public Function RecupFichierXML(Optional ByVal modif As Boolean = False) As Boolean

        Try
            If Not lblInformation Is Nothing Then
                lblInformation.Text = "Vérification des mises à jour"
            End If
            Windows.Forms.Application.DoEvents()

            If _fichiersATelecharger Is Nothing Then _fichiersATelecharger = New ArrayList
            ' The list file becomes the only entry, and Telecharger is called without a callback,
            ' so it handles this one file synchronously.
            _fichiersATelecharger.Clear()
            _fichiersATelecharger.Add(FichierXML)

            If Telecharger(_repertoireTemp, Nothing, modif) Then
                objGestionMAJ = New GestionMAJ
                Try
                    If modif Then
                        objGestionMAJ.ReadXml(_repertoireTemp & "\" & FichierXML & ".EnCours")
                    Else
                        objGestionMAJ.ReadXml(_repertoireTemp & "\" & FichierXML)
                    End If
                    ' Left as Nothing; Test_MAJ_ZIP creates a fresh list before the next download.
                    _fichiersATelecharger = Nothing
                    Return True
                Catch ex As Exception
                    LoggingManager.LogException(ex, "Telechargement.RecupFichierXML", LoggingManager.eTypeLogApplication.Log_Seul)
                    Return False
                End Try
            Else
                If Not lblInformation Is Nothing Then
                    lblInformation.Text = "Problème pour récupérer le fichier XML"
                End If
            End If
            Return False

        Catch ex As Exception
            LoggingManager.LogException(ex, "Telechargement.RecupFichierXML", LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Uploads the working copy of the update list synchronously through Uploader. In local mode,
    ''' Uploader returns True without sending anything.
    ''' </summary>
    Public Function EnvoiFichierXML() As Boolean
        Try
            If _fichiersATelecharger Is Nothing Then _fichiersATelecharger = New ArrayList
            _fichiersATelecharger.Clear()
            _fichiersATelecharger.Add(FichierXML)
            If Uploader() Then
                Return True
            Else : Return False
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "Telechargement.EnvoiFichierXML", LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try

    End Function


#Region " Méthodes privées "

    Private Function Connexion() As Boolean
        'La connexion FTP est faite ici
        _myFTPOnyx = New FTPOnyx

        Dim res As Boolean = _myFTPOnyx.CONNECT(_ftpSite.Replace("http://", ""), _ftpLogin, _ftpMotdePasse, 21)

        If _ftpPassif Then _myFTPOnyx.PASV()

        If res Then
            Dim rep As String = _myFTPOnyx.PWD()
            If Not String.IsNullOrEmpty(_ftpRepertoire) Then
                ' Each non-empty path segment is created with MKD, whose result is not checked,
                ' then entered with CWD; the new PWD becomes the base for the next segment. For
                ' example, "a\b" becomes "a/b" and is handled as a, then b.
                _ftpRepertoire = _ftpRepertoire.Replace("\", "/")
                Dim tDir() As String = _ftpRepertoire.Split("/")
                If tDir.Length > 0 Then
                    For i As Integer = 0 To tDir.Length - 1
                        If Not String.IsNullOrEmpty(tDir(i)) Then
                            _myFTPOnyx.MKD(rep & tDir(i))
                            _myFTPOnyx.CWD(rep & tDir(i))
                            rep = _myFTPOnyx.PWD()
                        End If
                    Next
                End If
            End If
        End If

        'Met en mode binaire comme d'hab !
        Return _myFTPOnyx.TYPE(FTPOnyx.eTypeTransfertFTP.Binaire)

    End Function

    ''' <summary>
    ''' Sends QUIT only in remote mode, and returns False only when that throws.
    ''' </summary>
    Private Function DeConnexion() As Boolean
        'La deconnexion FTP est faite ici
        Try
            If DorvoTor.ObjParametresClient Is Nothing OrElse Not DorvoTor.ObjParametresClient.MajLocales OrElse _
                (DorvoTor.ObjFichierConfig.PosteReferent AndAlso Not DorvoTor.ObjParametresClient.ReferentMajLocales) Then
                _myFTPOnyx.QUIT()
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function GetUrl(ByVal nomFichier As String) As String
        Dim Retour As String = String.Empty
        Dim Adresse As String = String.Empty
        Try
            Adresse = Replace(_ftpSite & _ftpRepertoire, "\", "/")
            If Adresse.StartsWith("ftp://") Then Adresse = Adresse.Replace("ftp://", "http://")
            ' Pour les FAI ayant un ftp. qui ne convient pas forcement pour le http://
            If Adresse.IndexOf("ftp.") <> -1 Then Adresse = Adresse.Replace("ftp.", "www.")
            If Adresse.StartsWith("www.") Then Adresse = Adresse.Replace("www.", "http://www.")

            nomFichier = Replace(nomFichier, "\", "/")

            If Not Adresse.EndsWith("/") AndAlso Not nomFichier.StartsWith("/") Then
                Retour = Adresse & "/" & nomFichier
            ElseIf Adresse.EndsWith("/") AndAlso nomFichier.StartsWith("/") Then
                Retour = Adresse & nomFichier.Substring(1)
            Else
                Retour = Adresse & nomFichier
            End If
            If Not Retour.StartsWith("http://") Then
                Retour = "http://" & Retour
            End If
            Return Retour
        Catch ex As Exception
            LoggingManager.LogException(ex, "Telechargement.GetUrl", LoggingManager.eTypeLogApplication.Log_Seul)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' When set, UploadEtape1 sizes the install bar for two steps per file and adds 1 per upload,
    ''' instead of setting the position from the remaining count.
    ''' </summary>
    Private _UploadAlternatifSimultanee As Boolean
    Public Property UploadAlternatifSimultanee() As Boolean
        Get
            Return _UploadAlternatifSimultanee
        End Get
        Set(ByVal value As Boolean)
            _UploadAlternatifSimultanee = value
        End Set
    End Property

    ''' <summary>
    ''' Uploads the names in _fichiersATelecharger from the working folder. Without a callback, only
    ''' the first file is stored and the session is closed. With a callback, UploadEtape1 and
    ''' UploadSuite upload every file in turn and then invoke it. In local mode nothing is sent and
    ''' True is returned.
    ''' </summary>
    Public Function Uploader(Optional ByVal MethodeSortie As AsyncCallback = Nothing) As Boolean
        Dim resultat As Boolean
        Try

            _methodeRetour = MethodeSortie
            _fichiersResteATelecharger = New ArrayList
            ' _fichiersATelecharger must already be set before this call, since AddRange copies
            ' its names into the remaining list here.
            _fichiersResteATelecharger.AddRange(_fichiersATelecharger)

            If _fichiersATelecharger Is Nothing Then _fichiersATelecharger = New ArrayList

            If DorvoTor.ObjParametresClient Is Nothing OrElse Not DorvoTor.ObjParametresClient.MajLocales OrElse _
                (DorvoTor.ObjFichierConfig.PosteReferent AndAlso Not DorvoTor.ObjParametresClient.ReferentMajLocales) Then
                resultat = Connexion()
                If resultat Then
                    If MethodeSortie Is Nothing Then
                        'UPLOAD DU FICHIER enCours VERS LE SERVEUR FTP
                        resultat = _myFTPOnyx.STOR(_repertoireTemp & "\" & _fichiersATelecharger(0).ToString, Path.GetFileName(_fichiersATelecharger(0).ToString), 0)
                        If Not resultat Then ' probleme au telechargement
                            LoggingManager.LogException(Nothing, "Probleme lors de l'upload " & _fichiersATelecharger(0).ToString, LoggingManager.eTypeLogApplication.Log_Seul)
                        End If
                        DeConnexion()
                    Else
                        UploadEtape1()
                    End If
                End If
            Else
                LoggingManager.LogException(Nothing, "Telechargement.Uploader : PAS D'UPLOAD quand les MAJ sont LOCALES...", LoggingManager.eTypeLogApplication.Log_Seul)
                Return True
            End If
            Return resultat

        Catch ex As Exception
            LoggingManager.LogException(ex, "Telechargement.Uploader", LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uploads the first remaining file with BeginSTOR, with UploadSuite as callback, or skips a
    ''' missing local file by calling UploadSuite directly. Progress example: with 5 files and 2
    ''' left, the bar shows 5 − 2 + 1 = 4 of 5 and the label reads "4 sur 5".
    ''' </summary>
    Private Sub UploadEtape1()
        Try
            _myFTPOnyx.LabelAffichageTauxTransfertFTP = lblTelechPourc
            _myFTPOnyx.ProgressBarFTP = pbTelechargement
            If Not pbInstall Is Nothing Then
                If _UploadAlternatifSimultanee Then
                    pbInstall.Maximum = _fichiersATelecharger.Count * 2
                    pbInstall.Value += 1
                Else
                    pbInstall.Maximum = _fichiersATelecharger.Count
                    pbInstall.Value = _fichiersATelecharger.Count - _fichiersResteATelecharger.Count + 1
                End If
            End If
            Windows.Forms.Application.DoEvents()
            If File.Exists(_repertoireTemp & "\" & _fichiersResteATelecharger(0).ToString) Then
                If _fichiersResteATelecharger.Count <= _fichiersATelecharger.Count Then
                    If Not lblInformation Is Nothing Then
                        lblInformation.Text = "Copie vers le serveur du fichier " & (_fichiersATelecharger.Count - _fichiersResteATelecharger.Count + 1) & " sur " & _fichiersATelecharger.Count
                    End If
                    Windows.Forms.Application.DoEvents()
                End If
                ' The remote name is the relative name as it stands, whereas the synchronous path
                ' in Uploader keeps only the file name.
                _myFTPOnyx.BeginSTOR(_repertoireTemp & "\" & _fichiersResteATelecharger(0).ToString, _fichiersResteATelecharger(0).ToString, New AsyncCallback(AddressOf UploadSuite))
            Else
                If Not pbTelechargement Is Nothing Then
                    pbTelechargement.Value = 1
                    pbTelechargement.Maximum = 1
                End If
                If Not lblTelechPourc Is Nothing Then
                    lblTelechPourc.Text = String.Empty
                End If
                UploadSuite(Nothing)
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Telechargement.UploadEtape1", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
    End Sub

    ''' <summary>
    ''' Ends the finished upload, drops it from the remaining list and starts the next one. After
    ''' the last one, it deletes the .enCours copy of the list on the server, closes the session and
    ''' invokes the stored callback.
    ''' </summary>
    Private Sub UploadSuite(ByVal asyncResult As IAsyncResult)
        Try
            If Not asyncResult Is Nothing Then _myFTPOnyx.EndSTOR(asyncResult)

            _fichiersResteATelecharger.RemoveAt(0)
            If _fichiersResteATelecharger.Count > 0 Then
                UploadEtape1()
            Else
                'Suppression du fichier temporaire *.enCours sur le serveur FTP
                _myFTPOnyx.DELE(FichierXML & ".enCours")
                _myFTPOnyx.QUIT()
                If Not lblInformation Is Nothing Then
                    lblInformation.Text = "Téléchargement vers le serveur terminé"
                End If
                If Not pbTelechargement Is Nothing Then pbTelechargement.Value = 0
                If Not pbInstall Is Nothing Then pbInstall.Value = 0
                System.Windows.Forms.Application.DoEvents()

                ' When the last file was skipped, the callback receives Nothing.
                _methodeRetour.Invoke(asyncResult)
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Telechargement.UploadSuite", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
    End Sub

    ''' <summary>
    ''' Files always land in _repertoireTemp. In remote mode without a callback, only the first name
    ''' is fetched: over FTP when modif, after the server list is moved to its .enCours name, and
    ''' over HTTP otherwise. With a callback, TelechargementEtape1 fetches every file and calls it
    ''' at the end. In local mode, files are copied from _repMAJ instead.
    ''' </summary>
    Public Function Telecharger(ByVal destination As String, Optional ByVal MethodeSortie As AsyncCallback = Nothing, Optional ByVal modif As Boolean = False) As Boolean
        'Lance le téléchargement des fichiers spécifiés dans _fichiersATelecharger et les dépose
        'dans le répertoire temporaire
        Dim resultat As Boolean = True
        Try
            ' Records modif so that TelechargementSuite knows which end call to use.
            If modif Then _FTP = True Else _FTP = False

            _methodeRetour = MethodeSortie
            _fichiersResteATelecharger = New ArrayList
            _fichiersResteATelecharger.AddRange(_fichiersATelecharger)

            If _fichiersATelecharger Is Nothing Then _fichiersATelecharger = New ArrayList

            If DorvoTor.ObjParametresClient Is Nothing OrElse Not DorvoTor.ObjParametresClient.MajLocales OrElse _
                (DorvoTor.ObjFichierConfig.PosteReferent AndAlso Not DorvoTor.ObjParametresClient.ReferentMajLocales) Then
                ' Only modif opens an FTP session; every other transfer goes over HTTP.
                If modif Then
                    resultat = Connexion()
                End If
                If resultat Then
                    resultat = oTransfertsHTTP.ConnexionHTTP
                End If
                If resultat Then
                    If MethodeSortie Is Nothing Then
                        If modif Then
                            ' In modif mode, the server list is renamed to FichierXML.enCours
                            ' unless that name already exists, and in both cases the name to fetch
                            ' becomes the .enCours one. UploadSuite later deletes that name, and
                            ' RenommeMAJTXT renames it back.
                            resultat = _myFTPOnyx.ExistFile((_fichiersATelecharger(0).ToString & ".enCours"))
                            If Not resultat Then
                                _myFTPOnyx.RENAME(_fichiersATelecharger(0).ToString, _fichiersATelecharger(0).ToString & ".enCours")
                                _fichiersATelecharger.Clear()
                                _fichiersATelecharger.Add(FichierXML & ".enCours")
                                resultat = True
                            Else
                                _fichiersATelecharger.Clear()
                                _fichiersATelecharger.Add(FichierXML & ".enCours")
                                resultat = True
                            End If
                        End If

                        If resultat Then
                            If modif Then
                                ' On a failed RETR, the partial local file is deleted and the
                                ' session closed; the False result reaches RecupFichierXML.
                                resultat = _myFTPOnyx.RETR(Path.GetFileName((_fichiersATelecharger(0).ToString)), _repertoireTemp & "\" & _fichiersATelecharger(0).ToString.Replace("/", "\"))
                                If Not resultat Then
                                    LoggingManager.LogException(Nothing, "Probleme lors du telechargement de " & _fichiersATelecharger(0).ToString, LoggingManager.eTypeLogApplication.Log_Seul)
                                    File.Delete(_repertoireTemp & "\" & _fichiersATelecharger(0).ToString.Replace("/", "\"))
                                    DeConnexion()
                                End If
                            Else
                                Try
                                    ' The HTTP address is built by GetUrl from the file name only,
                                    ' while the local path keeps any sub-path of the name, with
                                    ' '/' turned into '\'. RecupFichierXML reads the file right
                                    ' after this returns.
                                    oTransfertsHTTP.BeginDownloadHTTP(GetUrl(Path.GetFileName((_fichiersATelecharger(0).ToString))), _repertoireTemp & "\" & _fichiersATelecharger(0).ToString.Replace("/", "\"))
                                Catch ex As Exception
                                    LoggingManager.LogException(ex, "Telechargement.Telecharger(oTransfertsHTTP.BeginDownloadHTTP fichier XML)", LoggingManager.eTypeLogApplication.Log_Seul)
                                    resultat = False
                                End Try
                            End If
                        End If
                    Else
                        TelechargementEtape1()
                    End If
                End If

            Else
                If MethodeSortie Is Nothing Then
                    ' Local mode without a callback copies the first file from _repMAJ, clearing
                    ' attributes before and after the copy, because File.Copy cannot overwrite a
                    ' read-only target. A missing source returns False.
                    If File.Exists(_repMAJ & Path.GetFileName((_fichiersATelecharger(0).ToString))) Then
                        Try
                            If File.Exists(_repertoireTemp & "\" & _fichiersATelecharger(0).ToString.Replace("/", "\")) Then
                                File.SetAttributes(_repertoireTemp & "\" & _fichiersATelecharger(0).ToString.Replace("/", "\"), FileAttributes.Normal)
                            End If
                            File.Copy(_repMAJ & Path.GetFileName((_fichiersATelecharger(0).ToString)), _repertoireTemp & "\" & _fichiersATelecharger(0).ToString.Replace("/", "\"), True)
                            If File.Exists(_repertoireTemp & "\" & _fichiersATelecharger(0).ToString.Replace("/", "\")) Then
                                File.SetAttributes(_repertoireTemp & "\" & _fichiersATelecharger(0).ToString.Replace("/", "\"), FileAttributes.Normal)
                            End If
                            Return True
                        Catch ex As Exception
                            LoggingManager.LogException(ex, "Telechargement.Telecharger : ERREUR lors de la COPIE LOCALE du fichier " & _fichiersATelecharger(0).ToString, LoggingManager.eTypeLogApplication.Log_Seul)
                            Return False
                        End Try
                    Else
                        Return False
                    End If

                Else
                    TelechargementEtape1()
                End If
            End If

            Return resultat
        Catch ex As Exception
            LoggingManager.LogException(ex, "Telechargement.Telecharger", LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Starts the transfer of the first remaining file and makes TelechargementSuite follow it.
    ''' Remote mode calls BeginDownloadHTTP through its delegate's BeginInvoke, so the download and
    ''' TelechargementSuite run on a thread-pool thread. Local mode copies from _repMAJ and calls
    ''' TelechargementSuite directly, so the whole chain and the final callback run inside the first
    ''' call.
    ''' </summary>
    Private Sub TelechargementEtape1()
        Try
            If DorvoTor.ObjParametresClient Is Nothing OrElse Not DorvoTor.ObjParametresClient.MajLocales OrElse _
                (DorvoTor.ObjFichierConfig.PosteReferent AndAlso Not DorvoTor.ObjParametresClient.ReferentMajLocales) Then
                If Not _myFTPOnyx Is Nothing Then
                    _myFTPOnyx.LabelAffichageTauxTransfertFTP = lblTelechPourc
                    _myFTPOnyx.ProgressBarFTP = pbTelechargement
                End If

                If Not pbInstall Is Nothing Then
                    pbInstall.Maximum = _fichiersATelecharger.Count
                    ' The bar shows the position of the current file: 4 files with 4 left gives 4
                    ' − 4 + 1 = 1 of 4.
                    pbInstall.Value = _fichiersATelecharger.Count - _fichiersResteATelecharger.Count + 1
                End If
                Windows.Forms.Application.DoEvents()

                If _fichiersResteATelecharger.Count <= _fichiersATelecharger.Count Then
                    ' The label reads "Copie" on stations set up for local updates and
                    ' "Téléchargement" otherwise, with the same n sur N numbering.
                    If Not DorvoTor.ObjParametresClient Is Nothing AndAlso _
                        ((DorvoTor.ObjParametresClient.MajLocales AndAlso Not DorvoTor.ObjFichierConfig.PosteReferent) OrElse _
                        (DorvoTor.ObjFichierConfig.PosteReferent AndAlso DorvoTor.ObjParametresClient.ReferentMajLocales)) Then
                        If Not lblInformation Is Nothing Then
                            lblInformation.Text = "Copie du fichier " & (_fichiersATelecharger.Count - _fichiersResteATelecharger.Count + 1) & " sur " & _fichiersATelecharger.Count
                        End If

                    Else
                        If Not lblInformation Is Nothing Then
                            lblInformation.Text = "Téléchargement du fichier " & (_fichiersATelecharger.Count - _fichiersResteATelecharger.Count + 1) & " sur " & _fichiersATelecharger.Count
                        End If

                    End If
                    Windows.Forms.Application.DoEvents()
                End If

                Dim Client As TransfertsHTTP.DownloadDelegate = AddressOf oTransfertsHTTP.BeginDownloadHTTP
                ' The delegate itself is passed as the state object of the asynchronous call.
                Client.BeginInvoke(GetUrl(Path.GetFileName((_fichiersResteATelecharger(0).ToString))), _repertoireTemp & "\" & _fichiersResteATelecharger(0).ToString.Replace("/", "\"), AddressOf TelechargementSuite, Client)
            Else
                If Not pbInstall Is Nothing Then
                    pbInstall.Maximum = _fichiersATelecharger.Count
                    pbInstall.Value = _fichiersATelecharger.Count - _fichiersResteATelecharger.Count + 1
                End If
                Windows.Forms.Application.DoEvents()

                ' A file missing from the shared folder is skipped without a log entry: the
                ' download bar is shown full and the chain moves on.
                If File.Exists(_repMAJ & Path.GetFileName((_fichiersResteATelecharger(0).ToString))) Then
                    If _fichiersResteATelecharger.Count <= _fichiersATelecharger.Count Then
                        If Not DorvoTor.ObjParametresClient Is Nothing AndAlso _
                            ((DorvoTor.ObjParametresClient.MajLocales AndAlso Not DorvoTor.ObjFichierConfig.PosteReferent) OrElse _
                            (DorvoTor.ObjFichierConfig.PosteReferent AndAlso DorvoTor.ObjParametresClient.ReferentMajLocales)) Then
                            If Not lblInformation Is Nothing Then
                                lblInformation.Text = "Copie du fichier " & (_fichiersATelecharger.Count - _fichiersResteATelecharger.Count + 1) & " sur " & _fichiersATelecharger.Count
                            End If
                        Else
                            If Not lblInformation Is Nothing Then
                                lblInformation.Text = "Téléchargement du fichier " & (_fichiersATelecharger.Count - _fichiersResteATelecharger.Count + 1) & " sur " & _fichiersATelecharger.Count
                            End If
                        End If
                        Windows.Forms.Application.DoEvents()
                    End If
                    Try
                        If File.Exists(_repertoireTemp & "\" & _fichiersResteATelecharger(0).ToString.Replace("/", "\")) Then
                            File.SetAttributes(_repertoireTemp & "\" & _fichiersResteATelecharger(0).ToString.Replace("/", "\"), FileAttributes.Normal)
                        End If
                        File.Copy(_repMAJ & Path.GetFileName((_fichiersResteATelecharger(0).ToString)), _repertoireTemp & "\" & _fichiersResteATelecharger(0).ToString.Replace("/", "\"), True)
                        If File.Exists(_repertoireTemp & "\" & _fichiersResteATelecharger(0).ToString.Replace("/", "\")) Then
                            File.SetAttributes(_repertoireTemp & "\" & _fichiersResteATelecharger(0).ToString.Replace("/", "\"), FileAttributes.Normal)
                        End If

                    Catch ex As Exception
                        ' A copy error is logged and the chain continues; thrMAJStart_FIN then
                        ' finds no archive for that row and skips it.
                        LoggingManager.LogException(ex, "Telechargement.TelechargementEtape1 : ERREUR lors de la COPIE LOCALE du fichier " & _fichiersATelecharger(0).ToString, LoggingManager.eTypeLogApplication.Log_Seul)
                    End Try
                    TelechargementSuite(Nothing)
                Else
                    If Not pbTelechargement Is Nothing Then
                        pbTelechargement.Value = 1
                        pbTelechargement.Maximum = 1
                    End If
                    If Not lblTelechPourc Is Nothing Then lblTelechPourc.Text = String.Empty

                    TelechargementSuite(Nothing)
                End If
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Telechargement.TelechargementSuite", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
    End Sub

    ''' <summary>
    ''' Ends the finished transfer, removes it from the remaining list and starts the next. After
    ''' the last one, it closes the connections, resets the displays and invokes the stored
    ''' callback, unless AbortMAJ was raised.
    ''' </summary>
    Private Sub TelechargementSuite(ByVal asyncResult As IAsyncResult)
        Try
            If Not asyncResult Is Nothing Then
                If _FTP Then
                    ' With a Nothing result, from a local copy or a skipped file, there is nothing
                    ' to end.
                    _myFTPOnyx.EndRETR(asyncResult)
                Else
                    oTransfertsHTTP.EndDownloadHTTP(asyncResult, lblInformation)
                End If
            End If

            ' The head entry is removed on every call, whether its transfer worked or not, which
            ' is what moves the chain forward.
            _fichiersResteATelecharger.RemoveAt(0)
            If _fichiersResteATelecharger.Count > 0 Then
                TelechargementEtape1()
            Else
                ' AbortMAJ is checked only after the last file, so an abort still lets the
                ' remaining transfers run first.
                If Not DorvoTor.AbortMAJ Then

                    If DorvoTor.ObjParametresClient Is Nothing OrElse Not DorvoTor.ObjParametresClient.MajLocales OrElse _
                        (DorvoTor.ObjFichierConfig.PosteReferent AndAlso Not DorvoTor.ObjParametresClient.ReferentMajLocales) Then
                        If Not _myFTPOnyx Is Nothing Then
                            _myFTPOnyx.QUIT()
                        End If
                        oTransfertsHTTP.DeConnexionHTTP()
                        If Not lblInformation Is Nothing Then
                            lblInformation.Text = "Téléchargement terminé"
                        End If
                    Else
                        If Not lblInformation Is Nothing Then
                            lblInformation.Text = "Copie des fichiers terminée"
                        End If
                    End If

                    If Not pbTelechargement Is Nothing Then pbTelechargement.Value = 0
                    If Not pbInstall Is Nothing Then pbInstall.Value = 0
                    If Not lvInfo Is Nothing Then lvInfo.Items.Clear()
                    If Not TexDescription Is Nothing Then TexDescription.Text = String.Empty
                    System.Windows.Forms.Application.DoEvents()
                    If Not _methodeRetour Is Nothing Then _methodeRetour.Invoke(asyncResult)
                Else
                    oTransfertsHTTP.DeConnexionHTTP()
                    If Not lblInformation Is Nothing Then
                        lblInformation.Text = "Perte de connexion lors de la mise à jour."
                    End If
                    If Not lblInformation2 Is Nothing Then
                        lblInformation2.Text = "Le logiciel réessayera dans un moment."
                    End If

                    LoggingManager.LogException(Nothing, "Coupure de connexion en cours de MAJ", LoggingManager.eTypeLogApplication.Log_Seul)

                    Try
                        pbInstall.Value = 0
                        pbTelechargement.Value = 0
                        lblTelechPourc.Text = String.Empty
                        lvInfo.Items.Clear()
                        _majEnCours = False
                        ' Aborts the update thread and waits for it, ignoring any error. It then
                        ' starts a new lowest-priority thread on thrMAJStart with CmdArgs2 "3600",
                        ' so the next check begins after an hour.
                        DorvoTor.thrMAJ.Abort()
                        DorvoTor.thrMAJ.Join()
                    Catch
                    End Try
                    DorvoTor.thrMAJ = New Thread(AddressOf Me.thrMAJStart)
                    DorvoTor.thrMAJ.Priority = ThreadPriority.Lowest
                    DorvoTor.CmdArgs2 = "3600"
                    DorvoTor.thrMAJ.Start()

                End If
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Telechargement.TelechargementSuite", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
    End Sub

    ''' <summary>
    ''' Opens a new FTP session and renames FichierXML.enCours back to FichierXML, the reverse of
    ''' the rename done by Telecharger in modif mode.
    ''' </summary>
    Public Sub RenommeMAJTXT()
        Try
            If Connexion() Then
                _myFTPOnyx.RENAME(FichierXML & ".enCours", FichierXML)
                _myFTPOnyx.QUIT()
            End If

        Catch ex As Exception
            LoggingManager.LogException(ex, "Telechargement.RenommeMAJTXT", LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
    End Sub

    ''' <summary>
    ''' Reads four InstallRoot keys under LocalMachine in the order written. The first key that
    ''' exists decides, and the result is True when its Path value is non-empty, so an existing key
    ''' with an empty Path gives False even if a later key has one.
    ''' </summary>
    Private Function HasACCESS() As Boolean
        ' Test la présence d'Access dans la BDD de registre
        Dim InstallURL As String = String.Empty
        Try
            Dim scan As Microsoft.Win32.RegistryKey
            ' scan is to “scan” through the registry keys and sub keys.
            scan = Microsoft.Win32.Registry.LocalMachine

            Dim test1 As Microsoft.Win32.RegistryKey = scan.OpenSubKey("SOFTWARE\Microsoft\Office\9.0\Access\InstallRoot")
            Dim test2 As Microsoft.Win32.RegistryKey = scan.OpenSubKey("SOFTWARE\Microsoft\Office\10.0\Access\InstallRoot")
            Dim test3 As Microsoft.Win32.RegistryKey = scan.OpenSubKey("SOFTWARE\Microsoft\Office\11.0\Access\InstallRoot")
            Dim test4 As Microsoft.Win32.RegistryKey = scan.OpenSubKey("SOFTWARE\Microsoft\Office\12.0\Access\InstallRoot")
            If Not test1 Is Nothing Then
                InstallURL = test1.GetValue("Path", "").ToString
            ElseIf Not test2 Is Nothing Then
                InstallURL = test2.GetValue("Path", "").ToString
            ElseIf Not test3 Is Nothing Then
                InstallURL = test3.GetValue("Path", "").ToString
            ElseIf Not test4 Is Nothing Then
                InstallURL = test4.GetValue("Path", "").ToString
            End If
            If Not test1 Is Nothing Then test1.Close()
            If Not test2 Is Nothing Then test2.Close()
            If Not test3 Is Nothing Then test3.Close()
            If Not test4 Is Nothing Then test4.Close()

            If Not scan Is Nothing Then scan.Close()
            Return Not String.IsNullOrEmpty(InstallURL)
        Catch ex As Exception
            LoggingManager.LogException(ex, "Telechargement.HasACCESS (ACCES BASE DE REGISTRE en lecture !)", LoggingManager.eTypeLogApplication.Log_Seul)
            Return False
        End Try
    End Function

    Private Function Test_MAJ_ZIP(ByVal Priorite As Integer, ByVal PrioriteExclue As Integer) As Integer
        ' spécifie si on traite uniquement les téléchargements indispensables
        ' en cours (priorite = 1) ou si l'on traite toutes les autres mises à
        ' jour (-1 si toutes les MAJ, 2 si MAJ secondaire, 3 si MAJ tertiaire...)
        ' Retour : nombre de fichiers à télécharger, 0 si aucun, -1 en cas d'erreur

        Dim i As Integer
        Dim NBR_MAJ_A_FAIRE As Integer = -1

        Dim lviItem As ListViewItem
        Dim strNom As String
        Dim cptFichier As Integer
        Dim lngPriorite As Long
        Dim strDesc As String

        Dim newApp As Boolean

        Dim taille As Long
        Dim txtTaille As String
        Dim PossedeSimu As Boolean = False

        Try
            ' Remembered for thrMAJStart_FIN, which gives the external updater one more argument
            ' when only priority 1 files were queued.
            _majProgTelechargement = Priorite = 1

            _fichiersATelecharger = New ArrayList
            _fichierRowsATelecharger = New ArrayList


            'LECTURE DE L'ANCIEN FICHIER XML :
            If System.IO.File.Exists(PathApplicationData & FichierXML) Then
                ' When the local list is missing, every licensed application counts as new and all
                ' of its files are queued.
                _oldGestionMAJ = New GestionMAJ

                _oldGestionMAJ.ReadXml(PathApplicationData & FichierXML)
            Else : _oldGestionMAJ = Nothing
            End If

            If Not lvInfo Is Nothing Then
                lvInfo.Items.Clear()
            End If


            For Each application As GestionMAJ.APPLICATIONRow In objGestionMAJ.APPLICATION.Rows
                strNom = application.nom

                Dim OK As Boolean = False

                ' Applications are matched by exact name, ignoring case, against licence counters;
                ' a name not listed here is logged and skipped. "Kits de commercialisation"
                ' depends on PossedeSimu, which is set only by rows met earlier in this loop, so
                ' the row order of the server list matters.
                Select Case strNom
                    Case "Simu 4 : Statut social du conjoint"
                        If ObjParametresClient.Logiciel04 > 0 Then OK = True : PossedeSimu = True
                    Case "Simu 5 : Epargne retraite entreprise"
                        If ObjParametresClient.Logiciel05 > 0 Then OK = True

                    Case "OutilsDocs_Application"
                        If ObjParametresClient.Logiciel10 > 0 Then OK = True
                    Case "Docs"
                        If ObjParametresClient.Logiciel10 > 0 Then OK = True

                    Case "Dordabex_Application"
                        If ObjParametresClient.Logiciel01 > 0 OrElse ObjParametresClient.Logiciel02 > 0 OrElse ObjParametresClient.Logiciel03 > 0 _
                            OrElse ObjParametresClient.Logiciel04 > 0 OrElse ObjParametresClient.Logiciel05 > 0 _
                            OrElse ObjParametresClient.Logiciel06 > 0 OrElse ObjParametresClient.Logiciel07 > 0 OrElse ObjParametresClient.Logiciel08 > 0 Then
                            OK = True : PossedeSimu = True
                        End If
                    Case "Dordabex"
                        If ObjParametresClient.Logiciel01 > 0 OrElse ObjParametresClient.Logiciel02 > 0 OrElse ObjParametresClient.Logiciel03 > 0 _
                            OrElse ObjParametresClient.Logiciel04 > 0 OrElse ObjParametresClient.Logiciel05 > 0 _
                            OrElse ObjParametresClient.Logiciel06 > 0 OrElse ObjParametresClient.Logiciel07 > 0 OrElse ObjParametresClient.Logiciel08 > 0 Then
                            OK = True : PossedeSimu = True
                        End If

                    Case "Telechargement" : OK = True
                    Case "TortaTix" : OK = True
                    Case "Prerequis" : OK = True


                    Case "Kits de commercialisation"
                        If PossedeSimu Then OK = True

                    Case "Simu 7 : Retraite Express"
                        If ObjParametresClient.Logiciel07 > 0 Then OK = True
                    Case "Simu 8 : Audit Prevoyance"
                        If ObjParametresClient.Logiciel08 > 0 Then OK = True
                    Case "Retraite Express"
                        If ObjParametresClient.Logiciel07 > 0 Then OK = True
                    Case "Audit Prevoyance"
                        If ObjParametresClient.Logiciel08 > 0 Then OK = True


                    Case Else
                        LoggingManager.LogException(Nothing, "Telechargement.Test_MAJ_ZIP : Nom de logiciel inconnu : " & strNom, LoggingManager.eTypeLogApplication.Log_Seul)
                End Select

                If OK Then

                    lngPriorite = application.priorite
                    strDesc = application.description

                    newApp = True

                    ' Priorite -1 accepts every application; otherwise only applications with
                    ' exactly that priority are queued.
                    If lngPriorite = Priorite OrElse Priorite = -1 Then
                        If Not lvInfo Is Nothing Then
                            lviItem = New ListViewItem("", 0)
                            lviItem.SubItems.Add(strNom)
                            lviItem.SubItems.Add("?")
                            lviItem.SubItems.Add(strDesc)
                            lvInfo.Items.AddRange(New ListViewItem() {lviItem})

                            ' Selects the first row of the list, not the one just added.
                            lvInfo.Items(0).Selected = True
                        End If
                        cptFichier = 0
                        taille = 0

                        ' La v6.0 implique d'avoir une vérification complète, sinon notre logiciel
                        ' optant pour télécharger uniquement les fichiers obsolètes,
                        ' loupera une mise à jour possible dans le cas où une MAJ MANUELLE ou self-installaction de poste

                        If Not _oldGestionMAJ Is Nothing Then
                            i = 0
                            ' i counts the applications under the first MAJ row until the name
                            ' matches. It is then used as an index into the APPLICATION table
                            ' below, which relies on both listings having the same order.
                            For Each appRow As GestionMAJ.APPLICATIONRow In _oldGestionMAJ.MAJ(0).GetAPPLICATIONRows
                                If appRow.nom = strNom Then
                                    newApp = False
                                    Exit For
                                End If
                                i += 1
                            Next
                        End If


                        For Each fichier As GestionMAJ.FICHIERRow In application.GetFICHIERRows

                            ' For a new application, every file is queued. Otherwise a file is
                            ' queued when it is missing from the local entry or its version is
                            ' greater, for example local 3 and server 4. Files listed only locally
                            ' are left untouched.
                            If newApp Then
                                If fichier.type = "ZIP" OrElse fichier.type = "SIMU" Then
                                    ' ZIP and SIMU files are fetched under their own name and
                                    ' others as name + ".zip". The row is added in step, so names
                                    ' and rows keep the same order.
                                    _fichiersATelecharger.Add((fichier.nom))
                                Else
                                    _fichiersATelecharger.Add((fichier.nom & ".zip"))
                                End If
                                _fichierRowsATelecharger.Add(fichier)

                                cptFichier += 1
                                taille += fichier.taille
                            Else
                                'pour chaque fichier du XML local
                                Dim FichPasDsVconfig As Boolean = True
                                For Each fichierOld As GestionMAJ.FICHIERRow In _oldGestionMAJ.APPLICATION(i).GetFICHIERRows
                                    'pour chaque fichier du nouveau XML
                                    If fichier.nom = fichierOld.nom Then
                                        FichPasDsVconfig = False
                                        If fichier.version > fichierOld.version Then
                                            If fichier.type = "ZIP" OrElse fichier.type = "SIMU" Then
                                                _fichiersATelecharger.Add((fichier.nom))
                                            Else
                                                _fichiersATelecharger.Add((fichier.nom & ".zip"))
                                            End If
                                            _fichierRowsATelecharger.Add(fichier)

                                            cptFichier += 1
                                            taille += fichier.taille
                                        End If
                                        Exit For
                                    End If
                                Next
                                ' Ce fichier n'est pas présent dans le XML local
                                ' ==> C'est donc une nouvelle version
                                If FichPasDsVconfig Then
                                    If fichier.type = "ZIP" OrElse fichier.type = "SIMU" Then
                                        _fichiersATelecharger.Add((fichier.nom))
                                    Else
                                        _fichiersATelecharger.Add((fichier.nom & ".zip"))
                                    End If
                                    _fichierRowsATelecharger.Add(fichier)

                                    cptFichier += 1
                                    taille += fichier.taille
                                End If

                            End If
                        Next

                        ' Size in thousands of bytes (12,345 gives "12"), written into the size
                        ' column of the last ListView row added.
                        txtTaille = Format(taille / 1000, "0")

                        If Not lvInfo Is Nothing Then
                            lvInfo.Items(lvInfo.Items.Count - 1).SubItems(2).Text = txtTaille
                        End If

                    End If

                End If

            Next


            ' Counted before the list file is appended below, so the return value counts update
            ' files only.
            NBR_MAJ_A_FAIRE = _fichiersATelecharger.Count


            If NBR_MAJ_A_FAIRE > 0 Then
                _majEnCours = True

                Try
                    ' Clears the whole working folder, including the list file just downloaded,
                    ' then queues the list file again so it is present when thrMAJStart_FIN runs.
                    ' If the folder does not exist, the list file is not queued again.
                    If Directory.Exists(_repertoireTemp & "\") Then
                        Directory.Delete(_repertoireTemp & "\", True)
                        Directory.CreateDirectory(_repertoireTemp & "\")
                        _fichiersATelecharger.Add(FichierXML)
                    End If
                Catch ex As Exception
                    LoggingManager.LogException(ex, "Telechargement.Test_MAJ_ZIP", LoggingManager.eTypeLogApplication.Log_Seul)
                End Try

                If Not FenetrePrincipale Is Nothing Then
                    ' OUVERTURE DE LA FENETRE PRINCIPALE POUR POUVOIR VOIR LE TELECHARGEMENT
                    FenetrePrincipale.Show()
                    FenetrePrincipale.WindowState = FormWindowState.Normal
                    FenetrePrincipale.Focus()
                End If

                ' Starts the chain with thrMAJStart_FIN as callback; its Boolean result is not
                ' checked. In remote mode this returns while downloads continue in the background;
                ' in local mode the copies and thrMAJStart_FIN all run inside this call.
                Telecharger(_repertoireTemp, AddressOf thrMAJStart_FIN, False)

                Return NBR_MAJ_A_FAIRE

            Else
                ' PAS DE MAJ
                Return 0
            End If
        Catch ex As Exception
            LoggingManager.LogException(ex, "Telechargement.Test_MAJ_ZIP : ", LoggingManager.eTypeLogApplication.Log_Seul)
            ' In the first pass, thrMAJStart simply goes on to the second pass on -1; in the
            ' second pass it logs a problem and continues with the normal wait.
            Return -1
        End Try
    End Function

#End Region

End Class
