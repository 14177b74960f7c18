' Stand-in for Mono's Visual Basic compiler, vbnc (mono-basic), which Mono's ASP.NET and its VBCodeProvider run to
' compile Visual Basic pages and code files; Debian no longer ships it. It takes vbnc's (vbc's) command line
' (/target, /out, /r, /imports, /rootnamespace, /define, sources…), compiles with the Roslyn Visual Basic compiler
' against the references named (looked up beside the running runtime's framework when not given with a folder),
' writes the assembly, prints each error as "file(line,column) : Error BCnnnn: text" (the form Mono reads back) and ends with 0 when the
' compile succeeded, 1 otherwise.
Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.VisualBasic

Module Compiler

    Function Main(ByVal args As String()) As Integer
        Dim framework As String = Path.GetDirectoryName(GetType(Object).Assembly.Location)
        Dim parsed As VisualBasicCommandLineArguments = VisualBasicCommandLineParser.Default.Parse(args, Directory.GetCurrentDirectory(), framework, Nothing)
        Dim failed As Boolean = False
        For Each d As Diagnostic In parsed.Errors
            Console.WriteLine(d.ToString())
            failed = failed OrElse d.Severity = DiagnosticSeverity.Error
        Next
        If failed Then Return 1
        Dim references As New List(Of MetadataReference)
        Dim named As New List(Of String) From {"mscorlib.dll", "Microsoft.VisualBasic.dll", "System.dll"}
        named.AddRange(parsed.MetadataReferences.Select(Function(r) r.Reference))
        For Each name As String In named.Distinct(StringComparer.OrdinalIgnoreCase)
            Dim file As String = {name, Path.Combine(framework, name), Path.Combine(framework, "Facades", name)}.FirstOrDefault(Function(f) Path.IsPathRooted(f) AndAlso IO.File.Exists(f))
            If file Is Nothing Then
                Console.WriteLine("vbnc : error BC2017: could not find library '{0}'", name)
                Return 1
            End If
            references.Add(MetadataReference.CreateFromFile(file))
        Next
        Dim trees As IEnumerable(Of SyntaxTree) = parsed.SourceFiles.Select(Function(f) VisualBasicSyntaxTree.ParseText(IO.File.ReadAllText(f.Path), parsed.ParseOptions, f.Path))
        Dim compilation As VisualBasicCompilation = VisualBasicCompilation.Create(Path.GetFileNameWithoutExtension(parsed.OutputFileName), trees, references, parsed.CompilationOptions)
        Dim output As String = Path.Combine(parsed.OutputDirectory, parsed.OutputFileName)
        Dim result As Emit.EmitResult
        Using stream As New MemoryStream()
            result = compilation.Emit(stream)
            If result.Success Then IO.File.WriteAllBytes(output, stream.ToArray())
        End Using
        For Each d As Diagnostic In result.Diagnostics.Where(Function(x) x.Severity = DiagnosticSeverity.Error)
            Dim place As FileLinePositionSpan = d.Location.GetLineSpan()
            Console.WriteLine("{0}({1},{2}) : Error {3}: {4}", place.Path, place.StartLinePosition.Line + 1, place.StartLinePosition.Character + 1, d.Id, d.GetMessage())
        Next
        Return If(result.Success, 0, 1)
    End Function

End Module
