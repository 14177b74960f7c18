' Scans table definitions on a worker thread and suggests virtual primary keys and virtual foreign
' keys, showing them as checkable nodes in two tree views owned by the wizard. Process walks each
' table, and ProcessTableDefinition builds one table node per tree and adds candidate column nodes
' under it. Every change to a tree is handed to the main form's thread through Invoke. Related
' tables are looked up in, and added to, a hashtable shared with the caller, under a lock. After
' each table, success or the caught exception is reported to the wizard's Step4 together with the
' running found flags.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports BaseClasses
Imports BaseClasses.Utils
Imports System.Runtime.Remoting.Contexts
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.DesignerUI
Imports BaseClasses.Data
Imports XmlTableDefinition = GalvaVik.Designer.SchemaManagement.XmlTableDefinition
Imports ForeignKey = GalvaVik.Designer.SchemaManagement.ForeignKey
Imports System.Runtime.InteropServices

Namespace Designer
    <Synchronization()> _
    Class DatabaseTuningThread : Inherits BaseProcessingThread
#Region "Member Variables"
        Private _needToRefresh As Boolean = False
        Private tabledefs As List(Of XmlTableDefinition)
        Private _selectedTableToSuggest As Hashtable
        ''' <summary>
        ''' Cache of table definitions keyed by DatabaseTuningStep.GetTableDefinitionHashkey. It is
        ''' shared by reference with the caller and locked while it is read or filled.
        ''' </summary>
        Private _tableDefinitionMap As Hashtable
        Private appwiz As DesignerUI.AppWizard
        Private trvVPK As TreeView
        Private trvVFK As TreeView
        Private _tableToMans() As TableToManage

        ' declare window messages as constants
        Const TV_FIRST As Integer = &H1100
        ''' <summary>
        ''' Tree-view message codes are offsets from TV_FIRST, so TVM_SETITEM works out to
        ''' &amp;H1100 + 13 = &amp;H110D.
        ''' </summary>
        Const TVM_SETIMAGELIST As Integer = (TV_FIRST + 9)
        Const TVM_GETITEM As Integer = (TV_FIRST + 12)
        Const TVM_SETITEM As Integer = (TV_FIRST + 13)
        Const TVM_HITTEST As Integer = (TV_FIRST + 17)
        Const TVSIL_STATE As Integer = 2
        Const TVIF_STATE As Integer = &H8
        Const TVIF_HANDLE As Integer = &H10
        ''' <summary>
        ''' Bits 12 to 15 of a tree item's state hold its state-image index, which is what draws the
        ''' item's check box.
        ''' </summary>
        Friend Const TVIS_STATEIMAGEMASK As Integer = &HF000
        Friend Const TVHT_ONITEMSTATEICON As Integer = &H40

        ''' <summary>
        ''' Each flag is set once any processed table yields a new suggestion and is never reset in
        ''' this class, so the value reported for each table covers every table processed so far by
        ''' this instance.
        ''' </summary>
        Friend foundVPKeys As Boolean
        Friend foundVFKeys As Boolean
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Only references are stored, so the trees and the map stay shared with the caller.
        ''' </summary>
        Friend Sub New(ByRef tabledefinitions As List(Of XmlTableDefinition), ByRef tableDefinitionMap As Hashtable, ByRef appwizard As DesignerUI.AppWizard, ByRef vfktree As TreeView, ByRef vpktree As TreeView, ByVal tableToMans() As TableToManage)
            _tableDefinitionMap = tableDefinitionMap
            appwiz = appwizard
            tabledefs = tabledefinitions
            trvVFK = vfktree
            trvVPK = vpktree
            _tableToMans = tableToMans
        End Sub

#End Region


        ''' <summary>
        ''' Process method: threaded starting point
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overloads Overrides Sub Process()
            ' Tables are handled one after another in list order. Each call catches its own
            ' errors, so one failing table does not stop the rest.
            For Each tabledef As XmlTableDefinition In tabledefs
                ProcessTableDefinition(tabledef)
            Next
        End Sub

        Private Sub ProcessTableDefinition(ByVal tabledef As XmlTableDefinition)
            Try
                Dim foundPossibleKey As Boolean
                Dim vpkvfks As New ArrayList
                Dim vfknodes As New ArrayList()
                Dim displayTableName As String = TableNamingManager.GetSchemaAndTableDisplayText(tabledef.TableName, False)
                Dim tableUniqueName As String = tabledef.TableName
                ' Reuses a table node left in the tree by an earlier run. Otherwise it builds a
                ' detached node whose Tag holds the unique name, so the node can be found again
                ' later.
                Dim VPKNode As TreeNode = DatabaseTuningStep.FindNodeByTableUniqueName(trvVPK, tableUniqueName)
                If VPKNode Is Nothing Then
                    VPKNode = New TreeNode(displayTableName)
                    VPKNode.Tag = tableUniqueName
                End If

                Dim VFKNode As TreeNode = DatabaseTuningStep.FindNodeByTableUniqueName(trvVFK, tableUniqueName)
                If VFKNode Is Nothing Then
                    VFKNode = New TreeNode(displayTableName)
                    VFKNode.Tag = tableUniqueName
                End If

                foundPossibleKey = True

                For Each col As ColumnDefinition In tabledef.GetColumns
                    Dim strColName As String = BaseClasses.Utils.StringUtils.InvariantUCase(col.DisplayName)
                    If (foundPossibleKey) Then
                        ' Virtual primary keys are suggested only for tables with no real primary
                        ' key.
                        If Not tabledef.HasPrimayKey Then
                            If (DatabaseTuningStep.IsAPossibleVirtualKey(col, False)) Then
                                Dim displayText As String = col.DisplayName
                                ' Columns already listed under the table node are skipped, so
                                ' rerunning adds no duplicates.
                                Dim childNode As TreeNode = DatabaseTuningStep.FindNodeByText(VPKNode.Nodes, displayText)
                                If childNode Is Nothing Then
                                    childNode = New TreeNode(displayText)
                                    childNode.Tag = col
                                    ' Only new nodes are counted, so a table whose candidates were
                                    ' all present already does not set foundVPKeys.
                                    vpkvfks.Add(childNode)
                                    Dim nodeList As New ArrayList()
                                    ' TreeNodeCollection has no binary search, so the children are
                                    ' copied into an ArrayList first.
                                    nodeList.AddRange(VPKNode.Nodes)
                                    Dim index As Integer = nodeList.BinarySearch(childNode, New NodeComparer)
                                    ' When there is no match, BinarySearch returns the bitwise
                                    ' complement of the insertion point. For example, with
                                    ' children A and C, searching for B returns -2, and Not -2
                                    ' gives 1, which inserts B between them. The order holds only
                                    ' while the children are already sorted by NodeComparer.
                                    If index < 0 Then
                                        index = Not (index)
                                    End If
                                    ' Invoke runs InsertNode on the main form's thread and waits
                                    ' for it, since the table node may already belong to a live
                                    ' TreeView.
                                    DesignerUI.Main.MainForm.Instance.Invoke(New Insert(AddressOf InsertNode), New Object() {VPKNode.Nodes, index, childNode})
                                End If
                            End If
                        End If
                    End If
                    ' A foreign-key suggestion needs a column that could be a key and that has no
                    ' explicit foreign key yet.
                    If DatabaseTuningStep.IsAPossibleVirtualKey(col, True) AndAlso col.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit).Count = 0 Then
                        ' Candidate table names and key column names both come from the column's
                        ' display name, and every pairing of the two is tried below.
                        Dim tableNames As ArrayList = DatabaseTuningStep.FindPossibleRelatedTableName(col.DisplayName)
                        Dim columnNames As ArrayList = DatabaseTuningStep.FindPossibleRelatedKeyName(col.DisplayName)
                        For Each strTableName As String In tableNames
                            ' Builds the candidate's unique name on the same server, database and
                            ' owner as the current table.
                            Dim tablename As String = TableNamingManager.GetTableUniqueName(tabledef.Connection.DatabaseServer, tabledef.Connection.DatabaseName, tabledef.Owner, strTableName)
                            ' Skips candidates that name the column's own table, so no
                            ' self-referencing key is suggested.
                            If (String.Compare(tablename, col.TableDef.TableName, StringComparison.InvariantCultureIgnoreCase) <> 0) Then
                                Dim relatedTableDef As XmlTableDefinition = Nothing
                                ' Lookup, load and add happen under one lock, so two threads
                                ' cannot both miss and then add the same table. Hashtable.Add
                                ' would throw on the duplicate key.
                                SyncLock _tableDefinitionMap
                                    relatedTableDef = CType(_tableDefinitionMap(DatabaseTuningStep.GetTableDefinitionHashkey(tabledef, tablename)), XmlTableDefinition)
                                    If (relatedTableDef Is Nothing) Then
                                        ' On a cache miss the table is loaded through the column's
                                        ' own connection. Nothing means no such table, and the
                                        ' candidate is dropped.
                                        relatedTableDef = ApplicationFunctions.GetTableDefinition(tablename, col.TableDef.Connection, True)
                                        ' Re-checks under the loaded table's own key before
                                        ' adding, because that key is built differently from the
                                        ' one used for the lookup.
                                        If relatedTableDef IsNot Nothing AndAlso _tableDefinitionMap(DatabaseTuningStep.GetTableDefinitionHashkey(relatedTableDef, "")) Is Nothing Then
                                            _tableDefinitionMap.Add(DatabaseTuningStep.GetTableDefinitionHashkey(relatedTableDef, ""), relatedTableDef)
                                        End If
                                    End If
                                End SyncLock
                                If Not relatedTableDef Is Nothing Then
                                    For Each colname As String In columnNames
                                        Dim relatedColumnDef As ColumnDefinition = relatedTableDef.GetColumnByDisplayName(colname)
                                        ' The target column must exist and have the same
                                        ' DatabaseType, so a column is never paired with a key of
                                        ' a different type.
                                        If (Not relatedColumnDef Is Nothing) AndAlso relatedColumnDef.DatabaseType = col.DatabaseType Then
                                            Dim pktTableName As String = TableNamingManager.GetTableNameFromTableUniqueName(relatedColumnDef.TableDef.TableName)
                                            ' The text has the form "column -> table.keycolumn",
                                            ' and it doubles as the duplicate check just below.
                                            Dim displayFKText As String = col.DisplayName & " -> " & pktTableName & "." & relatedColumnDef.DisplayName
                                            Dim fkcol As TreeNode = DatabaseTuningStep.FindNodeByText(VFKNode.Nodes, displayFKText)
                                            If fkcol Is Nothing Then
                                                fkcol = New TreeNode(displayFKText)

                                                Dim nodeList As New ArrayList()
                                                nodeList.AddRange(VFKNode.Nodes)
                                                Dim index As Integer = nodeList.BinarySearch(fkcol, New NodeComparer)
                                                If index < 0 Then
                                                    index = Not (index)
                                                End If
                                                DesignerUI.Main.MainForm.Instance.Invoke(New Insert(AddressOf InsertNode), New Object() {VFKNode.Nodes, index, fkcol})
                                            End If
                                            ' Even when a node with this text already exists, its
                                            ' Tag is replaced with fresh key information and the
                                            ' node is counted in vfknodes.
                                            Dim VFK As New ArrayList

                                            VFK.Add(New DesignerUI.TableProperties.TabUtils.FKFieldInfo(col.UniqueName, relatedColumnDef.UniqueName, False))

                                            Dim vfkinfoobj As New DesignerUI.VFKtoPKPair(col, relatedColumnDef)
                                            vfkinfoobj.FKInfo = New DesignerUI.TableProperties.TabUtils.FKInfo
                                            ' The name is built from "VFK_", the table's unique
                                            ' name and the column's unique name, made unique
                                            ' against an empty list.
                                            vfkinfoobj.FKInfo.KeyName = DatabaseTuningStep.GenerateUniqueForeignKeyName(New ArrayList, "VFK_" & col.TableDef.TableName & "_" & col.UniqueName)
                                            vfkinfoobj.FKInfo.ConnectionName = vfkinfoobj.ForeignKeyColumn.TableDef.Connection.ConnectionName
                                            vfkinfoobj.FKInfo.TableName = vfkinfoobj.ForeignKeyColumn.TableDef.TableName
                                            vfkinfoobj.FKInfo.TargetTableOwner = ""
                                            vfkinfoobj.FKInfo.TargetTableName = relatedColumnDef.TableDef.TableName
                                            vfkinfoobj.FKInfo.TargetUniqueFieldNames = VFK
                                            vfkinfoobj.FKInfo.Virtual = True
                                            vfkinfoobj.FKInfo.TargetTableOwner = relatedColumnDef.TableDef.Owner

                                            ' The Tag carries the column pair plus an FKInfo
                                            ' describing the proposed key: source table, target
                                            ' table and owner, target fields, and Virtual set to
                                            ' True.
                                            fkcol.Tag = vfkinfoobj

                                            vfknodes.Add(fkcol)
                                        End If
                                    Next
                                End If
                            End If
                        Next

                    End If
                Next

                ' The lock serialises additions among threads that lock the same TreeView. A table
                ' node with no children is never added.
                SyncLock trvVPK
                    If VPKNode.Nodes.Count > 0 Then
                        DesignerUI.Main.MainForm.Instance.Invoke(New AddTableNodeToTreeViewDelegate(AddressOf AddTableNodeToTreeView), New Object() {VPKNode, tabledef.Connection, trvVPK})
                    End If
                End SyncLock

                SyncLock trvVFK
                    If VFKNode.Nodes.Count > 0 Then
                        DesignerUI.Main.MainForm.Instance.Invoke(New AddTableNodeToTreeViewDelegate(AddressOf AddTableNodeToTreeView), New Object() {VFKNode, tabledef.Connection, trvVFK})
                    End If
                End SyncLock

                If vpkvfks.Count > 0 Then foundVPKeys = True
                If (vfknodes.Count > 0) Then foundVFKeys = True
                ' Success is reported per table, not per run. The flags passed are the
                ' instance-wide ones, so they can be True for a table that found nothing.
                appwiz.Step4.HandleBuildTreeThreadDoneEvent(New DatabaseTuningThreadEventArg(True, Nothing, foundVPKeys, foundVFKeys, tabledef.TableName))
            Catch ex As Exception
                ' On any exception, the failure and the exception go to the same handler, with
                ' whatever the flags held at that point.
                appwiz.Step4.HandleBuildTreeThreadDoneEvent(New DatabaseTuningThreadEventArg(False, ex, foundVPKeys, foundVFKeys, tabledef.TableName))
            End Try
        End Sub

#Region "Add the node to treeview"
        ''' <summary>
        ''' Delegate shapes used to marshal InsertNode and AddTableNodeToTreeView through Invoke.
        ''' </summary>
        Friend Delegate Sub Insert(ByVal nodes As System.Windows.Forms.TreeNodeCollection, ByVal index As Integer, ByVal nodeToBeInserted As TreeNode)

        Friend Sub InsertNode(ByVal nodes As System.Windows.Forms.TreeNodeCollection, ByVal index As Integer, ByVal nodeToBeInserted As TreeNode)
            nodes.Insert(index, nodeToBeInserted)
        End Sub

        Private Delegate Sub AddTableNodeToTreeViewDelegate(ByVal node As TreeNode, ByVal connection As BaseClasses.Configuration.DatabaseConnection, ByVal tree As TreeView)
        ''' <summary>
        ''' Runs on the main form's thread. A node that already has a TreeView was found in the tree
        ''' earlier, so only its connection node is expanded. Otherwise the node is inserted in
        ''' sorted position under the connection node for its connection and unique name, and its
        ''' own check box is hidden so only its children stay checkable.
        ''' </summary>
        Private Sub AddTableNodeToTreeView(ByVal node As TreeNode, ByVal connection As BaseClasses.Configuration.DatabaseConnection, ByVal tree As TreeView)
            Dim connectionNode As TreeNode = DatabaseTuningStep.GetConnectionNode(tree, connection, node.Tag.ToString)
            If node.TreeView IsNot Nothing Then
                connectionNode.ExpandAll()
                Return
            End If
            Dim nodeList As New ArrayList()
            nodeList.AddRange(connectionNode.Nodes)
            Dim index As Integer = nodeList.BinarySearch(node, New NodeComparer)
            If index < 0 Then
                index = Not (index)
            End If
            InsertNode(connectionNode.Nodes, index, node)
            ' Must follow the insert, because the node's Handle refers to a native item only once
            ' the node is part of the tree.
            HideTreeNodeCheckBox(tree, node)
            connectionNode.ExpandAll()
        End Sub
#End Region

#Region " Code to test "

        Private Delegate Sub ChangeDisplayTableNameDelegate(ByVal node As TreeNode, ByVal text As String)

        Private Sub ChangeDisplayTableName(ByVal node As TreeNode, ByVal text As String)
            node.Text = text
        End Sub

        Friend WithEvents TextBox1 As System.Windows.Forms.TextBox

        Friend WithEvents TextBox2 As System.Windows.Forms.TextBox

#End Region

#Region "Annotate: Call SendMessage Twice in VB 2005 and VB 2008 to avoid a UTF conversion problem"

        Private Structure POINTAPI
            Friend x As Integer
            Friend y As Integer
        End Structure

        Private Structure TVITEM
            Friend mask As Integer
            Friend hItem As IntPtr
            Friend state As Integer
            Friend stateMask As Integer
            Friend pszText As Integer
            Friend cchTextMax As Integer
            Friend iImage As Integer
            Friend iSelectedImage As Integer
            Friend cChildren As Integer
            Friend lParam As Integer
        End Structure

        Private Structure TVHITTESTINFO
            Friend pt As POINTAPI
            Friend flags As Integer
            Friend hItem As IntPtr
        End Structure

        Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As IntPtr) As Integer

        Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As DatabaseTuningThread.TVITEM) As Integer

        Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As DatabaseTuningThread.TVHITTESTINFO) As Integer

        Friend Delegate Sub HideTreeNodeCheckBoxDelegate(ByVal tree As TreeView, ByVal node As TreeNode)

        ''' <summary>
        ''' Clears one node's state image by sending TVM_SETITEM straight to the tree's window.
        ''' TVIF_STATE marks only state and stateMask as valid, and stateMask limits the change to
        ''' the state-image bits.
        ''' </summary>
        Private Sub HideTreeNodeCheckBox(ByVal tree As TreeView, ByVal objTreeNode As TreeNode)
            Dim pItem As IntPtr
            Dim item As DatabaseTuningThread.TVITEM = New DatabaseTuningThread.TVITEM()

            'in a utf environment VB.NET 2005 and VB.NET 2008 fail to place the state image mask properly, so we do it differently
            item.hItem = objTreeNode.Handle
            item.mask = TVIF_STATE
            item.stateMask = DatabaseTuningThread.TVIS_STATEIMAGEMASK
            ' 1 And &HF000 evaluates to 0, so the state-image index becomes zero and no check box
            ' is drawn.
            item.state = 1 And &HF000

            ' The structure is copied into unmanaged memory so its address can go through the
            ' IntPtr overload. The block is freed once SendMessage returns, since SendMessage does
            ' not return until the window has handled the message.
            pItem = Marshal.AllocHGlobal(Marshal.SizeOf(item))
            Marshal.StructureToPtr(item, pItem, False)

            SendMessage(tree.Handle, DatabaseTuningThread.TVM_SETITEM, IntPtr.Zero.ToInt32, pItem)
            Marshal.FreeHGlobal(pItem)
        End Sub
#End Region
    End Class


End Namespace
