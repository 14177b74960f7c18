' Stand-in for Microsoft.Practices.EnterpriseLibrary.Caching.Expirations: FileDependency (expires when
' the file's last write time changes or the file goes).
Namespace Microsoft.Practices.EnterpriseLibrary.Caching.Expirations

    ''' <summary>
    ''' Unlike the library's FileDependency, this stub exposes no FileName or LastModifiedTime
    ''' property and has no Initialize or Notify method.
    ''' </summary>
    Public Class FileDependency
        Implements ICacheItemExpiration

        Private ReadOnly _fileName As String
        Private ReadOnly _lastModified As DateTime

        Public Sub New(ByVal fullFileName As String)
            If String.IsNullOrEmpty(fullFileName) Then Throw New ArgumentException("fullFileName")
            _fileName = System.IO.Path.GetFullPath(fullFileName)
            If Not System.IO.File.Exists(_fileName) Then
                Throw New System.IO.FileNotFoundException(_fileName)
            End If
            _lastModified = System.IO.File.GetLastWriteTime(_fileName)
        End Sub

        Public Function HasExpired() As Boolean Implements ICacheItemExpiration.HasExpired
            If Not System.IO.File.Exists(_fileName) Then Return True
            Return System.IO.File.GetLastWriteTime(_fileName) <> _lastModified
        End Function
    End Class

End Namespace
