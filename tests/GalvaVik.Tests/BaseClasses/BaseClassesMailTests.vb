Imports System.Net
Imports System.Net.Sockets
Imports System.Threading.Tasks
Imports BaseClasses.Utils

''' <summary>
''' MailSender sends a message (B17) to a small SMTP listener on 127.0.0.1 that the test runs.
''' </summary>
<Collection("BaseClasses")>
Public Class BaseClassesMailTests

    ''' <summary>
    ''' Answers one SMTP session and returns the message data it received.
    ''' </summary>
    Private Shared Async Function ReceiveOne(ByVal listener As TcpListener) As Task(Of String)
        Using client As TcpClient = Await listener.AcceptTcpClientAsync()
            Dim stream As NetworkStream = client.GetStream()
            Dim reader As New StreamReader(stream, Text.Encoding.ASCII)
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
                    Await writer.WriteLineAsync("354 end with .")
                    Do
                        line = Await reader.ReadLineAsync()
                        If line Is Nothing OrElse line = "." Then Exit Do
                        data.AppendLine(line)
                    Loop
                    Await writer.WriteLineAsync("250 queued")
                ElseIf command = "QUIT" Then
                    Await writer.WriteLineAsync("221 bye")
                    Exit Do
                Else
                    Await writer.WriteLineAsync("250 ok")
                End If
            Loop
            Return data.ToString()
        End Using
    End Function

    <Fact>
    Public Sub SendsMessageToSmtpServer()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Try
            Dim received As Task(Of String) = ReceiveOne(listener)
            Dim mail As New MailSender()
            mail.EmailServer.Host = "127.0.0.1"
            mail.EmailServer.Port = CType(listener.LocalEndpoint, IPEndPoint).Port
            mail.EmailServer.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network
            mail.AddFrom("app@example.com")
            mail.AddTo("ann@example.com,bob@example.com")
            mail.SetSubject("Your password")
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
