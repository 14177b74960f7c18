' Keeps predefined page definitions grouped by server, database and table, plus a shared table of
' menu order values read from PageDefinitions.xml. Pages live in a Hashtable whose key comes from
' GetKey and whose values are SortedLists of pages keyed by the InvariantUCase form of their
' destination layout page name. Add, GetPage and DeletePage all build that same key, so callers
' must pass the same three names they stored under. DeletePage removes a table's list once it
' becomes empty.
Imports System
Imports System.Collections
Imports System.Xml
Imports System.Linq

Imports BaseClasses.Utils
Namespace Designer
  Friend Class PreDefinedPagePropertiesMap
    Private _Map As Hashtable
    ''' <summary>
    ''' Shared across all instances, but each constructor call replaces it with a new table, so it
    ''' holds only what the latest construction loaded.
    ''' </summary>
    Friend Shared menuHierarchyTable As Hashtable

    Private ReadOnly Property Map() As Hashtable
      Get
        Return _Map
      End Get
    End Property

    Friend Sub New()
      _Map = New Hashtable(100, 0.75F)
      menuHierarchyTable = New Hashtable(3)
      ' With no PageDefinitions.xml in the designer path, the menu table stays empty and no error
      ' is raised.
      If (System.IO.File.Exists(SharedUtils.GetDesignerPath("", "PageDefinitions.xml"))) Then
        If Not (menuHierarchyTable.Count > 0) Then
          Dim root As XmlNode
          Dim doc As New XmlDocument
          doc.Load(SharedUtils.GetDesignerPath("", "PageDefinitions.xml"))
          root = doc.SelectSingleNode("/PageDefinition")
          ProcessXMLPathNode(root, menuHierarchyTable)
        End If
      End If
    End Sub

    ''' <summary>
    ''' Walks the tree depth first: Group elements are descended into, and each XMLPath element maps
    ''' its inner text to its integer menuorder attribute; other element names are ignored.
    ''' </summary>
    Private Sub ProcessXMLPathNode(ByVal node As XmlNode, ByVal menuHierarchyTable As Hashtable)
      For Each groupNode As XmlNode In node.ChildNodes
        If groupNode.Name = "Group" Then
          ProcessXMLPathNode(groupNode, menuHierarchyTable)
        ElseIf groupNode.Name = "XMLPath" Then
          Dim value As Integer
          value = CInt(groupNode.Attributes("menuorder").Value)
          ' Hashtable.Add throws on a repeated key, so two XMLPath elements with the same text
          ' stop the load.
          menuHierarchyTable.Add(groupNode.InnerText, value)
        End If
      Next
    End Sub

    Friend Sub Add(ByVal serverName As String, ByVal databaseName As String, ByVal tableName As String, ByVal page As PreDefinedPageProperties)
      ' An existing entry for the same page name is removed first, so Add acts as
      ' insert-or-replace instead of throwing on a duplicate SortedList key.
      If (Map.Contains(GetKey(serverName, databaseName, tableName))) Then
        Dim pageListTable As SortedList
        pageListTable = CType(Map.Item(GetKey(serverName, databaseName, tableName)), SortedList)
        If pageListTable.Contains(StringUtils.InvariantUCase(page.DestinationLayoutPageName)) Then
          pageListTable.Remove(StringUtils.InvariantUCase(page.DestinationLayoutPageName))
        End If
        pageListTable.Add(StringUtils.InvariantUCase(page.DestinationLayoutPageName), page)
      Else
        Dim pageListTable As SortedList = New SortedList(20)
        pageListTable.Add(StringUtils.InvariantUCase(page.DestinationLayoutPageName), page)
        Map.Add(GetKey(serverName, databaseName, tableName), pageListTable)
      End If
    End Sub

    Friend Function GetPage(ByVal serverName As String, ByVal databaseName As String, ByVal tableName As String, _
    ByVal pageName As String) _
    As PreDefinedPageProperties
      Dim predefinedPage As PreDefinedPageProperties = Nothing
      Dim pageListTable As SortedList
      ' Hashtable.Item returns Nothing for an unknown key, and so does the SortedList indexer, so
      ' a missing table or page both give Nothing.
      pageListTable = CType(Map.Item(GetKey(serverName, databaseName, tableName)), SortedList)
      If (Not pageListTable Is Nothing) Then
        predefinedPage = CType(pageListTable(StringUtils.InvariantUCase(pageName)), PreDefinedPageProperties)
      End If
      Return predefinedPage
    End Function

    Friend Function GetPageList(ByVal serverName As String, ByVal databaseName As String, _
    ByVal tableName As String) As PreDefinedPageProperties()
      Dim pageListTable As SortedList = Nothing
      pageListTable = CType(Map.Item(GetKey(serverName, databaseName, tableName)), SortedList)
      Dim arrayList As ArrayList = New ArrayList(20)
      ' An unknown table yields an empty array, not Nothing; pages come out in the SortedList's
      ' key order.
      If (Not pageListTable Is Nothing) Then
        For Each pageEntry As PreDefinedPageProperties In pageListTable.Values
          arrayList.Add(pageEntry)
        Next
      End If
      Return CType(arrayList.ToArray(GetType(PreDefinedPageProperties)), PreDefinedPageProperties())
    End Function

    Friend Function GetPageList(ByVal serverName As String) As PreDefinedPageProperties()
      Dim arrayList As ArrayList = New ArrayList(100)

      For Each pageListTable As SortedList In Map.Values
        For Each pageEntry As PreDefinedPageProperties In pageListTable.Values
          ' Pages without a server name are skipped, and both sides go through InvariantUCase so
          ' the match uses the same folding as the keys.
          If Not (pageEntry.DatabaseServerName Is Nothing) AndAlso _
          StringUtils.InvariantUCase(pageEntry.DatabaseServerName).Equals(StringUtils.InvariantUCase(serverName)) Then
            arrayList.Add(pageEntry)
          End If
        Next
      Next
      Return CType(arrayList.ToArray(GetType(PreDefinedPageProperties)), PreDefinedPageProperties())
    End Function

    Friend Function GetPageList() As PreDefinedPageProperties()
      Dim arrayList As ArrayList = New ArrayList(100)
      For Each pageListTable As SortedList In Map.Values
        For Each pageEntry As PreDefinedPageProperties In pageListTable.Values
          arrayList.Add(pageEntry)
        Next
      Next
      Return CType(arrayList.ToArray(GetType(PreDefinedPageProperties)), PreDefinedPageProperties())
    End Function

    Friend Sub DeletePage(ByVal serverName As String, ByVal databaseName As String, _
    ByVal tableName As String, ByVal pageName As String)
      Dim pageListTable As SortedList = Nothing
      pageListTable = CType(Map.Item(GetKey(serverName, databaseName, tableName)), SortedList)
      If Not (pageListTable Is Nothing) Then
        If (pageListTable.ContainsKey(StringUtils.InvariantUCase(pageName))) Then
          pageListTable.Remove(StringUtils.InvariantUCase(pageName))
          ' Dropping an emptied list keeps the rule that every list in the map holds at least one
          ' page.
          If (pageListTable.Count = 0) Then
            Map.Remove(GetKey(serverName, databaseName, tableName))
          End If
        End If
      End If
    End Sub

    Friend Function DeletePageList(ByVal serverName As String, ByVal databaseName As String, _
    ByVal tableName As String) As Object
      If (Map.ContainsKey(GetKey(serverName, databaseName, tableName))) Then
        Map.Remove(GetKey(serverName, databaseName, tableName))
      End If
    End Function

    ''' <summary>
    ''' The key has the form [server]-[database]-[table], with each part passed through
    ''' InvariantUCase.
    ''' </summary>
    Private Function GetKey(ByVal serverName As String, ByVal databaseName As String, ByVal tableName As String) As String
      Return "[" & StringUtils.InvariantUCase(serverName) & "]-[" & StringUtils.InvariantUCase(databaseName) & _
      "]-[" & StringUtils.InvariantUCase(tableName) & "]"
    End Function

    Friend Function Values() As ICollection
      Return Map.Values
    End Function

    Friend Function Keys() As ICollection
      Return Map.Keys
    End Function

    ''' <summary>
    ''' The key must be in GetKey's format, such as one taken from Keys; an unknown key returns
    ''' Nothing.
    ''' </summary>
    Friend Function GetPageListUsingKey(ByVal key As String) As SortedList
      Return CType(Map.Item(key), SortedList)
    End Function

    Friend Sub DeletePageList(ByVal key As String)
      Map.Remove(key)
    End Sub
  End Class
End Namespace
