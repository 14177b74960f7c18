' Prepares web-service clients. ConfigureWebProxy gives a SOAP client the system default proxy and
' the current user's default credentials. SetServerUrl points the given server object at the
' configured ActivateURL.
Namespace Designer
Friend Class WebServiceUtils

    Friend Shared Sub ConfigureWebProxy(ByVal wsClient As System.Web.Services.Protocols.SoapHttpClientProtocol)
        Dim defaultWebProxy As System.Net.WebProxy = Nothing
        Try
            defaultWebProxy = System.Net.WebProxy.GetDefaultProxy()
            defaultWebProxy.UseDefaultCredentials = True
        Catch ex As Exception
            ' best effort
        End Try

        Dim defaultCredentials As System.Net.NetworkCredential = Nothing
        Try
            ' The cast throws if DefaultCredentials is not a NetworkCredential. The exception is
            ' swallowed, defaultCredentials stays Nothing, and neither the proxy nor the client
            ' gets credentials below.
            defaultCredentials = CType(System.Net.CredentialCache.DefaultCredentials, System.Net.NetworkCredential)
        Catch ex As Exception
            ' Best effort
        End Try


        If Not IsNothing(defaultWebProxy) Then
            wsClient.Proxy = defaultWebProxy

            If Not IsNothing(defaultCredentials) Then
                defaultWebProxy.Credentials = defaultCredentials
            End If
        End If

        If Not IsNothing(defaultCredentials) Then
            wsClient.Credentials = defaultCredentials
        End If

    End Sub

    Friend Shared Sub SetServerUrl(ByVal server As GalvaVik.Tools.ac)
        Dim url As String
        url = DesignerSettings.Current.ActivateURL
        ' A missing or empty setting leaves server.Url as it was.
        If (Not IsNothing(url) AndAlso url.Length > 0) Then
            server.Url = url
        End If
    End Sub
End Class
End Namespace
