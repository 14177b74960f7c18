' Loads key/value items from the appSettings section of an XML configuration file into an
' in-memory list, lets callers add, find and remove them, and writes them back. Loading reads the
' file, sets a namespace manager when the root element has a namespace, finds
' configuration/appSettings, and turns each child item element carrying both the key and value
' attributes into an AppSettingsItem. Saving re-reads the file, deletes those same matching
' elements and appends one new element per list item, so other nodes in the file stay.
' ItemNodeName, KeyName and ValueName must be set before loading, because one XPath built from
' them is used both to read and to remove nodes.
Imports System.Xml
Imports System.IO

Public Class AppSettingsEditor
    Inherits CollectionBase

    Private _FilePath As String = ""
    Private _ItemNodeName As String = "add"
    Private _KeyName As String = "key"
    Private _ValueName As String = "value"
    Private _AllowDuplicateKeys As Boolean = False
    ''' <summary>
    ''' Prefix bound to the root element's namespace URI. In XPath an unprefixed name matches only
    ''' elements in no namespace, so namespaced files need this prefix in every query.
    ''' </summary>
    Private Const PREFIX As String = "P"

    Public Property FilePath() As String
        Get
            Return _FilePath
        End Get
        Set(ByVal Value As String)
            _FilePath = Value
        End Set
    End Property

    Public Property ItemNodeName() As String
        Get
            Return _ItemNodeName
        End Get
        Set(ByVal Value As String)
            _ItemNodeName = Value
        End Set
    End Property

    Public Property KeyName() As String
        Get
            Return _KeyName
        End Get
        Set(ByVal Value As String)
            _KeyName = Value
        End Set
    End Property

    Public Property ValueName() As String
        Get
            Return _ValueName
        End Get
        Set(ByVal Value As String)
            _ValueName = Value
        End Set
    End Property

    Public Property AllowDuplicateKeys() As Boolean
        Get
            Return _AllowDuplicateKeys
        End Get
        Set(ByVal Value As Boolean)
            _AllowDuplicateKeys = Value
        End Set
    End Property

    Private _NamespaceManager As System.Xml.XmlNamespaceManager = Nothing
    Public Property NamespaceManager() As System.Xml.XmlNamespaceManager
        Get
            Return _NamespaceManager
        End Get
        Set(ByVal Value As System.Xml.XmlNamespaceManager)
            _NamespaceManager = Value
        End Set
    End Property

    Public ReadOnly Property ItemPrefix() As String
        Get
            ' With no manager, names stay bare (for example "add"). With a manager set, they
            ' become "P:add".
            If NamespaceManager Is Nothing Then Return ""
            Return PREFIX & ":"
        End Get
    End Property

    Public ReadOnly Property QualifiedItemNodeName() As String
        Get
            Return ItemPrefix + ItemNodeName
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal FilePath As String)
        Me.FilePath = FilePath
        LoadFile()
    End Sub

    ''' <summary>
    ''' ItemPrefix returns "P:" whenever a manager is set, so the given manager must map P to the
    ''' document's namespace. This path skips AllParameters and leaves FilePath empty.
    ''' </summary>
    Public Sub New(ByVal xmlDoc As XmlDocument, ByVal xmlNS As System.Xml.XmlNamespaceManager)
        NamespaceManager = xmlNS
        LoadCollection(xmlDoc)
    End Sub

    ''' <summary>
    ''' The names are assigned before LoadFile runs because LoadFile builds its XPath from them.
    ''' </summary>
    Public Sub New(ByVal FilePath As String, ByVal KeyName As String, ByVal ValueName As String)
        Me.KeyName = KeyName
        Me.ValueName = ValueName
        Me.FilePath = FilePath
        LoadFile()
    End Sub

    Public Sub Load(ByVal FilePath As String)
        Me.FilePath = FilePath
        LoadFile()
    End Sub

    Public Overloads Function Add(ByVal Key As String, ByVal Value As String) As AppSettingsItem
        ' Item(Key) is a linear search returning the first match. When the key already exists and
        ' duplicates are off, nothing is added and Nothing is returned, so callers must check the
        ' result.
        If Not Item(Key) Is Nothing And Not AllowDuplicateKeys Then Return Nothing

        Dim AppSettingsItem As New AppSettingsItem(Key, Value)
        Me.InnerList.Add(AppSettingsItem)
        Return AppSettingsItem
    End Function

    Public Overloads Function Add(ByVal AppSettingsItem As AppSettingsItem) As AppSettingsItem
        ' The caller's object itself is stored, so later changes to it show up in the collection.
        If Not Item(AppSettingsItem.Key) Is Nothing And Not AllowDuplicateKeys Then Return Nothing

        Me.InnerList.Add(AppSettingsItem)
        Return AppSettingsItem
    End Function

    ''' <summary>
    ''' Matches the key against the enum member's name. For example, a member named Foo finds the
    ''' first item whose Key is "Foo". Returns Nothing if none matches.
    ''' </summary>
    Public Function GetItem(ByVal Index As DesignerSettings.ConfigurationKey) As AppSettingsItem
        If Not IsNothing(InnerList) Then
            For Each AppSettingsItem As AppSettingsItem In Me.InnerList
                If AppSettingsItem.Key = Index.ToString Then Return AppSettingsItem
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Gets AppSettingsItem based on Index from collection.
    ''' </summary>
    ''' <param name="Index">Index of AppSettingsItem to return from collection.</param>
    ''' <returns>AppSettingsItem</returns>
    Public Overloads ReadOnly Property Item(ByVal Index As Integer) As AppSettingsItem
        Get
            Return CType(Me.InnerList(Index), AppSettingsItem)
        End Get
    End Property

    ''' <summary>
    ''' Gets AppSettingsItem based on the AppSettingsItem from collection.
    ''' </summary>
    ''' <returns>AppSettingsItem</returns>
    Public Overloads ReadOnly Property Item(ByVal AppSettingsItem As AppSettingsItem) As AppSettingsItem
        Get
            ' IndexOf relies on Equals, which AppSettingsItem does not override, so only the same
            ' instance is found. A missing item gives -1, and the indexer then throws.
            Return CType(Me.InnerList.Item(Me.InnerList.IndexOf(AppSettingsItem)), AppSettingsItem)
        End Get
    End Property

    ''' <summary>
    ''' Gets the corresponding Value of the Key in the AppSettingsItem collection.
    ''' </summary>
    ''' <param name="Key">Key to get Value for in collection.</param>
    ''' <returns>AppSettingsItem</returns>
    Public Overloads ReadOnly Property Item(ByVal Key As String) As AppSettingsItem
        Get
            For Each AppSettingsItem As AppSettingsItem In Me.InnerList
                If AppSettingsItem.Key = Key Then Return AppSettingsItem
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Remove AppSettingsItem from collection.
    ''' </summary>
    ''' <param name="AppSettingsItem">AppSettingsItem type to remove from collection.</param>
    ''' <remarks>
    ''' Overloaded method.
    ''' </remarks>
    Public Overloads Sub Remove(ByVal AppSettingsItem As AppSettingsItem)
        Me.InnerList.Remove(AppSettingsItem)
        'If the object is not in collection do nothing.
    End Sub

    ''' <summary>
    ''' Remove AppSettingsItem from collection of given index.
    ''' </summary>
    ''' <param name="Index">Integer value of AppSettingsItem to remove from collection.</param>
    ''' <remarks>
    ''' Overloaded method.
    ''' </remarks>
    Public Overloads Sub Remove(ByVal Index As Integer)
        ' An Index outside 0 to Count-1 throws from the list before the Nothing check is reached.
        Dim AppSettingsItem As AppSettingsItem = CType(Me.InnerList(Index), AppSettingsItem)
        If Not AppSettingsItem Is Nothing Then Me.InnerList.Remove(AppSettingsItem)
    End Sub

    Public Sub Save()
        Dim xmlDoc As New XmlDocument
        ' The file is read again so that every node outside the matched item elements is written
        ' back unchanged.
        xmlDoc.LoadXml(CacheUtilsCommon.GetFile(FilePath))
        Update(xmlDoc)
        Try
            SharedUtils.WriteXmlFile(FilePath, xmlDoc)
        Catch ex As Exception
            ' The original exception is kept as the inner exception.
            Throw New Exception("Unable to save application settings: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every matched item element, then appends one element per list item in list order.
    ''' For example, if the file holds a=1 and b=2 and the list holds only b=3, appSettings ends
    ''' with a single b=3 element, placed after any unmatched children. Elements lacking either
    ''' attribute are not matched and remain.
    ''' </summary>
    Public Sub Update(ByRef TempXML As XmlDocument)
        Dim ChildNode As XmlNode     'temporary Child node
        Dim AppSettingsNode As XmlNode = GetAppSettingsNode(TempXML)
        For Each ChildNode In AppSettingsNode.SelectNodes("child::" & QualifiedItemNodeName & "[attribute::" & KeyName & " and attribute::" & ValueName & "]", NamespaceManager)
            AppSettingsNode.RemoveChild(ChildNode)
        Next
        For Each AppSettingsItem As AppSettingsItem In Me.InnerList()
            Dim newElement As XmlElement
            Dim newAttributeKey As XmlAttribute
            Dim newAttributeValue As XmlAttribute

            ' The element is created in the root's namespace URI rather than with the P prefix, so
            ' the next load's query matches it again. An empty URI gives an element in no
            ' namespace.
            newElement = TempXML.CreateElement(ItemNodeName, TempXML.DocumentElement.NamespaceURI)
            AppSettingsNode.AppendChild(newElement)
            newAttributeKey = TempXML.CreateAttribute(KeyName)
            newAttributeKey.Value = AppSettingsItem.Key
            newElement.Attributes.Append(newAttributeKey)
            newAttributeValue = TempXML.CreateAttribute(ValueName)
            newAttributeValue.Value = AppSettingsItem.Value
            newElement.Attributes.Append(newAttributeValue)
        Next
    End Sub

    ''' <summary>
    ''' Reads the whole file as UTF-8. Errors while closing are swallowed so they cannot replace the
    ''' returned text or an exception already thrown.
    ''' </summary>
    Public Shared Function GetFileContent(ByVal path As String) As String
        Dim s As StreamReader = Nothing
        Try
            s = New StreamReader(path, System.Text.Encoding.UTF8)
            Return s.ReadToEnd()
        Finally
            If Not IsNothing(s) Then
                Try
                    s.Close()
                Catch
                End Try
            End If
        End Try
    End Function

#Region "Private Helper Functions"

    Private Sub LoadFile()
        ' AllParameters throws on the first empty setting instead of returning False.
        If Not AllParameters() Then Exit Sub

        Try
            Dim TempXML As New XmlDocument
            TempXML.LoadXml(CacheUtilsCommon.GetFile(FilePath))

            ' The manager is rebuilt on each load from this file's own NameTable, so a manager
            ' from an earlier load is never reused.
            If Not TempXML.DocumentElement.NamespaceURI Is Nothing _
             AndAlso TempXML.DocumentElement.NamespaceURI.Trim <> "" Then
                ' The manager is replaced only when the root has a non-empty namespace URI.
                ' Otherwise it is set to Nothing so that unprefixed queries are used.
                NamespaceManager = New System.Xml.XmlNamespaceManager(TempXML.NameTable)
                NamespaceManager.AddNamespace(PREFIX, TempXML.DocumentElement.NamespaceURI)
            Else
                NamespaceManager = Nothing
            End If

            LoadCollection(TempXML)
        Catch ex As Exception
            ' The message carries the path and the inner message, but the original exception is
            ' not attached.
            Throw New Exception("Unable to load config file: " & FilePath & " " & ex.Message)
        End Try
    End Sub

    Private Sub LoadCollection(ByVal TempXML As XmlDocument)

        Dim AppSettingsNode As XmlNode = GetAppSettingsNode(TempXML)

        ' With the defaults and no namespace this is "child::add[attribute::key and
        ' attribute::value]". Attribute names stay unprefixed because unprefixed attributes belong
        ' to no namespace.
        Dim ModelNodes As XmlNodeList = AppSettingsNode.SelectNodes("child::" & QualifiedItemNodeName & "[attribute::" & KeyName & " and attribute::" & ValueName & "]", NamespaceManager)
        Dim i As Integer
        ' The list is emptied first so that a reload replaces the items instead of appending to
        ' them.
        Clear()
        For i = 0 To ModelNodes.Count - 1
            ' Each item passes through Add, so with AllowDuplicateKeys False a repeated key keeps
            ' only its first occurrence in document order.
            Add(ModelNodes.Item(i).Attributes.GetNamedItem(KeyName).Value, ModelNodes.Item(i).Attributes.GetNamedItem(ValueName).Value)
        Next
    End Sub

    Private Function AllParameters() As Boolean
        If FilePath = "" Then Throw New Exception("You must specify a FilePath to the XML file you want to load!")
        If ItemNodeName = "" Then Throw New Exception("You must specify an ItemNodeName, which is the NodeName of the items you want to load!")
        If KeyName = "" Then Throw New Exception("You must specify a KeyName for the key of the Item collection!")
        If ValueName = "" Then Throw New Exception("You must specify a ValueName for the value of the Item collection!")
        Return True
    End Function

    Private Function GetAppSettingsNode(ByVal XMLDoc As XmlDocument) As XmlNode
        'Since appSettings must be in the configuration node
        'it would have the XPath "configuration/appSettings" from the document root
        Dim AppSettingsNode As XmlNode = XMLDoc.SelectSingleNode("child::" & ItemPrefix & "configuration/child::" & ItemPrefix & "appSettings", NamespaceManager)
        If AppSettingsNode Is Nothing Then Throw New Exception("'configuration' and/or 'appSettings' node not found in XML file!")
        Return AppSettingsNode
    End Function


#End Region

End Class

#Region "AppSettingsItem"

''' <summary>
''' A plain key/value pair holding the text of one item element's two attributes.
''' </summary>
Public Class AppSettingsItem
    Private _Key As String
    Private _Value As String

    Public Property Key() As String
        Get
            Return _Key
        End Get
        Set(ByVal Value As String)
            _Key = Value
        End Set
    End Property

    Public Property Value() As String
        Get
            Return _Value
        End Get
        Set(ByVal Value As String)
            _Value = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal Key As String, ByVal Value As String)
        _Key = Key
        _Value = Value
    End Sub

    ''' <summary>
    ''' Returns only the key, so list controls and debug views show items by key.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _Key
    End Function
End Class

#End Region
