' A Windows Forms user control for the application wizard in which the user picks a database in a
' server tree, browses that database's tables, views and custom queries in an available tree, and
' moves entries into or out of a selected tree. Initialize fills the selected tree first, then
' builds the server tree, then loads the available tree for the chosen database. Picking another
' database reloads the available tree and stores the server and database in SessionState. Add and
' remove raise TablesSelectionChanging, which can be cancelled, before either tree changes. Leaf
' nodes carry DatabaseTable tags from one tree to the other, and three flags mute the selection
' handlers while the trees are rebuilt in code.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Definition
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Cdf.ComponentDefinitionTypes
Imports GalvaVik.Designer.Tbf
Imports GalvaVik.Tools
Imports BaseClasses.Configuration
Imports BaseClasses.Utils
Imports GalvaVik.DesignerUI

Namespace DesignerUI
''' <summary>
''' The user control holds three trees: treeServers for server and database choice,
''' tvAvailableTables and tvSelectedTables, which are multi-select trees. Each of the two table
''' trees has fixed root nodes named by the NodeType constants, and the table entries sit one level
''' below those roots.
''' </summary>
Friend Class DatabaseTableSelection
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' The add path raises this event with the tables about to be added. The remove path raises it
    ''' with Action set to Remove, and it is skipped when shouldThrowEvent is False. If a handler
    ''' sets Cancel, neither tree is changed. On add, the tables actually added are read back from
    ''' e.Tables after the event, so a handler can change that list.
    ''' </summary>
    Friend Event TablesSelectionChanging(ByVal sender As Object, ByVal e As TablesSelectionEventsArgs)

    ''' <summary>
    ''' The texts of the root nodes in both table trees. btnAdd_Click and btnRemove_Click also
    ''' compare a leaf's parent text with these constants to learn its category, so a changed value
    ''' changes both the label and the matching.
    ''' </summary>
    Friend Const NodeTypeTables As String = "Tables"
    Friend Const NodeTypeViews As String = "Views"
    Friend Const NodeTypeQueries As String = "Custom Queries"
    ''' <summary>
    ''' SessionState keys that remember the last chosen server display name and database name.
    ''' InitializeDatabaseList reads them to preselect a database, and SelectFirstDatabase and
    ''' treeServers_AfterSelect write them.
    ''' </summary>
    Friend Const SelectedServerKey As String = "APP_WIZARD_SERVER"
    Friend Const SelectedDatabaseKey As String = "APP_WIZARD_DATABASE"

    Private Property Connections() As DatabaseConnection()

    Private Property SchemaMgr() As SchemaManager

#Region "Variables"
    ''' <summary>
    ''' While True, treeServers_AfterSelect does not reload the available tree.
    ''' InitializeDatabaseList keeps it set and clears it only around its own explicit selection.
    ''' </summary>
    Private _ignoreTreeServerChange As Boolean = False
    ''' <summary>
    ''' While True, tvAvailableTables_BeforeSelect skips its select-all-children behaviour.
    ''' InitializeTablesList sets it during the rebuild.
    ''' </summary>
    Private _ignoreAvailableTableChange As Boolean = False
    ''' <summary>
    ''' Set during each Initialize* rebuild so that every selection handler returns at once. It is
    ''' reset in Finally blocks, so an early Return or an exception cannot leave it stuck.
    ''' </summary>
    Private _initializing As Boolean = False
    ''' <summary>
    ''' The last node that btnAdd_Click took from the available Custom Queries root. When the
    ''' selected tree becomes empty, the remove paths put it back into the available tree and then
    ''' clear it.
    ''' </summary>
    Private _SelectedQueryNode As TreeNode = Nothing
    Friend Property InsidePanelWizard As Boolean

    '100000451
    Friend Property ExpandCustomQuery As Boolean = False

    ''' <summary>
    ''' When True, no Custom Queries root exists in either tree, query items from the database are
    ''' skipped, and virtual tables are filed under Tables in the selected tree.
    ''' </summary>
    Friend Property HideCustomQueryNode As Boolean = False

    ''' <summary>
    ''' In EditAppliction mode, DefaultConnection searches the configured connections first, and
    ''' btnAdd_Click treats tables that are already linked in the schema as taken.
    ''' </summary>
    Friend Property IsEditMode As AppWizard.EditMode = AppWizard.EditMode.EditAppliction

    ''' <summary>
    ''' Cleared only by RemoveSelectedTablesFromSelectedTablesList, so that btnRemove_Click can run
    ''' without raising TablesSelectionChanging.
    ''' </summary>
    Private shouldThrowEvent As Boolean = True

#End Region

    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        InsidePanelWizard = False

    End Sub

    ' <summary>
    '   Initializes the control with the given list of connections,
    '   schema manager and selected tables.
    ' </summary>
    ' <param name="connections">available database connections.</param>
    ' <param name="schemaMgr">schema manager.</param>
    Friend Sub Initialize( _
        ByVal connections() As DatabaseConnection, _
        ByVal schemaMgr As SchemaManager, _
        ByVal selectedTables() As DatabaseTable, _
        ByVal expandCustomQry As Boolean, Optional ByVal hideCustomQueryNode As Boolean = False _
        )
        ' schemaMgr is not checked here, but SchemaMgr is used later on the add and remove paths.
        If connections Is Nothing Then
            Throw New ArgumentNullException("connections")
        End If

        If selectedTables Is Nothing Then
            Throw New ArgumentNullException("selectedTables")
        End If

        Me.Connections = connections
        Me.SchemaMgr = schemaMgr
        Me.ExpandCustomQuery = expandCustomQry
        Me.lblDatabases.Text = "&Database:"

        Me.HideCustomQueryNode = hideCustomQueryNode


        ' The order matters. InitializeTablesList leaves out names that are already in the
        ' selected tree, and it reads SelectedDatabaseConnection, which needs treeServers to be
        ' filled. InitializeDatabaseList runs with _initializing set, so its selection does not
        ' trigger a reload, which is why the tables list is loaded explicitly afterwards.
        Call InitializeSelectedTablesList(selectedTables)
        Call InitializeDatabaseList()
        Call InitializeTablesList()

    End Sub

    ' <summary>
    ' Initializes the selected tables tree.
    ' </summary>
    Private Sub InitializeSelectedTablesList(ByVal selectedTables() As DatabaseTable)
        Try
            _initializing = True
            tvSelectedTables.SuspendLayout()
            tvSelectedTables.Nodes.Clear()

            Dim table As DatabaseTable
            Dim conn As DatabaseConnection

            Dim nodeTables, nodeViews, nodeCustomQueries, selectedTableNode As TreeNode

            ' The roots are created before any table is placed, because AddToSelectedTree finds
            ' its category root by text and returns Nothing when that root is missing.
            nodeTables = AddNode(tvSelectedTables.Nodes, NodeTypeTables)
            nodeViews = AddNode(tvSelectedTables.Nodes, NodeTypeViews)

            If Me.HideCustomQueryNode = False Then
                nodeCustomQueries = AddNode(tvSelectedTables.Nodes, NodeTypeQueries)
            End If


            tvSelectedTables.ExpandAll()

            ' A table is kept only when its DatabaseServer matches the server of some connection,
            ' ignoring case. Tables from other servers are dropped silently. AddToSelectedTree
            ' returns Nothing for a text that is already present, so duplicate inputs produce a
            ' single node.
            For Each table In selectedTables
                For Each conn In Connections
                    If (StringUtils.InvariantUCase(table.DatabaseServer).Equals( _
                        StringUtils.InvariantUCase(conn.DatabaseServer))) Then
                        selectedTableNode = _
                            AddToSelectedTree(table, table.Type = Designer.Definition.TABLETYPES.VIRTUAL)
                        Exit For
                    End If
                Next
            Next
            ' When no leaf was added, the first root is selected so the tree still has a current
            ' node.
            If (IsNothing(tvSelectedTables.SelectedNode) And tvSelectedTables.Nodes.Count > 0) Then
                tvSelectedTables.SelectedNode = tvSelectedTables.Nodes(0)
            End If
        Finally
            _initializing = False
            tvSelectedTables.ResumeLayout()
        End Try
    End Sub

    ' <summary>
    '   Initializes all available tables in the tvAvailableTables
    '   tree view.
    ' </summary>
    Private Sub InitializeTablesList()
        Dim databaseSelectedConn As DatabaseConnection
        Dim errMsg As String
        Dim nodeCustomQueries, nodeCustomQuerySelected As TreeNode
        Dim tables() As TableItem
        Dim nodeTables, nodeViews, selectedNode As TreeNode
        Dim table As TableItem
        Dim availableSelectedTables As ArrayList
        Dim generalizedSelectedTablesMap As Hashtable
        Dim selectedTableNodeToFind, selectedTableKey, targetTableKey As String
        Dim foundObj, foundViewObj As TreeNode
        Dim selectedTableTreeNode As TreeNode

        Try
            ' Both flags stay set for the whole rebuild, so the programmatic selections below do
            ' not run the BeforeSelect multi-select logic.
            _initializing = True
            _ignoreAvailableTableChange = True
            tvAvailableTables.SuspendLayout()
            tvAvailableTables.Nodes.Clear()
            nodeTables = AddNode(tvAvailableTables.Nodes, NodeTypeTables)
            nodeViews = AddNode(tvAvailableTables.Nodes, NodeTypeViews)
            If Me.HideCustomQueryNode = False Then
                nodeCustomQueries = AddNode(tvAvailableTables.Nodes, NodeTypeQueries)
            End If


            tvAvailableTables.ExpandAll()

            ' With no resolvable connection, for example when only a server node is selected in
            ' the multi-connection tree, the tree is left with its empty roots. The Finally block
            ' still restores the flags and the layout.
            databaseSelectedConn = SelectedDatabaseConnection
            If (databaseSelectedConn Is Nothing) Then
                Return
            End If

            errMsg = ""
            ' A failed connection or permission check shows its message and leaves the available
            ' tree empty. No exception reaches the caller.
            If Not SchemaLookup.VerifyConnection(databaseSelectedConn, errMsg, False, False) Then
                WizardUtils.ShowError(Me.Parent, "Application Wizard", errMsg)
                Return
            ElseIf Not SchemaLookup.VerifyUserPermission(databaseSelectedConn, errMsg) Then
                WizardUtils.ShowError(Me.Parent, "Application Wizard", errMsg)
                Return
            End If

            tables = AppWizardUtils.GetTables(databaseSelectedConn, True)
            If Not (tables Is Nothing) Then
                ' The set of uppercased texts of every leaf in the selected tree. Those texts have
                ' the same shape as the keys built below, so a table that is already selected is
                ' not offered again.
                generalizedSelectedTablesMap = New Hashtable(100, 0.75F)

                For Each selectedNode In tvSelectedTables.Nodes
                    For Each selectedTableTreeNode In selectedNode.Nodes
                        If Not generalizedSelectedTablesMap.ContainsKey(StringUtils.InvariantUCase(selectedTableTreeNode.Text)) _
                            AndAlso Not generalizedSelectedTablesMap.Contains(StringUtils.InvariantUCase(selectedTableTreeNode.Text)) Then
                            generalizedSelectedTablesMap.Add(StringUtils.InvariantUCase(selectedTableTreeNode.Text), "")
                        End If
                    Next
                Next

                availableSelectedTables = New ArrayList(50)
                For Each table In tables
                    ' The key is built the same way AddToSelectedTree builds node text. For
                    ' example, database Sales and display text dbo.Orders give SALES.DBO.ORDERS.
                    ' With two connections on a non-generic, non-ODBC server whose display name is
                    ' Srv1, the key is SRV1.SALES.DBO.ORDERS.
                    targetTableKey = TableNamingManager.GetSchemaAndTableDisplayText(table.Name, True)
                    selectedTableNodeToFind = databaseSelectedConn.DatabaseName + "." + targetTableKey
                    If Connections.Length > 1 AndAlso databaseSelectedConn.TypeOfServer <> DatabaseConnection.ServerType.Generic_Provider_Connection AndAlso databaseSelectedConn.TypeOfServer <> DatabaseConnection.ServerType.ODBC_Provider_Connection Then
                        ' With several connections and a server type other than generic or ODBC
                        ' provider, the server display name is put in front of the key as well.
                        selectedTableNodeToFind = databaseSelectedConn.DatabaseServerDisplayName + "." + selectedTableNodeToFind
                    End If

                    selectedTableKey = StringUtils.InvariantUCase(selectedTableNodeToFind)
                    If Not generalizedSelectedTablesMap.ContainsKey(selectedTableKey) Then
                        selectedTableTreeNode = Nothing


                        ' Tables take precedence over views, and views take precedence over
                        ' queries. A table removes any view or query with the same display text. A
                        ' view is added only when no table has that text and removes a matching
                        ' query. A query is added only when neither exists. As a result, each text
                        ' ends under at most one root, whatever order GetTables returns.
                        If table.TableType = TableItem.TableTypeEnum.Table Then
                            foundViewObj = FindNode(nodeViews.Nodes, targetTableKey)
                            If Not foundViewObj Is Nothing Then
                                nodeViews.Nodes.Remove(foundViewObj)
                            End If
                            If Not Me.HideCustomQueryNode Then
                                foundObj = FindNode(nodeCustomQueries.Nodes, targetTableKey)
                                If Not foundObj Is Nothing Then
                                    nodeCustomQueries.Nodes.Remove(foundObj)
                                End If
                            End If

                            ' The tag uses table.Name as both the table name and the alias. That
                            ' tag is what later moves into the selected tree and into the event
                            ' arguments.
                            selectedTableTreeNode = AddNode(nodeTables.Nodes, targetTableKey)
                            selectedTableTreeNode.Tag = New DatabaseTable(databaseSelectedConn.DatabaseServer, _
                                databaseSelectedConn.DatabaseServerDisplayName, _
                                databaseSelectedConn.DatabaseName, table.Name, table.Name, Designer.Definition.TABLETYPES.GENERIC)
                        ElseIf table.TableType = TableItem.TableTypeEnum.View Then
                            foundObj = FindNode(nodeTables.Nodes, targetTableKey)
                            If foundObj Is Nothing Then
                                selectedTableTreeNode = AddNode(nodeViews.Nodes, targetTableKey)
                                selectedTableTreeNode.Tag = New DatabaseTable(databaseSelectedConn.DatabaseServer, _
                                    databaseSelectedConn.DatabaseServerDisplayName, _
                                    databaseSelectedConn.DatabaseName, table.Name, table.Name, Designer.Definition.TABLETYPES.VIEW)
                            End If

                            If Not Me.HideCustomQueryNode Then
                                foundObj = FindNode(nodeCustomQueries.Nodes, targetTableKey)

                                If Not foundObj Is Nothing Then
                                    nodeCustomQueries.Nodes.Remove(foundObj)
                                End If
                            End If

                        ElseIf (table.TableType = TableItem.TableTypeEnum.Query) Then
                            If Not Me.HideCustomQueryNode Then
                                foundObj = FindNode(nodeTables.Nodes, targetTableKey)
                                If foundObj Is Nothing Then
                                    foundViewObj = FindNode(nodeViews.Nodes, targetTableKey)

                                    If foundViewObj Is Nothing Then
                                        selectedTableTreeNode = AddNode(nodeCustomQueries.Nodes, targetTableKey)
                                        selectedTableTreeNode.Tag = New DatabaseTable(databaseSelectedConn.DatabaseServer, _
                                            databaseSelectedConn.DatabaseServerDisplayName, _
                                            databaseSelectedConn.DatabaseName, table.Name, table.Name, Designer.Definition.TABLETYPES.VIRTUAL)
                                    End If
                                End If
                            End If
                        End If

                        ' Only the first newly added Table becomes the initial selection. While
                        ' _initializing is True, the BeforeSelect handler returns early whatever
                        ' the state of the ignore flag.
                        If (table.TableType = TableItem.TableTypeEnum.Table) _
                            AndAlso (IsNothing(tvAvailableTables.SelectedNode)) _
                            AndAlso Not IsNothing(selectedTableTreeNode) Then
                            ' By default, select the first table if one exists. 
                            _ignoreAvailableTableChange = False
                            tvAvailableTables.SelectedNode = selectedTableTreeNode
                            _ignoreAvailableTableChange = True ' Do not callback to handle the selection change.
                        End If
                        ' Focus is set once per table, so the last table processed decides whether
                        ' focus ends on the available tree or on the database label.
                        tvAvailableTables.Focus()
                    Else
                        Me.lblDatabases.Focus()
                    End If

                Next

            End If

            nodeTables.Expand()

            If (IsNothing(tvSelectedTables.SelectedNode) And tvSelectedTables.Nodes.Count > 0) Then
                _ignoreAvailableTableChange = False
                tvSelectedTables.SelectedNode = tvSelectedTables.Nodes(0)
                _ignoreAvailableTableChange = True
            End If

            ' A Custom Queries root is dropped from both trees only when both are empty. It is
            ' created again on the next rebuild, and until then AddToSelectedTree falls through to
            ' Nothing for query items.
            nodeCustomQueries = FindNode(tvAvailableTables.Nodes, NodeTypeQueries)
            nodeCustomQuerySelected = FindNode(tvSelectedTables.Nodes, NodeTypeQueries)
            If nodeCustomQueries Is Nothing OrElse nodeCustomQueries.Nodes.Count = 0 Then

                If nodeCustomQuerySelected Is Nothing OrElse nodeCustomQuerySelected.Nodes.Count = 0 Then
                    If Not (nodeCustomQueries Is Nothing) Then
                        nodeCustomQueries.Remove()
                    End If

                    If Not (nodeCustomQuerySelected Is Nothing) Then
                        nodeCustomQuerySelected.Remove()
                    End If
                End If
            End If

        Finally
            ' Both flags are cleared on every exit, including the early returns after failed
            ' connection checks.
            _initializing = False
            _ignoreAvailableTableChange = False
            tvAvailableTables.ResumeLayout()
        End Try

    End Sub

    ' <summary>
    '   Initialize Databases list with available databases.
    ' </summary>
    Private Sub InitializeDatabaseList()

        Try
            Dim conn As DatabaseConnection
            Dim selectedTableServer, selectedTableDatabase As String
            Dim generalizedDatabases() As DatabaseConnection

            Dim selected As Boolean
            Dim serverNode As TreeNode
            Dim dbNode As TreeNode

            Try
                _initializing = True
                treeServers.SuspendLayout()
                tvAvailableTables.SuspendLayout()

                ' The flag is kept True for the whole build, except around the one intended
                ' selection.
                _ignoreTreeServerChange = True
                ' A missing session entry gives an empty string in VB string comparison, so the
                ' test below treats "never chosen" and "empty" alike.
                selectedTableServer = CStr(GalvaVik.Designer.SessionState.Item(SelectedServerKey))
                selectedTableDatabase = CStr(GalvaVik.Designer.SessionState.Item(SelectedDatabaseKey))

                treeServers.Nodes.Clear()
                ' With no remembered database, the database of the first connection whose display
                ' name matches the remembered server is used instead.
                If selectedTableDatabase = "" Then

                    For Each conn In Connections
                        If StringUtils.InvariantUCase(conn.DatabaseServerDisplayName) = StringUtils.InvariantUCase(selectedTableServer) Then
                            selectedTableDatabase = conn.DatabaseName
                            Exit For
                        End If
                    Next
                End If
                For Each conn In Connections
                    selected = False
                    serverNode = Nothing
                    ' With several connections the tree has two levels, server and then database.
                    ' With one connection the databases sit at the root.
                    ' SelectedDatabaseConnection and SelectFirstDatabase depend on this shape.
                    If Connections.Length > 1 Then
                        serverNode = AddNode(treeServers.Nodes, conn.DatabaseServerDisplayName)
                        If StringUtils.InvariantUCase(conn.DatabaseServerDisplayName).Equals(StringUtils.InvariantUCase(selectedTableServer)) Then
                            serverNode.Expand()
                            selected = True
                        End If
                    Else
                        selected = True
                    End If

                    generalizedDatabases = AppWizardUtils.GetDatabaseList(conn, False)

                    If Not serverNode Is Nothing Then
                        dbNode = AddNode(serverNode.Nodes, conn.DatabaseName)
                    Else
                        dbNode = AddNode(treeServers.Nodes, conn.DatabaseName)
                    End If

                    ' The first database node that qualifies wins. It must belong to the
                    ' remembered server (or the only connection), and either no database is
                    ' remembered or its name matches ignoring case. For example, with remembered
                    ' Srv1 and Sales, the Sales node under Srv1 is selected.
                    If selected AndAlso IsNothing(treeServers.SelectedNode) AndAlso (selectedTableDatabase = "" Or StringUtils.InvariantUCase(conn.DatabaseName).Equals(StringUtils.InvariantUCase(selectedTableDatabase))) Then
                        _ignoreTreeServerChange = False
                        treeServers.SelectedNode = dbNode
                        _ignoreTreeServerChange = True
                    End If

                Next

                ' A fallback for when no node matched the remembered choice.
                SelectFirstDatabase()
            Catch ex As Exception
                Throw ex
            End Try

        Finally
            ' The flags are restored even if building the database list throws.
            _initializing = False
            _ignoreTreeServerChange = False
            tvAvailableTables.ResumeLayout()
            treeServers.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' A unique table name is first turned into its schema and table display text. An existing
    ''' child with exactly the same text (case-sensitive) is returned instead of adding a duplicate.
    ''' </summary>
    Friend Shared Function AddNode(ByRef nodeList As TreeNodeCollection, ByVal nodeText As String) As TreeNode
        Dim newNode As TreeNode
        If (TableNamingManager.IsTableUniqueName(nodeText)) Then
            nodeText = TableNamingManager.GetSchemaAndTableDisplayText(nodeText, True)
        End If

        newNode = FindNode(nodeList, nodeText)
        If IsNothing(newNode) Then
            newNode = New TreeNode(nodeText)
            nodeList.Add(newNode)
        End If
        Return newNode
    End Function

    ' <summary>
    '   Select the first server in the treeServers tree.
    ' </summary>
    Private Sub SelectFirstDatabase()
        ' Nothing is done when a database is already selected, except the final root fallback
        ' below. The walk selects the child of the first server node whose text equals a
        ' connection's DatabaseName, and it remembers the first child seen as a fallback. These
        ' comparisons are case-sensitive.
        If (treeServers.SelectedNode Is Nothing) Then
            Dim serverNode, firstFound As TreeNode
            Dim conn As DatabaseConnection

            firstFound = Nothing
            If IsNothing(treeServers.Nodes) Then
                Return
            End If

            For Each serverNode In treeServers.Nodes
                If Not (IsNothing(treeServers.SelectedNode)) Then
                    Exit For
                End If

                If IsNothing(Connections) Then
                    Exit For
                End If

                Dim child As TreeNode
                For Each conn In Connections

                    ' In the two-level tree, only the server node whose text equals this
                    ' connection's display name is searched. The Exit For stops after that server,
                    ' whether or not a database matched.
                    If Connections.Length > 1 Then
                        If Not conn.DatabaseServerDisplayName = serverNode.Text Then
                            Continue For
                        End If
                        For Each child In serverNode.Nodes
                            If IsNothing(firstFound) Then
                                firstFound = child
                            End If

                            If (conn.DatabaseName = child.Text) Then
                                treeServers.SelectedNode = child
                                Exit For
                            End If
                        Next

                        Exit For
                    Else
                        ' In the one-level tree, the root nodes are the databases themselves.
                        If IsNothing(firstFound) Then
                            firstFound = serverNode
                        End If

                        If (conn.DatabaseName = serverNode.Text) Then
                            treeServers.SelectedNode = serverNode
                            Exit For
                        End If
                    End If
                Next
            Next

            If IsNothing(treeServers.SelectedNode) Then
                treeServers.SelectedNode = firstFound
            End If

            If Not IsNothing(treeServers.SelectedNode) Then
                treeServers.SelectedNode.Expand()
            End If

            ' The resolved choice is saved so that the next instance of the control preselects it.
            If Not Me.SelectedDatabaseConnection Is Nothing Then
                GalvaVik.Designer.SessionState.Item(SelectedServerKey) = Me.SelectedDatabaseConnection.DatabaseServerDisplayName
                GalvaVik.Designer.SessionState.Item(SelectedDatabaseKey) = Me.SelectedDatabaseConnection.DatabaseName
            End If
        End If

        ' A last resort for the case where nothing was selected above.
        If (IsNothing(treeServers.SelectedNode) And treeServers.Nodes.Count > 0) Then
            treeServers.SelectedNode = treeServers.Nodes(0)
        End If

    End Sub

    ' <summary>
    '   Reset selected server database can include system
    '   databases.
    ' </summary>
    ' <remarks>
    '   Calls InitializeDatabaseList()
    ' </remarks>
    Private Sub cbxShowSystemDbs_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxShowSystemDbs.CheckedChanged
        Try
            ' The list is rebuilt from Connections and the session keys. Exceptions are shown
            ' instead of being propagated.
            InitializeDatabaseList()
        Catch ex As Exception
            WizardUtils.ShowError(Me.Parent, "Application Wizard", ex.Message)
        End Try
    End Sub

    ' <summary>
    '   For the selected database in the treeview, returns
    '   its corresponding DatabaseConnection object.
    ' </summary>
    ' <returns>DatabaseConnection object.</returns>
    Friend ReadOnly Property SelectedDatabaseConnection() As DatabaseConnection
        Get
            ' A new DatabaseConnection is built by DefaultConnection on each call, so callers in a
            ' loop get separate objects. With zero connections the result is Nothing.
            Dim selectedConnection As DatabaseConnection = Nothing
            Dim dbServerDisplayName As String
            Dim databaseName As String

            If Connections.Length > 1 Then

                ' In the two-level tree a server node has no parent. Selecting a server rather
                ' than a database therefore yields Nothing.
                If (treeServers.SelectedNode Is Nothing) OrElse (treeServers.SelectedNode.Parent Is Nothing) Then
                    Return Nothing
                End If

                dbServerDisplayName = treeServers.SelectedNode.Parent.Text
                databaseName = treeServers.SelectedNode.Text

                selectedConnection = Me.DefaultConnection(dbServerDisplayName, databaseName)
            ElseIf Connections.Length = 1 AndAlso Not (treeServers.SelectedNode Is Nothing) Then

                Dim database As String = treeServers.SelectedNode.Text
                selectedConnection = Me.DefaultConnection(Connections(0).DatabaseServerDisplayName, database)
            End If
            ' Return the selected databases' corresponding DatabaseConnection object.
            Return selectedConnection
        End Get
    End Property

    ' <summary>
    '   Add table to selectedTables tree view.
    ' </summary>
    Private Sub tvAvailableTables_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvAvailableTables.DoubleClick
        ' Root nodes have no parent and are ignored. The add runs only when the Add button is
        ' enabled, as it would for a click.
        If Not IsNothing(tvAvailableTables.SelectedNode) AndAlso Not IsNothing(tvAvailableTables.SelectedNode.Parent) AndAlso btnAdd.Enabled Then
            btnAdd_Click(Nothing, Nothing)
        End If
    End Sub

    Private Function MultipleDatabaseSupported() As Boolean
        ' The checks apply only when multiple databases are not supported. The result is False
        ' (with a feature message, except when no connection is selected) when the add would mix
        ' databases. With selected tables it is allowed if every selected table is on the chosen
        ' server and database, or if at least one is and the chosen one is the first configured
        ' connection or none is configured. With no selected tables it is denied only when a first
        ' configured connection exists and differs from the chosen one.
        If Not WizardUtils.IsMultipleDatabaseSupported() Then
            Dim selectedDBConnection As DatabaseConnection = Me.SelectedDatabaseConnection
            If selectedDBConnection Is Nothing Then
                Return False
            End If
            Dim FoundSameDB As Boolean
            Dim selectedTables() As DatabaseTable
            Dim selectedTable As DatabaseTable
            Dim sTableName As String
            Dim sTableDatabaseServer As String
            selectedTables = Me.GetSelectedTables()
            FoundSameDB = False
            If selectedTables.Length > 0 Then
                For Each selectedTable In selectedTables
                    sTableDatabaseServer = selectedTable.DatabaseServer
                    sTableName = selectedTable.DatabaseName
                    If (StringUtils.InvariantUCase(selectedDBConnection.DatabaseName).Equals(StringUtils.InvariantUCase(sTableName)) AndAlso StringUtils.InvariantUCase(selectedDBConnection.DatabaseServer).Equals(StringUtils.InvariantUCase(sTableDatabaseServer))) Then
                        FoundSameDB = True
                        Exit For
                    End If
                Next
                ' For example, selected tables on Sales and HR, chosen Sales, first configured HR:
                ' the first pass finds Sales, this check clears the flag, and the all-match pass
                ' fails on the HR table, so the add is denied.
                If FoundSameDB Then
                    Dim dbList As New DatabaseConnectionList
                    If dbList.GetArrayList.Count > 0 Then
                        Dim firstDB As DatabaseConnection = CType(dbList.GetArrayList(0), DatabaseConnection)
                        If Not StringUtils.InvariantUCase(selectedDBConnection.DatabaseName).Equals(StringUtils.InvariantUCase(firstDB.DatabaseName)) OrElse Not StringUtils.InvariantUCase(selectedDBConnection.DatabaseServer).Equals(StringUtils.InvariantUCase(firstDB.DatabaseServer)) Then
                            FoundSameDB = False
                        End If
                    End If
                End If
                If Not FoundSameDB Then
                    FoundSameDB = True
                    Dim sName, sServer As String
                    For Each selectedTable In selectedTables
                        sServer = selectedTable.DatabaseServer
                        sName = selectedTable.DatabaseName
                        If (Not StringUtils.InvariantUCase(selectedDBConnection.DatabaseName).Equals(StringUtils.InvariantUCase(sName)) OrElse Not StringUtils.InvariantUCase(selectedDBConnection.DatabaseServer).Equals(StringUtils.InvariantUCase(sServer))) Then
                            FoundSameDB = False
                            Exit For
                        End If
                    Next
                End If
                If Not FoundSameDB Then
                    LicenseManager.ShowFeatureMessage(LicenseFeatures.Features.MultipleDB)
                    Return False
                End If
            Else
                Dim foundDB As Boolean = False
                Dim dbList As New DatabaseConnectionList
                If dbList.GetArrayList.Count > 0 Then
                    Dim firstDB As DatabaseConnection = CType(dbList.GetArrayList(0), DatabaseConnection)
                    If Not StringUtils.InvariantUCase(selectedDBConnection.DatabaseName).Equals(StringUtils.InvariantUCase(firstDB.DatabaseName)) OrElse Not StringUtils.InvariantUCase(selectedDBConnection.DatabaseServer).Equals(StringUtils.InvariantUCase(firstDB.DatabaseServer)) Then
                        foundDB = True
                    End If
                End If
                If foundDB Then
                    LicenseManager.ShowFeatureMessage(LicenseFeatures.Features.MultipleDB)
                    Return False
                End If
            End If
        End If
        Return True
    End Function

    Friend Function AddToSelectedTree(ByVal table As DatabaseTable, ByVal isVirtual As Boolean) As TreeNode
        Dim treeNode As TreeNode
        ' Views go under Views. Virtual tables go under Custom Queries unless that root is hidden,
        ' in which case they go under Tables. Everything else goes under Tables.
        Dim nodeText As String = NodeTypeTables
        If table.Type = Designer.Definition.TABLETYPES.VIEW Then
            nodeText = NodeTypeViews
        ElseIf table.Type = Designer.Definition.TABLETYPES.VIRTUAL Then
            If Not Me.HideCustomQueryNode Then
                nodeText = NodeTypeQueries
            End If
        End If
        treeNode = FindParentNode(tvSelectedTables, nodeText)
        ' Nothing is added and Nothing is returned when the category root is missing, for example
        ' after InitializeTablesList removed an empty Custom Queries root.
        If Not treeNode Is Nothing Then
            Dim needPrefix As Boolean = False
            Dim newNode, childTreeNode As TreeNode
            Dim conn As DatabaseConnection
            Dim index As Integer
            ' The node text is the database plus the alias display text, and a custom query uses
            ' its TableName instead. It must match the keys in InitializeTablesList, or tables
            ' already selected would reappear as available.
            Dim nodeTextFound As String = table.DatabaseName & "." & TableNamingManager.GetSchemaAndTableDisplayText(table.TableAlias, True)
            conn = Connections(0) 'default value
            If table.Type = Designer.Definition.TABLETYPES.VIRTUAL AndAlso Not Me.HideCustomQueryNode Then
                Dim queryName As String = TableNamingManager.GetSchemaAndTableDisplayText(table.TableName, True)
                ' if custom query
                nodeTextFound = table.DatabaseName & "." & queryName
            End If
            ' With several connections, a server prefix is added unless the connection is a
            ' generic or ODBC provider. Connections(0) is used when only one exists.
            If Connections.Length > 1 Then
                For Each conn In Connections
                    If (conn.DatabaseServerDisplayName = table.DatabaseServerDisplayName) Then
                        Exit For
                    End If
                Next
                Select Case conn.TypeOfServer
                    Case DatabaseConnection.ServerType.Generic_Provider_Connection, DatabaseConnection.ServerType.ODBC_Provider_Connection
                    Case Else
                        needPrefix = True
                End Select
            End If
            Dim linkedOrUnlinkedTable As XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(table.TableName, conn)
            ' When a schema definition exists whose alias equals this table's alias, the real
            ' table name is shown rather than the alias. Virtual tables keep their query name.
            If Not IsNothing(linkedOrUnlinkedTable) AndAlso linkedOrUnlinkedTable.TableAliasName = table.TableAlias AndAlso Not isVirtual Then
                Dim tablename As String = TableNamingManager.GetSchemaAndTableDisplayText(linkedOrUnlinkedTable.TableName, True)
                nodeTextFound = table.DatabaseName & "." & tablename
            End If
            If needPrefix Then
                nodeTextFound = conn.DatabaseServerDisplayName & "." & nodeTextFound
            End If
            index = 0
            ' Siblings stay sorted case-insensitively. The new node goes before the first child
            ' that sorts after it. For example, with SALES.DBO.A and SALES.DBO.C present,
            ' Sales.dbo.B lands at index 1. An equal text returns Nothing, so nothing is
            ' duplicated.
            For Each childTreeNode In treeNode.Nodes
                If StringUtils.InvariantUCase(childTreeNode.Text).CompareTo(StringUtils.InvariantUCase(nodeTextFound)) = 1 Then
                    Exit For
                ElseIf StringUtils.InvariantUCase(childTreeNode.Text).CompareTo(StringUtils.InvariantUCase(nodeTextFound)) = 0 Then
                    Return Nothing
                Else
                    index = index + 1
                End If
            Next
            newNode = InsertNode(treeNode.Nodes, index, nodeTextFound)
            newNode.Tag = table
            If Not treeNode.IsExpanded Then
                treeNode.Toggle()
            End If
            ' The new node becomes the selection. Callers such as btnAdd_Click set it again
            ' themselves.
            tvSelectedTables.SelectedNode = newNode
            Return newNode
        End If
        Return Nothing
    End Function

    Friend Function GetSelectedTableInSelectedTree() As DatabaseTable
        ' Root nodes carry no Tag, so a selected root gives Nothing.
        If Not tvSelectedTables.SelectedNode Is Nothing AndAlso Not tvSelectedTables.SelectedNode.Tag Is Nothing Then
            Return (CType(tvSelectedTables.SelectedNode.Tag, DatabaseTable))
        End If
        Return Nothing
    End Function

    Friend Function DeleteSelectedTableInSelectedTree() As DatabaseTable
        ' Only a tagged leaf is removed. Removing the last leaf restores the remembered query node
        ' to the available tree. The function returns Nothing in every case, so callers get only
        ' the side effect.
        If Not tvSelectedTables.SelectedNode Is Nothing AndAlso Not tvSelectedTables.SelectedNode.Tag Is Nothing Then
            Dim parentNode As TreeNode = Nothing
            parentNode = tvSelectedTables.SelectedNode
            tvSelectedTables.SelectedNode.Remove()
            Dim selTables() As DatabaseTable = Me.GetSelectedTables()
            If selTables.Length = 0 AndAlso Not Me._SelectedQueryNode Is Nothing AndAlso Not Me.HideCustomQueryNode Then
                'This is a dirty hack and inefficient way to make it work. Something is going on with the regeneration of the selected nodes after deletion when the last
                'query is removed. Or something the undo does to regenerate the nodes.
                Me.AddToAvailableTree(Me._SelectedQueryNode, NodeTypeQueries)
                Me._SelectedQueryNode = Nothing
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Only the top-level nodes are checked, with an exact case-sensitive text match. The first
    ''' match wins.
    ''' </summary>
    Friend Shared Function FindParentNode(ByVal t As GalvaVik.CSharpUtilities.CustomControls.MultiSelectTreeView, ByVal type As String) As TreeNode
        Dim root As TreeNode
        Dim foundObj As TreeNode = Nothing
        For Each root In t.Nodes
            If root.Text = type Then
                foundObj = root
                Exit For
            End If
        Next
        If Not foundObj Is Nothing Then
            Return foundObj
        End If
        Return Nothing
    End Function

    ' <summary>
    '   Click event for the Add Button. Move tables from the
    '   Available Tables list to the Selected Tables tree.
    ' </summary>
    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Try
            Dim errorList As ArrayList
            Dim selectedConn As DatabaseConnection
            Dim selectedTable As DatabaseTable
            Dim generalizedSelectedTables As Hashtable
            Dim available As ArrayList
            Dim linkedTableKey, selectedTableKey As String

            available = New ArrayList(100)
            ' The licence check comes first, so a denied add shows only the feature message.
            If Not MultipleDatabaseSupported() Then
                Return
            End If

            selectedConn = Me.SelectedDatabaseConnection
            If (selectedConn Is Nothing) Then
                WizardUtils.ShowInfo(Me.Parent, "Add Tables", "Failed to add selected tables because there are no valid connections.")
                Return
            ElseIf Not TableSchemaManager.IsValidDatabaseName(selectedConn.DatabaseName) Then
                WizardUtils.ShowError(Me.Parent, "Application Wizard", "Tables cannot be added to the application because the database name includes special characters that are not supported.")
                Return
            End If


            ' A map from uppercased table name to a server-and-database key joined with a fixed
            ' marker. Only the first owner of each name is kept. Linked tables come first in edit
            ' mode and then the current selection, so a name that is already used from another
            ' database can be detected.
            generalizedSelectedTables = New Hashtable(100, 0.75F)

            If IsEditMode = AppWizard.EditMode.EditAppliction Then
                Dim linkedTable As XmlTableDefinition
                For Each linkedTable In Me.SchemaMgr.GetCurrentlyLinkedTableDefinitions(False)
                    linkedTableKey = StringUtils.InvariantUCase(linkedTable.TableName)
                    If Not generalizedSelectedTables.ContainsKey(linkedTableKey) Then
                        generalizedSelectedTables.Add(linkedTableKey, StringUtils.InvariantUCase(linkedTable.Connection.DatabaseServer & "<LANRODEX_UK>" & linkedTable.Connection.DatabaseName))
                    End If
                Next
            End If

            For Each selectedTable In GetSelectedTables()
                selectedTableKey = StringUtils.InvariantUCase(selectedTable.TableName)
                If Not generalizedSelectedTables.ContainsKey(selectedTableKey) Then
                    generalizedSelectedTables.Add(selectedTableKey, StringUtils.InvariantUCase(selectedTable.DatabaseServer & "<LANRODEX_UK>" & selectedTable.DatabaseName))
                End If
            Next

            errorList = New ArrayList
            Dim node As TreeNode
            ' Only leaves are checked. Processing stops once more than ten errors are collected,
            ' so at most eleven are reported.
            For Each node In tvAvailableTables.SelectedNodes
                If errorList.Count > 10 Then
                    Exit For
                End If
                If Not (node Is Nothing) AndAlso Not (node.Parent Is Nothing) Then
                    Dim nodeText As String = StringUtils.InvariantUCase(node.Text)
                    Dim key As String
                    Dim selectedTableString As String = ""
                    Dim isSelectedFromAnotherDB As Boolean = False
                    ' Names are compared by TableName. A name that is already owned by a different
                    ' server or database is an error, and the message names where it is included:
                    ' the selected tree is searched first, then the linked definitions.
                    If generalizedSelectedTables.ContainsKey(nodeText) Then
                        key = CStr(generalizedSelectedTables.Item(nodeText))
                        If Not key.Equals(StringUtils.InvariantUCase(selectedConn.DatabaseServer & "<LANRODEX_UK>" & selectedConn.DatabaseName)) Then
                            isSelectedFromAnotherDB = True
                            For Each selectedTable In GetSelectedTables()
                                If Not nodeText.Equals(StringUtils.InvariantUCase(selectedTable.TableName)) Then
                                    Continue For
                                End If
                                selectedTableString = selectedTable.DatabaseName & "." & selectedTable.TableName
                            Next
                            If selectedTableString = "" Then
                                For Each linkedTable As XmlTableDefinition In Me.SchemaMgr.GetCurrentlyLinkedTableDefinitions(False)
                                    If Not StringUtils.InvariantUCase(linkedTable.TableName).Equals(nodeText) Then
                                        Continue For
                                    End If
                                    selectedTableString = linkedTable.Connection.DatabaseName & "." & linkedTable.TableName
                                Next
                            End If
                        End If
                    End If
                    If Not isSelectedFromAnotherDB Then
                        Dim error_message As String = ""
                        If Not TableSchemaManager.IsValidTableName(node.Text, error_message) Then
                            errorList.Add(selectedConn.DatabaseName & "." & node.Text & " cannot be included " & error_message)
                        End If
                        ' The name is recorded so that two nodes of the same name in one selection
                        ' are checked against each other.
                        If Not generalizedSelectedTables.ContainsKey(nodeText) Then
                            generalizedSelectedTables.Add(nodeText, StringUtils.InvariantUCase(selectedConn.DatabaseServer & "<>" & selectedConn.DatabaseName))
                        End If
                    Else
                        errorList.Add(selectedConn.DatabaseName & "." & node.Text & " cannot be included because " & selectedTableString & " is already included in the application.")
                    End If
                End If


            Next

            ' The add is all or nothing. One invalid or conflicting entry blocks every entry in
            ' the selection.
            If errorList.Count > 0 Then
                ' If we have any errors, then show them and do not add any of the selected to the treeview.
                WizardUtils.ShowErrors(Me.Parent, "Application Wizard", errorList)
                Return
            End If

            'Fire event
            Dim eventArgs As New TablesSelectionEventsArgs
            For Each node In tvAvailableTables.SelectedNodes
                If Not (node Is Nothing) AndAlso Not (node.Parent Is Nothing) Then
                    Dim tableType As Designer.Definition.TABLETYPES = Designer.Definition.TABLETYPES.GENERIC
                    ' The category comes from the parent root's text. Only queries are remembered
                    ' in _SelectedQueryNode, and with several queries the last one wins.
                    If node.Parent.Text = NodeTypeViews Then
                        tableType = Designer.Definition.TABLETYPES.VIEW
                    ElseIf node.Parent.Text = NodeTypeQueries Then
                        tableType = Designer.Definition.TABLETYPES.VIRTUAL
                        Me._SelectedQueryNode = node
                    End If
                    eventArgs.Tables.Add(node.Tag)
                    If tableType = Designer.Definition.TABLETYPES.VIRTUAL Then
                        Me._SelectedQueryNode.Tag = node.Tag
                    End If
                    ' The nodes collected here are removed from the available tree only after the
                    ' event is accepted.
                    If Not available.Contains(node) Then
                        available.Add(node)
                    End If
                End If
            Next
            RaiseEvent TablesSelectionChanging(Me, eventArgs)
            If eventArgs.Cancel Then
                Return
            End If

            'Modify selected tree 

            For Each selectedTable In eventArgs.Tables()
                ' When ExpandCustomQuery is set, a selected query is not added itself. The tables
                ' and views it references through its aliases are added instead, and the alias
                ' that equals the query name is skipped. Their available nodes are queued for
                ' removal as well.
                If Not Me.ExpandCustomQuery Then
                    Dim addedNode As TreeNode = AddToSelectedTree(selectedTable, False)
                    tvSelectedTables.SelectedNode = addedNode
                Else
                    'if custom query - 100000451
                    If selectedTable.Type = Designer.Definition.TABLETYPES.VIRTUAL Then
                        Dim tableDef As XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(selectedTable.TableName, selectedConn)
                        Dim queryDef As QueryDefinition = TableDefinitionRoutines.GetQueryDefinitionFromXmlStr(tableDef.GetQueryDefinition)
                        Dim key As String
                        For Each key In queryDef.GetAllTableAliases().Keys
                            If StringUtils.InvariantLCase(key) <> StringUtils.InvariantLCase(tableDef.TableName) Then 'exclude query name. only process tables
                                Dim tableName As String = CStr(queryDef.GetAllTableAliases().Item(key))
                                Dim linkTable As XmlTableDefinition = ApplicationFunctions.GetTableDefinition(tableName, tableDef.ConnectionName, False)
                                ' The key becomes the alias and the mapped value the real table
                                ' name. The type comes from the linked definition and decides
                                ' whether Tables or Views is searched below.
                                Dim table As Designer.DatabaseTable = New DatabaseTable(tableDef.Connection.DatabaseServer, tableDef.Connection.DatabaseServerDisplayName, tableDef.Connection.DatabaseName, key, tableName, linkTable.Type)
                                Dim addedNode As TreeNode = AddToSelectedTree(table, False)
                                Dim availableTable As TreeNode
                                Dim availableNode As TreeNode
                                If table.Type = Designer.Definition.TABLETYPES.GENERIC Then
                                    availableNode = FindNode(tvAvailableTables.Nodes, NodeTypeTables)

                                Else
                                    availableNode = FindNode(tvAvailableTables.Nodes, NodeTypeViews)

                                End If
                                availableTable = FindNode(availableNode.Nodes, table.TableName)
                                If Not availableTable Is Nothing AndAlso Not available.Contains(availableTable) Then
                                    available.Add(availableTable)
                                End If
                                tvSelectedTables.SelectedNode = addedNode
                            End If
                        Next

                    Else
                        Dim addedNode As TreeNode = AddToSelectedTree(selectedTable, False)
                        tvSelectedTables.SelectedNode = addedNode
                    End If

                End If

            Next

            'Remove selected from available
            For Each availableNode As TreeNode In available

                ' Before each node is removed, the selection moves to a sibling so the available
                ' tree keeps a current item near the removed one.
                If Not IsNothing(availableNode.NextNode) Then
                    Me.tvAvailableTables.SelectedNode = availableNode.NextNode
                ElseIf Not IsNothing(availableNode.PrevNode) Then
                    Me.tvAvailableTables.SelectedNode = availableNode.PrevNode
                End If
                availableNode.Remove()
            Next

            tvAvailableTables.Focus()

        Catch ex As Exception
            ' Any exception in the add path is shown as an error, and whatever had already been
            ' changed in the trees stays as it is.
            WizardUtils.ShowError(Me.Parent, "Application Wizard", ex.Message)
        End Try

    End Sub

    ' <summary>
    '   Remove table from the selected tables tree.
    ' </summary>
    Private Sub tvSelectedTables_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvSelectedTables.DoubleClick
        ' As with the add double-click, root nodes are ignored and the button's enabled state is
        ' respected.
        If Not IsNothing(tvSelectedTables.SelectedNode) AndAlso Not IsNothing(tvSelectedTables.SelectedNode.Parent) AndAlso btnRemove.Enabled Then
            btnRemove_Click(Nothing, Nothing)
        End If
    End Sub

    'Click event for the Remove Button.
    Private Sub btnRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        Dim parentNodeText As String
        Dim selectedTreeNodes As ArrayList
        Dim selectedTreeNode As TreeNode
        Dim availableQueryNodes As ArrayList
        Dim availableQueryNode As TreeNode

        Dim availableNode, selectedQueryNode As TreeNode
        Dim connection As DatabaseConnection

        'remove tables for the single selected db.
        connection = Me.SelectedDatabaseConnection
        ' Without a resolvable connection nothing is removed. AddToAvailableTree needs this
        ' connection to decide which removed tables belong back in the available tree.
        If (connection Is Nothing) Then
            WizardUtils.ShowInfo(Me.Parent, "Remove Tables", "Failed to remove selected tables because there are no valid connections.")
            Return
        End If

        Dim selectedTables() As DatabaseTable = Me.GetSelectedTables()
        ' Any alias in the selection aborts the whole remove before the event is raised.
        If selectedTables.Length > 0 Then
            Dim selectedTable As TreeNode
            For Each selectedTable In Me.tvSelectedTables.SelectedNodes
                If Me.NodeIsAlias(selectedTable, connection) Then
                    System.Windows.Forms.MessageBox.Show(Me.Parent, "Your selection contains a table alias. To delete a table alias, press the Delete Alias button.", "Select A Table/View", System.Windows.Forms.MessageBoxButtons.OK)
                    Return
                End If
            Next
        End If

        'Fire event
        Dim availableTableNode As TreeNode
        Dim alreadyRemovedAvTables As ArrayList
        Dim alreadyRemovedAvTablesMap As Hashtable
        Dim foundDatabaseTable As DatabaseTable

        alreadyRemovedAvTables = New ArrayList(50)
        alreadyRemovedAvTablesMap = New Hashtable(50)
        Dim eventArgs As TablesSelectionEventsArgs = New TablesSelectionEventsArgs()
        eventArgs.Action = TablesSelectionEventsArgs.ChangeAction.Remove
        If (Me.shouldThrowEvent) Then 'Added to handle the dependencies caused by quick start. See QuickStartHelperCollection.Remove for more info.
            ' The event carries the tags of every selected leaf.
            For Each selectedTreeNode In Me.tvSelectedTables.SelectedNodes
                If Not (selectedTreeNode.Tag Is Nothing) Then
                    foundDatabaseTable = CType(selectedTreeNode.Tag, DatabaseTable)
                    eventArgs.Tables.Add(foundDatabaseTable)
                    If Not alreadyRemovedAvTablesMap.ContainsKey(SchemaManager.GetKey(foundDatabaseTable.DatabaseServer, foundDatabaseTable.DatabaseName, foundDatabaseTable.TableName)) Then
                        alreadyRemovedAvTables.Add(foundDatabaseTable)
                        alreadyRemovedAvTablesMap.Add(SchemaManager.GetKey(foundDatabaseTable.DatabaseServer, foundDatabaseTable.DatabaseName, foundDatabaseTable.TableAlias), "")
                    End If
                End If
            Next

            RaiseEvent TablesSelectionChanging(Me, eventArgs)
            If eventArgs.Cancel Then
                Return
            End If
        End If

        selectedTreeNodes = New ArrayList(50)
        ' The leaves are copied into a list first, because the loop below changes the tree's
        ' selection while it runs.
        For Each selectedTreeNode In Me.tvSelectedTables.SelectedNodes
            If Not selectedTreeNode.Tag Is Nothing Then
                selectedTreeNodes.Add(selectedTreeNode)
            End If

        Next

        'remove selected tables
        For Each selectedTreeNode In selectedTreeNodes
            If Not (selectedTreeNode Is Nothing) Then

                Try
                    'Remove selected from selected
                    If Not IsNothing(selectedTreeNode.NextNode) Then
                        Me.tvSelectedTables.SelectedNode = selectedTreeNode.NextNode
                    ElseIf Not IsNothing(selectedTreeNode.PrevNode) Then
                        Me.tvSelectedTables.SelectedNode = selectedTreeNode.PrevNode
                    End If

                    ' The parent text has to be read before Remove, because a removed node no
                    ' longer has a parent. The category decides which available root the node
                    ' returns to.
                    parentNodeText = selectedTreeNode.Parent.Text
                    selectedTreeNode.Remove()
                    ' The entry reappears in the available tree only if it belongs to the
                    ' currently selected database. Otherwise it just leaves the selected tree.
                    availableTableNode = AddToAvailableTree(selectedTreeNode, parentNodeText)

                    tvAvailableTables.SelectedNode = availableTableNode
                Catch
                End Try
            End If
        Next

        'at this point there will be no selected tables from the selected db and so put back all custom queries in the available tables
        selectedTables = Me.GetSelectedTables()
        If selectedTables.Length = 0 AndAlso Not Me._SelectedQueryNode Is Nothing AndAlso Not Me.HideCustomQueryNode Then
            'This is a dirty hack and inefficient way to make it work. Something is going on with the regeneration of the selected nodes after deletion when the last
            'query is removed.
            Me.AddToAvailableTree(Me._SelectedQueryNode, NodeTypeQueries)

            Me._SelectedQueryNode = Nothing
        End If

        ' Remove any custom queries that were added from a different database. You can only select from one database because of the database login. Also see btnAdd_Click for more reasoning
        ' for why I am doing this...its that same user interface dependency issue.
        availableQueryNodes = New ArrayList(5)
        Dim selectedQueries, availableQueries As TreeNode

        ' Query nodes in the selected tree without a linked definition, and available query nodes
        ' not linked for the current connection, are collected and removed together. No event is
        ' raised for these removals.
        selectedQueries = FindParentNode(Me.tvSelectedTables, NodeTypeQueries)
        If Not selectedQueries Is Nothing Then
            For Each selectedQueryNode In selectedQueries.Nodes
                foundDatabaseTable = CType(selectedQueryNode.Tag, DatabaseTable)
                If Me.SchemaMgr.GetCurrentlyLinkedTableDefinition(foundDatabaseTable.DatabaseServer, foundDatabaseTable.DatabaseName, foundDatabaseTable.TableName) Is Nothing Then
                    'This *is* a hack. Ideally we should not be selecting something that is not configured and then deselect it.
                    availableQueryNodes.Add(selectedQueryNode)
                End If
            Next

            availableQueries = FindParentNode(Me.tvAvailableTables, NodeTypeQueries)
            For Each availableQueryNode In availableQueries.Nodes
                Dim nodeTableName As String = availableQueryNode.Text
                Dim actualConnection As DatabaseConnection = Me.SelectedDatabaseConnection

                If Me.SchemaMgr.GetCurrentlyLinkedTableDefinition(actualConnection.DatabaseServer, actualConnection.DatabaseName, nodeTableName) Is Nothing Then
                    availableQueryNodes.Add(availableQueryNode)
                End If
            Next
        End If


        For Each availableNode In availableQueryNodes
            availableNode.Remove()
        Next
        tvSelectedTables.Focus()
    End Sub

    Friend Sub RemoveSelectedTablesFromSelectedTablesList()
        Try
            Me.shouldThrowEvent = False
            ' With the flag cleared, btnRemove_Click skips the event and the cancel check. The
            ' Finally block restores the flag even when the remove throws.
            btnRemove_Click(Nothing, Nothing)
        Catch ex As Exception
            'ignore
        Finally
            Me.shouldThrowEvent = True
        End Try


    End Sub

    Friend Function GetSelectedTables() As DatabaseTable()
        Dim objTreeNode, subTreeNode As TreeNode
        Dim list As New ArrayList(25)
        Dim table As DatabaseTable
        ' Leaves are read in tree order: Tables, Views, then Custom Queries, each sorted. With no
        ' leaves the result is an empty array, not Nothing.
        For Each objTreeNode In tvSelectedTables.Nodes
            For Each subTreeNode In objTreeNode.Nodes
                table = CType(subTreeNode.Tag, DatabaseTable)
                list.Add(table)
            Next
        Next
        Return CType(list.ToArray(GetType(DatabaseTable)), DatabaseTable())
    End Function

    Private Function GetSelectedTables(ByVal serverName As String) As DatabaseTable()
        Dim treeNode As TreeNode
        Dim list As New ArrayList(100)

        ' Only the top-level nodes are visited here, and a node is kept when its Tag is a
        ' DatabaseTable on the given server, ignoring case.
        For Each treeNode In tvSelectedTables.Nodes
            If Not treeNode.Tag Is Nothing Then
                Dim table As DatabaseTable = CType(treeNode.Tag, DatabaseTable)
                If StringUtils.InvariantUCase(serverName).Equals(StringUtils.InvariantUCase(table.DatabaseServer)) Then
                    list.Add(table)
                End If
            End If
        Next
        Return CType(list.ToArray(GetType(DatabaseTable)), DatabaseTable())
    End Function

    Friend Shared Function FindNode(ByRef nodeList As TreeNodeCollection, ByVal nodeText As String) _
        As TreeNode
        Dim childNode As TreeNode
        ' Only direct children are searched, with an exact case-sensitive text match. The first
        ' match wins and the result is Nothing when none matches.
        For Each childNode In nodeList
            If (childNode.Text = nodeText) Then
                Return childNode
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A Default property, so Me(server, database) resolves a connection. In edit mode a configured
    ''' connection matching both names (ignoring case) is copied first. Otherwise the first entry of
    ''' Connections with a matching server display name is copied, renamed "&lt;New Connection&gt;"
    ''' and pointed at the given database. For example, Srv1 and HR with no configured match give a
    ''' Srv1-based copy with DatabaseName HR. Nothing is returned when no server matches.
    ''' </summary>
    Default Friend ReadOnly Property DefaultConnection(ByVal serverDisplayName As String, ByVal databaseName As String) As DatabaseConnection
        Get
            Dim conn, foundConn As DatabaseConnection
            If Me.IsEditMode = AppWizard.EditMode.EditAppliction Then
                Dim configuredConnections As DatabaseConnectionList = New DatabaseConnectionList
                If configuredConnections.GetArrayList.Count > 0 Then
                    For Each conn In configuredConnections.GetArrayList
                        If (StringUtils.InvariantUCase(conn.DatabaseServerDisplayName).Equals(StringUtils.InvariantUCase(serverDisplayName)) AndAlso StringUtils.InvariantUCase(conn.DatabaseName).Equals(StringUtils.InvariantUCase(databaseName))) Then
                            foundConn = New DatabaseConnection(conn)
                            ' The caller's spelling of the database name is kept, even though the
                            ' match ignored case.
                            foundConn.DatabaseName = databaseName
                            Return foundConn
                        End If
                    Next
                End If
            End If
            Dim possibleConnection As DatabaseConnection
            For Each conn In Connections
                If (StringUtils.InvariantUCase(conn.DatabaseServerDisplayName).Equals(StringUtils.InvariantUCase(serverDisplayName))) Then
                    possibleConnection = New DatabaseConnection(conn)
                    possibleConnection.ConnectionName = "<New Connection>"
                    possibleConnection.DatabaseName = databaseName
                    Return possibleConnection
                End If
            Next
            Return Nothing
        End Get
    End Property

    Friend Shared Function InsertNode(ByRef nodeList As TreeNodeCollection, ByVal nodeIndex As Integer, ByVal nodeText As String) _
           As TreeNode
        Dim newNode As TreeNode
        ' The same normalisation and duplicate check as AddNode. When the text already exists, the
        ' existing node is returned and nodeIndex is ignored.
        If (TableNamingManager.IsTableUniqueName(nodeText)) Then
            nodeText = TableNamingManager.GetSchemaAndTableDisplayText(nodeText, True)
        End If

        newNode = FindNode(nodeList, nodeText)
        If IsNothing(newNode) Then
            newNode = New TreeNode(nodeText)
            nodeList.Insert(nodeIndex, newNode)
        End If
        Return newNode
    End Function

    ''' <summary>
    ''' Reloads the available tables and remembers the choice. Errors are shown, and the cursor
    ''' is always restored.
    ''' </summary>
    Private Sub treeServers_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeServers.AfterSelect
        ' Both guards are needed. _initializing covers the whole rebuild, and
        ' _ignoreTreeServerChange covers database-list construction.
        If _initializing Then
            Return
        End If

        If (Not _ignoreTreeServerChange) Then

            Try
                Me.Cursor = Cursors.WaitCursor
                InitializeTablesList()
                ' The choice is saved to SessionState only after the reload succeeds. A failure
                ' goes to the Catch block and leaves the previous values in place.
                If Not Me.SelectedDatabaseConnection Is Nothing Then
                    GalvaVik.Designer.SessionState.Item(SelectedServerKey) = Me.SelectedDatabaseConnection.DatabaseServerDisplayName
                    GalvaVik.Designer.SessionState.Item(SelectedDatabaseKey) = Me.SelectedDatabaseConnection.DatabaseName
                End If

            Catch ex As Exception
                WizardUtils.ShowError(Me.Parent, "Application Wizard", ex.Message)
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Private Sub treeServers_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles treeServers.DoubleClick
        ' The bulk add is available only outside the panel wizard.
        If Not InsidePanelWizard Then
            ' check whether any table is available
            Dim availableServersNode, availableTablesNode As TreeNode
            Dim treeHasTables As Boolean = False
            ' A single leaf under any root is enough. Root nodes alone count as an empty tree.
            For Each availableServersNode In Me.tvAvailableTables.Nodes
                For Each availableTablesNode In availableServersNode.Nodes
                    treeHasTables = True
                    Exit For
                Next
                If treeHasTables Then
                    Exit For
                End If
            Next

            ' if the available tables tree is empty then return
            If Not treeHasTables Then
                Return

            End If

            Dim selectedNodeString As String = ""
            If Not IsNothing(Me.treeServers.SelectedNode) Then
                selectedNodeString = Me.treeServers.SelectedNode.Text
            End If
            If MessageBox.Show("Create pages for all of " & selectedNodeString & " database's tables, views and queries?", "Confirm Creation of Many Pages", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
                Exit Sub
            End If

            Dim unselectedAvailableTables As New ArrayList
            Dim selectedAvailableTables As New ArrayList
            Dim availableServerNode As TreeNode

            Me.tvAvailableTables.SuspendLayout()

            ' unselect all the available tables
            Me.tvAvailableTables.SelectedNodes = New ArrayList
            ' Roots are selected together with their leaves. btnAdd_Click skips nodes without a
            ' parent, so only the leaves are actually added, and they go through the same
            ' validation and event.
            For Each availableServerNode In Me.tvAvailableTables.Nodes
                selectedAvailableTables.Add(availableServerNode)
                For Each availableTablesNode In availableServerNode.Nodes
                    selectedAvailableTables.Add(availableTablesNode)
                Next
            Next
            ' reselect all the available tables
            Me.tvAvailableTables.SelectedNodes = selectedAvailableTables
            Me.tvAvailableTables.ResumeLayout()

            Me.treeServers.Focus()
            Me.treeServers.Select()
            btnAdd_Click(Nothing, Nothing)

        End If
    End Sub

    Private Function AddToAvailableTree(ByVal nodeToAdd As TreeNode, ByVal type As String) As TreeNode
        Dim treeNode As TreeNode
        Dim availableTableDBConnection As DatabaseConnection
        Dim node As TreeNode

        ' Check to see if the table to be added has the same head, database and server, then do the
        ' add otherwise do nothing.
        treeNode = FindParentNode(Me.tvAvailableTables, type)
        ' Nothing is returned when the category root does not exist, or when the table's database
        ' or server differs (ignoring case) from the currently selected connection.
        If Not treeNode Is Nothing Then
            availableTableDBConnection = SelectedDatabaseConnection()

            Dim availableDatabaseTable As DatabaseTable
            availableDatabaseTable = CType(nodeToAdd.Tag, DatabaseTable)
            If Not StringUtils.InvariantUCase(availableTableDBConnection.DatabaseName).Equals(StringUtils.InvariantUCase(availableDatabaseTable.DatabaseName)) OrElse Not StringUtils.InvariantUCase(availableTableDBConnection.DatabaseServer).Equals(StringUtils.InvariantUCase(availableDatabaseTable.DatabaseServer)) Then
                Return Nothing
            End If
            Dim actualTableNameOrAlias As String = availableDatabaseTable.TableAlias

            Dim tableDBConnection As DatabaseConnection = SelectedDatabaseConnection()
            If Not IsNothing(tableDBConnection) Then
                Dim tableDef As XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(availableDatabaseTable.TableName, tableDBConnection)
                ' The text is the alias, unless a schema definition exists whose alias equals this
                ' table's alias, in which case the real table name is used. For example, alias
                ' Orders2 without such a definition stays Orders2.
                If Not IsNothing(tableDef) AndAlso availableDatabaseTable.TableAlias = tableDef.TableAliasName Then
                    actualTableNameOrAlias = availableDatabaseTable.TableName
                End If
            End If
            ' Find the index to insert the node for the given tree node so that the full detailed tree node stays in sorted order

            Dim tableNodeIndex As Integer = 0
            ' The same sorted insertion as in AddToSelectedTree. Here an equal text does not stop
            ' the walk, and InsertNode returns the existing node rather than adding a second one.
            For Each node In treeNode.Nodes
                If StringUtils.InvariantUCase(node.Text).CompareTo(StringUtils.InvariantUCase(actualTableNameOrAlias)) = 1 Then
                    Exit For
                End If
                tableNodeIndex = tableNodeIndex + 1
            Next

            ' Add the tableName to the type
            Dim foundObj As TreeNode = InsertNode(treeNode.Nodes, tableNodeIndex, actualTableNameOrAlias)
            ' The original DatabaseTable tag moves with the entry, so a later add sends the same
            ' object again.
            foundObj.Tag = nodeToAdd.Tag

            If Not treeNode.IsExpanded Then
                treeNode.Toggle()
            End If
            Return foundObj

        End If
        Return Nothing
    End Function

    Private Function GetFirstSelectedDatabase() As String
        Dim selectedNode, parentNode As TreeNode
        Dim serverDatabase As String = Nothing


        ' The Tag of the first leaf under Tables is returned, then the first under Views, then the
        ' first under Custom Queries. When all are empty, the function ends with its default value
        ' of Nothing.
        parentNode = FindParentNode(Me.tvSelectedTables, NodeTypeTables)
        For Each selectedNode In parentNode.Nodes
            serverDatabase = DirectCast(selectedNode.Tag, String)
            Return serverDatabase
        Next

        parentNode = FindParentNode(Me.tvSelectedTables, NodeTypeViews)
        For Each selectedNode In parentNode.Nodes
            serverDatabase = DirectCast(selectedNode.Tag, String)
            Return serverDatabase
        Next

        parentNode = FindParentNode(Me.tvSelectedTables, NodeTypeQueries)
        For Each selectedNode In parentNode.Nodes
            serverDatabase = DirectCast(selectedNode.Tag, String)
            Return serverDatabase
        Next


    End Function

    Friend Shared Sub SelectAllLeafnodes(ByRef tree As GalvaVik.CSharpUtilities.CustomControls.MultiSelectTreeView, ByRef node As TreeNode, Optional ByVal unselectParentNode As Boolean = False)
        Dim children As TreeNodeCollection = node.Nodes
        ' The existing selection is copied, so a Ctrl or Shift click extends it. Each modifier is
        ' tested alone, so Ctrl+Shift counts as neither and the selection is cleared.
        Dim newSelection As ArrayList = CType(tree.SelectedNodes.Clone(), ArrayList)
        Dim oCtrlKey, oShiftKey As Object

        oCtrlKey = (System.Windows.Forms.Control.ModifierKeys = System.Windows.Forms.Keys.Control)
        oShiftKey = (System.Windows.Forms.Control.ModifierKeys = System.Windows.Forms.Keys.Shift)

        tree.SuspendLayout()

        ' Without a modifier, the old selection is cleared and repainted before the new one is
        ' applied.
        If Not oCtrlKey And Not oShiftKey Then
            newSelection.Clear()
            tree.SelectedNodes = New ArrayList()
            tree.SelectedNode = Nothing
            tree.ResumeLayout(True)
            tree.Update()
            tree.SuspendLayout()
        End If

        ' The node itself and all of its direct children are added, skipping any that are already
        ' selected. With unselectParentNode set, the node is then taken out again, leaving only
        ' its children selected.
        If newSelection.IndexOf(node) < 0 Then
            newSelection.Add(node)
        End If

        Dim child As TreeNode
        For Each child In children
            If newSelection.IndexOf(child) < 0 Then
                newSelection.Add(child)
            End If
        Next

        tree.SelectedNodes = newSelection
        If unselectParentNode Then
            tree.SelectedNodes.Remove(node)
        End If

        tree.ResumeLayout(True)
    End Sub


    Private Sub treeServers_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles treeServers.KeyDown
        ' Insert starts the select-everything bulk add, which asks for confirmation first.
        If e.KeyCode = Keys.Insert Then
            treeServers_DoubleClick(Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

    Private Sub tvAvailableTables_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvAvailableTables.KeyDown
        If e.KeyCode = Keys.Insert Then
            ' Insert adds the current selection, Delete in the selected tree removes it, and both
            ' mark the key as handled.
            btnAdd_Click(Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

    Private Sub tvSelectedTables_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvSelectedTables.KeyDown
        If e.KeyCode = Keys.Delete Then
            btnRemove_Click(Nothing, Nothing)
            e.Handled = True
        End If
    End Sub

    Private Sub tvAvailableTables_BeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvAvailableTables.BeforeSelect
        If Me._initializing Then Return
        If (Not _ignoreAvailableTableChange) Then
            ' Clicking a root that has children selects all of its leaves, and the normal single
            ' selection is cancelled. A root without children selects normally.
            If IsNothing(e.Node.Parent) AndAlso e.Node.Nodes.Count > 0 Then
                Dim tree As GalvaVik.CSharpUtilities.CustomControls.MultiSelectTreeView = Me.tvAvailableTables
                DatabaseTableSelection.SelectAllLeafnodes(tree, e.Node)
                Me.tvAvailableTables = tree
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub tvSelectedTables_BeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvSelectedTables.BeforeSelect
        If Me._initializing Then Return
        ' The same behaviour as the available tree, but without the ignore flag, so only
        ' _initializing suppresses it.
        If IsNothing(e.Node.Parent) AndAlso e.Node.Nodes.Count > 0 Then
            Dim tree As GalvaVik.CSharpUtilities.CustomControls.MultiSelectTreeView = Me.tvSelectedTables
            DatabaseTableSelection.SelectAllLeafnodes(tree, e.Node)
            Me.tvSelectedTables = tree
            e.Cancel = True
        End If
    End Sub

    Friend Sub DeleteSelectedNode(ByVal linkedTable As XmlTableDefinition)

        If IsNothing(linkedTable) Then
            Return
        End If

        ' Find the node to delete in the selected treenode
        Dim delNode, selectedNode, databaseNode As TreeNode
        delNode = Nothing

        ' Only untagged roots are searched. The first leaf whose server, database and TableName
        ' match the definition (ignoring case) is removed, and no event is raised. When nothing
        ' matches, the tree is unchanged.
        For Each selectedNode In Me.tvSelectedTables.Nodes
            If selectedNode.Tag Is Nothing Then
                For Each databaseNode In selectedNode.Nodes
                    Dim table As DatabaseTable = CType(databaseNode.Tag, DatabaseTable)
                    If StringUtils.InvariantUCase(table.DatabaseServer).Equals(StringUtils.InvariantUCase(linkedTable.Connection.DatabaseServer)) _
                        AndAlso StringUtils.InvariantUCase(table.DatabaseName).Equals(StringUtils.InvariantUCase(linkedTable.Connection.DatabaseName)) _
                        AndAlso StringUtils.InvariantUCase(table.TableName).Equals(StringUtils.InvariantUCase(linkedTable.TableName)) Then
                        ' Found the node to delete.
                        delNode = databaseNode
                        Exit For
                    End If
                Next
                If Not delNode Is Nothing Then
                    delNode.Remove()
                    Return
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' These helpers focus and select one of the three trees. Callers use them to move keyboard
    ''' focus between the trees.
    ''' </summary>
    Friend Sub SelectAvailableTablesTree()
        Me.tvAvailableTables.Focus()
        Me.tvAvailableTables.Select()
    End Sub
    Friend Sub SelectServersTree()
        Me.treeServers.Focus()
        Me.treeServers.Select()
    End Sub
    Friend Sub SelectSelectedTablesTree()
        Me.tvSelectedTables.Focus()
        Me.tvSelectedTables.Select()
    End Sub

    Friend Function NodeIsAlias(ByVal node As System.Windows.Forms.TreeNode, ByVal selectedCon As DatabaseConnection) As Boolean
        ' An untagged node, such as a root, is never an alias.
        If Not node.Tag Is Nothing Then
            Dim dbt As DatabaseTable = CType(node.Tag, DatabaseTable)

            ' An alias equal to the table name (ignoring case) means a plain table.
            If StringUtils.InvariantLCase(dbt.TableAlias) = StringUtils.InvariantLCase(dbt.TableName) Then
                'No alias exists
                Return False
            Else
                Dim tableDef As XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(dbt.TableName, selectedCon)
                Dim aliasDef As XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(dbt.TableAlias, selectedCon)
                ' An alias counts when no definition exists under the alias name and the table's
                ' own definition uses a different alias. For example, TableName Orders with
                ' TableAlias Orders2, no Orders2 definition, and an Orders definition aliased
                ' Orders gives True.
                If IsNothing(aliasDef) AndAlso tableDef.TableAliasName <> dbt.TableAlias Then
                    Return True

                End If
                Return False
            End If
        Else
            Return False
        End If
    End Function


End Class
End Namespace
