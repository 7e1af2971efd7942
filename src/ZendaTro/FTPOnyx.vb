Option Compare Text

Imports System.IO
Imports System.Windows.Forms
Imports Rebex.Net

''' <summary>
''' Classe Utilitaire permettant de gerer les transferts FTP de fichiers
''' </summary>
Public Class FTPOnyx

    ''' <summary>
    ''' Wraps a Rebex Ftp client so that failures come back as values (False, -1, an empty string or
    ''' Nothing) rather than exceptions. Remote paths are rewritten with forward slashes and local
    ''' paths with the local separator, and many operations check their own result by reading back a
    ''' size or the current directory. Begin/End transfer pairs store the expected size and start
    ''' time in fields that the TransferProgress handler reads to update optional controls until the
    ''' End call clears them. CONNECT keeps its arguments so STOR can reconnect.
    ''' </summary>
    Private WithEvents _connexion As Ftp
    Private _myProgressBar As ProgressBar
    Private _myLabelAffichagePourcentage As Label
    Private _myLabelAffichageTauxTransfert As Label
    ''' <summary>
    ''' Expected byte count of the current transfer, used as the divisor for the percentage and
    ''' compared with the byte count returned by EndSTOR and EndRETR; it is 1 until a Begin call
    ''' sets it.
    ''' </summary>
    Private _tailleFichierTransfere As Long
    ''' <summary>
    ''' Start time of the current asynchronous transfer; TransferProgress measures elapsed seconds
    ''' from it.
    ''' </summary>
    Private _dateDebutTransfert As Date
    ''' <summary>
    ''' The server, login, password and port fields are filled by CONNECT and read back only by STOR
    ''' to log in again after an FTP failure.
    ''' </summary>
    Private _url As String
    Private _login As String
    Private _pwd As String
    Private _port As Integer

#Region "Proprietes"

    ''' <summary>
    ''' Holds the size recorded by the last BeginSTOR or BeginRETR, or the initial value 1 when
    ''' neither has run or EndRETR failed.
    ''' </summary>
    Public ReadOnly Property TailleFichierTransfere() As Long
        Get
            Return Me._tailleFichierTransfere
        End Get
    End Property

    ''' <summary>
    ''' Must be assigned before BeginSTOR or BeginRETR, because those calls set the bar's Maximum;
    ''' EndSTOR and EndRETR detach it, so it has to be set again for each transfer.
    ''' </summary>
    Public WriteOnly Property ProgressBarFTP() As ProgressBar
        Set(ByVal value As ProgressBar)
            Me._myProgressBar = value
        End Set
    End Property

    ''' <summary>
    ''' Label that TransferProgress fills with a whole percentage; it is detached by the End calls
    ''' like the progress bar.
    ''' </summary>
    Public WriteOnly Property LabelAffichagePourcentageFTP() As Label
        Set(ByVal value As Label)
            Me._myLabelAffichagePourcentage = value
        End Set
    End Property

    ''' <summary>
    ''' Label that TransferProgress fills with an average rate in ko/s; it is detached by the End
    ''' calls like the progress bar.
    ''' </summary>
    Public WriteOnly Property LabelAffichageTauxTransfertFTP() As Label
        Set(ByVal value As Label)
            Me._myLabelAffichageTauxTransfert = value
        End Set
    End Property

#End Region

#Region "Methodes"

    Public Sub New()
        Me._connexion = New Ftp
        ' Starting at 1 keeps the percentage division in TransferProgress from dividing by zero
        ' before any Begin call has set a real size.
        Me._tailleFichierTransfere = 1
        Me._dateDebutTransfert = Nothing
        Me._myProgressBar = Nothing
        Me._myLabelAffichagePourcentage = Nothing
        Me._myLabelAffichageTauxTransfert = Nothing
    End Sub

    ''' <summary>
    ''' Permet de transferer un fichier vers le serveur FTP
    ''' </summary>
    ''' <param name="nomFichierLocal">Chemin absolu du fichier source à transferer sur le serveur FTP</param>
    ''' <param name="nomFichierFTP">Nom de fichier (chemin relatif si besoin)</param>
    ''' <param name="nbTentatives">Nombre de tentatives de reprise en cas de deconnection du FTP</param>
    Public Function STOR(ByVal nomFichierLocal As String, ByVal nomFichierFTP As String, Optional ByVal nbTentatives As Integer = -1) As Boolean
        Try
            If Not Me._connexion Is Nothing Then
                ' The local path gets the platform separator and the remote path gets forward
                ' slashes, so callers may pass either style.
                nomFichierLocal = nomFichierLocal.Replace("/", System.IO.Path.DirectorySeparatorChar)
                nomFichierFTP = nomFichierFTP.Replace(System.IO.Path.DirectorySeparatorChar, "/")
                Dim fichier As New FileInfo(nomFichierLocal)
                ' Sets a three-minute timeout; it is reset on every call, including the recursive
                ' retry.
                Me._connexion.Timeout = 180000

                ' Succeeds only when the byte count reported by PutFile equals the local file
                ' length: a 2048-byte file must report 2048.
                Return (Me._connexion.PutFile(nomFichierLocal, nomFichierFTP) = fichier.Length)
            Else
                Return False
            End If
        Catch fex As FtpException
            ' Retries only when nbTentatives is 0. The default of -1 never retries, and the
            ' recursive call passes 1, which stops further retries. If reconnecting fails, control
            ' leaves the Catch block and the function returns the default False.
            If nbTentatives > -1 AndAlso nbTentatives < 1 Then
                Try
                    Me._connexion.Timeout += 60000
                    Dim typeTransfert As FtpTransferType = Me._connexion.TransferType
                    Dim modePassif As Boolean = Me._connexion.Passive
                    Dim repertoireCourant As String = Me.PWD
                    ' Disconnecting first makes CONNECT open a fresh session, because CONNECT
                    ' returns at once while the state is still Connected. The transfer type, mode
                    ' and directory of the previous session are restored on the new one.
                    Me.QUIT()
                    If Me.CONNECT(_url, _login, _pwd, _port) Then
                        Me._connexion.SetTransferType(typeTransfert)
                        Me._connexion.Passive = modePassif
                        If repertoireCourant <> "" Then
                            Me.CWD(repertoireCourant)
                        End If
                        Return Me.STOR(nomFichierLocal, nomFichierFTP, nbTentatives + 1)
                    End If
                Catch ex As Exception
                    Return False
                End Try
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function BeginSTOR(ByVal nomFichierLocal As String, ByVal nomFichierFTP As String, ByVal callBack As AsyncCallback) As IAsyncResult
        Try
            If Not Me._connexion Is Nothing Then
                nomFichierLocal = nomFichierLocal.Replace("/", System.IO.Path.DirectorySeparatorChar)
                nomFichierFTP = nomFichierFTP.Replace(System.IO.Path.DirectorySeparatorChar, "/")
                Dim fichier As New System.IO.FileInfo(nomFichierLocal)
                ' FileInfo.Length throws for a missing file, which the Catch turns into Nothing,
                ' so no transfer starts.
                Me._tailleFichierTransfere = fichier.Length
                Me._dateDebutTransfert = Now
                If Me._tailleFichierTransfere <> -1 Then
                    ' An empty file gets a Maximum of 1 so the bar still has a non-zero range; a
                    ' 10000-byte file gets a Maximum of 10000.
                    If Not Me._myProgressBar Is Nothing And Me._tailleFichierTransfere > 0 Then
                        Me._myProgressBar.Maximum = CInt(Math.Min(Me._tailleFichierTransfere, Integer.MaxValue))
                    ElseIf Not Me._myProgressBar Is Nothing Then
                        Me._myProgressBar.Maximum = 1
                    End If
                    ' Returns the Rebex asynchronous handle; the caller must pass it to EndSTOR on
                    ' this same instance, because the expected size is kept in a field that
                    ' another Begin call would overwrite.
                    Return Me._connexion.BeginPutFile(nomFichierLocal, nomFichierFTP, callBack, Nothing)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function EndSTOR(ByVal callBack As IAsyncResult) As Boolean
        Try
            If Not Me._connexion Is Nothing Then
                ' Blocks until the upload started by BeginSTOR ends, then compares the bytes sent
                ' with the local length recorded earlier.
                Dim taille As Long = Me._connexion.EndPutFile(callBack)
                Return (Me._tailleFichierTransfere = taille)
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        Finally
            ' Detaching the controls in Finally means a later transfer started without controls
            ' cannot update the previous screen.
            Me._myProgressBar = Nothing
            Me._myLabelAffichagePourcentage = Nothing
            Me._myLabelAffichageTauxTransfert = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Permet de recuperer un fichier du serveur FTP
    ''' </summary>
    ''' <param name="nomFichierFTP">Nom de fichier FTP (chemin relatif si necessaire)</param>
    ''' <param name="cheminLocal">Chemin absolu du fichier à recuperer sur le serveur FTP</param>
    Public Function RETR(ByVal nomFichierFTP As String, ByVal cheminLocal As String) As Boolean
        Try
            If Not Me._connexion Is Nothing Then
                cheminLocal = cheminLocal.Replace("/", System.IO.Path.DirectorySeparatorChar)
                nomFichierFTP = nomFichierFTP.Replace(System.IO.Path.DirectorySeparatorChar, "/")
                ' Asks for the remote size; the result is not kept here.
                Me.SIZE(nomFichierFTP)
                ' Success means GetFile wrote at least one byte to the local path.
                Return (Me._connexion.GetFile(nomFichierFTP, cheminLocal) > 0)
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function BeginRETR(ByVal nomFichierFTP As String, ByVal nomFichierLocal As String, ByVal callBack As AsyncCallback) As IAsyncResult
        Try
            If Not Me._connexion Is Nothing Then
                nomFichierLocal = nomFichierLocal.Replace("/", System.IO.Path.DirectorySeparatorChar)
                nomFichierFTP = nomFichierFTP.Replace(System.IO.Path.DirectorySeparatorChar, "/")
                ' SIZE returns -1 for a missing file or any error, which makes this method return
                ' Nothing without starting a download.
                Me._tailleFichierTransfere = Me.SIZE(nomFichierFTP)
                Me._dateDebutTransfert = Now
                If Me._tailleFichierTransfere <> -1 Then
                    If Not Me._myProgressBar Is Nothing And Me._tailleFichierTransfere > 0 Then
                        Me._myProgressBar.Maximum = CInt(Math.Min(Me._tailleFichierTransfere, Integer.MaxValue))
                    End If
                    ' As with BeginSTOR, the handle must be completed by EndRETR on the same
                    ' instance.
                    Return Me._connexion.BeginGetFile(nomFichierFTP, nomFichierLocal, callBack, Nothing)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function EndRETR(ByVal callBack As IAsyncResult) As Boolean
        Try
            If Not Me._connexion Is Nothing Then
                Dim result As Long = Me._connexion.EndGetFile(callBack)
                ' True only when the bytes received equal the remote size read by BeginRETR.
                Return (Me._tailleFichierTransfere = result)
            Else
                Return False
            End If
        Catch ex As Exception
            ' After a failure the size goes back to its initial value of 1 so later percentage
            ' divisions keep a non-zero divisor.
            Me._tailleFichierTransfere = 1
            Return False
        Finally
            Me._myProgressBar = Nothing
            Me._myLabelAffichagePourcentage = Nothing
            Me._myLabelAffichageTauxTransfert = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs on every progress event of the Rebex client. Each display is updated only when its
    ''' control was assigned, and any exception is swallowed so a display problem never propagates
    ''' out of the handler.
    ''' </summary>
    Public Sub TransferProgress(ByVal sender As Object, ByVal e As FtpTransferProgressEventArgs) Handles _connexion.TransferProgress
        Try
            If Not Me._myProgressBar Is Nothing Then
                If Me._tailleFichierTransfere > Integer.MaxValue Then
                    Me._myProgressBar.Value = CInt(e.BytesTransfered * CDbl(Integer.MaxValue) / Me._tailleFichierTransfere)
                Else
                    Me._myProgressBar.Value = e.BytesTransfered
                End If
            End If
            If Not Me._myLabelAffichagePourcentage Is Nothing Then
                ' The division gives a Double, which is rounded when stored in the Integer: 2500
                ' of 10000 bytes gives 25, and 2 of 3 bytes gives 67.
                Dim pourcentage As Integer = (e.BytesTransfered * 100) / Me._tailleFichierTransfere
                Me._myLabelAffichagePourcentage.Text = pourcentage.ToString & "%"
            End If
            If Not Me._myLabelAffichageTauxTransfert Is Nothing Then
                ' Converts the full date and time into a count of seconds so the
                ' start time can be subtracted from it.
                Dim idebut As Long = Now.Ticks \ TimeSpan.TicksPerSecond
                Dim idebutTotal As Long = Me._dateDebutTransfert.Ticks \ TimeSpan.TicksPerSecond
                Dim tauxTransfert As Integer
                If (idebut - idebutTotal) <> 0 Then
                    ' Average rate since the start, in kilobytes per second: 512000 bytes after 10
                    ' seconds gives 51200 / 1024 = 50. During the first second the difference is 0
                    ' and the rate shows 0.
                    tauxTransfert = (e.BytesTransfered / (idebut - idebutTotal)) / 1024
                Else
                    tauxTransfert = 0
                End If
                Me._myLabelAffichageTauxTransfert.Text = tauxTransfert.ToString & " ko/s"
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Function ABORT() As Boolean
        Try
            If Not Me._connexion Is Nothing Then
                ' Abort interrupts the transfer in progress; an interrupted Begin transfer then
                ' surfaces as an exception in EndSTOR or EndRETR, which they turn into False.
                Me._connexion.Abort()
            End If
            ' Also reports True when there is no client at all.
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function DELE(ByVal nomFichier As String) As Boolean
        Try
            If Not Me._connexion Is Nothing Then
                nomFichier = nomFichier.Replace(System.IO.Path.DirectorySeparatorChar, "/")
                Me._connexion.DeleteFile(nomFichier)
                ' Deletion counts as successful when the file no longer answers a size request;
                ' any SIZE failure is read as absence.
                Return Not Me.ExistFile(nomFichier)
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function RENAME(ByVal ancienNom As String, ByVal nouveauNom As String) As Boolean
        Try
            If Not Me._connexion Is Nothing Then
                ancienNom = ancienNom.Replace(System.IO.Path.DirectorySeparatorChar, "/")
                nouveauNom = nouveauNom.Replace(System.IO.Path.DirectorySeparatorChar, "/")
                Me._connexion.Rename(ancienNom, nouveauNom)
                ' Both checks always run, because And does not short-circuit: the old name must be
                ' gone and the new one must answer a size request.
                Return (Not Me.ExistFile(ancienNom) And Me.ExistFile(nouveauNom))
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function SIZE(ByVal nomFichier As String) As Long
        Try
            If Not Me._connexion Is Nothing Then
                nomFichier = nomFichier.Replace(System.IO.Path.DirectorySeparatorChar, "/")
                ' GetFileLength asks the server for the file size; -1 is the sentinel for a
                ' missing file, any error or no client, and ExistFile relies on it.
                Return Me._connexion.GetFileLength(nomFichier)
            Else
                Return -1
            End If
        Catch ex As Exception
            Return -1
        End Try
    End Function

    Public Function ExistFile(ByVal nomFichier As String) As Boolean
        Try
            If Not Me._connexion Is Nothing Then
                nomFichier = nomFichier.Replace(System.IO.Path.DirectorySeparatorChar, "/")
                ' A file counts as existing exactly when SIZE returns something other than -1.
                Return ((Me.SIZE(nomFichier) <> -1))
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function PWD() As String
        Try
            If Not Me._connexion Is Nothing Then
                ' Backslashes are turned into slashes and a trailing slash is added, so "/data"
                ' becomes "/data/". CDUP, CWD and ExistDir compare these strings directly.
                Dim chemin As String = Me._connexion.GetCurrentDirectory.Replace("\", "/")
                If Not String.IsNullOrEmpty(chemin) And Not chemin.EndsWith("/") Then
                    chemin &= "/"
                End If
                Return chemin
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function CDUP() As Boolean
        Try
            If Not Me._connexion Is Nothing Then
                Dim oldPath As String = Me.PWD
                ' At the root nothing is sent and the call counts as successful.
                If oldPath <> "/" Then
                    Me._connexion.ChangeDirectory("..")
                    Dim newPath As String = Me.PWD
                    ' Success means the reported directory changed after the command.
                    Return oldPath <> newPath
                Else
                    Return True
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function CWD(ByVal path As String) As Boolean
        Try
            If Not Me._connexion Is Nothing Then
                path = path.Replace(System.IO.Path.DirectorySeparatorChar, "/")
                Dim oldPath As String = Me.PWD
                ' The comparison uses the slash-terminated form from PWD, so "/data/" matches the
                ' current directory "/data" and returns at once, while "/data" is sent to the
                ' server.
                If path = oldPath Then
                    Return True
                Else
                    Me._connexion.ChangeDirectory(path)
                    Dim newPath As String = Me.PWD
                    ' A change that leaves the directory the same, such as ".", returns False even
                    ' when the server accepted it.
                    Return oldPath <> newPath
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the server's raw listing lines unparsed, with blank lines dropped. This method has
    ''' no Try, so server errors reach the caller.
    ''' </summary>
    Public Function LIST() As ArrayList
        Dim datas As New ArrayList
        If Not Me._connexion Is Nothing Then
            Dim donneesstr As String() = Me._connexion.GetRawList()
            For i As Integer = 0 To donneesstr.Length - 1
                If Not String.IsNullOrEmpty(donneesstr(i).Trim) Then
                    datas.Add(donneesstr(i))
                End If
            Next
        End If
        Return datas
    End Function

#Region "Actions sur repertoires"

    ''' <summary>
    ''' Permet de créer un repertoire sur le serveur FTP
    ''' </summary>
    ''' <param name="nomRepertoire">Chemin relatif du repertoire à creer</param>
    Public Function MKD(ByVal nomRepertoire As String) As Boolean
        Try
            If Not Me._connexion Is Nothing Then
                nomRepertoire = nomRepertoire.Replace(System.IO.Path.DirectorySeparatorChar, "/")
                Me._connexion.CreateDirectory(nomRepertoire)
                ' Creation is confirmed by entering the new directory; ExistDir then returns to
                ' the starting directory.
                Return Me.ExistDir(nomRepertoire)
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Permet de supprimer un repertoiur sur le serveur FTP
    ''' </summary>
    ''' <param name="nomRepertoire">Chemin relatif du repertoire à supprimer</param>
    Public Function RMD(ByVal nomRepertoire As String) As Boolean
        Try
            If Not Me._connexion Is Nothing Then
                nomRepertoire = nomRepertoire.Replace(System.IO.Path.DirectorySeparatorChar, "/")
                ' Removal is confirmed when the directory can no longer be entered.
                Me._connexion.RemoveDirectory(nomRepertoire)
                Return Not Me.ExistDir(nomRepertoire)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Permet de tester l'existance d'un repertoire sur le serveur FTP
    ''' </summary>
    ''' <param name="nomRepertoire">Chemin relatif du repertoire à verifier</param>
    Public Function ExistDir(ByVal nomRepertoire As String) As Boolean
        Dim repertoireCourant As String = String.Empty
        Try
            nomRepertoire = nomRepertoire.Replace(System.IO.Path.DirectorySeparatorChar, "/")
            ' The current directory must be read before CWD moves away, so the Finally block can
            ' return to it whether CWD succeeds or throws.
            repertoireCourant = Me.PWD
            ' The directory exists when CWD reports success, so the rules of CWD apply: the
            ' current directory written with a trailing slash counts as existing.
            Return Me.CWD(nomRepertoire)
        Catch ex As Exception
            Return False
        Finally
            Me.CWD(repertoireCourant)
        End Try
    End Function

#End Region


#End Region

#Region "Methodes basiques FTP"

    ''' <summary>
    ''' Permet de se connecter au serveur FTP
    ''' </summary>
    ''' <param name="url">Nom du serveur FTP</param>
    ''' <param name="user">Nom de l'utilisateur sur le serveur FTP</param>
    ''' <param name="password">Mot de passe utilisateur sur le serveur FTP</param>
    ''' <param name="port">Port du serveur FTP</param>
    Public Function CONNECT(ByVal url As String, ByVal user As String, ByVal password As String, ByVal port As Integer) As Boolean
        Try
            If Not Me._connexion Is Nothing Then
                Me._url = url
                Me._pwd = password
                Me._port = port
                Me._login = user
                ' An existing session is reused; the stored arguments are replaced even then, so a
                ' later STOR retry uses the new ones.
                If Me._connexion.State <> FtpState.Connected Then
                    Dim reponseConnexion As String = Me._connexion.Connect(url, port)
                    ' The server's greeting must contain reply code 220 before the login is tried.
                    If reponseConnexion.IndexOf("220 ") <> -1 Then
                        Dim reponseLogin As String = Me._connexion.Login(user, password)
                        ' Every new session starts in ASCII type and active mode, so callers that
                        ' need binary or passive mode must call TYPE or PASV after CONNECT; a
                        ' reconnection by STOR keeps the previous settings.
                        Me._connexion.SetTransferType(FtpTransferType.Ascii)
                        Me._connexion.Passive = False
                        ' Login succeeds when the reply contains code 230; otherwise the session is closed.
                        If reponseLogin.IndexOf("230 ") <> -1 Then
                            Return True
                        End If
                        Me.QUIT()
                        Return False
                    Else
                        Me.QUIT()
                        Return False
                    End If
                Else
                    Return True
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Me.QUIT()
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Permet de se deconnecter du serveur FTP
    ''' </summary>
    Public Function QUIT() As Boolean
        Try
            If Not Me._connexion Is Nothing Then
                ' Success means the server's reply contains code 221; having no client counts as
                ' already disconnected.
                Return (Me._connexion.Disconnect().IndexOf("221 ") <> -1)
            Else
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Permet d'activer le mode PASV (pour passer un firewall) dans la negociation avec le serveur FTP
    ''' </summary>
    Public Function PASV() As Boolean
        Try
            If Not Me._connexion Is Nothing Then
                ' Takes effect on the next data connection; CONNECT switches back to active mode
                ' on every new session.
                Me._connexion.Passive = True
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' permet de réinitialiser le mode FTP en PORT
    ''' </summary>
    Public Function PORT() As Boolean
        Try
            If Not Me._connexion Is Nothing Then
                Me._connexion.Passive = False
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Permet de demander le format TExte(ascii) ou binaire des fichiers à transferer vers le serveur FTP
    ''' </summary>
    ''' <param name="typeTransfert">Type de transfert :
    ''' 0 type Ascii
    ''' 1 type binaire </param>
    Public Function TYPE(ByVal typeTransfert As eTypeTransfertFTP) As Boolean
        Try
            If Not Me._connexion Is Nothing Then
                ' Each case reads back the client's TransferType to confirm the change; a value
                ' outside both cases leaves the Select and returns the default False.
                Select Case typeTransfert
                    Case eTypeTransfertFTP.ASCII
                        Me._connexion.SetTransferType(FtpTransferType.Ascii)
                        Return Me._connexion.TransferType = FtpTransferType.Ascii
                    Case eTypeTransfertFTP.Binaire
                        Me._connexion.SetTransferType(FtpTransferType.Binary)
                        Return Me._connexion.TransferType = FtpTransferType.Binary
                End Select
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function SendCommand(ByVal commande As String) As String
        Try
            If Not Me._connexion Is Nothing Then
                ' Sends the text as is and reads exactly one reply, whose raw text is returned; a
                ' command that makes the server send several replies leaves the later ones unread.
                Me._connexion.SendCommand(commande)
                Dim response As FtpResponse = Me._connexion.ReadResponse()
                Return response.Raw
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Permet de connaitre quel système d'exploitation héberge le serveur Ftp
    ''' </summary>
    Public Function SYST() As eSystemExploitation
        Try
            If Not Me._connexion Is Nothing Then
                Dim result As String = Me.SendCommand("SYST")
                ' The SYST reply is searched without regard to case, first for "windows" and then
                ' for "unix"; any other reply, or an empty one after an error, gives Undefini.
                If result.ToLower.IndexOf("windows") <> -1 Then
                    Return eSystemExploitation.Windows
                ElseIf result.ToLower.IndexOf("unix") <> -1 Then
                    Return eSystemExploitation.Unix
                Else
                    Return eSystemExploitation.Undefini
                End If
            Else
                Return eSystemExploitation.Undefini
            End If
        Catch ex As Exception
            Return eSystemExploitation.Undefini
        End Try
    End Function


    ''' <summary>
    ''' Connects and optionally enters a starting directory. The instance is returned only when both
    ''' steps succeed, and Nothing otherwise.
    ''' </summary>
    Public Shared Function CreerConnexionFTP(ByVal serveur As String, ByVal login As String, ByVal password As String, ByVal port As Integer, Optional ByVal repertoire As String = Nothing) As FTPOnyx

        Dim connexionFTP As New FTPOnyx

        'Connexion au serveur
        If connexionFTP.CONNECT(serveur, login, password, port) Then
            'Connexion ok
            If repertoire Is Nothing Then
                Return connexionFTP
            Else
                ' The directory is entered with CWD, so a repertoire equal to the current
                ' directory with a trailing slash succeeds without sending a command.
                If connexionFTP.CWD(repertoire) Then
                    'position ok
                    Return connexionFTP
                Else
                    'position erreur
                    Return Nothing
                End If
            End If
        Else
            'Connexion Ko
            Return Nothing
        End If

    End Function

#End Region

#Region "Enumerations"

    Public Enum eModeTransfertFTP
        PORT
        PASV
    End Enum
    ''' <summary>
    ''' ASCII and Binaire are the two values handled by TYPE.
    ''' </summary>
    Public Enum eTypeTransfertFTP
        ASCII
        Binaire
    End Enum

    ''' <summary>
    ''' Result of SYST: Undefini covers unrecognised replies and failures.
    ''' </summary>
    Public Enum eSystemExploitation
        Undefini
        Windows
        Unix
    End Enum

#End Region

End Class
