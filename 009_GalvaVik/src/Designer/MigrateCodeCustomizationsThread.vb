' Passes a file list and a migrate flag to the main form's current migration object. Process runs
' on whichever thread calls it, since this class does not derive from the processing-thread base.
' Any failure reaches the caller as an exception.
Namespace Designer
    Class MigrateCodeCustomizationsThread

        Friend Sub New(ByVal appPath As String, ByVal fileList As ArrayList, ByVal doMigrate As Boolean)
            _appPath = appPath
            _doMigrate = doMigrate
            _fileList = fileList
        End Sub

        Friend Sub Process()
            Try
                Dim currentMigrationObj As MigrationUtils = DesignerUI.Main.MainForm.Instance.CurrentMigrationUtils
                ' A missing migration object becomes an exception with a readable message instead
                ' of a null dereference, and the catch below passes it on to the caller.
                If IsNothing(currentMigrationObj) Then
                    Dim msg As String = "Migration has not been initialized so it will be terminated."
                    Throw New Exception(msg)
                End If
                currentMigrationObj.MigrateCodeCustomizations(_fileList, _doMigrate)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        Private _appPath As String
        Private _doMigrate As Boolean
        Private _fileList As ArrayList

    End Class
End Namespace
