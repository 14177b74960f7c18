' Stand-in for Windows' attrib.exe as FileUtils.SetDirectoryReadOnly runs it: attrib +r|-r "<folder>\*.*" [/S] [/D]
' sets or clears the read-only attribute of the files the pattern names in the folder (/S: and in every folder below
' it; /D with -r: of the folders too). The backslashes of a Windows path are this host's separator; exit code 0, or 1 with
' attrib's message when the folder is not there.
Module Attrib

    Function Main(args As String()) As Integer
        Dim readOnlyValue As Boolean? = Nothing
        Dim target As String = Nothing
        Dim depth As SearchOption = SearchOption.TopDirectoryOnly
        Dim folders As Boolean = False
        For Each arg As String In args
            Select Case arg.ToUpperInvariant()
                Case "+R" : readOnlyValue = True
                Case "-R" : readOnlyValue = False
                Case "/S" : depth = SearchOption.AllDirectories
                Case "/D" : folders = True
                Case Else : target = arg.Replace("\"c, Path.DirectorySeparatorChar)
            End Select
        Next
        Dim folder As String = If(target Is Nothing, Nothing, Path.GetDirectoryName(target))
        If String.IsNullOrEmpty(folder) OrElse Not Directory.Exists(folder) Then
            Console.WriteLine("File not found - " & target)
            Return 1
        End If
        ' On Windows *.* names every file, with or without a dot.
        Dim pattern As String = If(Path.GetFileName(target) = "*.*", "*", Path.GetFileName(target))
        Dim entries As IEnumerable(Of String) = Directory.GetFiles(folder, pattern, depth)
        ' A read-only folder on Windows still takes new files: here +r leaves folders writable.
        If folders AndAlso readOnlyValue.GetValueOrDefault(True) = False Then entries = entries.Concat(Directory.GetDirectories(folder, pattern, depth))
        For Each entry As String In entries.ToArray()
            If readOnlyValue.HasValue Then
                Dim attributes As FileAttributes = File.GetAttributes(entry)
                File.SetAttributes(entry, If(readOnlyValue.Value, attributes Or FileAttributes.ReadOnly, attributes And Not FileAttributes.ReadOnly))
            End If
        Next
        Return 0
    End Function

End Module
