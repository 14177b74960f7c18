' The repository's root, found upward from the test output folder: the folder that holds GalvaVik.sln.
Friend Module RepoFolder

    Friend Function RepoRoot() As String
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not File.Exists(Path.Combine(dir.FullName, "GalvaVik.sln"))
            dir = dir.Parent
        End While
        Return dir.FullName
    End Function

End Module
