' Stand-in for the ASP.NET Development Server (WebDev.WebServer.EXE), which comes with Visual Studio, and for IIS Express
' (iisexpress.exe), which the designer starts with the same arguments for an application on .NET 4.5. Started as
' "WebDev.WebServer /port:N /path:<application folder> [/vpath:/name]", it serves the application at
' http://localhost:N/<vpath> with Mono's ASP.NET runtime until the process is ended. Requests are taken by an
' HttpListener and run by HttpRuntime in an application domain set up as System.Web.Hosting.ApplicationHost sets it
' up (AspNetDomain); when ASP.NET unloads that domain (a changed bin or web.config), the next request makes a new one.
Imports System.Net
Imports System.Web
Imports System.Web.Hosting

Module DevelopmentServer

    Function Main(ByVal args As String()) As Integer
        Dim port As Integer = 80
        Dim physical As String = Nothing
        Dim vpath As String = "/"
        For Each arg As String In args
            Dim value As String = arg.Substring(arg.IndexOf(":"c) + 1).Trim(""""c)
            If arg.StartsWith("/port:", StringComparison.OrdinalIgnoreCase) Then port = Integer.Parse(value)
            If arg.StartsWith("/path:", StringComparison.OrdinalIgnoreCase) Then physical = Path.GetFullPath(value)
            If arg.StartsWith("/vpath:", StringComparison.OrdinalIgnoreCase) Then vpath = value
        Next
        If physical Is Nothing OrElse Not Directory.Exists(physical) Then
            Console.Error.WriteLine("Usage: WebDev.WebServer /port:<port> /path:<physical path> [/vpath:<virtual path>]")
            Return 1
        End If
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://*:" & port & "/")
        Try
            listener.Start()
        Catch ex As Exception
            Console.Error.WriteLine("Port " & port & " is in use: " & ex.Message)
            Return 1
        End Try
        While True
            Dim context As HttpListenerContext = listener.GetContext()
            ' Each request on a thread of its own, as the server takes them: a page may ask the application's own
            ' RESTful API on this server while its request runs.
            Threading.ThreadPool.QueueUserWorkItem(Sub() Serve(context, vpath, physical))
        End While
    End Function

    Private _site As SiteHost
    Private ReadOnly _siteLock As New Object()

    ''' <summary>The application's domain (made anew by the first request after ASP.NET unloaded it) answers the request.</summary>
    Private Sub Serve(ByVal context As HttpListenerContext, ByVal vpath As String, ByVal physical As String)
        Dim request As New RequestData(context.Request)
        ' A folder's address ("/", "/Shared/") is served by the folder's default page, as the development server does; the
        ' request's address stays the one asked.
        Dim folder As String = Path.Combine(physical, request.Path.Substring(Math.Min(request.Path.Length, vpath.TrimEnd("/"c).Length)).TrimStart("/"c))
        If request.Path.EndsWith("/") AndAlso Directory.Exists(folder) Then
            Dim files As IEnumerable(Of String) = Directory.GetFiles(folder).Select(AddressOf Path.GetFileName)
            Dim page As String = {"default.aspx", "default.htm", "default.html"}.SelectMany(Function(name) files.Where(Function(file) String.Equals(file, name, StringComparison.OrdinalIgnoreCase))).FirstOrDefault()
            If page IsNot Nothing Then request.FilePath = request.Path & page
        End If
        Dim response As ResponseData = Nothing
        Dim site As SiteHost = Nothing
        While response Is Nothing
            SyncLock _siteLock
                If _site Is Nothing OrElse _site Is site Then _site = AspNetDomain.Create(Of SiteHost)(vpath, physical)
                site = _site
            End SyncLock
            Try
                response = site.Process(request)
            Catch ex As AppDomainUnloadedException
            End Try
        End While
        response.WriteTo(context.Response)
    End Sub

End Module

' What the listener took, handed to the application's domain.
<Serializable>
Public Class RequestData
    Public Verb, RawUrl, Path, FilePath, Query, Protocol, LocalAddress, RemoteAddress As String
    Public LocalPort, RemotePort As Integer
    Public Headers As New List(Of String())
    Public Body As Byte()

    Public Sub New(ByVal request As HttpListenerRequest)
        Verb = request.HttpMethod
        RawUrl = request.RawUrl
        Path = Uri.UnescapeDataString(request.Url.AbsolutePath)
        FilePath = Path
        Query = request.Url.Query.TrimStart("?"c)
        Protocol = "HTTP/" & request.ProtocolVersion.ToString()
        LocalAddress = request.LocalEndPoint.Address.ToString()
        LocalPort = request.LocalEndPoint.Port
        RemoteAddress = request.RemoteEndPoint.Address.ToString()
        RemotePort = request.RemoteEndPoint.Port
        For Each name As String In request.Headers.AllKeys
            Headers.Add({name, request.Headers(name)})
        Next
        Using body As New MemoryStream()
            request.InputStream.CopyTo(body)
            Me.Body = body.ToArray()
        End Using
    End Sub
End Class

' What the application answered.
<Serializable>
Public Class ResponseData
    Public Status As Integer = 200
    Public StatusText As String = "OK"
    Public Headers As New List(Of String())
    Public Body As Byte() = {}

    Public Sub WriteTo(ByVal response As HttpListenerResponse)
        response.StatusCode = Status
        response.StatusDescription = StatusText
        For Each header As String() In Headers
            If String.Equals(header(0), "Content-Length", StringComparison.OrdinalIgnoreCase) Then Continue For
            If String.Equals(header(0), "Content-Type", StringComparison.OrdinalIgnoreCase) Then
                response.ContentType = header(1)
            Else
                response.AddHeader(header(0), header(1))
            End If
        Next
        response.ContentLength64 = Body.Length
        response.OutputStream.Write(Body, 0, Body.Length)
        response.Close()
    End Sub
End Class

' Lives in the application's domain and runs each request through HttpRuntime.
Public Class SiteHost
    Inherits MarshalByRefObject

    Public Function Process(ByVal request As RequestData) As ResponseData
        Dim worker As New ListenerWorkerRequest(request)
        HttpRuntime.ProcessRequest(worker)
        worker.Done.WaitOne()
        Return worker.Response
    End Function

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class

' An HttpWorkerRequest over the request the listener took; the answer is collected in a ResponseData.
Public Class ListenerWorkerRequest
    Inherits SimpleWorkerRequest

    Private ReadOnly _request As RequestData
    Public ReadOnly Response As New ResponseData()
    Public ReadOnly Done As New Threading.ManualResetEvent(False)
    Private ReadOnly _body As New MemoryStream()

    Public Sub New(ByVal request As RequestData)
        MyBase.New(request.FilePath.Substring(Math.Min(request.FilePath.Length, HttpRuntime.AppDomainAppVirtualPath.TrimEnd("/"c).Length)).TrimStart("/"c), request.Query, Nothing)
        _request = request
    End Sub

    Public Overrides Function GetHttpVerbName() As String
        Return _request.Verb
    End Function
    Public Overrides Function GetHttpVersion() As String
        Return _request.Protocol
    End Function
    Public Overrides Function GetRawUrl() As String
        Return _request.RawUrl
    End Function
    Public Overrides Function GetUriPath() As String
        Return _request.Path
    End Function
    ' The file is the whole path: SimpleWorkerRequest takes what follows the first "/" of its page as path info, which
    ' would leave a page in a folder of the application (Troubleshooting/default.html) looked for as the folder.
    Public Overrides Function GetFilePath() As String
        Return _request.FilePath
    End Function
    Public Overrides Function GetPathInfo() As String
        Return ""
    End Function
    Public Overrides Function GetFilePathTranslated() As String
        Return MapPath(_request.FilePath)
    End Function
    Public Overrides Function GetLocalAddress() As String
        Return _request.LocalAddress
    End Function
    Public Overrides Function GetLocalPort() As Integer
        Return _request.LocalPort
    End Function
    Public Overrides Function GetRemoteAddress() As String
        Return _request.RemoteAddress
    End Function
    Public Overrides Function GetRemotePort() As Integer
        Return _request.RemotePort
    End Function

    Private Function Header(ByVal name As String) As String
        For Each h As String() In _request.Headers
            If String.Equals(h(0), name, StringComparison.OrdinalIgnoreCase) Then Return h(1)
        Next
        Return Nothing
    End Function
    Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
        Return Header(GetKnownRequestHeaderName(index))
    End Function
    Public Overrides Function GetUnknownRequestHeader(ByVal name As String) As String
        Return Header(name)
    End Function
    Public Overrides Function GetUnknownRequestHeaders() As String()()
        Return _request.Headers.Where(Function(h) GetKnownRequestHeaderIndex(h(0)) < 0).ToArray()
    End Function
    Public Overrides Function GetPreloadedEntityBody() As Byte()
        Return _request.Body
    End Function
    Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
        Return True
    End Function

    Public Overrides Sub SendStatus(ByVal statusCode As Integer, ByVal statusDescription As String)
        Response.Status = statusCode
        Response.StatusText = statusDescription
    End Sub
    Public Overrides Sub SendKnownResponseHeader(ByVal index As Integer, ByVal value As String)
        Response.Headers.Add({GetKnownResponseHeaderName(index), value})
    End Sub
    Public Overrides Sub SendUnknownResponseHeader(ByVal name As String, ByVal value As String)
        Response.Headers.Add({name, value})
    End Sub
    Public Overrides Sub SendResponseFromMemory(ByVal data As Byte(), ByVal length As Integer)
        _body.Write(data, 0, length)
    End Sub
    Public Overrides Sub SendResponseFromFile(ByVal filename As String, ByVal offset As Long, ByVal length As Long)
        Dim data As Byte() = File.ReadAllBytes(filename)
        _body.Write(data, CInt(offset), CInt(If(length < 0, data.Length - offset, length)))
    End Sub
    Public Overrides Sub FlushResponse(ByVal finalFlush As Boolean)
    End Sub
    Public Overrides Sub EndOfRequest()
        Response.Body = _body.ToArray()
        Done.Set()
    End Sub
    ' An error before the application runs (its App_Code does not compile) is answered with ASP.NET's error page, and
    ' the request ended by closing the connection, with no EndOfRequest.
    Public Overrides Sub CloseConnection()
        EndOfRequest()
    End Sub
End Class
