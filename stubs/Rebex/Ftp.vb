' Stand-in for the Rebex FTP client (Rebex.Net.Ftp) with the members FTPOnyx calls. The work is
' handed on to FluentFTP; server replies come back as "code message" text as the callers read them.
Imports System.IO
Imports System.Threading.Tasks
Imports FluentFTP

Namespace Rebex.Net

    Public Enum FtpState
        Disconnected
        Ready
        Connected
    End Enum

    Public Enum FtpTransferType
        Ascii
        Binary
    End Enum

    Public Class FtpException
        Inherits Exception
        Public Sub New(message As String, inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    Public Class FtpResponse
        Public ReadOnly Property Code As Integer
        Public ReadOnly Property Raw As String
        Friend Sub New(reply As FtpReply)
            Integer.TryParse(reply.Code, Code)
            Raw = reply.Code & " " & reply.Message
        End Sub
    End Class

    Public Class FtpTransferProgressEventArgs
        Inherits EventArgs
        Public ReadOnly Property BytesTransfered As Long
        Friend Sub New(octets As Long)
            BytesTransfered = octets
        End Sub
    End Class

    Public Class Ftp
        Private _client As FtpClient
        Private _derniereReponse As FtpReply
        Private _type As FtpTransferType = FtpTransferType.Binary
        Private _passif As Boolean = True
        Private _delai As Integer = 60000

        Public Event TransferProgress(sender As Object, e As FtpTransferProgressEventArgs)

        Public ReadOnly Property State As FtpState
            Get
                If _client IsNot Nothing AndAlso _client.IsConnected Then Return FtpState.Connected
                Return FtpState.Disconnected
            End Get
        End Property

        Public Property Timeout As Integer
            Get
                Return _delai
            End Get
            Set(value As Integer)
                _delai = value
                Appliquer()
            End Set
        End Property

        Public Property Passive As Boolean
            Get
                Return _passif
            End Get
            Set(value As Boolean)
                _passif = value
                Appliquer()
            End Set
        End Property

        Public ReadOnly Property TransferType As FtpTransferType
            Get
                Return _type
            End Get
        End Property

        Public Sub SetTransferType(type As FtpTransferType)
            _type = type
            Appliquer()
        End Sub

        Private Sub Appliquer()
            If _client Is Nothing Then Return
            _client.Config.ConnectTimeout = _delai
            _client.Config.ReadTimeout = _delai
            _client.Config.DataConnectionReadTimeout = _delai
            _client.Config.DataConnectionType = If(_passif, FtpDataConnectionType.PASV, FtpDataConnectionType.PORT)
            Dim t As FtpDataType = If(_type = FtpTransferType.Ascii, FtpDataType.ASCII, FtpDataType.Binary)
            _client.Config.UploadDataType = t
            _client.Config.DownloadDataType = t
        End Sub

        Private Function Texte(reply As FtpReply) As String
            _derniereReponse = reply
            Return reply.Code & " " & reply.Message
        End Function

        Private Function Executer(Of T)(action As Func(Of T)) As T
            Try
                Return action()
            Catch ex As FtpException
                Throw
            Catch ex As Exception
                Throw New FtpException(ex.Message, ex)
            End Try
        End Function

        ''' <summary>Returns the server's greeting, read on a connection of its own: FluentFTP logs in as it connects and
        ''' then sends commands that need the login, so its connection is opened by Login.</summary>
        Public Function Connect(serverName As String, serverPort As Integer) As String
            Return Executer(Function()
                                _client = New ClientFtp(serverName, serverPort)
                                Appliquer()
                                Using tcp As New System.Net.Sockets.TcpClient(serverName, serverPort), lecteur As New StreamReader(tcp.GetStream())
                                    tcp.ReceiveTimeout = _delai
                                    ' A greeting of several lines ("220-") ends on the line "220 ".
                                    Dim ligne As String = lecteur.ReadLine()
                                    While ligne IsNot Nothing AndAlso ligne.Length > 3 AndAlso ligne(3) = "-"c
                                        ligne = lecteur.ReadLine()
                                    End While
                                    Return ligne
                                End Using
                            End Function)
        End Function

        ''' <summary>Connects with these credentials (USER and PASS) and returns the server's reply to the login.</summary>
        Public Function Login(userName As String, password As String) As String
            Return Executer(Function()
                                _client.Credentials = New System.Net.NetworkCredential(userName, password)
                                _client.Connect()
                                Return Texte(DirectCast(_client, ClientFtp).ReponseLogin)
                            End Function)
        End Function

        ''' <summary>FluentFTP's client, keeping the server's reply to the login.</summary>
        Private Class ClientFtp
            Inherits FtpClient
            Public ReponseLogin As FtpReply

            Public Sub New(serveur As String, port As Integer)
                MyBase.New(serveur, port)
            End Sub

            Protected Overrides Sub Authenticate(userName As String, password As String, account As String)
                MyBase.Authenticate(userName, password, account)
                ReponseLogin = LastReply
            End Sub
        End Class

        Public Function Disconnect() As String
            Return Executer(Function()
                                ' FluentFTP sends QUIT on disconnecting; its reply is the last one.
                                _client.Disconnect()
                                Return Texte(_client.LastReply)
                            End Function)
        End Function

        ''' <summary>Stops the current transfer by closing the connection.</summary>
        Public Sub Abort()
            If _client IsNot Nothing Then _client.Disconnect()
        End Sub

        Public Sub ChangeDirectory(path As String)
            Executer(Function()
                         _client.SetWorkingDirectory(path)
                         Return True
                     End Function)
        End Sub

        Public Function GetCurrentDirectory() As String
            Return Executer(Function() _client.GetWorkingDirectory())
        End Function

        Public Sub CreateDirectory(path As String)
            Executer(Function() _client.CreateDirectory(path))
        End Sub

        Public Sub RemoveDirectory(path As String)
            Executer(Function()
                         _client.DeleteDirectory(path)
                         Return True
                     End Function)
        End Sub

        Public Sub DeleteFile(path As String)
            Executer(Function()
                         _client.DeleteFile(path)
                         Return True
                     End Function)
        End Sub

        Public Sub Rename(fromPath As String, toPath As String)
            Executer(Function()
                         _client.Rename(fromPath, toPath)
                         Return True
                     End Function)
        End Sub

        Public Function GetFileLength(remotePath As String) As Long
            Return Executer(Function() _client.GetFileSize(remotePath))
        End Function

        ''' <summary>The server's listing lines as it sent them.</summary>
        Public Function GetRawList() As String()
            ' LIST rather than MLSD: FluentFTP keeps the line of each entry of a LIST reply.
            Return Executer(Function() _client.GetListing(_client.GetWorkingDirectory(), FtpListOption.ForceList).Select(Function(i) i.Input).ToArray())
        End Function

        Private Sub Progression(p As FtpProgress)
            RaiseEvent TransferProgress(Me, New FtpTransferProgressEventArgs(p.TransferredBytes))
        End Sub

        ''' <summary>Downloads remotePath to localPath and returns the bytes written.</summary>
        Public Function GetFile(remotePath As String, localPath As String) As Long
            Return Executer(Function()
                                Dim statut As FtpStatus = _client.DownloadFile(localPath, remotePath, FtpLocalExists.Overwrite, FtpVerify.None, AddressOf Progression)
                                If statut = FtpStatus.Failed Then Throw New FtpException("Echec du téléchargement de " & remotePath, Nothing)
                                Return New FileInfo(localPath).Length
                            End Function)
        End Function

        ''' <summary>Uploads localPath to remotePath and returns the bytes sent.</summary>
        Public Function PutFile(localPath As String, remotePath As String) As Long
            Return Executer(Function()
                                Dim statut As FtpStatus = _client.UploadFile(localPath, remotePath, FtpRemoteExists.Overwrite, False, FtpVerify.None, AddressOf Progression)
                                If statut = FtpStatus.Failed Then Throw New FtpException("Echec de l'envoi de " & localPath, Nothing)
                                Return New FileInfo(localPath).Length
                            End Function)
        End Function

        Private Shared Function Lancer(travail As Func(Of Long), callback As AsyncCallback) As IAsyncResult
            Dim tache As Task(Of Long) = Task.Run(travail)
            ' The state argument of the Begin methods is dropped: the callback and the caller get
            ' a task whose AsyncState is Nothing, whereas the .NET asynchronous pattern that Rebex
            ' follows hands that state back through AsyncState.
            If callback IsNot Nothing Then tache.ContinueWith(Sub(t) callback(t))
            Return tache
        End Function

        Public Function BeginGetFile(remotePath As String, localPath As String, callback As AsyncCallback, state As Object) As IAsyncResult
            Return Lancer(Function() GetFile(remotePath, localPath), callback)
        End Function

        Public Function EndGetFile(asyncResult As IAsyncResult) As Long
            Return Attendre(asyncResult)
        End Function

        Public Function BeginPutFile(localPath As String, remotePath As String, callback As AsyncCallback, state As Object) As IAsyncResult
            Return Lancer(Function() PutFile(localPath, remotePath), callback)
        End Function

        Public Function EndPutFile(asyncResult As IAsyncResult) As Long
            Return Attendre(asyncResult)
        End Function

        Private Shared Function Attendre(asyncResult As IAsyncResult) As Long
            Try
                Return DirectCast(asyncResult, Task(Of Long)).Result
            Catch ex As AggregateException
                Throw ex.InnerException
            End Try
        End Function

        Public Sub SendCommand(command As String)
            ' This waits for the server's reply and keeps it for ReadResponse, whereas Rebex's
            ' SendCommand only sends the command and leaves the reply to be read by ReadResponse.
            Executer(Function() Texte(_client.Execute(command)))
        End Sub

        ''' <summary>The reply to the last command sent.</summary>
        Public Function ReadResponse() As FtpResponse
            ' Unlike Rebex, which reads the next reply from the server here, this reads nothing
            ' and rebuilds the reply last kept by Texte, which may come from SendCommand, Login or
            ' Disconnect.
            Return New FtpResponse(_derniereReponse)
        End Function
    End Class

End Namespace
