' Builds a System.Net.WebProxy for a target URL from a ProxySettings record, using either the
' system default proxy or a custom host and port, and attaches credentials for the chosen
' authentication mode. Both GetWebProxy overloads store the settings in the shared mProxySettings
' before calling CreateProxy. CreateProxy, GetProxyObject and GetCredentials read their mode from
' that shared field rather than from parameters, so they depend on GetWebProxy having set it
' first. Any exception along the way makes GetWebProxy return Nothing.
Imports System.Net
Imports System.Web.Services.Protocols

Namespace Utilities

    Public Class ProxyHelper

        ''' <summary>
        ''' The defaults mean no proxy, Kerberos and no authentication, so an empty instance makes
        ''' GetWebProxy return Nothing.
        ''' </summary>
        Public Class ProxySettings
            Public ProxyUser As String = ""
            Public ProxyPassword As String = ""
            Public ProxyCredentialType As ProxyCredential = ProxyCredential.Kerberos
            Public ProxyDomain As String = ""
            Public ProxyServerType As ProxyType = ProxyType.None
            Public ProxyServer As String = ""
            Public ProxyPort As Integer = 0
            Public ProxyAuthenticationType As ProxyAuth = ProxyAuth.NoAuthentication

            Public Sub New()
            End Sub

            Public Sub New(ByVal User As String, ByVal Password As String, ByVal CredentialType As ProxyCredential, ByVal Domain As String, ByVal ServerType As ProxyType, ByVal Server As String, ByVal Port As Integer, ByVal AuthenticationType As ProxyAuth)
                ProxyUser = User
                ProxyPassword = Password
                ProxyCredentialType = CredentialType
                ProxyDomain = Domain
                ProxyServerType = ServerType
                ProxyServer = Server
                ProxyPort = Port
                ProxyAuthenticationType = AuthenticationType
            End Sub
        End Class

        Public Enum ProxyType
            None = 0
            DefaultProxy = 1
            CustomProxy = 2
        End Enum

        Public Enum ProxyCredential
            Kerberos = 0
            Basic = 1
            Digest = 2
            Negotiate = 3
            NTLM = 4
        End Enum

        Public Enum ProxyAuth
            NoAuthentication = 0
            WindowsAuthentication = 1
            CustomAuthentication = 2
        End Enum

        ''' <summary>
        ''' Each GetWebProxy call overwrites this, and the private helpers read whatever the latest
        ''' call left here.
        ''' </summary>
        Private Shared mProxySettings As New ProxySettings

        ''' <summary>
        ''' Passing Nothing for the settings falls back to defaults, which yield no proxy.
        ''' ProxyCredentialType.ToString() passes the enum name, for example "Negotiate", which
        ''' GetCredentials uses as the authentication scheme.
        ''' </summary>
        Public Shared Function GetWebProxy(ByVal service As SoapHttpClientProtocol, ByVal ProxySettingsPass As ProxySettings) As WebProxy
            Dim result As System.Net.WebProxy

            Try
                If Not ProxySettingsPass Is Nothing Then
                    mProxySettings = ProxySettingsPass
                Else
                    mProxySettings = New ProxySettings()
                End If
                result = CreateProxy(service.Url, mProxySettings.ProxyUser, mProxySettings.ProxyPassword, mProxySettings.ProxyCredentialType.ToString(), mProxySettings.ProxyDomain)
            Catch
                result = Nothing
            End Try

            Return result
        End Function

        ''' <summary>
        ''' An unparsable ServerURL makes the Uri constructor in the helpers throw, and this method
        ''' then returns Nothing.
        ''' </summary>
        Public Shared Function GetWebProxy(ByVal ServerURL As String, ByVal ProxySettingsPass As ProxySettings) As WebProxy
            Dim result As System.Net.WebProxy
            Try
                If Not ProxySettingsPass Is Nothing Then
                    mProxySettings = ProxySettingsPass
                Else
                    mProxySettings = New ProxySettings()
                End If
                result = CreateProxy(ServerURL, mProxySettings.ProxyUser, mProxySettings.ProxyPassword, mProxySettings.ProxyCredentialType.ToString(), mProxySettings.ProxyDomain)
            Catch
                result = Nothing
            End Try
            Return result
        End Function

        Private Shared Function CreateProxy(ByVal serverUrl As String, ByVal userName As String, ByVal password As String, ByVal authType As String, ByVal domain As String) As IWebProxy
            Dim proxyObject As System.Net.IWebProxy

            proxyObject = GetProxyObject(serverUrl)

            If proxyObject Is Nothing Then
                Return Nothing
            End If

            Dim urlString As String = ""
            If mProxySettings.ProxyServerType = ProxyType.DefaultProxy Then
                'Need to set to a web url for proxy to return 
                'a proxy else it will return a blank.
                Dim DefaultUriString = proxyObject.GetProxy(New Uri(serverUrl)).AbsoluteUri
                If DefaultUriString = New Uri(serverUrl).AbsoluteUri Then
                    'No proxy server is required
                    Return Nothing
                Else
                    urlString = DefaultUriString
                End If
            ElseIf mProxySettings.ProxyServerType = ProxyType.CustomProxy Then
                ' The cast holds because GetProxyObject returns only a WebProxy or Nothing, and
                ' Nothing was handled above. Turning off BypassProxyOnLocal sends even local
                ' addresses through the custom proxy.
                urlString = CType(proxyObject, System.Net.WebProxy).Address.AbsoluteUri
                CType(proxyObject, System.Net.WebProxy).BypassProxyOnLocal = False
            Else
                Return Nothing
            End If

            ' Without a user name no credentials are attached, whatever the authentication mode.
            If Not String.IsNullOrEmpty(userName) Then
                proxyObject.Credentials = GetCredentials(urlString, userName, password, authType, domain)
            End If

            Return proxyObject
        End Function

        Private Shared Function GetProxyObject(ByVal serverUrl As String) As System.Net.IWebProxy
            Dim proxyObject As System.Net.IWebProxy

            ' Asks the chosen base proxy which address it would use for serverUrl, then wraps that
            ' address in a new WebProxy with bypass-on-local enabled.
            If mProxySettings.ProxyServerType = ProxyType.DefaultProxy Then
                proxyObject = WebRequest.DefaultWebProxy
            ElseIf mProxySettings.ProxyServerType = ProxyType.CustomProxy Then
                proxyObject = New WebProxy(mProxySettings.ProxyServer, Integer.Parse(mProxySettings.ProxyPort))
            Else
                Return Nothing
            End If

            Dim proxyUri As New Uri(serverUrl)
            Dim proxy As Uri = proxyObject.GetProxy(proxyUri)
            Dim proxyServer As String = proxy.AbsoluteUri

            Return New WebProxy(proxyServer, True)
        End Function

        Private Shared Function GetCredentials(ByVal proxyUrl As String, ByVal userName As String, ByVal password As String, ByVal authType As String, ByVal domain As String) As ICredentials
            Dim result As ICredentials = Nothing
            If mProxySettings.ProxyAuthenticationType = ProxyAuth.NoAuthentication Then
                result = Nothing
            ElseIf mProxySettings.ProxyAuthenticationType = ProxyAuth.CustomAuthentication Then
                ' Create a CredentialCache right here and return it
                If Not String.IsNullOrEmpty(authType) Then
                    ' The scheme is compared in lower case with a fixed embedded string. On a
                    ' match, a plain NetworkCredential without a domain is used. Otherwise a
                    ' CredentialCache holds the user, password and domain under the proxy URL for
                    ' that scheme only.
                    If authType.ToLower() <> EmbeddedResources.ReadLengthPrefixedString(17603) Then
                        Dim CredCache As New CredentialCache()
                        CredCache.Add(New Uri(proxyUrl), authType, New NetworkCredential(userName, password, domain))
                        result = CredCache
                    Else
                        result = New NetworkCredential(userName, password)
                    End If
                End If
            ElseIf mProxySettings.ProxyAuthenticationType = ProxyAuth.WindowsAuthentication Then
                ' Windows mode ignores the user name and password and registers the default
                ' network credentials for the proxy URL and scheme.
                Dim CredCache As New CredentialCache()
                CredCache.Add(New Uri(proxyUrl), authType, CredentialCache.DefaultNetworkCredentials)
                result = CredCache
            End If
            Return result
        End Function
    End Class

End Namespace
