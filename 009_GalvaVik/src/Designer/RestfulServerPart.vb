' Loads reserved server names from ReservedNameRestful.xml once, and answers whether a folder or
' file may be deleted. Instance creates the single object on first access and deserializes the
' file into ServerPart. The ServerPart's items are sorted by runtime type into folder, file and
' extension lists. IsFolderOkToDelete and IsFileOkToDelete compare the end of a path against those
' lists and return False on the first match.
Imports System.Xml.Serialization
Imports System.IO

Namespace Designer
Class RestfulServerPart

#Region "variables"
    Private _FoldersList() As ServerPartFoldersFolder
    Private _FilesList() As ServerPartFilesFile
    Private _ExtensionsList() As ServerPartExtenstionsExtenstion
    ''' <summary>
    ''' Shared single instance, filled in lazily by Instance.
    ''' </summary>
    Private Shared _instance As RestfulServerPart = Nothing
#End Region

#Region "properties"
    Friend Property FoldersList() As ServerPartFoldersFolder()
        Get
            Return _FoldersList
        End Get
        Set(ByVal value As ServerPartFoldersFolder())
            _FoldersList = value
        End Set
    End Property

    Friend Property FilesList() As ServerPartFilesFile()
        Get
            Return _FilesList
        End Get
        Set(ByVal value As ServerPartFilesFile())
            _FilesList = value
        End Set
    End Property

    Friend Property ExtensionsList() As ServerPartExtenstionsExtenstion()
        Get
            Return _ExtensionsList
        End Get
        Set(ByVal value As ServerPartExtenstionsExtenstion())
            _ExtensionsList = value
        End Set
    End Property

    Friend Shared ReadOnly Property Instance() As RestfulServerPart
        Get
            If IsNothing(_instance) Then
                _instance = New RestfulServerPart()
                ' Parsing happens once, on the first access, so the lists are filled before any
                ' caller can query them.
                _instance.ParseXML()
            End If
            Return _instance
        End Get
    End Property
#End Region

#Region "public methods"
    Private Sub ParseXML()
        Dim serializer As New XmlSerializer(GetType(ServerPart))
        Dim instance As ServerPart
        ' FileMode.Open needs the file to exist; a missing file throws out of Instance.
        Using stream As New FileStream(SharedUtils.GetDesignerPath("", "ReservedNameRestful.xml"), FileMode.Open)
            instance = CType(serializer.Deserialize(stream), ServerPart)
        End Using
        ' Each section replaces the whole list of its kind, so a later section of the same kind
        ' wins. Items of any other type are ignored.
        For Each item In instance.Items
            Dim serverpartfolder As ServerPartFolders
            Dim serverpartfile As ServerPartFiles
            Dim serverpartextenstion As ServerPartExtenstions
            If TypeOf (item) Is ServerPartFolders Then
                serverpartfolder = New ServerPartFolders()
                serverpartfolder = item
                FoldersList = serverpartfolder.Folder
            ElseIf TypeOf (item) Is ServerPartFiles Then
                serverpartfile = New ServerPartFiles()
                serverpartfile = item
                FilesList = serverpartfile.File
            ElseIf TypeOf (item) Is ServerPartExtenstions Then
                serverpartextenstion = New ServerPartExtenstions
                serverpartextenstion = item
                ExtensionsList = serverpartextenstion.Extenstion
            End If
        Next

    End Sub

    Friend Function IsFolderOkToDelete(folderPath As String) As Boolean
        For Each ServerPartFolder As ServerPartFoldersFolder In FoldersList
            ' The match is by suffix only. With an entry bin, both C:\App\bin and C:\App\cabin
            ' return False.
            If folderPath.EndsWith(ServerPartFolder.Name) Then Return False
        Next
        Return True
    End Function

    Friend Function IsFileOkToDelete(fileNameFullPath As String) As Boolean
        For Each ServerPartFile As ServerPartFilesFile In FilesList
            ' The Global.asax test sits inside the loop, so it only applies when FilesList has at
            ' least one entry.
            If fileNameFullPath.EndsWith(ServerPartFile.Name) OrElse _
                fileNameFullPath.Contains("Global.asax") Then Return False
        Next
        ' A path is also protected when it ends with any listed extension entry.
        For Each ServerPartExtension As ServerPartExtenstionsExtenstion In ExtensionsList
            If fileNameFullPath.EndsWith(ServerPartExtension.Name) Then Return False
        Next
        Return True
    End Function

#End Region

End Class

End Namespace
