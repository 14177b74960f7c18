' Stand-in for WSPBuilder.exe, as DeploymentTools.RunWSPBuilder runs it in a SharePoint deployment folder:
' WSPBuilder -WSPName "<name>.wsp" [-BuildCAS false]. It packs the folder's SharePoint folders into the solution
' package <name>.wsp beside them: the hive folder ("12" for SharePoint 2007, "14" for 2010: its Template files) and
' "80" (the files of the web application's folder: Bin, wpresources), each file under its path in the folder, and the
' solution's manifest.xml listing them (TemplateFile for the hive's Template files, ApplicationResourceFile for the
' web application's, Assembly for 80\Bin's). The package is a zip archive (SharePoint's is a cabinet file, which is
' not to be had here). Exit code 0, or 1 with the reason when there is nothing to pack.
Imports System.IO.Compression

Module WspBuilder

    Function Main(args As String()) As Integer
        Dim name As String = "solution.wsp"
        For i As Integer = 0 To args.Length - 2
            If args(i).Equals("-WSPName", StringComparison.OrdinalIgnoreCase) Then name = args(i + 1).Trim(""""c)
        Next
        Dim folder As String = Directory.GetCurrentDirectory()
        Dim roots As String() = {"12", "14", "80"}.Where(Function(r) Directory.Exists(Path.Combine(folder, r))).ToArray()
        If roots.Length = 0 Then
            Console.Error.WriteLine("Error: no 12, 14 or 80 folder in " & folder & " to build the solution package from.")
            Return 1
        End If
        Dim manifest As New XElement("Solution", New XAttribute("SolutionId", Guid.NewGuid().ToString()))
        Dim package As String = Path.Combine(folder, name)
        If File.Exists(package) Then File.Delete(package)
        Using archive As ZipArchive = ZipFile.Open(package, ZipArchiveMode.Create)
            For Each root As String In roots
                For Each file As String In Directory.GetFiles(Path.Combine(folder, root), "*", SearchOption.AllDirectories)
                    Dim entry As String = file.Substring(folder.Length + 1).Replace(Path.DirectorySeparatorChar, "/"c)
                    archive.CreateEntryFromFile(file, entry)
                    Dim location As String = entry.Substring(root.Length + 1)
                    If root = "80" AndAlso location.StartsWith("Bin/", StringComparison.OrdinalIgnoreCase) Then
                        manifest.Add(New XElement("Assembly", New XAttribute("Location", entry), New XAttribute("DeploymentTarget", "WebApplication")))
                    ElseIf root = "80" Then
                        manifest.Add(New XElement("ApplicationResourceFile", New XAttribute("Location", entry)))
                    Else
                        manifest.Add(New XElement("TemplateFile", New XAttribute("Location", entry)))
                    End If
                Next
            Next
            Using writer As New StreamWriter(archive.CreateEntry("manifest.xml").Open())
                writer.Write(manifest.ToString())
            End Using
        End Using
        Console.WriteLine("Building " & name & ": " & manifest.Elements().Count() & " files.")
        Return 0
    End Function

End Module
