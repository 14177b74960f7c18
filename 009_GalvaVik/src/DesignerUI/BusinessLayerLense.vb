' Builds the "Business Layer" branch of the Telescope tree. For each database connection it adds
' one folder per linked table, view and virtual (custom query) definition, checks that the
' generated class file exists on disk, and if it does, parses the access and record class files
' and adds one node per class. PopulateTree is the entry point: at magnification depth 1 it runs
' PopulateClasses, then PopulateTablesViewsQueriesAndClasses, then PopulateClassHierarchy and
' finally PopulateClassHierarchyForFile, which uses GetNodeType to classify each parsed class. If
' any class file is missing the build reports false, and PopulateTree shows a one-time prompt and
' falls back to depth 0. A requested selection (node text plus node type) is applied while nodes
' are being added. When nothing gets selected, the previous selection or the first leaf is chosen
' afterwards.
Imports BaseClasses.Utils
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Definition
Imports GalvaVik.Designer.SchemaManagement
Imports System.Management

Namespace DesignerUI
    ''' <summary>
    ''' Lens for the business-layer level of the Telescope; it inherits settings and shared lenses
    ''' from LayerLense and uses them for selection and member filling.
    ''' </summary>
    Class BusinessLayerLense
        Inherits LayerLense

        Friend Sub New(ByVal settings As TelescopeSettings, ByVal sharedLenses As SharedLenseCollection)
            MyBase.New(settings, sharedLenses)
        End Sub

        ''' <summary>
        ''' Maps a raw table type name to one of the three folder labels used throughout this class:
        ''' "Tables", "Views" or "Custom Queries". Select Case takes the first matching Case, so the
        ''' literal strings are tested before the enum names. Any other value returns Nothing;
        ''' callers then match neither label and skip that definition.
        ''' </summary>
        Private Function StandardizeTableType(ByVal tableType As String) As String
            Select Case tableType
                Case "GENERIC", "TABLE", "USER"
                    Return "Tables"
                Case "VIEW", "USERVIEW"
                    Return "Views"
                Case "VIRTUAL"
                    Return "Custom Queries"
                ' The enum names widen the table group: for example, a WORKFLOW, WORKFLOWJOURNAL
                ' or NAVMENU type also lands in "Tables".
                Case TABLETYPES.GENERIC.ToString(), TABLETYPES.USER.ToString(), TABLETYPES.WORKFLOW.ToString(), TABLETYPES.WORKFLOWJOURNAL.ToString(), TABLETYPES.NAVMENU.ToString()
                    Return "Tables"
                Case TABLETYPES.VIEW.ToString(), TABLETYPES.USERVIEW.ToString()
                    Return "Views"
                Case TABLETYPES.VIRTUAL.ToString()
                    Return "Custom Queries"
                Case Else
                    Return Nothing
            End Select
        End Function


        ''' <summary>
        ''' Checks if the table/view class is built before displaying in the Telescope.
        ''' </summary>
        Friend Function isBusinessLayerBuilt(ByVal selectionType As TelescopeShared.NodeTypes, ByVal parentName As String) As Boolean
            ' If the configured language is neither C# nor VB, ext stays empty and the path below
            ' is built without an extension.
            Dim ext As String = ""
            Select Case AppInfoSettings.Current.GetCodeLanguageFromString()
                Case CodeLanguage.CSharp
                    ext = ".cs"
                Case CodeLanguage.VB
                    ext = ".vb"
            End Select
            ' The name is normalized through NamingPolicy before the file name is built, so the
            ' check looks for the same name the generator uses.
            parentName = NamingPolicy.GetTableName(parentName)
            Dim fileLocation As String = ""
            ' File name is the layer path plus the name with spaces and dots turned into
            ' underscores plus a suffix by node kind. For example, "Order Details" with
            ' DATableClassWithPK in VB gives "<layer>\Order_DetailsTable.vb". Node kinds not
            ' listed leave fileLocation empty, and File.Exists returns False for an empty path, so
            ' they count as not built.
            Select Case selectionType
                Case TelescopeShared.NodeTypes.DATableClassWithPK, TelescopeShared.NodeTypes.DATableClassWithoutPK
                    fileLocation = ApplicationFunctions.GetBussinessLayerPath() & "\" & parentName.Replace(" ", "_").Replace(".", "_") & "Table" & ext
                Case TelescopeShared.NodeTypes.DARecordClassWithPK, TelescopeShared.NodeTypes.DARecordClassWithoutPK
                    fileLocation = ApplicationFunctions.GetBussinessLayerPath() & "\" & parentName.Replace(" ", "_").Replace(".", "_") & "Record" & ext
                Case TelescopeShared.NodeTypes.DAViewTableClassWithPK, TelescopeShared.NodeTypes.DAViewTableClassWithoutPK
                    fileLocation = ApplicationFunctions.GetBussinessLayerPath() & "\" & parentName.Replace(" ", "_").Replace(".", "_") & "View" & ext
                Case TelescopeShared.NodeTypes.DAViewRecordClassWithPK, TelescopeShared.NodeTypes.DAViewRecordClassWithoutPK
                    fileLocation = ApplicationFunctions.GetBussinessLayerPath() & "\" & parentName.Replace(" ", "_").Replace(".", "_") & "Record" & ext
                Case TelescopeShared.NodeTypes.DAQueryTableClassWithPK, TelescopeShared.NodeTypes.DAQueryTableClassWithoutPK
                    fileLocation = ApplicationFunctions.GetBussinessLayerPath() & "\" & parentName.Replace(" ", "_").Replace(".", "_") & "Query" & ext
                Case TelescopeShared.NodeTypes.DAQueryRecordClassWithPK
                    fileLocation = ApplicationFunctions.GetBussinessLayerPath() & "\" & parentName.Replace(" ", "_").Replace(".", "_") & "Record" & ext
            End Select
            If System.IO.File.Exists(fileLocation) Then
                Return True
            End If
            Return False

        End Function

        ''' <summary>
        ''' Returns True only when every folder's main class file exists. It returns False at the
        ''' first missing file, leaving the nodes already added in place. It also returns False on
        ''' any exception, after clearing the tree.
        ''' </summary>
        Friend Function PopulateTablesViewsQueriesAndClasses(ByVal tree As TreeView, Optional ByVal nodeTextToSelect As String = Nothing, Optional ByVal nodeTypeToSelect As TelescopeShared.NodeTypes = TelescopeShared.NodeTypes.Invalid) As Boolean

            Dim tableDefinitions As List(Of XmlTableDefinition) = ApplicationFunctions.GetLinkedTables(True, True)

            ' Root node for the whole branch. It is added to the tree first so that every child
            ' added below already belongs to the TreeView.
            Dim parentNode As TreeNode = New TelescopeShared.TelescopeTreeNode("Business Layer", TelescopeShared.NodeTypes.BusinessLayer, Nothing, Nothing)
            parentNode.ImageIndex = 29
            parentNode.SelectedImageIndex = 29
            tree.Nodes.Add(parentNode)

            Try
                Dim tableName As String = ""
                Dim connectionName As String = ""
                Dim viewName As String = ""
                Dim tableType As String = ""

                Dim schemaManager As SchemaManager = SchemaManagement.Common.SchemaMgr
                ' Connections are read from the application directory. Each definition is shown
                ' only under the connection whose name it carries.
                Dim connectionsList As New DatabaseConnectionList(SharedUtils.GetApplicationDirectory(), DatabaseConnectionList.RetrievalType.ByDirectory)
                Dim daleConnectionsList As System.Collections.ArrayList = connectionsList.GetArrayList()
                Dim daleConnection As BaseClasses.Configuration.DatabaseConnection
                Dim dbTable As TelescopeShared.TelescopeTreeNode

                Dim vdti As Integer
                ' Accumulated with AndAlso: once it turns False, isBusinessLayerBuilt is no longer
                ' called, and the checks after each definition return immediately.
                Dim isAllClassBuilt As Boolean = True

                Dim tableNode As TelescopeShared.TelescopeTreeNode
                Dim hasPrimaryKey As Boolean
                Dim isViewHasPrimaryKey As Boolean
                Dim isQueryHasPrimaryKey As Boolean

                Dim dbt As XmlTableDefinition
                Dim i As Integer
                Dim virtualTableDefinitions As List(Of XmlTableDefinition)
                Dim virtualTableDefinition As XmlTableDefinition
                Dim toUnlink As Boolean

                ' Every connection scans the full table list and the full virtual list and keeps
                ' only matching connection names. A definition is therefore visited once per
                ' connection but added at most once.
                For Each daleConnection In daleConnectionsList

                    dbTable = Nothing
                    For i = 0 To tableDefinitions.Count - 1

                        dbt = tableDefinitions(i)
                        tableName = dbt.TableName
                        connectionName = dbt.ConnectionName

                        ' The type comes from the schema manager's currently linked definition for
                        ' this name, not from dbt. It is looked up for every definition, even
                        ' those of other connections.
                        tableType = StandardizeTableType(schemaManager.GetCurrentlyLinkedTableDefinition(tableName).GetTableType().ToString())

                        If connectionName = daleConnection.ConnectionName Then
                            ' Only "Tables" and "Views" are handled here; custom queries are added
                            ' from the virtual table list in the second loop.
                            Select Case tableType
                                Case "Tables"
                                    hasPrimaryKey = ApplicationFunctions.HasPrimaryKey(tableName)
                                    tableNode = New TelescopeShared.TelescopeTreeNode(tableName, TelescopeShared.NodeTypes.Folder, tableName, Nothing)
                                    tableNode.ImageIndex = 20
                                    tableNode.SelectedImageIndex = 20

                                    ' The folder is attached before its classes are populated.
                                    ' This lets PopulateClassHierarchyForFile reach node.TreeView
                                    ' when it selects a class node.
                                    parentNode.Nodes.Add(tableNode)
                                    tableNode.Collapse()

                                    ' The primary key flag picks the WithPK or WithoutPK node
                                    ' kind. Both kinds resolve to the same "Table" file name in
                                    ' isBusinessLayerBuilt.
                                    If hasPrimaryKey Then
                                        isAllClassBuilt = isAllClassBuilt AndAlso isBusinessLayerBuilt(TelescopeShared.NodeTypes.DATableClassWithPK, tableName)
                                    Else
                                        isAllClassBuilt = isAllClassBuilt AndAlso isBusinessLayerBuilt(TelescopeShared.NodeTypes.DATableClassWithoutPK, tableName)
                                    End If

                                    ' Class nodes are added only while every file checked so far
                                    ' exists. A missing file leaves this folder empty and ends the
                                    ' build at the check below.
                                    If isAllClassBuilt Then
                                        Me.PopulateClassHierarchy(tableNode, TelescopeShared.NodeTypes.DATable, hasPrimaryKey, nodeTextToSelect, nodeTypeToSelect)
                                    End If

                                Case "Views"
                                    isViewHasPrimaryKey = ApplicationFunctions.HasPrimaryKey(tableName)
                                    tableNode = New TelescopeShared.TelescopeTreeNode(tableName, TelescopeShared.NodeTypes.Folder, tableName, Nothing)
                                    tableNode.ImageIndex = 20
                                    tableNode.SelectedImageIndex = 20

                                    parentNode.Nodes.Add(tableNode)
                                    tableNode.Collapse()
                                    If isViewHasPrimaryKey Then
                                        isAllClassBuilt = isAllClassBuilt AndAlso isBusinessLayerBuilt(TelescopeShared.NodeTypes.DAViewTableClassWithPK, tableName)
                                    Else
                                        isAllClassBuilt = isAllClassBuilt AndAlso isBusinessLayerBuilt(TelescopeShared.NodeTypes.DAViewTableClassWithoutPK, tableName)
                                    End If

                                    If isAllClassBuilt Then
                                        Me.PopulateClassHierarchy(tableNode, TelescopeShared.NodeTypes.Views, isViewHasPrimaryKey, nodeTextToSelect, nodeTypeToSelect)
                                    End If
                            End Select
                        End If
                        ' Leaving early skips the virtual definitions and AddPrefixToTopNode.
                        ' PopulateTree reads False as "application not built".
                        If isAllClassBuilt = False Then
                            Return isAllClassBuilt
                        End If
                    Next

                    ' The virtual list is fetched again for each connection and filtered by
                    ' connection name below.
                    virtualTableDefinitions = ApplicationFunctions.GetVirtualTableList(False)
                    For vdti = 0 To virtualTableDefinitions.Count - 1

                        virtualTableDefinition = virtualTableDefinitions(vdti)
                        toUnlink = (virtualTableDefinition.Status = "TO_BE_UNLINKED")

                        viewName = virtualTableDefinition.TableName
                        tableType = StandardizeTableType(virtualTableDefinition.Type.ToString())
                        connectionName = virtualTableDefinition.ConnectionName

                        ' Every virtual definition of this connection becomes a query folder,
                        ' checked against the "Query" class file.
                        If connectionName = daleConnection.ConnectionName Then
                            isQueryHasPrimaryKey = ApplicationFunctions.HasPrimaryKey(viewName)
                            tableNode = New TelescopeShared.TelescopeTreeNode(viewName, TelescopeShared.NodeTypes.Folder, viewName, Nothing)
                            tableNode.ImageIndex = 20
                            tableNode.SelectedImageIndex = 20

                            parentNode.Nodes.Add(tableNode)
                            tableNode.Collapse()
                            If isQueryHasPrimaryKey Then
                                isAllClassBuilt = isAllClassBuilt AndAlso isBusinessLayerBuilt(TelescopeShared.NodeTypes.DAQueryTableClassWithPK, viewName)
                            Else
                                isAllClassBuilt = isAllClassBuilt AndAlso isBusinessLayerBuilt(TelescopeShared.NodeTypes.DAQueryTableClassWithoutPK, viewName)
                            End If
                            If isAllClassBuilt Then
                                Me.PopulateClassHierarchy(tableNode, TelescopeShared.NodeTypes.Queries, isQueryHasPrimaryKey, nodeTextToSelect, nodeTypeToSelect)
                            End If
                        End If
                        If isAllClassBuilt = False Then
                            Return isAllClassBuilt
                        End If

                    Next
                Next
                ' Runs only after every connection has been processed without a missing file.
                Settings.AddPrefixToTopNode(tree)

                Return True
            Catch ex As Exception
                ' GetNodeCount(True) counts nodes in all subtrees, so any partial content left by
                ' the failure is removed before returning False.
                If tree.GetNodeCount(True) > 0 Then
                    tree.Nodes.Clear()
                End If
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Combines the folder label, the parsed class kind and the primary key flag into one node
        ''' type. The label comparison ignores case: "TABLES" and "VIEWS" are tested, and any other
        ''' label, including "Custom Queries", takes the query branch. For example, ("Views",
        ''' Record, False) yields DAViewRecordClassWithoutPK. A class kind that doesn't fit the
        ''' label gives Invalid, and callers skip that class.
        ''' </summary>
        Private Function GetNodeType(ByVal baseType As String, ByVal classType As TelescopeShared.NodeTypes, ByVal hasPrimaryKey As Boolean) As TelescopeShared.NodeTypes
            If baseType.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals("TABLES") Then
                If classType = TelescopeShared.NodeTypes.Table Then
                    If hasPrimaryKey Then
                        Return TelescopeShared.NodeTypes.DATableClassWithPK
                    Else
                        Return TelescopeShared.NodeTypes.DATableClassWithoutPK
                    End If
                ElseIf classType = TelescopeShared.NodeTypes.Record Then
                    If hasPrimaryKey Then
                        Return TelescopeShared.NodeTypes.DARecordClassWithPK
                    Else
                        Return TelescopeShared.NodeTypes.DARecordClassWithoutPK
                    End If
                ElseIf classType = TelescopeShared.NodeTypes.SqlTable Then
                    If hasPrimaryKey Then
                        Return TelescopeShared.NodeTypes.DASqlTableClassWithPK
                    Else
                        Return TelescopeShared.NodeTypes.DASqlTableClassWithoutPK
                    End If
                Else
                    Return TelescopeShared.NodeTypes.Invalid
                End If
            ElseIf baseType.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals("VIEWS") Then
                If classType = TelescopeShared.NodeTypes.View Then
                    If hasPrimaryKey Then
                        Return TelescopeShared.NodeTypes.DAViewTableClassWithPK
                    Else
                        Return TelescopeShared.NodeTypes.DAViewTableClassWithoutPK
                    End If
                ElseIf classType = TelescopeShared.NodeTypes.Record Then
                    If hasPrimaryKey Then
                        Return TelescopeShared.NodeTypes.DAViewRecordClassWithPK
                    Else
                        Return TelescopeShared.NodeTypes.DAViewRecordClassWithoutPK
                    End If
                ElseIf classType = TelescopeShared.NodeTypes.SqlView Then
                    If hasPrimaryKey Then
                        Return TelescopeShared.NodeTypes.DAViewSqlTableClassWithPK
                    Else
                        Return TelescopeShared.NodeTypes.DAViewSqlTableClassWithoutPK
                    End If
                Else
                    Return TelescopeShared.NodeTypes.Invalid
                End If
            Else
                If classType = TelescopeShared.NodeTypes.Query Then
                    If hasPrimaryKey Then
                        Return TelescopeShared.NodeTypes.DAQueryTableClassWithPK
                    Else
                        Return TelescopeShared.NodeTypes.DAQueryTableClassWithoutPK
                    End If
                ElseIf classType = TelescopeShared.NodeTypes.Record Then
                    If hasPrimaryKey Then
                        Return TelescopeShared.NodeTypes.DAQueryRecordClassWithPK
                    Else
                        Return TelescopeShared.NodeTypes.DAQueryRecordClassWithoutPK
                    End If
                ElseIf classType = TelescopeShared.NodeTypes.SqlQuery Then
                    If hasPrimaryKey Then
                        Return TelescopeShared.NodeTypes.DAQuerySqlTableClassWithPK
                    Else
                        Return TelescopeShared.NodeTypes.DAQuerySqlTableClassWithoutPK
                    End If
                End If
                ' Reached when a query-branch class is neither Query, Record nor SqlQuery.
                Return TelescopeShared.NodeTypes.Invalid
            End If
        End Function

        ''' <summary>
        ''' Parses one class file through CodeManager and adds a child node (image 1) for each class
        ''' that maps to a valid node type. FillFunctions then adds that class's members beneath it.
        ''' Returns True only if one of the added nodes matched the requested selection.
        ''' </summary>
        Friend Function PopulateClassHierarchyForFile(ByVal parentNode As TelescopeShared.TelescopeTreeNode, ByVal filePath As String, ByVal type As String, ByVal hasPrimaryKey As Boolean, Optional ByVal nodeTextToSelect As String = Nothing, Optional ByVal nodeTypeToSelect As TelescopeShared.NodeTypes = TelescopeShared.NodeTypes.Invalid) As Boolean
            Dim parsedFile As CodeParser
            parsedFile = CodeManager.GetParsedFile(filePath, True)

            Dim classes As ArrayList = parsedFile.Classes("")
            Dim currentNode As TelescopeShared.TelescopeTreeNode = Nothing
            Dim foundMatch As Boolean
            Dim elem As CodeParser.ClassInfo

            For Each elem In classes
                ' SqlTableGen classes are hidden unless ShowAll is set in the Telescope settings.
                If TelescopeSettings.ShowAll OrElse elem.Type <> TelescopeShared.NodeTypes.SqlTableGen Then
                    Dim nodeType As TelescopeShared.NodeTypes = Me.GetNodeType(type, elem.Type, hasPrimaryKey)

                    If nodeType <> TelescopeShared.NodeTypes.Invalid Then
                        Dim node As New TelescopeShared.TelescopeTreeNode(elem.Name, nodeType, filePath, Nothing)

                        node.ImageIndex = 1
                        node.SelectedImageIndex = 1
                        parentNode.Nodes.Add(node)

                        Me.SharedLenses.Control.FillFunctions(node)

                        If Not IsNothing(nodeTextToSelect) Then
                            ' Name matching uses InvariantUCase on both sides, so "orderstable"
                            ' matches a class named "OrdersTable".
                            If BaseClasses.Utils.StringUtils.InvariantUCase(nodeTextToSelect).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(elem.Name)) Then
                                If Not IsNothing(nodeTypeToSelect) Then
                                    ' The type must match exactly as well. Because Invalid nodes
                                    ' are never created, the default nodeTypeToSelect of Invalid
                                    ' never selects anything.
                                    If node.Type = nodeTypeToSelect Then
                                        node.TreeView.SelectedNode = node
                                        ' Recording the selection in Settings makes PopulateTree
                                        ' skip its fallback selection (IsTreeSelected).
                                        Settings.SetTreeSelection(node)
                                        foundMatch = True

                                        ' The class node and its folder are expanded so the
                                        ' selection is visible even though the folder was
                                        ' collapsed when added.
                                        node.Expand()
                                        parentNode.Expand()

                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            Return foundMatch
        End Function

        ''' <summary>
        ''' Resolves the access and record class file names for the folder's text and populates
        ''' classes from both. Returns False only when neither file exists. When at least one
        ''' exists, both paths are parsed in order: access class first, then record class.
        ''' </summary>
        Friend Function PopulateClassHierarchy(ByVal parentNode As TelescopeShared.TelescopeTreeNode, ByVal parentType As TelescopeShared.NodeTypes, ByVal hasPrimaryKey As Boolean, Optional ByVal nodeTextToSelect As String = Nothing, Optional ByVal nodeTypeToSelect As TelescopeShared.NodeTypes = TelescopeShared.NodeTypes.Invalid) As Boolean
            Dim tableName As String = parentNode.Text
            Dim accessFileName As String = ""
            Dim recordFileName As String = ""
            Dim imageIndex As Integer = 22
            Dim typeName As String = ""

            ' DATable maps to "Tables" and Views maps to "Views". Any other parent type, such as
            ' Queries from the virtual loop, becomes "Custom Queries", which GetNodeType handles
            ' in its query branch.
            If parentType = TelescopeShared.NodeTypes.DATable Then
                typeName = "Tables"
                imageIndex = 22
            ElseIf parentType = TelescopeShared.NodeTypes.Views Then
                typeName = "Views"
                imageIndex = 23
            Else
                typeName = "Custom Queries"
                imageIndex = 24
            End If

            ' If the language is neither C# nor VB, both file names stay empty and the paths below
            ' reduce to the layer folder plus a trailing backslash.
            Select Case AppInfoSettings.Current.GetCodeLanguageFromString()
                Case CodeLanguage.CSharp
                    accessFileName = NamingPolicy.GetTableAccessClassFileName(tableName, CodeLanguage.CSharp)
                    recordFileName = NamingPolicy.GetRecordClassFileName(tableName, CodeLanguage.CSharp)
                Case CodeLanguage.VB
                    accessFileName = NamingPolicy.GetTableAccessClassFileName(tableName, CodeLanguage.VB)
                    recordFileName = NamingPolicy.GetRecordClassFileName(tableName, CodeLanguage.VB)
            End Select

            Dim layerPath As String = ApplicationFunctions.GetBussinessLayerPath()
            Dim tableFilePath As String = layerPath & "\" & accessFileName
            Dim recordFilePath As String = layerPath & "\" & recordFileName

            If Not System.IO.File.Exists(tableFilePath) _
             AndAlso Not System.IO.File.Exists(recordFilePath) Then
                Return False
            End If

            Me.PopulateClassHierarchyForFile(parentNode, tableFilePath, typeName, hasPrimaryKey, nodeTextToSelect, nodeTypeToSelect)
            Me.PopulateClassHierarchyForFile(parentNode, recordFilePath, typeName, hasPrimaryKey, nodeTextToSelect, nodeTypeToSelect)
            Return True
        End Function

        ''' <summary>
        ''' Thin wrapper that keeps PopulateTree independent of the table/view/query builder's name.
        ''' </summary>
        Private Function PopulateClasses(ByVal tree As TreeView, Optional ByVal nodeTextToSelect As String = Nothing, Optional ByVal nodeTypeToSelect As TelescopeShared.NodeTypes = TelescopeShared.NodeTypes.Invalid) As Boolean

            Return PopulateTablesViewsQueriesAndClasses(tree, nodeTextToSelect, nodeTypeToSelect)

        End Function

        ''' <summary>
        ''' Depth 0 delegates to the settings' N-tier level. Depth 1 clears the tree and builds the
        ''' business layer. Any other depth builds nothing and returns False. Afterwards, if no node
        ''' was selected during the build, a selection is restored.
        ''' </summary>
        Friend Overloads Overrides Function PopulateTree(ByVal tree As TreeView, Optional ByVal nodeTextToSelect As String = Nothing, Optional ByVal nodeTypeToSelect As TelescopeShared.NodeTypes = TelescopeShared.NodeTypes.Invalid) As Boolean
            Dim treeBuilt As Boolean = False

            Try
                Select Case Me.Settings.MagnificationDepth
                    Case 0
                        Me.Settings.PopulateNTierLevel(tree)
                    Case 1
                        ' Cleared first so a rebuild never appends a second "Business Layer" root.
                        tree.Nodes.Clear()

                        If Me.PopulateClasses(tree, nodeTextToSelect, nodeTypeToSelect) Then
                            treeBuilt = True
                        Else
                            ' The prompt appears at most once per settings object. The tree is
                            ' shown while the message box is open and hidden again afterwards.
                            If Not Me.Settings.BuildPromptDisplayed Then
                                tree.Visible = True
                                MessageBox.Show("This information is not available until the application is built.", "Application Not Built", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
                                tree.Visible = False
                                Settings.BuildPromptDisplayed = True
                            End If
                            ' Dropping to depth 0 before the recursive call ensures the call takes
                            ' Case 0, so the recursion is one level deep. Its result becomes the
                            ' return value.
                            Me.Settings.MagnificationDepth = 0
                            treeBuilt = Me.PopulateTree(tree, Nothing, TelescopeShared.NodeTypes.Invalid)
                        End If
                End Select
            Finally

            End Try

            ' The previous node at this depth is restored only if it has no direct children
            ' (GetNodeCount(False) counts one level) and a node with its text still exists.
            ' Otherwise the first leaf is selected.
            If Not Me.Settings.IsTreeSelected Then
                Dim prevSelectedNode As TelescopeShared.TelescopeTreeNode = Me.Settings.GetPreviouslySelectedNodeAtThisLevel(Me.Settings.MagnificationDepth)

                If Not IsNothing(prevSelectedNode) AndAlso (prevSelectedNode.GetNodeCount(False) <= 0) AndAlso Me.IsNodePresentInTree(tree, prevSelectedNode) Then
                    Lense.SelectThisNode(tree.TopNode, prevSelectedNode.Text, "", TelescopeShared.NodeTypes.Invalid)
                    Settings.SetTreeSelection(prevSelectedNode)
                Else
                    Me.SelectFirstLeafNodeByVal(tree)
                End If
            End If
            Return treeBuilt
        End Function

        ''' <summary>
        ''' Presence is tested by text alone, searching from tree.TopNode, so any node with the same
        ''' text counts as present.
        ''' </summary>
        Private Function IsNodePresentInTree(ByVal tree As TreeView, ByVal node As TelescopeShared.TelescopeTreeNode) As Boolean
            Dim nodeToFind As TelescopeShared.TelescopeTreeNode = Lense.FindNodeByText(tree.TopNode, node.Text)
            If IsNothing(nodeToFind) Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Uses the stub description from the base lens.
        ''' </summary>
        Friend Overrides Sub ShowDescription(ByVal browser As AxSHDocVw.AxWebBrowser)
            Me.StubShowDescription(browser)
        End Sub


    End Class
End Namespace
