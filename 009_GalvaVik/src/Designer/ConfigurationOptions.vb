' Loads a table of upper-cased name lists from an XML options file into a single lazily created
' object, and answers whether a word belongs to a named group. The Instance property builds the
' object. Its constructor finds the file through SharedUtils.GetDesignerPath and parses it into a
' Hashtable, which IsValidFileColElement then reads. Names and group keys are stored upper-cased
' in the invariant culture, so word and group lookups ignore case.
Namespace Designer

Friend Class ConfigurationOptions
#Region "Constants"
    'Configuration file name
    Friend Const CONFIGOPTIONS_FILE_NAME As String = "ConfigurationOptions"
    'XML element name constants
    Friend Const ROOT_ELEMENT_NAME As String = "ConfigurationOptions"
    Friend Const FILE_COL_ELEMENT_NAME As String = "FileColumnOptions"
    Friend Const IMAGE_ELEMENT_NAME As String = "Image"
    Friend Const FILE_ELEMENT_NAME As String = "File"
    Friend Const NAME_ELEMENT_NAME As String = "Name"
    Friend Const COMPANION_FIELD_ELEMENT_NAME As String = "CompanionField"
    Friend Const COMPANION_FIELD_ELEMENT_SUFFICS As String = "CompanionSuffics"
#End Region

#Region "Class Fields"

    'Configuration options file
    Private Shared _designerFilePath As String
    ''' <summary>
    ''' Maps an upper-cased group element name to an ArrayList of the upper-cased Name texts under
    ''' it; stays empty if the file is missing or parsing fails before the first assignment.
    ''' </summary>
    Private _filecolhashList As New Hashtable
#End Region

#Region "Class Property Definitions"


    ''' <summary>
    ''' Created on the first read of Instance; the getter does no locking.
    ''' </summary>
    Private Shared _instance As ConfigurationOptions = Nothing

#End Region

    Private Sub New()
        DesignerFilePath = SharedUtils.GetDesignerPath("", CONFIGOPTIONS_FILE_NAME & ".xml")
        ParseXML()
    End Sub

    ''' <summary>
    ''' Instance property over a Shared field, so every object sees the same path.
    ''' </summary>
    Private Property DesignerFilePath As String
        Get
            Return _designerFilePath
        End Get
        Set(ByVal value As String)
            _designerFilePath = value
        End Set
    End Property

    Friend ReadOnly Property FileColHashList As Hashtable
        Get
            Return _filecolhashList
        End Get
    End Property

    Friend Shared ReadOnly Property Instance As ConfigurationOptions
        Get
            ' ParseXML runs once inside the constructor and once more below; each run rebuilds the
            ' table from the file.
            If _instance Is Nothing Then
                _instance = New ConfigurationOptions
                _instance.ParseXML()
            End If
            Return _instance
        End Get
    End Property

    Private Sub ParseXML()
        Dim newarrayList As New ArrayList
        Dim additionalarraylist As New Hashtable
        Dim xmldoc As System.Xml.XmlDocument
        Dim xmlnodelist As System.Xml.XmlNodeList
        Dim xmlnode As System.Xml.XmlNode
        Dim databaseArrayList As ArrayList
        Dim subnode As System.Xml.XmlNode
        Dim nameNode As System.Xml.XmlNode

        Try
            If (System.IO.File.Exists(DesignerFilePath)) Then

                xmldoc = New System.Xml.XmlDocument
                xmldoc.Load(DesignerFilePath)

                ' LastChild is taken as the options root, so that element must be the document's
                ' last node, after any declaration.
                xmlnodelist = xmldoc.LastChild.ChildNodes
                For Each xmlnode In xmlnodelist

                    If xmlnode.Name = FILE_COL_ELEMENT_NAME Then
                        For Each subnode In xmlnode.ChildNodes
                            databaseArrayList = New ArrayList
                            For Each nameNode In subnode.SelectNodes(NAME_ELEMENT_NAME)
                                databaseArrayList.Add(BaseClasses.Utils.StringUtils.InvariantUCase(nameNode.InnerText))
                            Next
                            ' Hashtable.Add throws on a repeated group name; the exception is
                            ' caught and logged below, and the table from this element is then
                            ' never assigned.
                            additionalarraylist.Add(BaseClasses.Utils.StringUtils.InvariantUCase(subnode.Name), databaseArrayList)
                        Next

                        ' Assigned only after the whole element is read; if several
                        ' FileColumnOptions elements exist, the last one wins.
                        _filecolhashList = additionalarraylist
                        additionalarraylist = New Hashtable

                    End If

                Next

            Else

                BaseClasses.Utils.MiscUtils.LogApplicationEvent(_designerFilePath & " does not exist", EventLogEntryType.Error, False)
                Return

            End If

        Catch ex As Exception

            ' Errors are logged, not raised, so the previous table stays in place.
            BaseClasses.Utils.MiscUtils.LogApplicationEvent(ex.Message, EventLogEntryType.Error, False)

        Finally

            xmldoc = Nothing

        End Try

    End Sub

    Private Sub ParseXMLGroup()

    End Sub

    Friend Function IsValidFileColElement(ByVal Word As String, ByVal XmlNodeGroup As String) As Boolean
        ' A missing word or group never matches.
        If Word Is Nothing OrElse XmlNodeGroup Is Nothing Then Return False
        Dim modifiedWord As String = BaseClasses.Utils.StringUtils.InvariantUCase(Word)
        Dim modifiedXmlNodeGroup As String = BaseClasses.Utils.StringUtils.InvariantUCase(XmlNodeGroup)
        Dim ArrayList As ArrayList = Nothing
        If Not FileColHashList Is Nothing Then
            If FileColHashList.ContainsKey(modifiedXmlNodeGroup) Then
                ArrayList = CType(FileColHashList(modifiedXmlNodeGroup), ArrayList)
                If Not ArrayList Is Nothing Then
                    ' An exact match of the upper-cased word is tried first for every group.
                    If ArrayList.Contains(modifiedWord) Then
                        Return True
                    ElseIf XmlNodeGroup = COMPANION_FIELD_ELEMENT_SUFFICS Then
                        Dim Suffics As String
                        For Each Suffics In ArrayList
                            If modifiedWord.EndsWith(Suffics) Then Return True
                        Next
                    ElseIf XmlNodeGroup = FILE_ELEMENT_NAME Then
                        Dim file As String
                        For Each file In ArrayList
                            If modifiedWord.Contains(file) Then Return True
                        Next
                    End If
                End If
            End If
        End If
        ' Also reached for an unknown group or a word that fails every check.
        Return False
    End Function

End Class
End Namespace
