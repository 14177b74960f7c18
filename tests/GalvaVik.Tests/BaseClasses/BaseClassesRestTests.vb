' Checks what a REST-mode post puts on the wire. The test points the process-wide
' ApplicationSettings at an HttpListener on a free loopback port and turns on key and encryption
' enforcement. It then calls NetUtils.PostRequest while a background task captures the URL, the
' three headers and the body, and answers with a JSON string. The settings are saved first and put
' back in Finally, so other tests see them unchanged.
Imports System.Net
Imports System.Threading.Tasks
Imports BaseClasses.Configuration
Imports BaseClasses.Data
Imports BaseClasses.Utils

''' <summary>
''' REST mode: a request to the Web API is signed with the keys and its body encrypted, as
''' a small listener on 127.0.0.1 checks; BaseClassesHostedTests reads records from a hosted Web API.
''' </summary>
<Collection("BaseClasses")>
Public Class BaseClassesRestTests

    ''' <summary>
    ''' A port of 127.0.0.1 that no one listens on.
    ''' </summary>
    Friend Shared Function FreePort() As Integer
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        ' Port 0 lets the system assign a free port, and assigning to FreePort sets the return
        ' value. Stopping the probe leaves the port unused for the caller.
        FreePort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

    ''' <summary>
    ''' An HTTP listener started on a free port of 127.0.0.1; host is its address.
    ''' </summary>
    Private Shared Function StartListener(ByRef host As String) As HttpListener
        ' HttpListener prefixes must end with a slash.
        host = "http://127.0.0.1:" & FreePort() & "/"
        Dim listener As New HttpListener()
        listener.Prefixes.Add(host)
        listener.Start()
        Return listener
    End Function

    <Fact>
    Public Sub SignedEncryptedRequest()
        Dim host As String = Nothing
        ' The private key is kept as Base64 because the HMAC check below decodes it into key
        ' bytes.
        Dim privateKey As String = Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("private-key"))
        Dim settings As ApplicationSettings = ApplicationSettings.Current
        Dim saved As Object() = {settings.RestfulHost, settings.RestfulPublicKey, settings.RestfulPrivateKey, settings.RestfulEnforcePublicPrivateKey, settings.RestfulEnforceEncryption}
        Dim listener As HttpListener = StartListener(host)
        Try
            settings.RestfulHost = host
            settings.RestfulPublicKey = "public-key"
            settings.RestfulPrivateKey = privateKey
            settings.RestfulEnforcePublicPrivateKey = True
            settings.RestfulEnforceEncryption = True
            ' GetContext blocks until the request arrives, so it runs on a task started before the
            ' post.
            Dim seen As Task(Of String()) = Task.Run(Function()
                                                         Dim context As HttpListenerContext = listener.GetContext()
                                                         Dim body As String = New IO.StreamReader(context.Request.InputStream).ReadToEnd()
                                                         Dim reply As Byte() = Text.Encoding.UTF8.GetBytes("""42""")
                                                         context.Response.OutputStream.Write(reply, 0, reply.Length)
                                                         context.Response.Close()
                                                         ' Indexes 0 to 4 of this array are checked below:
                                                         ' URL, public key header, timestamp, signature and
                                                         ' body.
                                                         Return {context.Request.Url.ToString(), context.Request.Headers("X-SK"), context.Request.Headers("X-TStamp"), context.Request.Headers("X-Sign"), body}
                                                     End Function)

            Dim answer As String = NetUtils.PostRequest("count me", "PostGetCount", "Orders")

            Assert.Equal("""42""", answer)
            Dim request As String() = seen.Result
            Assert.Equal(host & "Controllers/Orders/PostGetCount", request(0))
            Assert.Equal("public-key", request(1))
            Using hmac As New System.Security.Cryptography.HMACSHA1(Convert.FromBase64String(privateKey))
                ' The expected signature is HMAC-SHA1, keyed with the decoded private key, over
                ' the public key, timestamp, URL and verb concatenated in that order, then
                ' Base64-encoded.
                Dim expected As Byte() = hmac.ComputeHash(Text.Encoding.UTF8.GetBytes("public-key" & request(2) & request(0) & "POST"))
                Assert.Equal(Convert.ToBase64String(expected), request(3))
            End Using
            Assert.DoesNotContain("count me", request(4))
            ' Decrypting yields the text in JSON quotes, so the payload is serialized before it is
            ' encrypted.
            Assert.Equal("""count me""", New Crypto().Decrypt(request(4), False))
        Finally
            listener.Stop()
            settings.RestfulHost = CStr(saved(0))
            settings.RestfulPublicKey = CStr(saved(1))
            settings.RestfulPrivateKey = CStr(saved(2))
            settings.RestfulEnforcePublicPrivateKey = CBool(saved(3))
            settings.RestfulEnforceEncryption = CBool(saved(4))
        End Try
    End Sub

End Class
