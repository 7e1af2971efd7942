' Builds the credentials and optional web proxy used for HTTP transfers. CreerProxy first calls
' CreerCredentialCache, which refills the shared DorvoTor.myCredentialCache with fixed logins for
' vendor hosts chosen by the TestProduction setting. CreerProxy then adds the configured proxy
' login to that same cache and attaches the whole cache to the proxy. Both methods catch every
' exception, log it, and show it in a TextBox only when afficheInfos is True. Option Compare Text
' makes the "OUI" test case-insensitive.
Option Compare Text

Imports System.Net


Public Class Proxy

    ''' <summary>
    ''' Every scheme entry is removed before it is added, because CredentialCache.Add throws when
    ''' the same URI and auth type are already present. Removing first lets this run repeatedly
    ''' against the shared cache.
    ''' </summary>
    Public Shared Sub CreerCredentialCache(Optional ByVal afficheInfos As Boolean = False, Optional ByVal txtInfos As System.Windows.Forms.TextBox = Nothing)
        Dim login As System.Net.NetworkCredential = Nothing
        Dim login2 As System.Net.NetworkCredential = Nothing
        Dim monURI As System.Uri = Nothing
        Dim monURI2 As System.Uri = Nothing
        Try
            ' Any value other than "OUI" selects the production hosts. Test mode registers a
            ' single host and leaves monURI2 as Nothing, so the second block below is skipped.
            If DorvoTor.ObjFichierConfig.TestProduction <> "OUI" Then
                monURI = New System.Uri("http://www.vendor.example")
                monURI2 = New System.Uri("http://downloads.vendor.example")
                login = New System.Net.NetworkCredential("USERNAME_PLACEHOLDER", "PASSWORD_PLACEHOLDER", "")
                login2 = New System.Net.NetworkCredential("USERNAME2_PLACEHOLDER", "PASSWORD2_PLACEHOLDER", "")
            Else
                monURI = New System.Uri("http://test.vendor.example")
                login = New System.Net.NetworkCredential("TEST_USERNAME_PLACEHOLDER", "TEST_PASSWORD_PLACEHOLDER", "")
            End If

            ' The cache is created once and then reused. Entries for other URIs, such as a proxy
            ' address added by an earlier CreerProxy call, stay in it.
            If (DorvoTor.myCredentialCache Is Nothing) Then
                DorvoTor.myCredentialCache = New System.Net.CredentialCache
            End If

            DorvoTor.myCredentialCache.Remove(monURI, "Basic")
            DorvoTor.myCredentialCache.Remove(monURI, "")
            DorvoTor.myCredentialCache.Remove(monURI, "Kerberos")
            DorvoTor.myCredentialCache.Remove(monURI, "Digest")
            DorvoTor.myCredentialCache.Remove(monURI, "NTLM")
            DorvoTor.myCredentialCache.Remove(monURI, "Negotiate")

            ' The same login is registered under each scheme name, so a lookup for any of these
            ' schemes on this URI finds it.
            DorvoTor.myCredentialCache.Add(monURI, "Basic", login)
            DorvoTor.myCredentialCache.Add(monURI, "", login)
            DorvoTor.myCredentialCache.Add(monURI, "Kerberos", login)
            DorvoTor.myCredentialCache.Add(monURI, "Digest", login)
            DorvoTor.myCredentialCache.Add(monURI, "NTLM", login)
            DorvoTor.myCredentialCache.Add(monURI, "Negotiate", login)

            If Not monURI2 Is Nothing Then
                DorvoTor.myCredentialCache.Remove(monURI2, "Basic")
                DorvoTor.myCredentialCache.Remove(monURI2, "")
                DorvoTor.myCredentialCache.Remove(monURI2, "Kerberos")
                DorvoTor.myCredentialCache.Remove(monURI2, "Digest")
                DorvoTor.myCredentialCache.Remove(monURI2, "NTLM")
                DorvoTor.myCredentialCache.Remove(monURI2, "Negotiate")

                DorvoTor.myCredentialCache.Add(monURI2, "Basic", login2)
                DorvoTor.myCredentialCache.Add(monURI2, "", login2)
                DorvoTor.myCredentialCache.Add(monURI2, "Kerberos", login2)
                DorvoTor.myCredentialCache.Add(monURI2, "Digest", login2)
                DorvoTor.myCredentialCache.Add(monURI2, "NTLM", login2)
                DorvoTor.myCredentialCache.Add(monURI2, "Negotiate", login2)
            End If
        Catch ex As Exception
            If afficheInfos = True Then
                TransfertsHTTP.AfficheInfo(txtInfos, ex, "ZendaTro.Proxy.CreerCredentialCache", Nothing, Nothing)
            End If
            ' The error is swallowed, so callers cannot tell the cache may be only partly filled.
            Welvovo.Core.LoggingManager.LogException(ex, "ZendaTro.Proxy.CreerCredentialCache", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when no proxy address is configured or when any step throws.
    ''' </summary>
    Public Shared Function CreerProxy(Optional ByVal afficheInfos As Boolean = False, Optional ByVal txtInfos As System.Windows.Forms.TextBox = Nothing) As System.Net.WebProxy
        Dim monProxy As System.Net.WebProxy = Nothing
        Dim monLogin As System.Net.NetworkCredential = Nothing
        Dim monUriBuilder As System.UriBuilder = Nothing
        Dim AdresseProxy As String
        Dim PortProxy As Integer
        Dim LoginProxy As String
        Dim MdpProxy As String
        Dim DomaineProxy As String

        Try
            AdresseProxy = DorvoTor.ObjFichierConfig.AdresseProxy
            PortProxy = DorvoTor.ObjFichierConfig.PortProxy
            LoginProxy = DorvoTor.ObjFichierConfig.LoginProxy
            MdpProxy = DorvoTor.ObjFichierConfig.MdpProxy
            DomaineProxy = DorvoTor.ObjFichierConfig.DomaineProxy

            ' This call passes no TextBox, so its errors go only to the log. It also ensures the
            ' cache exists before the proxy entries are added below.
            CreerCredentialCache()
            If Not String.IsNullOrEmpty(AdresseProxy) AndAlso PortProxy > 0 Then
                monProxy = New System.Net.WebProxy(AdresseProxy, PortProxy)
                monUriBuilder = New UriBuilder("http", AdresseProxy, PortProxy)
            Else
                If Not String.IsNullOrEmpty(AdresseProxy) Then
                    monProxy = New System.Net.WebProxy(AdresseProxy, True)
                    monUriBuilder = New UriBuilder("http", AdresseProxy)
                Else
                    Return Nothing
                End If
            End If

            ' The proxy address is replaced by a Uri carrying the login and password as user info,
            ' and that Uri becomes the cache key below.
            monUriBuilder.Password = MdpProxy
            monUriBuilder.UserName = LoginProxy
            monProxy.Address = monUriBuilder.Uri

            ' The domain is used only when a login is also set. A password without a login yields
            ' no credential.
            If Not String.IsNullOrEmpty(DomaineProxy) AndAlso Not String.IsNullOrEmpty(LoginProxy) Then
                monLogin = New System.Net.NetworkCredential(LoginProxy, MdpProxy, DomaineProxy)
            Else
                If Not String.IsNullOrEmpty(LoginProxy) Then
                    monLogin = New System.Net.NetworkCredential(LoginProxy, MdpProxy)
                End If
            End If

            ' Without a login, the proxy still receives the cache, but it holds only the vendor
            ' entries.
            If Not monLogin Is Nothing Then
                DorvoTor.myCredentialCache.Remove(monProxy.Address, "Basic")
                DorvoTor.myCredentialCache.Remove(monProxy.Address, "")
                DorvoTor.myCredentialCache.Remove(monProxy.Address, "Kerberos")
                DorvoTor.myCredentialCache.Remove(monProxy.Address, "Digest")
                DorvoTor.myCredentialCache.Remove(monProxy.Address, "NTLM")
                DorvoTor.myCredentialCache.Remove(monProxy.Address, "Negotiate")

                DorvoTor.myCredentialCache.Add(monProxy.Address, "Basic", monLogin)
                DorvoTor.myCredentialCache.Add(monProxy.Address, "", monLogin)
                DorvoTor.myCredentialCache.Add(monProxy.Address, "Kerberos", monLogin)
                DorvoTor.myCredentialCache.Add(monProxy.Address, "Digest", monLogin)
                DorvoTor.myCredentialCache.Add(monProxy.Address, "NTLM", monLogin)
                DorvoTor.myCredentialCache.Add(monProxy.Address, "Negotiate", monLogin)
            End If
            ' The proxy gets the entire shared cache, not just its own login.
            monProxy.Credentials = DorvoTor.myCredentialCache
            Return monProxy
        Catch ex As Exception
            If afficheInfos = True Then
                TransfertsHTTP.AfficheInfo(txtInfos, ex, "ZendaTro.Proxy.CreerProxy", Nothing, Nothing)
            End If
            Welvovo.Core.LoggingManager.LogException(ex, "ZendaTro.Proxy.CreerProxy", Welvovo.Core.LoggingManager.eTypeLogApplication.Log_Seul)
            Return Nothing
        End Try
    End Function


End Class
