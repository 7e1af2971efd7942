' Downloads a URL to a local file in fixed-size chunks while driving a progress bar and percentage
' label, and offers shared helpers that probe internet reachability, fetch a short text value from
' a URL, and dump exception, request and response details into a text box. A download goes through
' BeginDownloadHTTP, which streams the response through a BinaryReader into a FileStream and
' reports each chunk through ShowProgress. ShowProgress marshals itself onto the bar's UI thread.
' Failures are logged and signalled by setting the shared AbortMAJ flag rather than thrown. Every
' request takes its proxy from Proxy.CreerProxy and uses myCredentialCache when it is set, with
' pre-authentication whenever a proxy login is configured. hasInternet shares the LogNoInternet
' counter with its callers to throttle repeated failure logs.
Option Compare Text

Imports System.Net
Imports System.IO
Imports System.Text

Imports ZendaTro.Welvovo.Core.LoggingManager


Public Class TransfertsHTTP

#Region "Variables"

	''' <summary>
	''' The bar and label are set by the constructor and receive the percentages that
	''' BeginDownloadHTTP reports.
	''' </summary>
	Private _PbTelechargement As ProgressBar

	Public Property PbTelechargement() As ProgressBar
		Get
			Return _PbTelechargement
		End Get

		Set(ByVal Value As ProgressBar)
			_PbTelechargement = Value
		End Set
	End Property

	Private _LblTelechPourc As Label

	Public Property LblTelechPourc() As Label
		Get
			Return _LblTelechPourc
		End Get


		Set(ByVal Value As Label)
			_LblTelechPourc = Value
		End Set
	End Property

	''' <summary>
	''' Created by ConnexionHTTP and set back to Nothing by DeConnexionHTTP, so it is Nothing before
	''' the first call and after the second.
	''' </summary>
	Private _myWebClientOnyx As WebClient

	Public ReadOnly Property WebClient() As WebClient
		Get
			Return _myWebClientOnyx
		End Get
	End Property

	''' <summary>
	''' Write-only; they are read only when ConnexionHTTP builds the client's NetworkCredential, so
	''' set Login and Mdp before calling it.
	''' </summary>
	Private _login As String
	Private _motdePasse As String

	Public WriteOnly Property Login As String
		Set(ByVal value As String)
			_login = value
		End Set
	End Property

	Public WriteOnly Property Mdp As String
		Set(ByVal value As String)
			_motdePasse = value
		End Set
	End Property


#End Region

#Region "Delegates"

	''' <summary>
	''' Same signature as BeginDownloadHTTP, so a download can run through BeginInvoke;
	''' EndDownloadHTTP expects the delegate itself to be passed as the async state.
	''' </summary>
	Public Delegate Sub DownloadDelegate(ByVal url As String, ByVal destination As String)
	''' <summary>
	''' Same signature as ShowProgress, so ShowProgress can re-post itself to the UI thread.
	''' </summary>
	Public Delegate Sub ShowProgressDelegate(ByVal value As Long, ByVal max As Long, ByVal pbar As ProgressBar, ByVal lblprogress As Label)
#End Region

#Region "Fonctions Delegates"

	Public Sub New(ByVal pbTelech As ProgressBar, ByVal lblPourc As Label)
		_PbTelechargement = pbTelech
		_LblTelechPourc = lblPourc
	End Sub

	Public Function ConnexionHTTP() As Boolean
		Dim FuncRet As Boolean
		Try
			_myWebClientOnyx = New WebClient()
			_myWebClientOnyx.Credentials = New NetworkCredential(_login, _motdePasse)
			FuncRet = True
		Catch ex As Exception
			LogException(ex, "Telechargement.Connexion", eTypeLogApplication.Log_Seul)
			FuncRet = False
		End Try
		Return FuncRet
	End Function

	''' <summary>
	''' Called before ConnexionHTTP, Dispose hits a null reference; the catch logs it and the method
	''' returns False.
	''' </summary>
	Public Function DeConnexionHTTP() As Boolean
		Dim FuncRet As Boolean
		Try
			_myWebClientOnyx.Dispose()
			_myWebClientOnyx = Nothing
			FuncRet = True
		Catch ex As Exception
			LogException(ex, "Telechargement.Deconnexion", eTypeLogApplication.Log_Seul)
			FuncRet = False
		End Try
		Return FuncRet
	End Function


	Private Sub ShowProgress(ByVal value As Long, ByVal max As Long, ByVal pbar As ProgressBar, ByVal lblprogress As Label)
		' If the bar wants to be invoked in a foreign thread it calls itself in the GUI-Thread 
		If pbar.InvokeRequired Then
			Dim ReCall As New ShowProgressDelegate(AddressOf ShowProgress)
			pbar.Invoke(ReCall, New Object() {value, max, pbar, lblprogress})
		Else
			pbar.Minimum = 0
			pbar.Maximum = 100
			' Long / Long gives a Double, and CType rounds it to the nearest integer: 1023 of 2048
			' bytes gives 49.95, shown as 50. With max = 0 the division yields NaN or infinity and
			' the conversion throws, which is why every caller wraps this call in Try.
			Dim prct As Integer = CType(CType(value * 100, Long) / max, Integer)
			If prct > 100 Then
				prct = 100
			End If
			pbar.Value = CType(prct, Integer)
			lblprogress.Text = String.Format("{0}%", prct)
		End If
	End Sub
	''' <summary>
	''' I use this function to download a file and display this progress.
	''' </summary>
	''' <param name="url">The URL.</param>
	''' <param name="destination">Destination file.</param>
	Public Sub BeginDownloadHTTP(ByVal url As String, ByVal destination As String)
		' ContentLength is -1 when the server sends no length; the loop below treats any negative
		' value as unknown.
		Dim fileLength As Long
		Dim webResponse As WebResponse = Nothing
		Dim ReqHttp As HttpWebRequest = Nothing
		Dim msgInfos As String = String.Empty
		Dim responseStream As Stream = Nothing
		Dim destinationStream As FileStream = Nothing
		Dim writer As BinaryWriter
		Dim reader As BinaryReader
		Try
			' The result is cast implicitly to HttpWebRequest, so a URL with a non-HTTP scheme
			' fails here and lands in the outer catch.
			ReqHttp = WebRequest.Create(url)
			ReqHttp.Proxy = Proxy.CreerProxy(False, Nothing)
			If myCredentialCache IsNot Nothing Then
				ReqHttp.Credentials = myCredentialCache
			End If
			If Not String.IsNullOrEmpty(ObjFichierConfig.LoginProxy) Then
				ReqHttp.PreAuthenticate = True
			End If
			Try
				webResponse = ReqHttp.GetResponse()
			Catch ex As Exception
				AbortMAJ = True
				LogException(ex, "ZendaTro.Telechargement.TransfertsHTTP.BeginDownloadHTTP (ReqHttp.GetResponse)", eTypeLogApplication.Log_Seul)
				' Exit Sub still runs the Finally block, so anything already opened is closed.
				Exit Sub
			End Try
			Try
				' If this fails, responseStream stays Nothing and the BinaryReader constructor
				' below throws, which sends control to the outer catch.
				responseStream = webResponse.GetResponseStream()
			Catch ex As Exception
				AbortMAJ = True
				LogException(ex, "ZendaTro.Telechargement.TransfertsHTTP.BeginDownloadHTTP (ReponseReq.GetResponseStream)", eTypeLogApplication.Log_Seul)
			End Try
			Try
				fileLength = webResponse.ContentLength
			Catch ex As Exception
				AbortMAJ = True
				LogException(ex, "ZendaTro.Telechargement.TransfertsHTTP.BeginDownloadHTTP (ReponseReq.Headers('Content-Length'))", eTypeLogApplication.Log_Seul)
			End Try
			' FileMode.Create truncates any existing file at the destination before writing.
			destinationStream = New FileStream(destination, FileMode.Create)
			writer = New BinaryWriter(destinationStream)
			reader = New BinaryReader(responseStream)
			Try
				' A reported length of 0 makes this first call divide 0 by 0; the conversion
				' throws, and the catch sets AbortMAJ.
				ShowProgress(0, fileLength, _PbTelechargement, _LblTelechPourc)
			Catch ex As Exception
				AbortMAJ = True
				LogException(ex, "ZendaTro.Telechargement.TransfertsHTTP.BeginDownloadHTTP (ShowProgress) : FileLength = " & fileLength, eTypeLogApplication.Log_Seul)
			End Try
			' With a known length the loop stops once the file holds that many bytes: 2500 bytes
			' are read as 1024, 1024 and 452. With an unknown length (-1) the condition never
			' holds, and only the empty-read exit below ends the loop.
			Do Until fileLength >= 0 AndAlso destinationStream.Length >= fileLength
				Dim buffer As Byte() = Nothing
				Try
					' ReadBytes returns fewer than CHUNK_SIZE bytes near the end and an empty
					' array at end of stream; if it throws, buffer stays Nothing.
					buffer = reader.ReadBytes(TransfertsHTTP.CHUNK_SIZE)
				Catch ex As Exception
					LogException(ex, "BeginDownloadHTTP (reader.ReadBytes) : FileLength = " & fileLength & " destinationStream.Length = " & destinationStream.Length, eTypeLogApplication.Log_Seul)
				End Try
				' An empty read is the normal end when the length is unknown. With a known length
				' it means the stream ended early. Either way, a Nothing buffer (a failed read)
				' flags AbortMAJ.
				If buffer Is Nothing OrElse buffer.Length = 0 Then
					If buffer Is Nothing OrElse fileLength >= 0 Then
						AbortMAJ = True
					End If
					Exit Do
				End If
				Try
					writer.Write(buffer)
				Catch ex As Exception
					' A failed write flags the abort, but the loop keeps reading until the stream
					' or the expected length runs out.
					AbortMAJ = True
					LogException(ex, "BeginDownloadHTTP ( writer.Write(buffer)) : FileLength = " & fileLength & " destinationStream.Length = " & destinationStream.Length, eTypeLogApplication.Log_Seul)
				End Try
				Try
					' Progress is reported only when the length is known, and it is based on the
					' bytes written so far.
					If fileLength > 0 Then ShowProgress(destinationStream.Length, fileLength, _PbTelechargement, _LblTelechPourc)
				Catch ex As Exception
					LogException(ex, "BeginDownloadHTTP (update progress) : FileLength = " & fileLength & " destinationStream.Length = " & destinationStream.Length, eTypeLogApplication.Log_Seul)
				End Try
			Loop
			' The Finally block closes these streams again; Close on an already closed stream does
			' nothing.
			responseStream.Close()
			destinationStream.Flush()
			destinationStream.Close()
		Catch ex As Exception
			AbortMAJ = True
			LogException(ex, "ZendaTro.Telechargement.TransfertsHTTP.BeginDownloadHTTP", eTypeLogApplication.Log_Seul)
		Finally
			If responseStream IsNot Nothing Then responseStream.Close()
			If destinationStream IsNot Nothing Then destinationStream.Close()
			If webResponse IsNot Nothing Then webResponse.Close()
		End Try
	End Sub
	''' <summary>
	''' I use this function to complete the download process.
	''' </summary>
	''' <param name="state">STATE.</param>
	Public Sub EndDownloadHTTP(ByVal state As IAsyncResult, ByVal lblInfos As Label)
		' The cast throws outside the Try if the async state is not the DownloadDelegate that
		' started the call.
		Dim result As DownloadDelegate = CType(state.AsyncState, DownloadDelegate)
		Try
			result.EndInvoke(state)
		Catch ex As Exception
			LogException(ex, "Telechargement.EndDownloadHTTP", eTypeLogApplication.Log_Seul)
			' Whatever exception EndInvoke raises, the label shows the same unauthorized-access
			' text.
			lblInfos.Text = "Accès non autorisé (Erreur 401)"
			Application.DoEvents()
		End Try
	End Sub

	''' <summary>
	''' Test si connecté à Internet.
	''' </summary>
	''' <returns>True if successful. Otherwise False</returns>
	Public Shared Function hasInternet(Optional ByVal afficheInfos As Boolean = False, Optional ByVal txtInfos As TextBox = Nothing) As Boolean
		Dim FuncRet As Boolean
		Dim ReponseReq As HttpWebResponse = Nothing
		Dim myproxy As WebProxy = Nothing
		Try
			' The first probe URL; its response is checked against HttpStatusCode.OK before the
			' second URL is tried.
			Dim ReqHttp As HttpWebRequest = WebRequest.Create("http://www.editeur.example/infocompte.asp")
			myproxy = Proxy.CreerProxy(False, Nothing)
			If Not myproxy Is Nothing Then
				ReqHttp.Proxy = myproxy
			End If
			If myCredentialCache IsNot Nothing Then
				ReqHttp.Credentials = myCredentialCache
			End If
			If Not String.IsNullOrEmpty(ObjFichierConfig.LoginProxy) Then
				ReqHttp.PreAuthenticate = True
			End If
			Try
				ReponseReq = ReqHttp.GetResponse()
			Catch ex As Exception
				' Log throttling shared across calls: failures 1 to 10 are logged, later ones are
				' silent. The 30001st failure resets the counter to 0, so logging resumes with the
				' next one, and any success also resets it.
				LogNoInternet += 1
				If LogNoInternet < 11 Then
					LogException(ex, "ZendaTro.Telechargement.TransfertsHTTP.hasInternet : appel à ReqHttp.GetResponse ", eTypeLogApplication.Log_Seul)
				ElseIf LogNoInternet > 30000 Then
					LogNoInternet = 0
				End If
				Return False
			End Try
			If ReponseReq.StatusCode = HttpStatusCode.OK Then
				LogNoInternet = 0
				Return True
			Else
				' The first response is closed here because Finally closes only the last response
				' held in ReponseReq.
				ReponseReq.Close()
				ReqHttp = WebRequest.Create("http://telechargements.editeur.example/infocompte.asp")
				myproxy = Proxy.CreerProxy(False, Nothing)
				If Not myproxy Is Nothing Then
					ReqHttp.Proxy = myproxy
				End If
				If myCredentialCache IsNot Nothing Then
					ReqHttp.Credentials = myCredentialCache
				End If
				If Not String.IsNullOrEmpty(ObjFichierConfig.LoginProxy) Then
					ReqHttp.PreAuthenticate = True
				End If
				Try
					ReponseReq = ReqHttp.GetResponse()
				Catch ex As Exception
					If afficheInfos Then
						' Details go to the text box only when the second probe fails, not the
						' first.
						AfficheInfo(txtInfos, ex, "TransfertHTTP.hasInternet", Nothing, Nothing)
					End If
					LogNoInternet += 1
					If LogNoInternet < 11 Then
						LogException(ex, "ZendaTro.Telechargement.TransfertsHTTP.hasInternet : appel à ReqHttp.GetResponse ", eTypeLogApplication.Log_Seul)
					ElseIf LogNoInternet > 30000 Then
						LogNoInternet = 0
					End If
					Return False
				End Try
				If ReponseReq.StatusCode = HttpStatusCode.OK Then
					LogNoInternet = 0
					Return True
				End If
				LogNoInternet += 1
				If LogNoInternet < 11 Then
					' Logs the status code and description; no exception object exists for this
					' case.
					LogException(Nothing, "hasInternet : ReponseReq.StatusCode = " & ReponseReq.StatusCode & " : " & ReponseReq.StatusDescription, eTypeLogApplication.Log_Seul)
				ElseIf LogNoInternet > 30000 Then
					LogNoInternet = 0
				End If
				Return False
			End If
		Catch ex As Threading.ThreadAbortException
			' Caught apart from other exceptions, so aborting the probing thread returns without
			' logging. The runtime re-raises ThreadAbortException at the end of the catch block.
			Return False
		Catch ex As Exception
			If afficheInfos Then
				AfficheInfo(txtInfos, ex, "TransfertHTTP.hasInternet", Nothing, Nothing)
			End If
			LogException(ex, "ZendaTro.Telechargement.TransfertsHTTP.hasInternet", eTypeLogApplication.Log_Seul)
			Return False
		Finally
			If ReponseReq IsNot Nothing Then
				ReponseReq.Close()
			End If
		End Try
	End Function
	''' <summary>
	''' Maps the probe result onto the shared ETAT_CONNEXION_INTERNET state.
	''' </summary>
	Public Shared Sub TestConnexionInternet()
		Try
			If hasInternet(False, Nothing) Then
				ETAT_CONNEXION_INTERNET = eETAT_CONNEXION.CONNECTE
			Else
				ETAT_CONNEXION_INTERNET = eETAT_CONNEXION.DECONNECTE
			End If
		Catch Ex As Exception
			LogException(Ex, "ZendaTro.Telechargement.TransfertsHTTP.TestConnexionInternet", eTypeLogApplication.Log_Seul)
		End Try
	End Sub

	Public Shared Function RecupeValeurWeb(ByVal site As String, Optional ByVal afficheInfos As Boolean = False, Optional ByVal txtInfos As TextBox = Nothing) As String
		Dim resWeb As WebResponse = Nothing
		Dim reqWeb As HttpWebRequest = Nothing
		Dim valeurSite As String = String.Empty
		Try
			'Charge depuis le poste client sauf si Maj Locales actives
			If DorvoTor.ObjParametresClient Is Nothing OrElse Not DorvoTor.ObjParametresClient.MajLocales OrElse (DorvoTor.ObjFichierConfig.PosteReferent AndAlso Not DorvoTor.ObjParametresClient.ReferentMajLocales) Then
				reqWeb = CType(WebRequest.Create(site), HttpWebRequest)
				reqWeb.Proxy = Proxy.CreerProxy(False, Nothing)
				If myCredentialCache IsNot Nothing Then
					reqWeb.Credentials = myCredentialCache
				End If
				If Not String.IsNullOrEmpty(ObjFichierConfig.LoginProxy) Then
					reqWeb.PreAuthenticate = True
				End If
				If afficheInfos Then
					AfficheInfo(txtInfos, Nothing, "Requete HTTP", reqWeb, Nothing)
				End If
				resWeb = reqWeb.GetResponse()
				If afficheInfos Then
					AfficheInfo(txtInfos, Nothing, "Reponse HTTP", Nothing, CType(resWeb, HttpWebResponse))
				End If
				' The body is always decoded as ISO-8859-1, whatever charset the response
				' declares. Closing resWeb in Finally also closes the stream under the reader.
				valeurSite = New System.IO.StreamReader(resWeb.GetResponseStream(), System.Text.Encoding.GetEncoding("iso-8859-1")).ReadToEnd
				If afficheInfos Then
					AfficheInfo(txtInfos, Nothing, valeurSite.Trim, Nothing, Nothing)
				End If
			End If
			Return valeurSite.Trim
		Catch ex As Exception
			If afficheInfos Then
				AfficheInfo(txtInfos, ex, Nothing, reqWeb, Nothing)
			End If
			LogException(ex, "ZendaTro.Telechargement.TransfertsHTTP.RecupeValeurWeb", eTypeLogApplication.Log_Seul)
			' Failure and the skipped-fetch branch both return an empty string, so callers cannot
			' tell them apart by the value.
			Return ""
		Finally
			If resWeb IsNot Nothing Then resWeb.Close()
			resWeb = Nothing
		End Try
	End Function

	''' <summary>
	''' Each section only appends to the text box. A Nothing txtInfos makes the first append throw,
	''' and the outer catch logs it.
	''' </summary>
	Public Shared Sub AfficheInfo(ByVal txtInfos As TextBox, Optional ByVal ex As Exception = Nothing, Optional ByVal msg As String = Nothing, Optional ByVal reqHTTP As HttpWebRequest = Nothing, Optional ByVal repHTTP As HttpWebResponse = Nothing)
		Try
			' Objet Exception
			If ex IsNot Nothing Then
				txtInfos.Text += vbCrLf
				txtInfos.Text += ex.Message
				txtInfos.Text += vbCrLf
				txtInfos.Text += ex.Source
				txtInfos.Text += vbCrLf
				txtInfos.Text += ex.StackTrace
				txtInfos.Text += vbCrLf
			End If
			' message à afficher
			If msg <> Nothing Then
				txtInfos.Text += vbCrLf
				txtInfos.Text += msg
				txtInfos.Text += vbCrLf
			End If
			' Requete 
			If reqHTTP IsNot Nothing Then
				txtInfos.Text += vbCrLf
				' scan des propriétés de l'objet Request HTTP
				For Each pi As System.Reflection.PropertyInfo In GetType(HttpWebRequest).GetProperties()
					Dim pn As String = pi.Name
					Dim pv As String = String.Empty
					Try
						Dim v As Object = pi.GetValue(reqHTTP, Nothing)
						If v IsNot Nothing Then
							pv = v.ToString()
						End If
					Catch ex2 As Exception
					End Try
					txtInfos.Text += pn & " : " & pv
					txtInfos.Text += vbCrLf
				Next
				txtInfos.Text += vbCrLf
			End If
			' Réponse
			If repHTTP IsNot Nothing Then
				txtInfos.Text += vbCrLf
				' scan des propriétés de l'objet Response HTTP
				For Each pi As System.Reflection.PropertyInfo In GetType(HttpWebResponse).GetProperties()
					Dim pn As String = pi.Name
					Dim pv As String = String.Empty
					Try
						Dim v As Object = pi.GetValue(repHTTP, Nothing)
						If v IsNot Nothing Then
							pv = v.ToString()
						End If
					Catch ex2 As Exception
					End Try
					txtInfos.Text += pn & " : " & pv
					txtInfos.Text += vbCrLf
				Next
				txtInfos.Text += vbCrLf
			End If
		Catch exc As Exception
			LogException(exc, "ZendaTro.Telechargement.TransfertsHTTP.AfficheInfo", eTypeLogApplication.Log_Seul)
		End Try
	End Sub
#End Region

#Region "Constantes"

	''' <summary>
	''' The number of bytes per ReadBytes call in the download loop, which also sets how often the
	''' progress bar refreshes.
	''' </summary>
	Public Const CHUNK_SIZE As Integer = 1024
#End Region


End Class
