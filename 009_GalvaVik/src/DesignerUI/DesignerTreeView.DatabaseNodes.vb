' Builds and refreshes the database part of the designer's navigator tree: a "Databases" node
' holding one node per configured connection, and field nodes beneath a table, view or query node.
' InitializeDatabaseNode creates that root on first use, reloads the connection list, verifies
' each connection and its user permissions, and adds a connection node for each one.
' SelectTableNode rebuilds the display text of a connection, tries the reachable then the
' unreachable form of that text, and selects the named table beneath it. RefreshFieldNode
' regenerates a table's fields by comparing the migration-file and schema-file table definitions
' and labelling each column with its pending migration action. The root node and the refresh flags
' in the instance fields are the state these methods share.
Imports System.IO
Imports GalvaVik.Designer
Imports Genghis
Imports System.Windows.Forms
Imports GalvaVik.DesignerUI.TableProperties
Imports GalvaVik.Designer.SchemaManagement
Imports XmlTableDefinition = GalvaVik.Designer.SchemaManagement.XmlTableDefinition
Imports BaseClasses.Data


Namespace DesignerUI

    Partial Friend Class DesignerTreeView
        Inherits ComponentFactory.Krypton.Navigator.KryptonNavigator

#Region "Constants"

#End Region

#Region "Instance Variables"

        ' remember if tables have been shown for the database node in the treeview

#End Region

#Region "Friend Methods"

        ''' <summary>
        ''' Given a connection name and a table name, find its node in the database 
        ''' tree and select it.
        ''' </summary>
        Friend Function SelectTableNode(ByVal connectionName As String, ByVal tableName As String) As Boolean
            'Find the "connection_display_name" for the given connection name.
            Dim connectionDisplayName As String = ""
            ' The connection list is read from the application directory on every call, so the
            ' lookup reflects whatever that directory currently holds.
            Dim dbconnList As DatabaseConnectionList = New DatabaseConnectionList(SharedUtils.GetApplicationDirectory(), DatabaseConnectionList.RetrievalType.ByDirectory)
            Dim connVector As ArrayList = dbconnList.GetArrayList()
            Dim de As System.Collections.IEnumerator = connVector.GetEnumerator()

            ' Only the first connection whose ConnectionName matches is used. Every branch leaves
            ' the loop once a match is found, and an unhandled server type leaves the display name
            ' empty.
            While de.MoveNext()
                Dim db As BaseClasses.Configuration.DatabaseConnection = DirectCast(de.Current, BaseClasses.Configuration.DatabaseConnection)
                If DirectCast(de.Current, BaseClasses.Configuration.DatabaseConnection).ConnectionName = connectionName Then
                    ' Access and Sqlite connections are labelled as database name plus " on " plus
                    ' server, e.g. "Orders on SRV1".
                    If ((db.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_ACCESS) Or (db.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.Sqlite)) Then
                        connectionDisplayName = db.DatabaseName & " on " & db.DatabaseServer
                        Exit While
                    ElseIf (db.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.Sqlite2) Then
                        ' Sqlite2 connections are labelled by the server value alone.
                        connectionDisplayName = db.DatabaseServer
                        Exit While
                    ElseIf (db.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER) Then
                        connectionDisplayName = db.DatabaseName & " on " & db.DatabaseServer
                        Exit While
                    ElseIf (db.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.Oracle) Then
                        ' Oracle uses DatabaseServerDisplayName in place of DatabaseServer.
                        connectionDisplayName = db.DatabaseName & " on " & db.DatabaseServerDisplayName
                        Exit While
                    Else
                        Exit While
                    End If
                End If
            End While

            ' An empty name means no connection matched or its server type has no label rule, so
            ' nothing is selected.
            If connectionDisplayName = "" Then
                Return False
            End If

            ' first try to find the online node
            Dim connectionNode As DesignerTreeNode = FindDatabaseConnectionNode(Me.DatabaseNode, connectionDisplayName)

            ' if not found, look for an unreachable connection
            If IsNothing(connectionNode) Then
                ' A connection node that failed verification carries UnreachableMessage after its
                ' name, so a second search uses that suffixed text.
                connectionNode = FindDatabaseConnectionNode(Me.DatabaseNode, connectionDisplayName & UnreachableMessage)
            End If
            If Not IsNothing(connectionNode) Then
                ' The table is looked up by its text beneath the connection node. Assigning
                ' SelectedNode selects it in the navigator.
                Dim tableNode As DesignerTreeNode = DirectCast(connectionNode.FindNode(tableName, True), DesignerTreeNode)
                If Not IsNothing(tableNode) Then
                    SelectedNode = tableNode
                    Return True
                End If
            End If
            ' Reached when either the connection node or the table node is not found.
            Return False
        End Function

        ''' <summary>
        ''' Removes the node of the given database connection from the database tree.
        ''' </summary>
        Friend Sub RemoveDatabaseConnectionFromTree(ByVal connectionDisplayName As String)
            ' Before InitializeDatabaseNode has created the root there is nothing to remove.
            If IsNothing(_databaseNode) Then
                Return
            End If
            Dim connectionNode As PrunableTreeNode = _databaseNode.FindNode(connectionDisplayName, False)
            ' A display name that is not in the tree is ignored without error.
            If Not IsNothing(connectionNode) Then
                Prune(connectionNode, True)
            End If
        End Sub

        ''' <summary>
        ''' Finds a column in the given array which has the same name
        ''' </summary>
        Friend Shared Function FindColumn(ByVal columns() As SchemaManagement.ColumnDefinition, ByVal columnUniqueName As String) As SchemaManagement.ColumnDefinition
            ' The two passes give UniqueName matches priority over DisplayName matches. For
            ' columns A (DisplayName "Id") and B (UniqueName "Id"), a search for "Id" returns B
            ' even though A comes first. Nothing is returned when neither pass matches, including
            ' for an empty array.
            Dim col As SchemaManagement.ColumnDefinition
            For Each col In columns
                If col.UniqueName = columnUniqueName Then Return col
            Next
            For Each col In columns
                If col.DisplayName = columnUniqueName Then Return col
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Rebuilds the field children of a table, view or query node. The node's Tag must hold the
        ''' connection name, because it is read with ToString.
        ''' </summary>
        Friend Sub RefreshFieldNode(ByVal tableViewQueryNode As DesignerTreeNode)
            ' ResumeLayout sits in Finally, so layout resumes even on failure. Any exception ends
            ' the rebuild without reaching the caller and keeps whatever field nodes were already
            ' added.
            Me.SuspendLayout()
            Try

                'Set subtree dirty for the table node
                Dim node As DesignerTreeNode
                ' Existing field nodes are marked dirty before Prune runs on the table node. New
                ' field nodes are then added from the column definitions.
                For Each node In tableViewQueryNode.Nodes
                    'Force a re-draw of the subtree
                    SetSubtreeDirty(node)
                Next

                ' refresh nodes in the database tree
                dbTree.Prune(tableViewQueryNode, False)

                Dim connectionName As String = tableViewQueryNode.Tag.ToString
                Dim schemaMangr As SchemaManagement.SchemaManager = SchemaManagement.Common.SchemaMgr
                ' The connection name and the node's schema-and-table name form the unique table
                ' name, which the schema manager uses to find this table's definitions.
                Dim tableUniqueName As String = TableNamingManager.GetTableUniqueName(connectionName, "", TableNamingManager.GetSchemaAndTableName(tableViewQueryNode))
                Dim tableSchemaMngr As TableSchemaManager = schemaMangr.GetTableSchemaManager(tableUniqueName, connectionName)
                Dim tableDefBasedOnMigrationFile As XmlTableDefinition = tableSchemaMngr.TableDefinition
                Dim tableDefBasedOnSchemaFile As XmlTableDefinition = tableSchemaMngr.TableDefintionAccordingToSchema
                ' When there is no schema-file definition, the migration-file definition is used
                ' for both sides, so every column finds its own counterpart.
                If IsNothing(tableDefBasedOnSchemaFile) Then
                    tableDefBasedOnSchemaFile = tableDefBasedOnMigrationFile
                End If
                Dim newSchemaColumns As New ArrayList
                Dim columnsBasedOnMigrationFile() As ColumnDefinition = tableDefBasedOnMigrationFile.GetColumns
                Dim currentCol As ColumnDefinition = Nothing
                Dim columnsBasedOnSchemaFile() As ColumnDefinition = tableDefBasedOnSchemaFile.GetColumns
                Dim otherCol As ColumnDefinition = Nothing ' col from schema file
                Dim totalNumOfColumns As Integer = columnsBasedOnMigrationFile.Length + columnsBasedOnSchemaFile.Length
                Dim i As Integer
                Dim numOfNewColumnsFromSchema As Integer = 0
                ' Counts schema-file columns that have no counterpart among the migration-file
                ' columns, looked up through TabUtils.FindColumn.
                For i = columnsBasedOnSchemaFile.Length - 1 To 0 Step -1
                    otherCol = columnsBasedOnSchemaFile(i)
                    currentCol = TabUtils.FindColumn(columnsBasedOnMigrationFile, otherCol.UniqueName)
                    'If the column is not found (possibly renamed), count it as new
                    If IsNothing(currentCol) Then
                        numOfNewColumnsFromSchema += 1
                    End If
                Next i
                Dim fieldText As String
                Dim foundDelCol As Boolean = False
                ' One field node is added per migration-file column. Its text is the UniqueName
                ' plus a suffix for its action, e.g. "Price" with a Change action becomes "Price
                ' (changed)".
                For i = 0 To columnsBasedOnMigrationFile.Length - 1
                    currentCol = columnsBasedOnMigrationFile(i)
                    ' A column missing from the schema file is paired with itself.
                    otherCol = FindColumn(columnsBasedOnSchemaFile, currentCol.UniqueName)
                    If IsNothing(otherCol) Then
                        otherCol = currentCol
                    End If

                    fieldText = currentCol.UniqueName
                    Select Case tableSchemaMngr.GetColumnAction(currentCol)
                        Case SchemaManagement.ColumnSchemaChanges.MigrationAction.Delete
                            foundDelCol = True
                            fieldText = fieldText & " (deleted)"
                        Case SchemaManagement.ColumnSchemaChanges.MigrationAction.Add
                            fieldText = fieldText & " (added)"
                        Case SchemaManagement.ColumnSchemaChanges.MigrationAction.None
                            fieldText = fieldText
                        Case SchemaManagement.ColumnSchemaChanges.MigrationAction.Rename
                            fieldText = fieldText & " (renamed)"
                        Case SchemaManagement.ColumnSchemaChanges.MigrationAction.Change
                            fieldText = fieldText & " (changed)"
                        Case Else
                            'do nothing
                            fieldText = fieldText
                    End Select
                    node = AddNodeToDBTree(tableViewQueryNode, fieldText, 33, 33, DesignerTreeNode.TreeNodeType.DatabaseField, DesignerTreeNode.TreeNodeStatusType.Active, False)
                    node.Tag = connectionName
                    ' Columns with no pending action turn gray when the parent table is gray or
                    ' its text ends with "(added)", and take the default colour otherwise. Any
                    ' pending action colours the field orange.
                    If tableSchemaMngr.GetColumnAction(currentCol) = SchemaManagement.ColumnSchemaChanges.MigrationAction.None Then
                        If tableViewQueryNode.ForeColor = Color.DarkGray Then
                            node.ForeColor = Color.DarkGray
                        ElseIf tableViewQueryNode.Text.EndsWith("(added)") Then
                            node.ForeColor = Color.DarkGray
                        Else
                            node.ForeColor = System.Windows.Forms.Control.DefaultForeColor
                        End If
                    Else
                        node.ForeColor = Color.Orange
                    End If
                Next i

                'Adding the new columns back from the schema file since the column names have changed.
                For i = 0 To columnsBasedOnSchemaFile.Length - 1
                    ' A second pass over the schema-file columns asks for each column's action and
                    ' adds nodes only for Add and Rename. Schema columns with no action or another
                    ' action get no node from this pass.
                    otherCol = columnsBasedOnSchemaFile(i)
                    If Not IsNothing(otherCol) Then
                        fieldText = otherCol.UniqueName
                        Select Case tableSchemaMngr.GetColumnAction(otherCol)
                            Case SchemaManagement.ColumnSchemaChanges.MigrationAction.Add
                                fieldText = fieldText & " (added)"
                                node = AddNodeToDBTree(tableViewQueryNode, fieldText, 33, 33, DesignerTreeNode.TreeNodeType.DatabaseField, DesignerTreeNode.TreeNodeStatusType.Active, False)
                                node.Tag = connectionName
                                node.ForeColor = Color.Orange
                            Case SchemaManagement.ColumnSchemaChanges.MigrationAction.None
                                ' nothing to do
                                fieldText = fieldText
                            Case SchemaManagement.ColumnSchemaChanges.MigrationAction.Rename
                                fieldText = fieldText & " (renamed)"
                                node = AddNodeToDBTree(tableViewQueryNode, fieldText, 33, 33, DesignerTreeNode.TreeNodeType.DatabaseField, DesignerTreeNode.TreeNodeStatusType.Active, False)
                                node.Tag = connectionName
                                node.ForeColor = Color.Orange
                            Case Else
                                'do nothing
                        End Select
                    End If
                Next i

                ' sort nodes in alphabetical order
                If (DirectCast(GalvaVik.DesignerUI.Main.MainForm.Instance.miView_DisplayAlphabetized, System.Windows.Forms.MenuItem)).Checked Then
                    ' Sorting happens only while the alphabetized display menu item is checked.
                    ' Nodes are keyed by Text under SortedList's default comparer, and two nodes
                    ' with identical text make Add throw, which ends the method with the unsorted
                    ' nodes in place.
                    Dim sortedList As SortedList = New SortedList()
                    For Each nodeToAdd As DesignerTreeNode In tableViewQueryNode.Nodes
                        sortedList.Add(nodeToAdd.Text, nodeToAdd)
                    Next

                    ' The children are cleared and re-added in key order, so the tree shows them
                    ' sorted.
                    tableViewQueryNode.Nodes.Clear()
                    Dim dictionaryEnumerator As System.Collections.IDictionaryEnumerator = sortedList.GetEnumerator()
                    While dictionaryEnumerator.MoveNext()
                        tableViewQueryNode.Nodes.Add(DirectCast(dictionaryEnumerator.Value, DesignerTreeNode))
                    End While
                End If
            Catch
            Finally
                Me.ResumeLayout()
            End Try
        End Sub

        ''' <summary>
        ''' Creates the Databases root if needed, then adds a node for each configured connection
        ''' and prunes the old children.
        ''' </summary>
        Friend Sub InitializeDatabaseNode(Optional ByVal selectChangedNode As Boolean = False)

            ' The root is created only once, and later calls reuse it.
            If IsNothing(_databaseNode) Then
                _databaseNode = AddNodeToDBTree(RootNode, "Databases", 2, 2, DesignerTreeNode.TreeNodeType.Generic, DesignerTreeNode.TreeNodeStatusType.Active, False)
            End If

            Dim tempApplicationDirectory As String
            Dim tempSelectedNode As DesignerTreeNode

            tempApplicationDirectory = ApplicationDirectory
            tempSelectedNode = DatabaseNode

            Dim newNode As DesignerTreeNode = Nothing

            Dim dbconnList As DatabaseConnectionList = Nothing
            ' If reading from the application directory fails, the parameterless constructor is
            ' tried. If that fails too, the method returns before any existing node is touched.
            Try
                dbconnList = New DatabaseConnectionList(ApplicationDirectory, DatabaseConnectionList.RetrievalType.ByDirectory)
            Catch ex As Exception
                Try
                    dbconnList = New DatabaseConnectionList()
                Catch ex2 As Exception
                    Return
                End Try
            End Try

            Dim connVector As ArrayList = dbconnList.GetArrayList()
            Dim de As System.Collections.IEnumerator = connVector.GetEnumerator()
            Dim lastConnectionName As String = ""
            Dim lastConnectionDisplayName As String = ""
            Dim lastHost As String = ""
            ' Maps each ConnectionName to its connection. A second connection with the same name
            ' makes Add throw, which is not caught here.
            Dim htNodes As Hashtable = New Hashtable()
            Dim nodeNames As ArrayList = New ArrayList()
            Dim htHostNodes As Hashtable = New Hashtable

            Dim nodeAdded As Boolean = False

            ' The wait cursor covers connection verification, which can be slow, and the original
            ' cursor is restored after pruning.
            Dim origCursor As Cursor = Cursor.Current
            Cursor.Current = Cursors.WaitCursor
            'get rid of previously added nodes
            For Each oldNode As PrunableTreeNode In tempSelectedNode.Nodes
                'Force a re-draw of the subtree
                SetSubtreeDirty(oldNode)
            Next

            ' Both flags are cleared before the rebuild starts.
            _forceRefreshDatabasesTree = False
            _selectChangedNode = False

            While (de.MoveNext())
                Dim [dbAttribs] As BaseClasses.Configuration.DatabaseConnection = DirectCast((de.Current), BaseClasses.Configuration.DatabaseConnection)
                htNodes.Add((([dbAttribs].ConnectionName)), [dbAttribs])
                Dim errMsg As String = Nothing
                Dim unreachableDB As Boolean = False
                ' A connection counts as usable only if it can be reached and the user's
                ' permissions then pass. errMsg is reset between the two checks, and the combined
                ' result goes to AddDatabaseConnectionNode.
                nodeAdded = SchemaLookup.VerifyConnection([dbAttribs], errMsg, unreachableDB, False)
                If nodeAdded Then
                    errMsg = Nothing
                    nodeAdded = SchemaLookup.VerifyUserPermission([dbAttribs], errMsg)
                End If

                AddDatabaseConnectionNode(tempSelectedNode, [dbAttribs], nodeAdded)
            End While

            Dim lastCode As String = ""
            If Not IsNothing(tempSelectedNode) Then
                ' Prune runs once, after every connection node has been added, over the children
                ' that were marked dirty earlier.
                Prune(tempSelectedNode, False)
            End If
            Cursor.Current = origCursor

            ' After the rebuild, the database and stored-procedure nodes are both flagged as not
            ' yet refreshed.
            _databaseNodeNotRefreshYet = True
            _storedProceduresNodeNotRefreshYet = True
        End Sub

#End Region

    End Class

End Namespace
