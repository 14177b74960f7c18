' Stand-in for MSBuild building a web deployment project with Visual Studio 2008's Web Deployment Projects targets:
' "msbuild <project>.wdproj /p:Configuration=<configuration>" builds the project's source web site (SourceWebPhysicalPath)
' as ASP.NET builds it and copies it to the project's OutputPath: the pages, their code files, App_Code and the content
' as they are, which ASP.NET compiles on the first request as it does the development site (Mono's ASP.NET finds the
' controls a page registers by namespace alone only in the App_Code it compiled itself). It answers as MSBuild does:
' the compiler's errors as "file(line,col): error CODE: text", "Build succeeded." or "Build FAILED.", exit code 0 or 1.
Public Module WebDeployment

    Public Function Main(ByVal args As String()) As Integer
        Dim projectFile As String = Path.GetFullPath(args(0))
        Dim folder As String = Path.GetDirectoryName(projectFile)
        Dim properties As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each p As XElement In XDocument.Load(projectFile).Root.Elements().Where(Function(e) e.Name.LocalName = "PropertyGroup").SelectMany(Function(g) g.Elements())
            properties(p.Name.LocalName) = p.Value.Trim()
        Next
        Dim site As String = LocalPath(folder, properties("SourceWebPhysicalPath"))
        Dim output As String = LocalPath(folder, properties("OutputPath"))
        Dim builder As WebSiteBuilder = AspNetDomain.Create(Of WebSiteBuilder)("/", site)
        Dim errors As String() = builder.Build()
        For Each line As String In errors
            Console.WriteLine(line)
        Next
        If errors.Length > 0 Then
            Console.WriteLine("Build FAILED.")
            Return 1
        End If
        For Each source As String In Directory.GetFiles(site, "*", SearchOption.AllDirectories)
            Dim relative As String = source.Substring(site.Length).TrimStart(Path.DirectorySeparatorChar)
            If source.StartsWith(output & Path.DirectorySeparatorChar) Then Continue For
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(output, relative)))
            File.Copy(source, Path.Combine(output, relative), True)
        Next
        Console.WriteLine("Build succeeded.")
        Return 0
    End Function

    ' A path the project gives (Windows' separators, relative to the project's folder).
    Private Function LocalPath(ByVal folder As String, ByVal given As String) As String
        Return Path.GetFullPath(Path.Combine(folder, given.Replace("\"c, Path.DirectorySeparatorChar)))
    End Function

End Module
