' Stand-in for Visual Studio's devenv (devenv.com for builds, devenv.exe for the IDE), which the designer finds in
' the InstallDir/EnvironmentPath its registry keys name. "devenv <solution or project> /build|/rebuild <configuration>"
' compiles each Visual Basic or C# project of the solution for real with the Roslyn compilers (the references its
' project file lists, from its HintPath or the framework folder of the running runtime) and answers as devenv does:
' per project a "Build started" line, the compiler's errors as "file(line,col): error CODE: text", the output
' assembly, a closing "========== Build: ..." count, exit code 0 when every project built and 1 otherwise. A web site
' (a folder, no project file) is built as ASP.NET builds it: each page, user control and master page is compiled
' with its code file and App_Code by the ASP.NET runtime in an application domain for that folder. A setup project
' (.vdproj) stands in for Windows Installer, which is not here: the installer file its configuration names
' (OutputFilename, beside the project) is written as a zip archive of the folder its web application folder takes its
' files from (SourcePath).
' A solution or project that is not there is reported as devenv reports it, and nothing is built.
' Started without /build it stands in for the IDE: a window named after the solution that lists its projects and
' the files it was asked to open, open until it is closed.
Imports System.IO.Compression
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Microsoft.CodeAnalysis

Public Module DevEnv

    Private ReadOnly WebSiteProject As String = "{E24C65DC-7377-472B-9ABA-BC803B73C61A}"

    Public Function Main(ByVal args As String()) As Integer
        Dim buildAt As Integer = Array.FindIndex(args, Function(a) a.Equals("/build", StringComparison.OrdinalIgnoreCase) OrElse a.Equals("/rebuild", StringComparison.OrdinalIgnoreCase))
        If buildAt < 0 Then
            Application.Run(New IdeWindow(args))
            Return 0
        End If
        Dim configuration As String = If(buildAt + 1 < args.Length, args(buildAt + 1), "Debug")
        ' The path as the designer gives it, with Windows' separators.
        Dim target As String = Path.GetFullPath(args(0).Replace("\"c, Path.DirectorySeparatorChar))
        Dim projects As New List(Of String)
        If Not File.Exists(target) Then
            Console.WriteLine("The following files were specified on the command line:{0}    {1}{0}These files could not be found and will not be loaded.", Environment.NewLine, target)
        Else
            projects = If(target.EndsWith(".sln", StringComparison.OrdinalIgnoreCase), SolutionProjects(target), New List(Of String) From {target})
        End If
        Dim built, failed, skipped As Integer
        For Each project As String In projects
            If project Is Nothing Then
                skipped += 1
            ElseIf Build(project, configuration) Then
                built += 1
            Else
                failed += 1
            End If
        Next
        Console.WriteLine("========== Build: {0} succeeded, {1} failed, 0 up-to-date, {2} skipped ==========", built, failed, skipped)
        Return If(failed = 0, 0, 1)
    End Function

    ' The project files and web site folders a solution names (relative to it); Nothing for a web site that is not a
    ' folder here (one served by IIS), which is passed over.
    Friend Function SolutionProjects(ByVal solution As String) As List(Of String)
        Dim projects As New List(Of String)
        For Each line As String In File.ReadAllLines(solution)
            If Not line.StartsWith("Project(") Then Continue For
            Dim parts As String() = line.Split(""""c)
            Dim target As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(solution), parts(5).Replace("\"c, Path.DirectorySeparatorChar)))
            If parts(1).Equals(WebSiteProject, StringComparison.OrdinalIgnoreCase) AndAlso Not Directory.Exists(target) Then target = Nothing
            projects.Add(target)
        Next
        Return projects
    End Function

    ' Values of the project's properties and items, read without the MSBuild namespace; groups whose Condition
    ' names another configuration are passed over.
    Private Function Properties(ByVal project As XDocument, ByVal configuration As String) As Dictionary(Of String, String)
        Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each group As XElement In project.Root.Elements().Where(Function(e) e.Name.LocalName = "PropertyGroup")
            Dim condition As String = CStr(group.Attribute("Condition"))
            If condition IsNot Nothing AndAlso condition.Contains("$(Configuration)") AndAlso Not condition.Contains("'" & configuration) Then Continue For
            For Each p As XElement In group.Elements()
                If p.Attribute("Condition") Is Nothing OrElse Not values.ContainsKey(p.Name.LocalName) Then values(p.Name.LocalName) = p.Value.Trim()
            Next
        Next
        Return values
    End Function

    Private Function Items(ByVal project As XDocument, ByVal kind As String) As IEnumerable(Of XElement)
        Return project.Descendants().Where(Function(e) e.Name.LocalName = kind AndAlso e.Attribute("Include") IsNot Nothing)
    End Function

    Private Function LocalPath(ByVal folder As String, ByVal relative As String) As String
        Return Path.GetFullPath(Path.Combine(folder, relative.Replace("\"c, Path.DirectorySeparatorChar)))
    End Function

    ' A reference from its HintPath, else from the framework folder of this runtime, else from the project's bin.
    Private Function ReferencePath(ByVal reference As XElement, ByVal folder As String) As String
        Dim hint As XElement = reference.Elements().FirstOrDefault(Function(e) e.Name.LocalName = "HintPath")
        If hint IsNot Nothing AndAlso File.Exists(LocalPath(folder, hint.Value.Trim())) Then Return LocalPath(folder, hint.Value.Trim())
        Dim name As String = reference.Attribute("Include").Value.Split(","c)(0).Trim() & ".dll"
        Dim framework As String = Path.GetDirectoryName(GetType(Object).Assembly.Location)
        For Each candidate As String In {Path.Combine(framework, name), Path.Combine(framework, "Facades", name), Path.Combine(folder, "bin", name)}
            If File.Exists(candidate) Then Return candidate
        Next
        Return Nothing
    End Function

    Private Function Build(ByVal projectFile As String, ByVal configuration As String) As Boolean
        If Directory.Exists(projectFile) Then Return BuildWebSite(projectFile, configuration)
        If projectFile.EndsWith(".vdproj", StringComparison.OrdinalIgnoreCase) Then Return BuildSetup(projectFile, configuration.Split("|"c)(0))
        Dim folder As String = Path.GetDirectoryName(projectFile)
        Dim project As XDocument = XDocument.Load(projectFile)
        Dim props As Dictionary(Of String, String) = Properties(project, configuration)
        Dim name As String = Path.GetFileNameWithoutExtension(projectFile)
        Console.WriteLine("------ Build started: Project: {0}, Configuration: {1} Any CPU ------", name, configuration)
        Dim assemblyName As String = If(props.ContainsKey("AssemblyName"), props("AssemblyName"), name)
        Dim kind As OutputKind = OutputKind.DynamicallyLinkedLibrary
        If props.ContainsKey("OutputType") AndAlso props("OutputType").Equals("Exe", StringComparison.OrdinalIgnoreCase) Then kind = OutputKind.ConsoleApplication
        If props.ContainsKey("OutputType") AndAlso props("OutputType").Equals("WinExe", StringComparison.OrdinalIgnoreCase) Then kind = OutputKind.WindowsApplication
        Dim output As String = LocalPath(folder, Path.Combine(If(props.ContainsKey("OutputPath"), props("OutputPath"), "bin"), assemblyName & If(kind = OutputKind.DynamicallyLinkedLibrary, ".dll", ".exe")))
        Dim framework As String = Path.GetDirectoryName(GetType(Object).Assembly.Location)
        Dim references As New List(Of MetadataReference) From {MetadataReference.CreateFromFile(GetType(Object).Assembly.Location)}
        For Each facade As String In {"netstandard.dll", "System.Runtime.dll"}
            If File.Exists(Path.Combine(framework, "Facades", facade)) Then references.Add(MetadataReference.CreateFromFile(Path.Combine(framework, "Facades", facade)))
        Next
        Dim errors As New List(Of String)
        For Each reference As XElement In Items(project, "Reference")
            Dim file As String = ReferencePath(reference, folder)
            If file Is Nothing Then
                errors.Add(String.Format("{0} : warning MSB3245: Could not resolve this reference. Could not locate the assembly ""{1}"".", projectFile, reference.Attribute("Include").Value))
            ElseIf Not file.Equals(output, StringComparison.OrdinalIgnoreCase) Then
                references.Add(MetadataReference.CreateFromFile(file))
            End If
        Next
        Dim sources As New List(Of String)
        For Each item As XElement In Items(project, "Compile")
            Dim include As String = item.Attribute("Include").Value
            If include.Contains("*") Then
                ' A wildcard (*.cs, or **\*.cs for every folder under the project's) names the files it matches.
                sources.AddRange(Directory.GetFiles(folder, Path.GetFileName(include.Replace("\"c, Path.DirectorySeparatorChar)), If(include.Contains("**"), SearchOption.AllDirectories, SearchOption.TopDirectoryOnly)))
            Else
                sources.Add(LocalPath(folder, include))
            End If
        Next
        Dim compilation As Compilation
        If projectFile.EndsWith(".csproj", StringComparison.OrdinalIgnoreCase) Then
            compilation = CSharpCompile(assemblyName, kind, sources, references, props)
        Else
            references.Add(MetadataReference.CreateFromFile(Path.Combine(framework, "Microsoft.VisualBasic.dll")))
            compilation = VisualBasicCompile(assemblyName, kind, sources, references, props, Items(project, "Import").Select(Function(i) i.Attribute("Include").Value))
        End If
        Directory.CreateDirectory(Path.GetDirectoryName(output))
        Dim result As Emit.EmitResult
        Using stream As New MemoryStream()
            result = compilation.Emit(stream)
            If result.Success Then File.WriteAllBytes(output, stream.ToArray())
        End Using
        For Each d As Diagnostic In result.Diagnostics.Where(Function(x) x.Severity = DiagnosticSeverity.Error)
            Dim place As FileLinePositionSpan = d.Location.GetLineSpan()
            If d.Location.IsInSource Then
                errors.Add(String.Format("{0}({1},{2}): error {3}: {4}", place.Path, place.StartLinePosition.Line + 1, place.StartLinePosition.Character + 1, d.Id, d.GetMessage()))
            Else
                errors.Add(String.Format("{0} : error {1}: {2}", projectFile, d.Id, d.GetMessage()))
            End If
        Next
        For Each line As String In errors
            Console.WriteLine(line)
        Next
        If result.Success Then Console.WriteLine("{0} -> {1}", name, output)
        Return result.Success
    End Function

    Private Function BuildWebSite(ByVal folder As String, ByVal configuration As String) As Boolean
        Console.WriteLine("------ Build started: Web site: {0}, Configuration: {1} Any CPU ------", folder, configuration)
        Dim errors As String() = AspNetDomain.Create(Of WebSiteBuilder)("/", folder).Build()
        For Each line As String In errors
            Console.WriteLine(line)
        Next
        Return errors.Length = 0
    End Function

    ' A setup project's values are written "Name" = "8:value" (backslashes doubled), in nested blocks.
    Private Function BuildSetup(ByVal projectFile As String, ByVal configuration As String) As Boolean
        Console.WriteLine("------ Build started: Project: {0}, Configuration: {1} ------", Path.GetFileNameWithoutExtension(projectFile), configuration)
        Dim text As String = File.ReadAllText(projectFile)
        Dim output As Match = Regex.Match(text, """" & configuration & """\s*\{[^}]*""OutputFilename"" = ""8:([^""]*)""")
        Dim source As Match = Regex.Match(text, """SourcePath"" = ""8:([^""]*)""")
        Dim folder As String = Path.GetDirectoryName(projectFile)
        Dim site As String = If(source.Success, LocalPath(folder, source.Groups(1).Value.Replace("\\", "\")), Nothing)
        If Not output.Success OrElse site Is Nothing OrElse Not Directory.Exists(site) Then
            Console.WriteLine("{0} : error : No installer file is named for {1}, or the folder its files come from is not there.", projectFile, configuration)
            Return False
        End If
        Dim installer As String = LocalPath(folder, output.Groups(1).Value.Replace("\\", "\"))
        Directory.CreateDirectory(Path.GetDirectoryName(installer))
        If File.Exists(installer) Then File.Delete(installer)
        ZipFile.CreateFromDirectory(site, installer)
        Console.WriteLine("Building file '{0}'...", installer)
        Return True
    End Function

    Private Function VisualBasicCompile(ByVal assemblyName As String, ByVal kind As OutputKind, ByVal sources As List(Of String), ByVal references As List(Of MetadataReference), ByVal props As Dictionary(Of String, String), ByVal importNames As IEnumerable(Of String)) As Compilation
        Dim options As New VisualBasic.VisualBasicCompilationOptions(kind,
            rootNamespace:=If(props.ContainsKey("RootNamespace"), props("RootNamespace"), ""),
            globalImports:=importNames.Select(Function(i) VisualBasic.GlobalImport.Parse(i)),
            optionStrict:=If(props.ContainsKey("OptionStrict") AndAlso props("OptionStrict").Equals("On", StringComparison.OrdinalIgnoreCase), VisualBasic.OptionStrict.On, VisualBasic.OptionStrict.Off),
            optionExplicit:=Not (props.ContainsKey("OptionExplicit") AndAlso props("OptionExplicit").Equals("Off", StringComparison.OrdinalIgnoreCase)),
            optionCompareText:=props.ContainsKey("OptionCompare") AndAlso props("OptionCompare").Equals("Text", StringComparison.OrdinalIgnoreCase),
            optionInfer:=Not (props.ContainsKey("OptionInfer") AndAlso props("OptionInfer").Equals("Off", StringComparison.OrdinalIgnoreCase)))
        Dim symbols As New List(Of KeyValuePair(Of String, Object)) From {New KeyValuePair(Of String, Object)("_MyType", If(props.ContainsKey("MyType"), props("MyType"), "Empty"))}
        For Each s As String In If(props.ContainsKey("DefineConstants"), props("DefineConstants"), "").Split({","c, ";"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim pair As String() = s.Split("="c)
            symbols.Add(New KeyValuePair(Of String, Object)(pair(0).Trim(), If(pair.Length > 1, CObj(pair(1).Trim().Trim(""""c)), True)))
        Next
        Dim parse As New VisualBasic.VisualBasicParseOptions(preprocessorSymbols:=symbols)
        Dim trees As IEnumerable(Of SyntaxTree) = sources.Select(Function(f) VisualBasic.VisualBasicSyntaxTree.ParseText(File.ReadAllText(f), parse, f))
        Return VisualBasic.VisualBasicCompilation.Create(assemblyName, trees, references, options)
    End Function

    Private Function CSharpCompile(ByVal assemblyName As String, ByVal kind As OutputKind, ByVal sources As List(Of String), ByVal references As List(Of MetadataReference), ByVal props As Dictionary(Of String, String)) As Compilation
        Dim parse As New CSharp.CSharpParseOptions(preprocessorSymbols:=If(props.ContainsKey("DefineConstants"), props("DefineConstants"), "").Split({","c, ";"c}, StringSplitOptions.RemoveEmptyEntries))
        Dim trees As IEnumerable(Of SyntaxTree) = sources.Select(Function(f) CSharp.CSharpSyntaxTree.ParseText(File.ReadAllText(f), parse, f))
        Return CSharp.CSharpCompilation.Create(assemblyName, trees, references, New CSharp.CSharpCompilationOptions(kind))
    End Function

End Module

' The IDE's window: named after the solution (as Visual Studio's title begins with it), listing the solution's
' projects and the files it was asked to open.
Public Class IdeWindow
    Inherits Form

    Public Sub New(ByVal args As String())
        Dim list As New ListBox With {.Dock = DockStyle.Fill}
        Text = "Visual Studio"
        For Each arg As String In args
            If arg.EndsWith(".sln", StringComparison.OrdinalIgnoreCase) AndAlso File.Exists(arg) Then
                Text = Path.GetFileNameWithoutExtension(arg) & " - Visual Studio"
                For Each project As String In DevEnv.SolutionProjects(arg).Where(Function(p) p IsNot Nothing)
                    list.Items.Add(project)
                Next
            Else
                list.Items.Add(arg)
            End If
        Next
        Controls.Add(list)
    End Sub
End Class
