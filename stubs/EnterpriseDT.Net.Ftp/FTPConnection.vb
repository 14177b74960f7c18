' Stand-in for EnterpriseDT.Net.Ftp.FTPConnection, FTPTransferType and FTPConnectMode: an FTP session whose
' commands are handed on to the framework's FtpWebRequest. The working directory is kept here and each
' command is sent for its absolute path.
Imports System.ComponentModel
Imports System.IO
Imports System.Net

Namespace EnterpriseDT.Net.Ftp

    Public Enum FTPTransferType
        ASCII
        BINARY
    End Enum

    Public Enum FTPConnectMode
        ACTIVE
        PASV
    End Enum

    Public Class FTPConnection
        Inherits Component

        Private _serverDirectory As String = ""

        Public Property ServerAddress As String
        Public Property UserName As String
        Public Property Password As String
        Public Property TransferType As FTPTransferType = FTPTransferType.BINARY
        Public Property ConnectMode As FTPConnectMode = FTPConnectMode.PASV

        ''' <summary>The working directory on the server; setting it changes directory.</summary>
        Public Property ServerDirectory As String
            Get
                Return _serverDirectory
            End Get
            Set(ByVal value As String)
                ChangeWorkingDirectory(value)
            End Set
        End Property

        ''' <summary>Logs in and takes the login directory as the working directory.</summary>
        Public Sub Connect()
            Using response As FtpWebResponse = Send(WebRequestMethods.Ftp.PrintWorkingDirectory, "/")
                ' The reply reads: 257 "/home/user" is the current directory.
                Dim reply As String = response.StatusDescription
                Dim first As Integer = reply.IndexOf(""""c)
                Dim last As Integer = reply.LastIndexOf(""""c)
                _serverDirectory = If(last > first, reply.Substring(first + 1, last - first - 1), "/")
            End Using
        End Sub

        Public Sub Close()
            _serverDirectory = ""
        End Sub

        ''' <summary>Changes to dir (absolute, or relative to the working directory); throws when it does not exist.</summary>
        Public Sub ChangeWorkingDirectory(ByVal dir As String)
            Dim target As String = Resolve(dir)
            Send(WebRequestMethods.Ftp.ListDirectory, target & "/").Close()
            _serverDirectory = target
        End Sub

        Public Sub CreateDirectory(ByVal dir As String)
            Send(WebRequestMethods.Ftp.MakeDirectory, Resolve(dir)).Close()
        End Sub

        Public Sub UploadFile(ByVal localPath As String, ByVal remoteFile As String)
            Dim request As FtpWebRequest = CreateRequest(WebRequestMethods.Ftp.UploadFile, Resolve(remoteFile))
            Using source As FileStream = File.OpenRead(localPath), target As Stream = request.GetRequestStream()
                source.CopyTo(target)
            End Using
            request.GetResponse().Close()
        End Sub

        ''' <summary>The absolute path of a path given absolute or relative to the working directory.</summary>
        Private Function Resolve(ByVal path As String) As String
            Dim full As String = If(path.StartsWith("/"), path, _serverDirectory & "/" & path)
            Dim parts As New List(Of String)
            For Each part As String In full.Replace("\"c, "/"c).Split("/"c)
                If part = ".." Then
                    If parts.Count > 0 Then parts.RemoveAt(parts.Count - 1)
                ElseIf part <> "" AndAlso part <> "." Then
                    parts.Add(part)
                End If
            Next
            Return "/" & String.Join("/", parts)
        End Function

        Private Function CreateRequest(ByVal method As String, ByVal absolutePath As String) As FtpWebRequest
            ' %2F makes the path start at the server's root instead of the login directory.
            Dim request As FtpWebRequest = CType(WebRequest.Create("ftp://" & ServerAddress & "/%2F" & absolutePath.TrimStart("/"c)), FtpWebRequest)
            request.Method = method
            request.Credentials = New NetworkCredential(UserName, Password)
            request.UseBinary = (TransferType = FTPTransferType.BINARY)
            request.UsePassive = (ConnectMode = FTPConnectMode.PASV)
            request.KeepAlive = False
            Return request
        End Function

        Private Function Send(ByVal method As String, ByVal absolutePath As String) As FtpWebResponse
            Return CType(CreateRequest(method, absolutePath).GetResponse(), FtpWebResponse)
        End Function

    End Class

End Namespace
