' Deletes the files directly inside one folder, not in its subfolders, whose creation time falls
' before a cutoff. The work runs in the Process override of the processing-thread base. A missing
' folder does nothing, and a file that fails to delete is skipped without notice.
Imports System.IO

Namespace Designer
    Class ClearFolderThread
        Inherits BaseProcessingThread

        Friend Sub New(ByVal appPath As String, ByVal numDays As Integer)
            MyBase.New()
            _appPath = appPath
            _numDays = numDays
        End Sub

        Protected Overrides Sub Process()
            If Not Directory.Exists(_appPath) Then Return

            Dim filenames As String() = Directory.GetFiles(_appPath)
            Dim date1 As DateTime = Now
            ' A zero or negative numDays keeps the cutoff at the current time, so every file
            ' created before now is deleted; with numDays 7, only files created more than seven
            ' days ago are removed.
            If _numDays > 0 Then
                date1 = date1.AddDays(-_numDays)
            End If
            For Each Filename As String In filenames
                If (File.GetCreationTime(Filename) < date1) Then
                    Try
                        File.Delete(Filename)
                    Catch ex As Exception
                        ' ignore all errors
                    End Try
                End If
            Next
        End Sub

        Private _appPath As String
        Private _numDays As Integer
    End Class
End Namespace
