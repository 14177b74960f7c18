' Part of the stand-ins for Visual Studio's devenv and MSBuild (Web Deployment Projects).
' Compiles a web site's pages, user controls and master pages (with their code files and App_Code) in the site's
' ASP.NET application domain and returns the errors in devenv's form.
Public Class WebSiteBuilder
    Inherits MarshalByRefObject

    Public Function Build() As String()
        Dim root As String = System.Web.HttpRuntime.AppDomainAppPath
        Dim errors As New List(Of String)
        ' Mono's ASP.NET writes a failed compile's output to the error output as well (its "DEBUG MODE MESSAGE"); devenv
        ' and MSBuild write there none but their own errors, so in this domain it goes nowhere.
        Console.SetError(TextWriter.Null)
        ' The application starts as on its first request, when ASP.NET compiles App_Code, the global resources and
        ' Global.asax; then each page is compiled within a request for the site's root, through which ASP.NET maps paths.
        Dim start As New StringWriter()
        System.Web.HttpRuntime.ProcessRequest(New System.Web.Hosting.SimpleWorkerRequest("", "", start))
        ' An application whose App_Code does not compile answers with ASP.NET's error page, which lists the errors as
        ' the compiler gave them.
        errors.AddRange(System.Text.RegularExpressions.Regex.Matches(System.Web.HttpUtility.HtmlDecode(start.ToString()), "[^<>\r\n]+\(\d+,\d+\): error [^<\r\n]+").Cast(Of System.Text.RegularExpressions.Match)().Select(Function(m) m.Value).Distinct())
        System.Web.HttpContext.Current = New System.Web.HttpContext(New System.Web.Hosting.SimpleWorkerRequest("", "", New StringWriter()))
        For Each file As String In Directory.GetFiles(root, "*.*", SearchOption.AllDirectories)
            If Not {".aspx", ".ascx", ".master"}.Contains(Path.GetExtension(file).ToLowerInvariant()) Then Continue For
            Dim virtualPath As String = "/" & file.Substring(root.Length).TrimStart(Path.DirectorySeparatorChar).Replace(Path.DirectorySeparatorChar, "/"c)
            Try
                System.Web.Compilation.BuildManager.GetCompiledType(virtualPath)
            Catch ex As System.Web.HttpException
                ' The compiler's message (as "CODE: text") is the innermost exception's.
                Dim inner As Exception = ex
                While inner.InnerException IsNot Nothing
                    inner = inner.InnerException
                End While
                errors.Add(String.Format("{0} : error {1}", virtualPath, If(inner Is ex, "ASP0000: " & ex.Message, inner.Message)))
            End Try
        Next
        Return errors.ToArray()
    End Function
End Class
