' Mail tests run their own fake servers on loopback listeners bound to port 0, so the system picks
' free ports. ReceiveOne speaks just enough SMTP to take one message, ServeOnePage answers one
' HTTP GET, and Addressed points a sender at the SMTP listener's port. Each test starts the
' listener tasks before sending, so an accept is already pending. It then waits on them with a
' ten-second timeout and stops the listeners in Finally.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading.Tasks
Imports BaseClasses.Utils

''' <summary>
''' MailSender sends a message to a small SMTP listener on 127.0.0.1 that the test runs.
''' </summary>
<Collection("BaseClasses")>
Public Class BaseClassesMailTests

    ''' <summary>
    ''' Answers one SMTP session and returns the message data it received.
    ''' </summary>
    Private Shared Async Function ReceiveOne(ByVal listener As TcpListener) As Task(Of String)
        ' Only one connection is accepted, and leaving the Using closes it, which ends the session
        ' for the sender.
        Using client As TcpClient = Await listener.AcceptTcpClientAsync()
            Dim stream As NetworkStream = client.GetStream()
            Dim reader As New StreamReader(stream, Text.Encoding.ASCII)
            ' AutoFlush sends each reply before the next command is read, and SMTP needs CRLF line
            ' ends.
            Dim writer As New StreamWriter(stream, Text.Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
            Dim data As New Text.StringBuilder()
            Await writer.WriteLineAsync("220 localhost ready")
            Do
                Dim line As String = Await reader.ReadLineAsync()
                If line Is Nothing Then Exit Do
                Dim command As String = line.ToUpperInvariant()
                If command.StartsWith("EHLO") OrElse command.StartsWith("HELO") Then
                    Await writer.WriteLineAsync("250 localhost")
                ElseIf command = "DATA" Then
                    ' After 354 the client sends the message, headers and body, until a line
                    ' holding a single dot.
                    Await writer.WriteLineAsync("354 end with .")
                    Do
                        line = Await reader.ReadLineAsync()
                        If line Is Nothing OrElse line = "." Then Exit Do
                        ' Only these lines are returned, so the tests check the To header inside
                        ' the data rather than the RCPT commands.
                        data.AppendLine(line)
                    Loop
                    Await writer.WriteLineAsync("250 queued")
                ElseIf command = "QUIT" Then
                    Await writer.WriteLineAsync("221 bye")
                    Exit Do
                Else
                    ' MAIL FROM, RCPT TO and any other command get 250 without being checked, so
                    ' the session goes on to DATA.
                    Await writer.WriteLineAsync("250 ok")
                End If
            Loop
            Return data.ToString()
        End Using
    End Function

    ''' <summary>
    ''' The mail from the application to toAddress about the password, sent through the listener.
    ''' </summary>
    Private Shared Function Addressed(Of T As MailSender)(ByVal mail As T, ByVal smtp As TcpListener, ByVal toAddress As String) As T
        ' The port is read from the listener, which must already be started, because port 0 is
        ' replaced by a real port only then.
        mail.EmailServer.Host = "127.0.0.1"
        mail.EmailServer.Port = CType(smtp.LocalEndpoint, IPEndPoint).Port
        ' Network delivery sends the message over the socket instead of writing it to a pickup
        ' folder.
        mail.EmailServer.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network
        mail.AddFrom("app@example.com")
        mail.AddTo(toAddress)
        mail.SetSubject("Your password")
        Return mail
    End Function

    ''' <summary>
    ''' Answers one HTTP request with the page and returns the request line.
    ''' </summary>
    Private Shared Async Function ServeOnePage(ByVal listener As TcpListener, ByVal html As String) As Task(Of String)
        Using client As TcpClient = Await listener.AcceptTcpClientAsync()
            Dim reader As New StreamReader(client.GetStream(), Text.Encoding.ASCII)
            Dim request As String = Await reader.ReadLineAsync()
            ' Header lines are skipped up to the blank line that ends them, and a closed stream
            ' also stops the loop.
            Do While Not String.IsNullOrEmpty(Await reader.ReadLineAsync())
            Loop
            Dim writer As New StreamWriter(client.GetStream(), Text.Encoding.ASCII)
            ' With HTTP/1.0 and no Content-Length, the body ends when the connection closes, which
            ' the Using does after the flush.
            Await writer.WriteAsync("HTTP/1.0 200 OK" & vbCrLf & "Content-Type: text/html" & vbCrLf & vbCrLf & html)
            Await writer.FlushAsync()
            Return request
        End Using
    End Function

    ''' <summary>
    ''' The forgotten-password mail as an application's page sends it: MailSenderInThread fetches
    ''' the application's user-info page and mails it.
    ''' </summary>
    <Fact>
    Public Sub ForgottenPasswordMail()
        Dim smtp As New TcpListener(IPAddress.Loopback, 0)
        Dim web As New TcpListener(IPAddress.Loopback, 0)
        smtp.Start()
        web.Start()
        Try
            Dim received As Task(Of String) = ReceiveOne(smtp)
            Dim fetched As Task(Of String) = ServeOnePage(web, "<html><body>Your password is Secret9</body></html>")
            Dim page As New BaseClassesDatabaseTests.AppPage()
            ' The callback runs with the page while the request is processed. The content URL is
            ' relative, and the test expects it to be fetched from the host and port the request
            ' came to.
            page.Loaded = Sub(p)
                              Dim mail As MailSenderInThread = Addressed(New MailSenderInThread(), smtp, "ann@example.com")
                              mail.SetContentURL("Security/SendUserInfo.aspx?User=ann", p)
                              mail.SendMessage()
                          End Sub
            ' The request goes to the web listener's port, so the relative user-info URL resolves
            ' to ServeOnePage.
            page.ProcessRequest(StartRequest("http://127.0.0.1:" & CType(web.LocalEndpoint, IPEndPoint).Port & "/Security/ForgotUser.aspx"))
            Assert.Null(page.Failure)

            Assert.True(fetched.Wait(10000))
            ' The trailing space after the query makes sure nothing follows it before the HTTP
            ' version.
            Assert.StartsWith("GET /Security/SendUserInfo.aspx?User=ann ", fetched.Result)
            Assert.True(received.Wait(10000))
            Assert.Contains("To: ann@example.com", received.Result)
            Assert.Contains("Secret9", received.Result)
        Finally
            smtp.Stop()
            web.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub SendsMessageToSmtpServer()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Try
            Dim received As Task(Of String) = ReceiveOne(listener)
            ' Both recipients come in one comma-separated string, and the message must carry them
            ' in one To header joined by a comma and a space.
            Dim mail As MailSender = Addressed(New MailSender(), listener, "ann@example.com,bob@example.com")
            mail.SetContent("Hello Ann")
            mail.SendMessage()

            Assert.True(received.Wait(10000))
            Dim message As String = received.Result
            Assert.Contains("To: ann@example.com, bob@example.com", message)
            Assert.Contains("From: app@example.com", message)
            Assert.Contains("Your password", message)
        Finally
            listener.Stop()
        End Try
    End Sub

End Class
