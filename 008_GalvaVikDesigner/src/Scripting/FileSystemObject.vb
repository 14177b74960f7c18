' Stands in for the Scripting.FileSystemObject COM server (Microsoft Scripting Runtime), which is
' not to be had here: a class of the program under that ProgId, with the members the library calls.
Imports System.Runtime.InteropServices

Namespace Scripting

    <ProgId("Scripting.FileSystemObject")> _
    Public Class FileSystemObject

        Public Function FolderExists(ByVal folderSpec As String) As Boolean
            Return IO.Directory.Exists(folderSpec)
        End Function

        ''' <summary>
        ''' The folder at the path; a missing folder throws DirectoryNotFoundException.
        ''' </summary>
        Public Function GetFolder(ByVal folderSpec As String) As Folder
            If Not IO.Directory.Exists(folderSpec) Then Throw New IO.DirectoryNotFoundException(folderSpec)
            Return New Folder(folderSpec)
        End Function

    End Class

    Public Class Folder

        Private ReadOnly _path As String

        Friend Sub New(ByVal path As String)
            _path = path
        End Sub

        ''' <summary>
        ''' The files directly in the folder.
        ''' </summary>
        Public ReadOnly Property Files() As ObjectModel.ReadOnlyCollection(Of String)
            Get
                Return Array.AsReadOnly(IO.Directory.GetFiles(_path))
            End Get
        End Property

    End Class

End Namespace
