' Builds the designer's data access layer tree. A fixed root node holds one node per database
' connection, and each connection node holds Tables, Views and Custom Queries group nodes. Linked
' tables and custom queries are placed under the group that matches their connection and type.
' Each table or query node then gets child nodes for the classes found in its generated code
' files, and a previously selected node can be reselected as the tree is built. PopulateTree is
' the entry point and calls PopulateTablesAndViewsTree, which calls PopulateClassHierarchy for
' each table node. That method finds the code files and calls PopulateClassHierarchyForFile for
' each one, and afterwards PopulateTree restores a selection if none was made during the build.
Imports System.IO
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Definition
Imports CustomDataGridView
Imports GalvaVik.DesignerUI.CodeParser
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports GalvaVik.Designer.SchemaManagement
Imports XmlTableDefinition = GalvaVik.Designer.SchemaManagement.XmlTableDefinition
Imports GalvaVik.DesignerUI.TelescopeShared

Namespace DesignerUI
    ''' <summary>
    ''' Lens over the data access layer; it works through the Settings and SharedLenses it inherits
    ''' from LayerLense, which keep the current table name and the tree selection across calls.
    ''' </summary>
    Friend Class DatabaseLayerLense
        Inherits LayerLense

        ''' <summary>
        ''' Both arguments go straight to the base class, which holds them for the population and
        ''' selection code below.
        ''' </summary>
        Sub New(ByVal settings As TelescopeSettings, ByVal sharedLenses As SharedLenseCollection)
            MyBase.New(settings, sharedLenses)
        End Sub
        ''' <summary>
        ''' Maps a raw table type name to a group label: "Tables", "Views" or "Custom Queries".
        ''' These labels are the same strings PopulateTablesAndViewsTree switches on and uses as
        ''' group node text. The literal cases are tested first; names such as "WORKFLOW" or
        ''' "NAVMENU" fall through to the TABLETYPES cases and still map to "Tables". An unmatched
        ''' name reaches End Function and returns Nothing, so that table lands in no group.
        ''' </summary>
        Private Function StandardizeTableType(ByVal tableType As String) As String

            Select Case tableType

                Case "GENERIC", "TABLE", "USER"
                    Return "Tables"

                Case "VIEW", "USERVIEW"
                    Return "Views"

                Case "VIRTUAL"
                    Return "Custom Queries"

                Case TABLETYPES.GENERIC.ToString, TABLETYPES.USER.ToString, TABLETYPES.WORKFLOW.ToString, _
                    TABLETYPES.WORKFLOWJOURNAL.ToString, TABLETYPES.NAVMENU.ToString
                    Return "Tables"

                Case TABLETYPES.VIEW.ToString, TABLETYPES.USERVIEW.ToString
                    Return "Views"

                Case TABLETYPES.VIRTUAL.ToString
                    Return "Custom Queries"

            End Select

        End Function

        ''' <summary>
        ''' Returns True once every connection has been processed. Any exception inside the Try
        ''' clears the whole tree and returns False. The linked table list and the root node are
        ''' created before the Try, so a failure there goes to the caller without clearing the tree.
        ''' </summary>
        Friend Function PopulateTablesAndViewsTree(ByVal tree As TreeView, Optional ByVal nodeTextToSelect As String = Nothing, Optional ByVal nodeTypeToSelect As NodeTypes = NodeTypes.Invalid) As Boolean
            Dim tableNameFromSchema As String
            Dim tableType As String
            Dim tableInformation As List(Of XmlTableDefinition)
            Dim tableConnection As String
            Dim queryName As String
            Dim isStatusToBeUnlinked As Boolean

            ' Get the mapping between tables and databases.
            ' tables are grouped and displayed under each database connection node.
            tableInformation = ApplicationFunctions.GetLinkedTables(True, True)

            ' Only this root node is added to tree.Nodes directly; connection nodes become its
            ' children further down.
            Dim staticNode As TreeNode = New TelescopeTreeNode("Data Access Layer", TelescopeShared.NodeTypes.DataAccessLayer, Nothing, Nothing)
            staticNode.ImageIndex = 27
            staticNode.SelectedImageIndex = 27
            tree.Nodes.Add(staticNode)

            ' The Try covers loading connections and building every connection, group, table,
            ' query and class node below the root.
            Try
                Dim connectionNode As TelescopeTreeNode
                Dim tableNode As TelescopeTreeNode

                tableNameFromSchema = ""
                tableConnection = ""
                queryName = ""
                tableType = ""
                ' The schema manager supplies each table's currently linked definition, and the
                ' type is read from that definition rather than from the linked table list.
                Dim schemaMgr As SchemaManager = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr

                'Load all the DB connections
                Dim alConnections As New DatabaseConnectionList(SharedUtils.GetApplicationDirectory(), _
                   DatabaseConnectionList.RetrievalType.ByDirectory)

                ' Connections are read from the application directory; each pass of this loop
                ' fills the subtree of one connection.
                For Each connection As BaseClasses.Configuration.DatabaseConnection In alConnections.GetArrayList()
                    connectionNode = Nothing
                    Dim dbConnection As String = ""
                    Dim tablesNode As TelescopeTreeNode = Nothing
                    Dim viewsNode As TelescopeTreeNode = Nothing
                    Dim queryNode As TelescopeTreeNode = Nothing

                    ' The connection label depends on the server type. For example, database
                    ' "Orders" on server "DB01" gives "Orders on DB01" for SQL Server, Access,
                    ' MySQL and DB2, but only "DB01" for Oracle and PostgreSQL. Any other server
                    ' type leaves the label empty.
                    If connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER Or connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_ACCESS Then
                        dbConnection = connection.DatabaseName & " on " & connection.DatabaseServer
                    ElseIf connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.Oracle Or connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.PostgreSQL Then
                        dbConnection = connection.DatabaseServer
                    ElseIf connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MySql Then
                        dbConnection = connection.DatabaseName & " on " & connection.DatabaseServer
                    ElseIf connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.DB2 Then
                        dbConnection = connection.DatabaseName & " on " & connection.DatabaseServer
                    End If

                    ' Looks for an existing node whose whole text equals the label, scanning only
                    ' the top level of tree.Nodes.
                    For Each node As TelescopeTreeNode In tree.Nodes
                        If node.Text = dbConnection Then
                            connectionNode = node
                            Exit For
                        End If
                    Next

                    ' With no match, a new connection node is added under the root together with
                    ' its three group nodes. The group nodes are kept in local variables that the
                    ' table and query loops below add to.
                    If IsNothing(connectionNode) Then
                        connectionNode = New TelescopeTreeNode(dbConnection, NodeTypes.DatabaseConnection, Nothing, Nothing)
                        connectionNode.ImageIndex = 27
                        connectionNode.SelectedImageIndex = 27
                        connectionNode.Collapse()
                        staticNode.Nodes.Add(connectionNode)

                        'Add two nodes below a DB connection node: Tables and Views
                        tablesNode = New TelescopeTreeNode("Tables", NodeTypes.GeneralGroupings, Nothing, Nothing)
                        tablesNode.ImageIndex = 22
                        tablesNode.SelectedImageIndex = 22
                        tablesNode.Collapse()
                        connectionNode.Nodes.Add(tablesNode)

                        viewsNode = New TelescopeTreeNode("Views", NodeTypes.GeneralGroupings, Nothing, Nothing)
                        viewsNode.ImageIndex = 23
                        viewsNode.SelectedImageIndex = 23
                        viewsNode.Collapse()
                        connectionNode.Nodes.Add(viewsNode)

                        'Add a node for Custom Queries after Views node
                        queryNode = New TelescopeTreeNode("Custom Queries", NodeTypes.GeneralGroupings, Nothing, Nothing)
                        queryNode.ImageIndex = 24
                        queryNode.SelectedImageIndex = 24
                        queryNode.Collapse()
                        connectionNode.Nodes.Add(queryNode)
                    End If

                    'This should be a virtual group instead of the DB connection node.
                    For i As Integer = 0 To tableInformation.Count - 1
                        'We need a node for each DB connection and all the tables for that connection should be grouped 
                        'under that node. So, we need to make sure that we don't add a DB connection for every table.
                        Dim tableDefinition As XmlTableDefinition = tableInformation.Item(i)
                        ' Each linked table is checked against every connection, so the nested
                        ' loops run connections times tables.
                        tableNameFromSchema = tableDefinition.TableName
                        tableConnection = tableDefinition.ConnectionName

                        ' The standardized type decides the group; a "Custom Queries" result
                        ' matches neither case below, so virtual tables are left to the query
                        ' loop.
                        tableType = StandardizeTableType(schemaMgr.GetCurrentlyLinkedTableDefinition(tableNameFromSchema).GetTableType.ToString)

                        ' Only tables whose ConnectionName equals this connection's name are
                        ' placed under it; all others wait for their own connection's pass.
                        If tableConnection = connection.ConnectionName Then
                            Select Case tableType
                                Case "Tables"
                                    ' Value holds the table name, which PopulateClassHierarchy
                                    ' later reads back to derive the code file names. SetText sets
                                    ' the schema-qualified display text.
                                    tableNode = New TelescopeTreeNode(tableNameFromSchema, NodeTypes.DATable, tableNameFromSchema, Nothing)
                                    tableNode.SetText(tableNameFromSchema, TableNamingManager.GetSchemaAndTableDisplayText(tableNameFromSchema, False))
                                    tableNode.ImageIndex = 22
                                    tableNode.SelectedImageIndex = 22
                                    ' The node is attached before PopulateClassHierarchy runs, so
                                    ' parentNode.Parent is the group node when a reselected class
                                    ' expands its ancestors.
                                    tablesNode.Nodes.Add(tableNode)
                                    tableNode.Collapse()
                                    PopulateClassHierarchy(tableNode, nodeTextToSelect, nodeTypeToSelect)
                                Case "Views"
                                    ' The Views node type is what makes
                                    ' PopulateClassHierarchyForFile choose the DAView node types
                                    ' for this view's classes.
                                    tableNode = New TelescopeTreeNode(tableNameFromSchema, NodeTypes.Views, tableNameFromSchema, Nothing)
                                    tableNode.SetText(tableNameFromSchema, TableNamingManager.GetSchemaAndTableDisplayText(tableNameFromSchema, False))
                                    tableNode.ImageIndex = 23
                                    tableNode.SelectedImageIndex = 23
                                    viewsNode.Nodes.Add(tableNode)
                                    tableNode.Collapse()
                                    PopulateClassHierarchy(tableNode, nodeTextToSelect, nodeTypeToSelect)
                            End Select
                        End If
                    Next

                    'Show all the custom queries at a level below the appropriate DB connection
                    Dim queryList As List(Of XmlTableDefinition) = ApplicationFunctions.GetVirtualTableList(True)
                    ' The custom query list is fetched again on each connection pass and filtered
                    ' by connection name just like the tables.
                    For i As Integer = 0 To queryList.Count - 1
                        Dim tableDefinition As XmlTableDefinition = queryList.Item(i)
                        isStatusToBeUnlinked = (tableDefinition.Status = "TO_BE_UNLINKED")
                        queryName = tableDefinition.TableName
                        tableType = StandardizeTableType(tableDefinition.Type.ToString)
                        tableConnection = tableDefinition.ConnectionName

                        If tableConnection = connection.ConnectionName Then
                            ' Query nodes keep the plain query name as text, with no SetText call.
                            ' Their Queries type sends PopulateClassHierarchyForFile to its query
                            ' branches.
                            tableNode = New TelescopeTreeNode(queryName, NodeTypes.Queries, queryName, Nothing)
                            tableNode.ImageIndex = 24
                            tableNode.SelectedImageIndex = 24
                            queryNode.Nodes.Add(tableNode)
                            tableNode.Collapse()
                            PopulateClassHierarchy(tableNode, nodeTextToSelect, nodeTypeToSelect)
                        End If
                    Next
                Next

                ' Runs once, after every connection subtree has been built.
                Settings.AddPrefixToTopNode(tree)

                Return True
            Catch ex As Exception
                ' GetNodeCount(True) counts nodes in all subtrees; any partly built tree is
                ' removed so the caller sees either a full tree or an empty one.
                If tree.GetNodeCount(True) > 0 Then
                    tree.Nodes.Clear()
                End If
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Parses one generated code file and adds a child node for each class it contains. The
        ''' node type comes from three inputs: the parent's type (DATable, Views or anything else,
        ''' which is treated as a query), the class kind and hasPrimaryKey. No Return statement is
        ''' reached, so the result is always False, and the callers in this file ignore it.
        ''' </summary>
        Friend Function PopulateClassHierarchyForFile(ByVal parentNode As TelescopeTreeNode, ByVal filePath As String, ByVal hasPrimaryKey As Boolean, Optional ByVal nodeTextToSelect As String = Nothing, Optional ByVal nodeTypeToSelect As NodeTypes = NodeTypes.Invalid) As Boolean

            Dim parser As CodeParser = CodeManager.GetParsedFile(filePath, True)
            Dim cArray As ArrayList = parser.Classes("")
            Dim classNode As TelescopeTreeNode = Nothing
            Dim childNode As TelescopeTreeNode
            Dim displayName As String

            For Each klass As ClassInfo In cArray

                ' Example: a DATable parent, a class of type Record and hasPrimaryKey False give
                ' DARecordClassWithoutPK. Any class that is neither Table nor Record gets the
                ' SqlTable variant.
                If parentNode.Type = NodeTypes.DATable Then
                    If klass.Type = NodeTypes.Table Then
                        If hasPrimaryKey Then
                            childNode = New TelescopeTreeNode(klass.Name, NodeTypes.DATableClassWithPK, filePath, Nothing)
                        Else
                            childNode = New TelescopeTreeNode(klass.Name, NodeTypes.DATableClassWithoutPK, filePath, Nothing)
                        End If
                    ElseIf klass.Type = NodeTypes.Record Then
                        If hasPrimaryKey Then
                            childNode = New TelescopeTreeNode(klass.Name, NodeTypes.DARecordClassWithPK, filePath, Nothing)
                        Else
                            childNode = New TelescopeTreeNode(klass.Name, NodeTypes.DARecordClassWithoutPK, filePath, Nothing)
                        End If
                    Else 'implies node is type sqlTable
                        If hasPrimaryKey Then
                            childNode = New TelescopeTreeNode(klass.Name, NodeTypes.DASqlTableClassWithPK, filePath, Nothing)
                        Else
                            childNode = New TelescopeTreeNode(klass.Name, NodeTypes.DASqlTableClassWithoutPK, filePath, Nothing)
                        End If
                    End If
                ElseIf parentNode.Type = NodeTypes.Views Then
                    ' Under a view parent, View classes take the DAViewTable types, Record classes
                    ' the DAViewRecord types, and all others the DAViewSqlTable types.
                    If klass.Type = NodeTypes.View Then
                        If hasPrimaryKey Then
                            childNode = New TelescopeTreeNode(klass.Name, NodeTypes.DAViewTableClassWithPK, filePath, Nothing)
                        Else
                            childNode = New TelescopeTreeNode(klass.Name, NodeTypes.DAViewTableClassWithoutPK, filePath, Nothing)
                        End If
                    ElseIf klass.Type = NodeTypes.Record Then
                        If hasPrimaryKey Then
                            childNode = New TelescopeTreeNode(klass.Name, NodeTypes.DAViewRecordClassWithPK, filePath, Nothing)
                        Else
                            childNode = New TelescopeTreeNode(klass.Name, NodeTypes.DAViewRecordClassWithoutPK, filePath, Nothing)
                        End If
                    Else 'implies node is type sqlTable
                        If hasPrimaryKey Then
                            childNode = New TelescopeTreeNode(klass.Name, NodeTypes.DAViewSqlTableClassWithPK, filePath, Nothing)
                        Else
                            childNode = New TelescopeTreeNode(klass.Name, NodeTypes.DAViewSqlTableClassWithoutPK, filePath, Nothing)
                        End If
                    End If
                ElseIf klass.Type = NodeTypes.Query Then
                    ' Parents that are neither DATable nor Views reach these branches, which are
                    ' keyed on the class type alone.
                    If hasPrimaryKey Then
                        childNode = New TelescopeTreeNode(klass.Name, NodeTypes.DAQueryTableClassWithPK, filePath, Nothing)
                    Else
                        childNode = New TelescopeTreeNode(klass.Name, NodeTypes.DAQueryTableClassWithoutPK, filePath, Nothing)
                    End If
                ElseIf klass.Type = NodeTypes.Record Then
                    If hasPrimaryKey Then
                        childNode = New TelescopeTreeNode(klass.Name, NodeTypes.DAQueryRecordClassWithPK, filePath, Nothing)
                    Else
                        childNode = New TelescopeTreeNode(klass.Name, NodeTypes.DAQueryRecordClassWithoutPK, filePath, Nothing)
                    End If
                Else 'implies node is type sqlTable
                    If hasPrimaryKey Then
                        childNode = New TelescopeTreeNode(klass.Name, NodeTypes.DAQuerySqlTableClassWithPK, filePath, Nothing)
                    Else
                        childNode = New TelescopeTreeNode(klass.Name, NodeTypes.DAQuerySqlTableClassWithoutPK, filePath, Nothing)
                    End If
                End If
                displayName = childNode.Text
                childNode.Text = displayName

                ' Every class node uses image 1, whatever its kind.
                childNode.ImageIndex = 1
                childNode.SelectedImageIndex = 1

                ' Classes whose name ends in "_SerializationHelper", compared case-insensitively,
                ' are skipped entirely: they are not added and cannot be selected. For the other
                ' classes, FillFunctions runs after the node is attached and after
                ' Settings.TableName has been set to the parent's table name.
                If Not StringUtils.InvariantUCase(klass.Name).EndsWith(StringUtils.InvariantUCase("_SerializationHelper")) Then
                    parentNode.Nodes.Add(childNode)
                    Me.Settings.TableName = parentNode.Value
                    Me.SharedLenses.Control.FillFunctions(childNode)
                Else
                    Continue For
                End If

                ' A node is selected if its text equals nodeTextToSelect ignoring case, or if its
                ' type equals nodeTypeToSelect. Any other node is collapsed. Each match is
                ' selected in turn, so when several nodes share the requested type, the last one
                ' ends up selected.
                If Not IsNothing(nodeTextToSelect) AndAlso StringUtils.InvariantUCase(nodeTextToSelect).Equals( _
                    StringUtils.InvariantUCase(childNode.Text)) Then
                    'this is fine
                ElseIf IsNothing(nodeTypeToSelect) OrElse Not childNode.Type = nodeTypeToSelect Then
                    childNode.Collapse()
                    Continue For
                End If

                'This condition is true only when this node itself was selected last time.
                childNode.TreeView.SelectedNode = childNode
                ' The selection is stored in Settings, which lets PopulateTree see that a
                ' selection was made. The node and its two ancestors are expanded to make it
                ' visible.
                Settings.SetTreeSelection(childNode)
                childNode.Expand()
                parentNode.Expand()
                ' When called through PopulateTablesAndViewsTree, parentNode.Parent is the Tables,
                ' Views or Custom Queries group node, so this requires parentNode to be attached
                ' already.
                parentNode.Parent.Expand()

            Next

        End Function

        ''' <summary>
        ''' Derives up to three code file paths from the table name in parentNode.Value and adds the
        ''' classes from each file that exists. The business layer and record files are only
        ''' considered when IsFrameWork11 is true. Returns True only when the data access file
        ''' exists.
        ''' </summary>
        Friend Function PopulateClassHierarchy(ByVal parentNode As TelescopeTreeNode, Optional ByVal nodeTextToSelect As String = Nothing, Optional ByVal nodeTypeToSelect As NodeTypes = NodeTypes.Invalid) As Boolean

            Dim pkColumnExists As Boolean

            Dim tableName As String = parentNode.Value
            Dim currentTable As String = parentNode.Value
            ' The primary key check is done once and shared by every file parsed for this table.
            pkColumnExists = ApplicationFunctions.HasPrimaryKey(currentTable)
            Dim currentNodeValue As String = parentNode.Value

            Dim dataAccessPath As String
            Dim bussinesLayerPath As String
            Dim dataAccessFileName As String = ""
            Dim bussinessLayerFileName As String = ""
            Dim recordAccessFileName As String = ""

            ' The configured code language picks which naming rules build the file names. A
            ' language other than CSharp or VB leaves all three names empty.
            Select Case AppInfoSettings.Current.GetCodeLanguageFromString()
                Case System.Management.CodeLanguage.CSharp
                    dataAccessFileName = NamingPolicy.GetTableSqlAccessClassFileName(currentTable, System.Management.CodeLanguage.CSharp)
                    If ApplicationFunctions.IsFrameWork11() Then
                        bussinessLayerFileName = NamingPolicy.GetTableAccessClassFileName(currentTable, System.Management.CodeLanguage.CSharp)
                        recordAccessFileName = NamingPolicy.GetRecordClassFileName(currentTable, System.Management.CodeLanguage.CSharp)
                    End If
                Case System.Management.CodeLanguage.VB
                    dataAccessFileName = NamingPolicy.GetTableSqlAccessClassFileName(currentTable, System.Management.CodeLanguage.VB)
                    If ApplicationFunctions.IsFrameWork11() Then
                        bussinessLayerFileName = NamingPolicy.GetTableAccessClassFileName(currentTable, System.Management.CodeLanguage.VB)
                        recordAccessFileName = NamingPolicy.GetRecordClassFileName(currentTable, System.Management.CodeLanguage.VB)
                    End If
            End Select
            dataAccessPath = ApplicationFunctions.GetDataAccessPath()
            bussinesLayerPath = ApplicationFunctions.GetBussinessLayerPath()
            ' Joining with an empty file name gives a path ending in "\". That path names a
            ' directory, for which File.Exists returns False, so the file is skipped.
            Dim dataAccessFilePath As String = dataAccessPath & "\" & dataAccessFileName
            Dim bussinessLayerFilePath As String = bussinesLayerPath & "\" & bussinessLayerFileName
            Dim recordLayerFilePath As String = bussinesLayerPath & "\" & recordAccessFileName

            ' Call order sets the order of child nodes: business layer classes first, then record
            ' classes, then data access classes.
            If ApplicationFunctions.IsFrameWork11() Then
                If System.IO.File.Exists(bussinessLayerFilePath) Then
                    PopulateClassHierarchyForFile(parentNode, bussinessLayerFilePath, pkColumnExists, nodeTextToSelect, nodeTypeToSelect)
                End If

                If System.IO.File.Exists(recordLayerFilePath) Then
                    PopulateClassHierarchyForFile(parentNode, recordLayerFilePath, pkColumnExists, nodeTextToSelect, nodeTypeToSelect)
                End If
            End If

            ' Only the data access file decides the return value; the other two files can add
            ' nodes and still leave it False.
            If System.IO.File.Exists(dataAccessFilePath) Then
                PopulateClassHierarchyForFile(parentNode, dataAccessFilePath, pkColumnExists, nodeTextToSelect, nodeTypeToSelect)
                Return True
            Else
                'This file is expected to happen in the first time when user connects to DB,
                'and the datamodel is not yet successfully generated.
                Return False
            End If

        End Function

        ''' <summary>
        ''' Depth 0 leaves the tree as it is. Depth 1 clears the tree and rebuilds it. Deeper levels
        ''' are left to the control lens. The Finally block is empty, so exceptions still reach the
        ''' caller, and the selection step below then does not run. Returns the rebuild result, or
        ''' False when no rebuild happened.
        ''' </summary>
        Friend Overrides Function PopulateTree(ByVal tree As TreeView, Optional ByVal nodeTextToSelect As String = Nothing, Optional ByVal nodeTypeToSelect As NodeTypes = NodeTypes.Invalid) As Boolean
            Dim save As Boolean = False
            Try
                Select Case Settings.MagnificationDepth
                    Case 0
                    Case 1
                        tree.Nodes.Clear()
                        save = PopulateTablesAndViewsTree(tree, nodeTextToSelect, nodeTypeToSelect)
                    Case Else
                        'Control Lense already does
                End Select
            Finally
            End Try

            ' When the build made no selection, the node last selected at this depth is reused if
            ' it has no children and a node with the same text is in the tree. Otherwise the first
            ' leaf node is selected.
            If Not Settings.IsTreeSelected Then
                Dim placeholder As TelescopeTreeNode = Settings.GetPreviouslySelectedNodeAtThisLevel(Settings.MagnificationDepth)
                If Not IsNothing(placeholder) AndAlso placeholder.GetNodeCount(False) <= 0 Then
                    If IsNodePresentInTree(tree, placeholder) Then
                        ' The match is by text alone. The stored placeholder object, not the node
                        ' found in the tree, is what gets passed to SetTreeSelection.
                        Lense.SelectThisNode(tree.TopNode, placeholder.Text, "", NodeTypes.Invalid)
                        Settings.SetTreeSelection(placeholder)
                    Else
                        SelectFirstLeafNodeByVal(tree)
                    End If
                Else
                    SelectFirstLeafNodeByVal(tree)
                End If
            End If

            Return save
        End Function

        ''' <summary>
        ''' Searches from tree.TopNode by text only, so any node with equal text counts as present
        ''' even if it is a different node object.
        ''' </summary>
        Private Function IsNodePresentInTree(ByVal tree As TreeView, ByVal node As TelescopeTreeNode) As Boolean
            Dim placeholder As TelescopeTreeNode = Lense.FindNodeByText(tree.TopNode, node.Text)
            If IsNothing(placeholder) Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Shows the description through StubShowDescription in the given browser control.
        ''' </summary>
        Friend Overrides Sub ShowDescription(ByVal browser As AxSHDocVw.AxWebBrowser)
            StubShowDescription(browser)
        End Sub
    End Class
End Namespace
