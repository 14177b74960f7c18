Imports System.Windows.Forms
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.FileListManagement
Imports System.Text
Imports System.IO
Imports GalvaVik.QueryBuilder
Imports GalvaVik.Internal
Imports System.ComponentModel
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.PrunableTreeView

Namespace DesignerUI
    Partial Friend Class DesignerTreeView
        Inherits ComponentFactory.Krypton.Navigator.KryptonNavigator

#Region " Member Variables "


        ' When using shortcut keys (key strokes), the entire app could lock up for extended periods of time while the commands get queued up.
        ' This member variable detects reentrance into Save.
        ' When ctrl-n is done, we do not want the tab to also result in a popup menu stealing the focus.

#End Region

#Region " Refresh "

        ''' <summary>
        ''' Rebuilds the pages and database trees after the application's files changed, then
        ''' selects the pages node named nodeTextToSelect when one is given.
        ''' </summary>
        Friend Sub RefreshRoot(Optional ByVal nodeTextToSelect As String = "", Optional ByVal selectChangedNode As Boolean = False)
            Me.RefreshGeneratedApplicationNode()
            Me.RefreshDatabaseNode(selectChangedNode)
            If nodeTextToSelect <> "" AndAlso Not IsNothing(PresentationLayerNode) Then
                Dim node As DesignerTreeNode = FindPresentationLayerNode(nodeTextToSelect, True)
                If Not IsNothing(node) Then Me.SelectedNode = node
            End If
        End Sub

        ''' <summary>
        ''' Refreshes one top-level code folder node (pages, business layer, data access layer,
        ''' stored procedures or controllers) from the files on disk.
        ''' </summary>
        Friend Sub RefreshNode(ByVal node As DesignerTreeNode)
            If node Is PresentationLayerNode Then
                RefreshPresentationLayerNode(node)
            ElseIf node Is BusinessLayerNode Then
                RefreshBusinessLayerNode(node, False)
            ElseIf node Is DataAccessLayerNode Then
                RefreshDataAccessLayerNode(node)
            ElseIf node Is DatabaseLayerNode Then
                RefreshDatabaseLayerNode(node, False)
            ElseIf node Is ControllersNode Then
                RefreshControllersNode(node, False)
            End If
        End Sub


        Friend Sub RefreshDatabaseNode(Optional ByVal selectChangedNode As Boolean = False, Optional ByVal populateDBNode As Boolean = True)
            ' With populateDBNode False, only InitializeDatabaseNode runs. No connection is
            ' verified and no schema is read.
            If populateDBNode = False Then
                InitializeDatabaseNode(selectChangedNode)
                Return
            End If

            If IsNothing(_databaseNode) Then
                _databaseNode = AddNodeToDBTree(RootNode, "Databases", 2, 2, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, False)
            End If

            Dim XMLPath As String = ApplicationDirectory
            Dim LinkedDataBaseNodeNode As DesignerTreeNode = DatabaseNode
            Dim unLinkedDataBaseNode As DesignerTreeNode = Nothing
            Dim connList As DatabaseConnectionList = Nothing

            ' If the directory list fails, an empty list is tried. If that also fails, the method
            ' returns before the wait cursor is set, so there is no cursor to restore.
            Try
                connList = New DatabaseConnectionList(ApplicationDirectory, DatabaseConnectionList.RetrievalType.ByDirectory)
            Catch ex As Exception
                Try
                    connList = New DatabaseConnectionList
                Catch ex1 As Exception
                    Return
                End Try
            End Try


            Dim arrList As ArrayList = connList.GetArrayList
            Dim i As System.Collections.IEnumerator = arrList.GetEnumerator
            Dim conn As BaseClasses.Configuration.DatabaseConnection
            Dim prevConnName As String = ""
            Dim prevTableType As String = ""
            Dim prevTableName As String = ""
            Dim infoHash As New Hashtable
            Dim infoArray As New ArrayList
            Dim tableHash As New Hashtable
            Dim isLinked As Boolean = False
            Dim linkedTables As List(Of XmlTableDefinition) = ApplicationFunctions.GetLinkedTables(True, False)

            ' Change the cursor to the WaitCursor.
            Dim savedCursor As Cursor = Cursor.Current
            Cursor.Current = Cursors.WaitCursor

            ' Set all database nodes to "dirty".
            Dim node As PrunableTreeNode
            ' Dirty marking covers only nodes from earlier refreshes. It has to happen before any
            ' node is re-added below and before the Prune call at the end of this method.
            For Each node In LinkedDataBaseNodeNode.Nodes
                SetSubtreeDirty(node)
            Next

            ' Reset the flags.
            _forceRefreshDatabasesTree = False
            _selectChangedNode = False

            Dim sm As SchemaManager = Common.SchemaMgr
            While i.MoveNext
                conn = i.Current
                ' Hashtable.Add throws on a key that is already present, so two connections with
                ' the same ConnectionName end the refresh with an exception.
                infoHash.Add(conn.ConnectionName, conn)
                Dim errorMessage As String = Nothing
                Dim connectionFlag As Boolean = False
                ' The permission check runs only after the connection verifies. errorMessage is
                ' cleared first so it only carries the permission result.
                Dim validConfig As Boolean = SchemaLookup.VerifyConnection(conn, errorMessage, connectionFlag, False)
                If validConfig Then
                    errorMessage = Nothing
                    validConfig = SchemaLookup.VerifyUserPermission(conn, errorMessage)
                End If
                ' The connection node is added even when validConfig is False, so a failing
                ' connection still appears in the tree.
                AddDatabaseConnectionNode(LinkedDataBaseNodeNode, conn, validConfig)

                'Now lets Get all the Tables for this Connection
                Dim conDef As BaseClasses.Configuration.DatabaseConnection = conn
                Dim tables As DataTable = SchemaLookup.GetTables(conDef, True)

                Dim row As DataRow = Nothing
                prevConnName = conn.ConnectionName
                ' Schema rows are used only when the connection verified and schema managers
                ' exist. Otherwise the linked-table list alone decides what this connection shows.
                If (validConfig AndAlso (sm.GetTableSchemaManagersCount > 0)) Then
                    For Each row In tables.Rows
                        If row.RowState <> DataRowState.Deleted Then

                            'It is a Table
                            prevTableType = StandardizeTableType(row("TABLE_TYPE"))
                            ' Only rows whose standardized type is Tables or Views are taken from
                            ' the schema. Every other type is ignored.
                            If (prevTableType = "Views") OrElse (prevTableType = "Tables") Then
                                prevTableName = row("TABLE_NAME")
                                ' tableHash is keyed by table name alone and is shared across all
                                ' connections. A name already added for an earlier connection is
                                ' skipped here, so the first connection that reports a name keeps
                                ' it.
                                If (IsNothing(tableHash(prevTableName))) Then 'Lets make sure not to add duplicate entries.
                                    Dim prevTableMarkedUnLinked As Boolean = False
                                    'Lets add the tables to the infoArray
                                    isLinked = False
                                    Dim info As XmlTableDefinition = Nothing
                                    Dim flName As String = ""
                                    Dim flConnection As String = ""
                                    Dim myCnt As Integer = 0
                                    While (myCnt <= (linkedTables.Count - 1))
                                        info = linkedTables.Item(myCnt)
                                        flName = info.TableName
                                        flConnection = info.ConnectionName
                                        If (flName = prevTableName) Then
                                            ' Table names match with case and connection names
                                            ' without it. A linked entry marked TO_BE_UNLINKED
                                            ' counts as not linked.
                                            If (flConnection.ToLower = prevConnName.ToLower) Then
                                                If (info.Status = "TO_BE_UNLINKED") Then
                                                    'This table was recently marked unlinked, so it is not linked
                                                    prevTableMarkedUnLinked = True
                                                    Exit While
                                                Else
                                                    'It exists and its not marked UnLinked, lets just leave it be.
                                                    isLinked = True
                                                    Exit While
                                                End If
                                            End If
                                        End If
                                        myCnt += 1
                                    End While
                                    tableHash(prevTableName) = New TableInfo(prevConnName, prevTableName, "", prevTableType, isLinked, If(isLinked OrElse prevTableMarkedUnLinked, info.InUse, False), False)
                                    infoArray.Add(tableHash(prevTableName))
                                End If
                            End If
                        End If
                    Next

                    'Add the leftover linked tables whose connection or table were changed
                    For Each info As XmlTableDefinition In linkedTables
                        'Only add tables whose validity was not confirmed.
                        If Not tableHash.Contains(info.TableName) Then
                            ' The connection name is compared with case here, unlike the
                            ' case-insensitive comparison in the scan above.
                            If prevConnName = info.ConnectionName Then
                                Dim tableHashInfo As New TableInfo(info.ConnectionName, info.TableName, "", StandardizeTableType(info.Type.ToString), isLinked, info.InUse, False)
                                ' This entry goes only into tableHash, not infoArray. The
                                ' leftovers pass after the schema-manager loop is what moves it
                                ' into infoArray.
                                tableHash(info.TableName) = tableHashInfo
                                tableHashInfo.NeedsUnlink = True
                                tableHashInfo.IsLinked = True
                            End If
                        End If
                    Next
                Else
                    'Because config is bad, lets add all the linked tables from the linked table list that belong to the current connection
                    Dim info As XmlTableDefinition
                    Dim flName As String = ""
                    Dim flConnection As String = ""
                    Dim myCnt As Integer = 0
                    While (myCnt <= (linkedTables.Count - 1))
                        info = linkedTables.Item(myCnt)
                        flName = info.TableName
                        flConnection = info.ConnectionName
                        If (flConnection.ToLower = prevConnName.ToLower) Then
                            isLinked = True
                            Dim currmntInfo As XmlTableDefinition = sm.GetCurrentlyLinkedTableDefinition(flName, prevConnName, Nothing)
                            If (IsNothing(currmntInfo) = False) Then
                                prevTableType = StandardizeTableType(currmntInfo.GetTableType().ToString())
                                tableHash(flName) = New TableInfo(prevConnName, flName, "", prevTableType, isLinked, currmntInfo.InUse, False)
                                infoArray.Add(tableHash(flName))
                            End If
                        End If
                        myCnt += 1
                    End While

                End If

                ' Virtual tables are always added as linked, whether or not the connection
                ' verified. Assigning into tableHash replaces any entry of the same name, but the
                ' replaced entry stays in infoArray.
                Dim virtualTables As List(Of XmlTableDefinition) = ApplicationFunctions.GetVirtualTableList(prevConnName, False)
                Dim cnt As Integer = 0
                While (cnt <= (virtualTables.Count - 1))
                    Dim info As XmlTableDefinition = virtualTables.Item(cnt)
                    ' prevConnName is overwritten with each virtual table's connection. It is set
                    ' again from conn at the start of the next connection.
                    prevConnName = info.ConnectionName
                    prevTableName = info.TableName
                    prevTableType = StandardizeTableType(info.Type.ToString)

                    tableHash(prevTableName) = New TableInfo(prevConnName, prevTableName, "", prevTableType, True, info.InUse, False)
                    infoArray.Add(tableHash(prevTableName))
                    cnt = cnt + 1
                End While
            End While
            Dim tableID As String = ""

            'Now lets add the all the linked tables by examining all the tableschemamanagers
            If Not IsNothing(sm) Then
                Dim tableSchemaManagerEnumerator As IEnumerator = sm.GetTableSchemaManagerEnumerator
                Dim currentSchemaManager As TableSchemaManager
                While (tableSchemaManagerEnumerator.MoveNext())
                    currentSchemaManager = tableSchemaManagerEnumerator.Current()
                    If Not IsNothing(currentSchemaManager) Then
                        prevTableName = currentSchemaManager.TableName
                        prevConnName = currentSchemaManager.ConnectionName

                        Dim action As TableSchemaManager.MigrationAction = TableSchemaManager.MigrationAction.None
                        'Here we should check the type if its linked.
                        action = currentSchemaManager.TableMigrationAction
                        Dim flInUse As Boolean = False
                        If (Not IsNothing(currentSchemaManager.CurrentlyLinkedTableDefintion())) Then
                            If (currentSchemaManager.CurrentlyLinkedTableDefintion().InUse) Then
                                flInUse = True
                            End If
                        End If
                        If (action = TableSchemaManager.MigrationAction.ReLink) Then
                            'Lets relink it
                            If IsNothing(tableHash(prevTableName)) Then
                                'linked column is the one that we want.
                                tableHash(prevTableName) = New TableInfo(prevConnName, prevTableName, "", StandardizeTableType(currentSchemaManager(True).Type.ToString), True, flInUse, False)
                                infoArray.Add(tableHash(prevTableName))
                            End If
                            ' NeedsRelink is set whether the entry was created just above or came
                            ' from the schema or linked-table passes.
                            CType(tableHash(prevTableName), TableInfo).NeedsRelink = True
                        ElseIf (action = TableSchemaManager.MigrationAction.UnLink) Then
                            'We should unlink it.
                            If IsNothing(tableHash(prevTableName)) Then
                                tableHash(prevTableName) = New TableInfo(prevConnName, prevTableName, "", StandardizeTableType(currentSchemaManager(True).Type.ToString), True, flInUse, False)
                                infoArray.Add(tableHash(prevTableName))
                            End If
                            CType(tableHash(prevTableName), TableInfo).NeedsUnlink = True


                        ElseIf (action = TableSchemaManager.MigrationAction.NotSupported) Then
                            If IsNothing(tableHash(prevTableName)) Then
                                tableHash(prevTableName) = New TableInfo(prevConnName, prevTableName, "", StandardizeTableType(currentSchemaManager(True).Type.ToString), True, flInUse, False)
                                infoArray.Add(tableHash(prevTableName))
                            End If
                            If (currentSchemaManager.CurrentlyLinkedTableDefintion Is Nothing) Then
                                ' A NotSupported table with no currently linked definition is kept
                                ' in the lists but never drawn.
                                CType(tableHash(prevTableName), TableInfo).HideFromTree = True
                            End If

                        Else
                            'Table migration action is unknown lets make sure to leave it alone
                        End If
                    End If
                End While

                'Add the left overs
                Dim tableHashValueEnumerator As IEnumerator = tableHash.Values.GetEnumerator
                Dim tableHashInfo As TableInfo
                While (tableHashValueEnumerator.MoveNext)
                    tableHashInfo = tableHashValueEnumerator.Current
                    If (infoArray.Contains(tableHashInfo) = False) Then
                        infoArray.Add(tableHashInfo)
                    End If
                End While
            End If

            'Now that all the Info is gathered decide what goes in the linked tables

            infoArray.Sort()
            ' The loop below starts a new connection group whenever Connection differs from the
            ' previous entry, and a new type group whenever TableType differs, so the TableInfo
            ' ordering used by Sort must keep each connection's entries, and each type within it,
            ' adjacent. Otherwise the category node setup runs again for a connection.
            Dim enumer As IEnumerator = infoArray.GetEnumerator
            Dim prevConnection As String = ""
            Dim prevTableTypeName As String = ""
            Dim tempConnNode As DesignerTreeNode = Nothing
            Dim tempTableTypeNode As DesignerTreeNode = Nothing
            Dim tempSubNode As TreeNode = Nothing
            Dim hideTable As Boolean = False
            While (enumer.MoveNext)
                ' Entries flagged HideFromTree come only from the NotSupported branch, for tables
                ' that have no currently linked definition.
                If DirectCast(enumer.Current, TableInfo).HideFromTree Then Continue While
                prevConnName = DirectCast(enumer.Current, TableInfo).Connection
                prevTableName = DirectCast(enumer.Current, TableInfo).TableName
                prevTableType = DirectCast(enumer.Current, TableInfo).TableType
                tableID = DirectCast(enumer.Current, TableInfo).TableID

                ' An unlinked entry is shown only when it has no schema manager, or when its
                ' manager's action is Link.
                If CType(enumer.Current, TableInfo).IsLinked = False Then
                    Dim linkSchemaManager As TableSchemaManager = sm.GetTableSchemaManager(prevTableName, prevConnName)
                    If linkSchemaManager IsNot Nothing AndAlso
                            Not linkSchemaManager.TableMigrationAction = TableSchemaManager.MigrationAction.Link Then
                        Continue While
                    End If
                End If

                If (prevConnName <> prevConnection) Then  'We need to add the prevTableType and TableName Node
                    prevTableTypeName = ""
                    hideTable = False
                    If (infoHash.ContainsKey(prevConnName)) Then
                        'Lets add ConnName Node
                        tempConnNode = FindDatabaseConnectionNode(LinkedDataBaseNodeNode, CType(infoHash(prevConnName), BaseClasses.Configuration.DatabaseConnection))
                        ' When the connection node is not found under its normal name, the node
                        ' carrying the offline suffix is used instead. hideTable stays True, so no
                        ' category or table nodes are added under it.
                        If (IsNothing(tempConnNode)) Then
                            hideTable = True
                            tempConnNode = FindDatabaseConnectionNode(LinkedDataBaseNodeNode, GetDatabaseConnectionNodeName(CType(infoHash(prevConnName), BaseClasses.Configuration.DatabaseConnection)) & UnreachableMessage)
                        End If
                    Else
                        ' A linked table whose connection is not in the loaded configuration gets
                        ' a placeholder connection node, and its tables stay hidden.
                        hideTable = True
                        tempConnNode = AddDatabaseConnectionNodeWithMissingConfig(LinkedDataBaseNodeNode, prevConnName)
                    End If
                    prevConnection = prevConnName

                    'We have a connection and can add tableNodes to it.
                    If Not hideTable Then
                        tempSubNode = AddNodeToDBTree(tempConnNode, "Tables", 24, 24, DesignerTreeNode.TreeNodeType.DatabaseConnection, DesignerTreeNode.TreeNodeStatusType.Active, False)
                        tempSubNode.Tag = prevConnName
                        tempSubNode = AddNodeToDBTree(tempConnNode, "Views", 26, 26, DesignerTreeNode.TreeNodeType.DatabaseConnection, DesignerTreeNode.TreeNodeStatusType.Active, False)
                        tempSubNode.Tag = prevConnName
                        tempSubNode = AddNodeToDBTree(tempConnNode, "Custom Queries", 28, 28, DesignerTreeNode.TreeNodeType.DatabaseConnection, DesignerTreeNode.TreeNodeStatusType.Active, False)
                        tempSubNode.Tag = prevConnName
                    End If
                End If
                If Not hideTable Then

                    If ((prevTableTypeName <> prevTableType)) Then
                        prevTableTypeName = prevTableType
                        ' The type node is looked up by its text. StandardizeTableType must
                        ' therefore return exactly "Tables", "Views" or "Custom Queries", or
                        ' tempTableTypeNode is Nothing and the entry is not added.
                        tempTableTypeNode = tempConnNode.FindNode(prevTableType, False)
                    End If
                    'If we can find the connectionName Node, lets add the tablename
                    If Not IsNothing(tempConnNode) AndAlso _
                       Not IsNothing(tempTableTypeNode) AndAlso Not hideTable Then
                        Dim tempNewNode As DesignerTreeNode = AddDatabaseTableNode(tempTableTypeNode, prevConnName, prevTableName, prevTableTypeName, CType(enumer.Current, TableInfo).NeedsRelink, CType(enumer.Current, TableInfo).NeedsUnlink, selectChangedNode, CType(enumer.Current, TableInfo).IsLinked, CType(enumer.Current, TableInfo).InUse)
                        If tempNewNode IsNot Nothing Then
                            ' An expanded table is shown open, so its fields are rebuilt now
                            ' rather than replaced by the placeholder.
                            If tempNewNode.IsExpanded Then
                                RefreshFieldNode(tempNewNode)
                            Else
                                ' A collapsed table gets a single placeholder child so that it can
                                ' be expanded. Its real field nodes are built by RefreshFieldNode
                                ' when the BeforeExpand handler fires for it.
                                Dim tmpNode = AddNodeToDBTree(tempNewNode, "Refresh field nodes", 23, 23, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, False)
                                tmpNode.Tag = prevConnName
                            End If
                        End If
                    End If
                End If
            End While

            ' Remove empty "Custom Queries" nodes.
            If DatabaseNode IsNot Nothing Then
                ' Custom Queries is added for every shown connection, so the ones that received no
                ' query are removed here.
                Dim customQueryNodes As PrunableTreeNode() = DatabaseNode.FindNodesRecursively("Custom Queries")
                If customQueryNodes IsNot Nothing Then
                    For Each node In customQueryNodes
                        If node.Nodes.Count = 0 Then
                            node.Prune()
                        End If
                    Next
                End If
            End If

            If Not IsNothing(LinkedDataBaseNodeNode) Then
                Prune(LinkedDataBaseNodeNode, False)
            End If

            ' Restore the default cursor.
            Cursor.Current = savedCursor
        End Sub

        Friend Sub RefreshDocumentationNode()

        End Sub


#End Region

#Region " Event Handlers "

        ''' <summary>
        ''' Bound to BeforeExpand, so children are filled before the node opens. Each category flag
        ''' is cleared only after its refresh returns, so a refresh that throws is retried on the
        ''' next expand.
        ''' </summary>
        Private Sub DesignerTreeView_AfterExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles codeTree.BeforeExpand, dbTree.BeforeExpand
            Dim node As DesignerTreeNode = e.Node
            ' Category nodes are recognised by their text, so their texts must stay equal to these
            ' literals and constants.
            If e.Node.Text = "Databases" AndAlso _databaseNodeNotRefreshYet Then
                ' Keep this code in sync with TreeExpanded()
                RefreshDatabaseNode(False, True)
                _databaseNodeNotRefreshYet = False
            ElseIf e.Node.Text = _businessLayerNodeName AndAlso _businessLayerNotRefreshYet Then
                ' Keep this code in sync with TreeExpanded()
                RefreshBusinessLayerNode(BusinessLayerNode, True)
                _businessLayerNotRefreshYet = False
            ElseIf e.Node.Text = "Stored Procedures" AndAlso _storedProceduresNodeNotRefreshYet Then
                ' Keep this code in sync with TreeExpanded()
                RefreshDatabaseLayerNode(DatabaseLayerNode, False)
                _storedProceduresNodeNotRefreshYet = False
            ElseIf e.Node.Text = _controllersNodeName AndAlso _controllersNotRefreshYet Then
                ' Keep this code in sync with TreeExpanded()
                RefreshControllersNode(ControllersNode, True)
                _controllersNotRefreshYet = False
            ElseIf node.NodeType = DesignerTreeNode.TreeNodeType.DatabaseTable OrElse node.NodeType = DesignerTreeNode.TreeNodeType.DatabaseView OrElse node.NodeType = DesignerTreeNode.TreeNodeType.DatabaseQuery Then
                '' Please check TreeExpanded() if you change following code.
                RefreshFieldNode(node)
            End If
        End Sub

        ''' <summary>
        ''' Save returns False while another Save is running, so a selection attempted during a save
        ''' is cancelled.
        ''' </summary>
        Private Sub DesignerTreeView_BeforeSelect(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles codeTree.BeforeSelect, dbTree.BeforeSelect
            ' we have to cancel the event if we aren't allowed to lose focus, otherwise TreeView messes up
            ' We currently prevent focus change when validation errors exist, or when save fails
            ' I am assuming that the tree only needs to validate when the user change selection.
            e.Cancel = Not Save()
        End Sub

        ' When a node is selected, I need a trigger before the layout tree loses focus on the
        ' previously selected layout file / tree node.
        Private Sub DesignerTreeView_Selecting(ByVal sender As Object, ByVal e As ComponentFactory.Krypton.Navigator.KryptonPageCancelEventArgs) Handles Me.Selecting
            ' we have to cancel the event if we aren't allowed to lose focus, otherwise TreeView messes up
            ' We currently prevent focus change when validation errors exist, or when save fails
            e.Cancel = Not Save()

            ' SaveContext is disabled only when the save succeeded and the page change goes ahead.
            If Not e.Cancel Then
                ContextManager.SaveContext = ContextManager.SaveState.Disabled
            End If


        End Sub

        Private Function Save() As Boolean
            ' When using shortcut keys (key strokes), the entire app could lock up for extended periods of time while the commands get queued up.
            ' Check to see if we are already in this function before proceeding.
            If (inSave) Then
                ' This early return sits outside the Try, so it leaves inSave set. The outer call
                ' that owns the flag clears it in its Finally.
                Return False
            End If

            Try
                inSave = True
                Dim mustRefreshWebConfig As Boolean = False

                ' The web.config check has to run before FileMenuHandler.Save below, so that
                ' HasFileBeenModified reflects edits made before this save.
                If Not (WorkAreaManager.PagePropSourcePage Is Nothing) AndAlso
                        Not MainForm.Instance.objPagePropertiesSourcePage Is Nothing Then
                    If (Not MainForm.Instance.objPagePropertiesSourcePage.codeBehindSyntaxEditor Is Nothing AndAlso
                            Not MainForm.Instance.objPagePropertiesSourcePage.codeBehindSyntaxEditor.Document Is Nothing) Then
                        ' EndsWith here is case-sensitive, so only a path ending exactly in
                        ' "\web.config" triggers the refresh rule.
                        If (MainForm.Instance.objPagePropertiesSourcePage.codeBehindSyntaxEditor.Document.Filename.EndsWith("\web.config")) Then
                            If (MainForm.Instance.objPagePropertiesSourcePage.HasFileBeenModified()) Then
                                mustRefreshWebConfig = True
                            End If
                        End If
                    End If
                End If

                ' Save any pending changes before the selection changes.
                FileMenuHandler.Save()

                If (mustRefreshWebConfig) Then
                    ' After a modified web.config is saved, False is returned even though the save
                    ' ran. The selection or page change that asked for the save is cancelled.
                    Return False
                End If

                If Not IsNothing(CurrentSelectedNode) Then
                    Dim currentNode As DesignerTreeNode = CType(CurrentSelectedNode, DesignerTreeNode)
                    ' Folder and Generic nodes never become PreviousSelectedNode.
                    If Not currentNode.NodeType = DesignerTreeNode.TreeNodeType.Folder AndAlso
                       Not currentNode.NodeType = DesignerTreeNode.TreeNodeType.Generic Then
                        PreviousSelectedNode = currentNode
                    End If
                End If

                Return True
            Catch ex As Exception
                ' Any exception during the save cancels the selection that triggered it.
                Return False
            Finally
                inSave = False
            End Try

        End Function

        Friend Property IgnoreNodeSelection() As Boolean
            Get
                Return _ignoreNodeSelection
            End Get
            Set(ByVal b As Boolean)
                _ignoreNodeSelection = b
            End Set
        End Property

        Private Sub DesignerTreeView_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles codeTree.AfterSelect, dbTree.AfterSelect

            ' If this selection isn't the result of opening a project, then we need to clear the SelectedNode
            '   member variable so that a new one will be created. If it is the result of opening a project,
            '   then we want to retain the SelectedNode member variable, so that it can be used to reopen the same
            '   nodes that were opened last.
            If Not IsNothing(Me.SelectedNode) Then
                Me._CurrentSelectedNode = Nothing
            End If

            Dim pMainForm As MainForm = DirectCast(MainForm.Instance, MainForm)

            Try
                ' ResumeLayout in the Finally also runs after the Exit Sub below and after a
                ' swallowed exception.
                Me.SuspendLayout()

                ' We don't want to render nodes when we are in a rule.
                '
                ' TabInterface.RuleException is a misnomer.  It really is true when we are doing server code.
                ' That broke the WYSIWYG when a stored procedure was run twice.  The generated code is different the
                ' second time.
                If Not (TabInterface.RuleExceptionForTab) Then
                    ' We also don't want to render nodes that we're deleting or undoing
                    If IsNothing(Me.CurrentSelectedNode) OrElse IgnoreNodeSelectionType(DirectCast(Me.CurrentSelectedNode, DesignerTreeNode)) OrElse pMainForm.objTreeView.IgnoreNodeSelection Then
                        ' When the selection is ignored, the toolbar buttons are disabled and
                        ' unchecked while the menu items stay enabled. The context menu is still
                        ' rebuilt.
                        pMainForm.tbbLivePreview.Enabled = False
                        pMainForm.tbbDesignMode.Enabled = False
                        pMainForm.miView_LivePreview.Enabled = True
                        pMainForm.miView_DesignMode.Enabled = True
                        pMainForm.tbbLivePreview.Checked = False
                        pMainForm.tbbDesignMode.Checked = False
                        Me.UpdateContextMenu()
                        Exit Sub
                    End If
                End If

                pMainForm.ChangingAppExplorerNode = True

                Dim currentNode As DesignerTreeNode = CType(Me.CurrentSelectedNode, DesignerTreeNode)

                ' Update the CurrentPageName for the state manager
                If (currentNode.Text.Equals("Databases")) Then
                    ' Tag.ToString() below needs a non-null Tag when there is no layout file. The
                    ' Databases node gets one here.
                    currentNode.Tag = "Databases"
                End If
                ' Page name priority is Tag when there is no layout file, then a non-blank
                ' CBFFile, then LayoutFile.
                If currentNode.LayoutFile Is Nothing Then
                    MainForm.Instance.CurrentStateManager.SetNewPage(currentNode.Tag.ToString())
                ElseIf currentNode.CBFFile IsNot Nothing AndAlso currentNode.CBFFile.Trim() <> "" Then
                    MainForm.Instance.CurrentStateManager.SetNewPage(currentNode.CBFFile)
                ElseIf currentNode.LayoutFile IsNot Nothing Then
                    MainForm.Instance.CurrentStateManager.SetNewPage(currentNode.LayoutFile)
                End If

                ' Find all open tabs that can represent this node and set the first one found as active
                If Not IsNothing(currentNode) Then
                    TabInterface.RenderTabs(currentNode, False)

                    ' After a dialog box is shown, subsequent calls here could collapse the tree
                    ' in a loop.  Don't allow the tree to expand if the original request was to collapse.
                    If Not IsCollapsing Then
                        ' Page-type nodes are not auto-expanded on selection. Other nodes expand
                        ' unless a collapse is in progress.
                        If currentNode.NodeType <> DesignerTreeNode.TreeNodeType.Aspx AndAlso
                           currentNode.NodeType <> DesignerTreeNode.TreeNodeType.Ascx AndAlso
                           currentNode.NodeType <> DesignerTreeNode.TreeNodeType.Html AndAlso
                           currentNode.NodeType <> DesignerTreeNode.TreeNodeType.Master Then
                            currentNode.Expand()
                        End If
                    End If

                    UpdateContextMenu()
                End If


                'if doing Design and Preview then set focus to DG editor if it is not an Infopanel.
                If (TabInterface.IsDesignAndPreviewTabSelected(False)) AndAlso
                   (Not (pMainForm.CurrentDesignAndPreviewPage Is Nothing) AndAlso
                   Not (pMainForm.CurrentDesignAndPreviewPage.ShowLivePreview) AndAlso
                   Not (pMainForm.CurrentDesignAndPreviewPage.BlankPanel.Visible)) Then
                    pMainForm.CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1.Focus()
                End If

                ' We need to do this after a single node is selected, in the tree view
                pMainForm.EnableOrDisableCustomizationWizardButton()

                ' Runs after the editor focus above, so dbTree takes focus back whenever it has a
                ' selected node.
                If (Not IsNothing(dbTree.SelectedNode)) Then
                    dbTree.Focus()
                End If

                ' Set form title.
                Me.SetDesignerTitleText(currentNode)

            Catch ex As System.Exception
                ' No Exception Handling implemented here.
            Finally
                Me.ResumeLayout()
                pMainForm = Nothing
            End Try

        End Sub

        Private Sub SetDesignerTitleText(ByVal node As TreeNode)
            Dim selectedNodeName As String
            If (node IsNot Nothing) Then
                selectedNodeName = node.Text
            End If
            Dim appDirectory As String = SharedUtils.GetApplicationDirectory()
            Dim designerVersion As Version = ApplicationFunctions.GetApplicationVersionExtended(appDirectory)

            Dim productLevel As String
            Dim additionalProductLevel As New StringBuilder
            productLevel = LicenseFeatures.GetProductLevel()

            ' Example: a product level of "Standard" adds " Standard Edition" to the title. An
            ' empty level or the Enterprise level adds nothing.
            If Not IsNothing(productLevel) AndAlso productLevel.Length > 0 Then
                If productLevel <> LicenseFeatures.Levels.Enterprise Then
                    additionalProductLevel.Append(" ")
                    additionalProductLevel.Append(productLevel)
                    additionalProductLevel.Append(" Edition")
                End If
            End If

            ' With no node, selectedNodeName stays Nothing, and VB concatenation treats it as
            ' empty, giving "Name -  - GalvaVik Designer V<version>".
            MainForm.Instance.Text =
                ApplicationFunctions.GetApplicationName() + " - " + selectedNodeName + " - " +
                "GalvaVik Designer V" + designerVersion.ToString + additionalProductLevel.ToString
        End Sub

        Private Sub DesignerTreeView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles codeTree.DoubleClick, dbTree.DoubleClick
            Dim currentNode As DesignerTreeNode = CType(Me.CurrentSelectedNode, DesignerTreeNode)
            If IsNothing(currentNode) Then
                Return
            End If

            Select Case currentNode.NodeType
                Case DesignerTreeNode.TreeNodeType.Ascx
                Case DesignerTreeNode.TreeNodeType.Aspx
                Case DesignerTreeNode.TreeNodeType.DatabaseQuery
                Case DesignerTreeNode.TreeNodeType.DatabaseTable
                Case DesignerTreeNode.TreeNodeType.DatabaseField
                Case DesignerTreeNode.TreeNodeType.DatabaseView
                Case DesignerTreeNode.TreeNodeType.Generic
                Case DesignerTreeNode.TreeNodeType.Folder
                Case DesignerTreeNode.TreeNodeType.VisualBasicClass
                Case DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind
            End Select

        End Sub

        ' Track when the tree is collapsing.  If it is, then don't autoexpand on node selection.
        Private Sub DesignerTreeView_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles codeTree.BeforeCollapse, dbTree.BeforeCollapse
            ' IsCollapsing stays True until AfterCollapse, which stops the AfterSelect handler
            ' from re-expanding the node being collapsed.
            IsCollapsing = True
            LabelEdit = True
        End Sub

        Private Sub DesignerTreeView_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles codeTree.AfterCollapse, dbTree.AfterCollapse
            IsCollapsing = False
        End Sub

        ' Don't allow the property holder to have the focus set on it if the focus is already set on it
        ' when ctrl+n/Tab is single-pressed (but not held down).  Having the focus set on it just means that
        ' next time you press Tab, you are moving within the properties and not the design area of the tab.
        Friend Sub MainKeyDownHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles codeTree.KeyUp, dbTree.KeyUp
            ' Runs on KeyUp, like KeyUpHandler, which also writes SuppressShortcutRepeat.
            Dim itemMainForm As MainForm = DirectCast(MainForm.Instance, MainForm)
            If Not IsNothing(itemMainForm) Then
                itemMainForm.SuppressShortcutRepeat = 0
            End If
        End Sub

        Friend Sub KeyUpHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles codeTree.KeyUp, dbTree.KeyUp

            ' Don't allow the property holder to have the focus set on it if the focus is already set on it
            ' when ctrl+n/Tab is single-pressed (but not held down).  Having the focus set on it just means that
            ' next time you press Tab, you are moving within the properties and not the design area of the tab.
            Dim itemMainForm As MainForm = DirectCast(MainForm.Instance, MainForm)
            If Not IsNothing(itemMainForm) Then
                ' SuppressShortcutRepeat becomes 0 while Control is held or for the N key, and -1
                ' for any other key.
                If e.Control OrElse e.KeyCode = Keys.N Then
                    itemMainForm.SuppressShortcutRepeat = 0

                Else
                    itemMainForm.SuppressShortcutRepeat = -1
                End If
            End If

            ' tab should cycle through the group, and then the table and then the fields.
            If e.KeyCode = Keys.Tab Then
                ' _ignoreTab is Shared, so it holds across all instances. It swallows exactly one
                ' Tab and is then cleared.
                If _ignoreTab = True Then
                    ' When ctrl-n is done, we do not want the tab to also result in a popup menu stealing the focus.
                    _ignoreTab = False
                    Return    ' Unconditional exit of routine (below).
                End If


                ' Shift+Tab, Alt+Tab and Ctrl+Tab pass through unhandled.
                If Not e.Shift Then

                    If e.Alt Then
                        Return
                    End If
                    If e.Control Then
                        Return
                    End If

                    If IsNothing(CurrentSelectedNode) Then Return

                    Dim currentNode As DesignerTreeNode = CType(CurrentSelectedNode, DesignerTreeNode)
                    If IsNothing(currentNode) Then Return

                    Select Case currentNode.NodeType
                        Case DesignerTreeNode.TreeNodeType.DatabaseQuery
                        Case DesignerTreeNode.TreeNodeType.DatabaseTable
                        Case DesignerTreeNode.TreeNodeType.DatabaseField
                        Case DesignerTreeNode.TreeNodeType.DatabaseView
                        Case Else
                            Return
                    End Select
                    ' Tab is marked handled only on database query, table, field and view nodes.
                    e.Handled = True

                End If
            End If
        End Sub

        Private Sub DesignerTreeView_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles codeTree.MouseDown, dbTree.MouseDown
            Try
                If e.Button = MouseButtons.Right Then

                    ' A right-click on empty space keeps the current selection, but the context
                    ' menu is still rebuilt.
                    If Not IsNothing(GetNodeAt(e.X, e.Y)) Then
                        SelectedNode = GetNodeAt(e.X, e.Y)
                    End If
                    Me.UpdateContextMenu()
                End If
            Catch ex As System.Exception
                'In some cases a right click lands on a tree node that no longer exists, so the exception is handled here.
            End Try
        End Sub

#End Region

    End Class

End Namespace
