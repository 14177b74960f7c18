' Builds the designer's drag source tree and turns drops from it into markup and CDF compositors.
' The tree holds table fields, field labels, page and grand totals, and sum, count, average,
' minimum and maximum aggregates. InitializeTreeView rebuilds the whole tree, saving which nodes
' were expanded before the rebuild and reopening them afterwards. Aggregate categories start with
' placeholder children, which the two expand handlers swap for real nodes on demand. The first
' aggregate drag after a population walks foreign keys from the current layout table through
' AddRelatives to attach join paths. Drop shows a wizard for aggregates and passes its choices to
' AddControlToCBF, which registers a literal compositor and a data source compositor.
Option Strict On
Option Explicit On
Imports System.Windows.Forms
Imports GalvaVik.Designer.ID
Imports GalvaVik.Licensing
Imports GalvaVik.Designer.NamingPolicy
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.SchemaManagement.Common
Imports GalvaVik.Designer.Definition
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Designer.CustomDataGrid
Imports GalvaVik.Designer.DataLayout
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Generated
Imports JoinsListType = GalvaVik.Designer.Cdf.Generated.JoinsListType
Imports JoinType = GalvaVik.Designer.Cdf.Generated.JoinType
Imports GalvaVik.Designer
Imports GalvaVik.AppForm
Imports GalvaVik.AppFlash
Imports System.Drawing
Imports System.Linq


Namespace DesignerUI

    ''' <summary>
    ''' Overrides InitializeTreeView, Drop and GetHTMLToInsert. The other members either react to
    ''' trFields events or are called from these overrides and handlers.
    ''' </summary>
    Friend Class FieldTab
        ''' <summary>
        ''' These five captions are both the Text and the Name of the aggregate category nodes,
        ''' because PopulatePanelNodes sets both. That is why Nodes.Item(Sums) lookups by key and
        ''' Select Case on Text both find the categories. Changing one of these strings changes both
        ''' the label shown and the lookup key.
        ''' </summary>
        Const Maxs As String = "Maximum of ..."
        Const Mins As String = "Minimum of ..."
        Const Avgs As String = "Average of ..."
        Const Sums As String = "Sum of ..."
        Const Counts As String = "Count of ..."
        ''' <summary>
        ''' Captions of the two totals root nodes. They are also passed to AddTotals as the total
        ''' type stored on each column's TotalsTreeObject, so the two roots give different objects
        ''' for the same column.
        ''' </summary>
        Friend Const grandTotal As String = "Grand Total"
        Friend Const pageTotal As String = "Page Total"
        ''' <summary>
        ''' Names given to the label TotalsTreeObject placed first under each totals root by
        ''' PopulateTotal.
        ''' </summary>
        Friend Const grandTotalLabel As String = "GrandTotalLabel"
        Friend Const pageTotalLabel As String = "PageTotalLabel"
        ''' <summary>
        ''' Starting depth budget for AddRelatives. Each recursion level subtracts 1, plus (outgoing
        ''' keys + references) / divisionConst. For example, a table with 3 outgoing keys and 3
        ''' references costs 1 + 6/60 = 1.1 for the next level.
        ''' </summary>
        Friend Const joinNestedLevel As Integer = 6
        Friend Const divisionConst As Double = 60
        ''' <summary>
        ''' Extra cost when AddRelatives revisits a table already on its path. At 0, a revisit costs
        ''' no more than any other level, so a loop over related tables ends only when the depth
        ''' budget runs out.
        ''' </summary>
        Friend Const substructForSelf As Double = 0
        ''' <summary>
        ''' Each entry is the list of node texts from a root down to a node that was expanded before
        ''' the last rebuild, for example a server node text followed by "Sum of ...".
        ''' SetExpandedSubNodes removes items from these lists as it matches them.
        ''' </summary>
        Private _ExpandedNodes As List(Of List(Of String))
        ''' <summary>
        ''' The 'Fields for' and 'Labels for' group nodes are remembered only as yes/no flags, not
        ''' as paths. The fields flag starts True, so the first build opens the first fields group.
        ''' SetExpandedFieldAndLabelNodes resets each flag once it has been used.
        ''' </summary>
        Private _ShouldExpandField As Boolean = True
        Private _ShouldExpandLabel As Boolean = False
        ''' <summary>
        ''' True while InitializeTreeView rebuilds the tree, so BeforeExpand skips lazy loading for
        ''' nodes touched during the rebuild.
        ''' </summary>
        Private initializing As Boolean = False

        Friend Sub New()
            MyBase.New()
            ' The list must exist before InitializeTreeView first calls PopulateExtendedNodes,
            ' which clears it.
            _ExpandedNodes = New List(Of List(Of String))
            InitializeComponent()
        End Sub

        'Drag and drop, begin
        Private Sub TreeView1_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles trFields.ItemDrag
            ' Starts a copy drag of a clone of the dragged node. The clone's Tag is cloned too and
            ' given a unique name from BEditor, so the original node in the tree keeps its name
            ' for later drags. Nodes whose Tag is Nothing, such as placeholder children and plain
            ' text nodes, start no drag.
            Dim itemNode As TreeNode
            itemNode = TryCast(e.Item, TreeNode)

            'If treenode overload the shared icon
            If itemNode Is Nothing Then
                Exit Sub
            End If

            If itemNode.Tag Is Nothing Then
                Exit Sub
            End If


            ' Makes the dragged node the tree's selected node while the drag runs.
            itemNode.TreeView.SelectedNode = itemNode
            ' The exact GetType comparison, rather than TypeOf, means a subclass of one of these
            ' four tree object types falls through every branch and starts no drag.
            If itemNode.Tag.GetType Is GetType(FieldValueTreeObject) Then
                Dim valueObj As FieldValueTreeObject = TryCast(itemNode.Tag, FieldValueTreeObject)

                Dim uniqueName As String = BEditor.GetUniqueName(valueObj.Name, False, True)
                Dim dragedNode As TreeNode = CType(CType(e.Item, TreeNode).Clone(), TreeNode)
                dragedNode.Tag = CType(CType(e.Item, TreeNode).Tag, FieldValueTreeObject).Clone()
                If uniqueName IsNot Nothing Then
                    CType(dragedNode.Tag, FieldValueTreeObject).Name = uniqueName
                End If
                trFields.DoDragDrop(dragedNode, DragDropEffects.Copy)
            ElseIf itemNode.Tag.GetType Is GetType(FieldLabelTreeObject) Then
                Dim labelObj As FieldLabelTreeObject = TryCast(itemNode.Tag, FieldLabelTreeObject)

                ' For the modern family, every "Label" in the name becomes "SortLabel" before
                ' uniquing. For example, a name OrderDateLabel becomes OrderDateSortLabel.
                Dim uniqueName As String = labelObj.Name
                If SharedUtils.IsModernFamily Then
                    uniqueName = uniqueName.Replace("Label", "SortLabel")
                End If
                uniqueName = BEditor.GetUniqueName(uniqueName, False, True)
                Dim dragedNode As TreeNode = CType(CType(e.Item, TreeNode).Clone(), TreeNode)
                dragedNode.Tag = CType(CType(e.Item, TreeNode).Tag, FieldLabelTreeObject).Clone()
                If uniqueName IsNot Nothing Then
                    CType(dragedNode.Tag, FieldLabelTreeObject).Name = uniqueName
                End If
                trFields.DoDragDrop(dragedNode, DragDropEffects.Copy)
            ElseIf itemNode.Tag.GetType Is GetType(SumsAndCountsTreeObject) Then

                Dim sumsObj As SumsAndCountsTreeObject = TryCast(itemNode.Tag, SumsAndCountsTreeObject)

                Try
                    'we add relative join list for sumscounts objects dragged from existing relatives
                    'they are only appropriate for calculation (Sum, Count, etc)
                    'we only add once for parent fields, lets take the first one
                    If _ShouldAddRelativeJoinList AndAlso sumsObj.Payload.TargetTable.ConnectionName = BEditor.TableDefinition.ConnectionName Then
                        ' With one connection, the five category nodes sit at the tree root and
                        ' are found by Name. Whatever the local names say, the node found under
                        ' Sums is passed to AddRelatives as its sumNode argument, and the node
                        ' found under Counts as its countNode argument.
                        Dim countNode As TreeNode = trFields.Nodes.Item(Sums)
                        Dim totalNode As TreeNode = trFields.Nodes.Item(Counts)
                        Dim avgNode As TreeNode = trFields.Nodes.Item(Avgs)
                        Dim minNode As TreeNode = trFields.Nodes.Item(Mins)
                        Dim maxNode As TreeNode = trFields.Nodes.Item(Maxs)
                        ' With several connections, the categories sit under a server node. A
                        ' Count item is a table node directly under the Counts category, so
                        ' Parent.Parent is the server node. Every other action's item is a field
                        ' under a table under its category, so Parent.Parent.Parent is needed to
                        ' reach the server node.
                        If BEditor.SchemaManager.ConnectionMap.Count > 1 Then
                            If sumsObj.Payload.Action = BlockEditor.SumsAndCountsPayload.Actions.Count Then
                                countNode = itemNode.Parent.Parent.Nodes.Item(Sums)
                                totalNode = itemNode.Parent.Parent.Nodes.Item(Counts)
                                avgNode = itemNode.Parent.Parent.Nodes.Item(Avgs)
                                minNode = itemNode.Parent.Parent.Nodes.Item(Mins)
                                maxNode = itemNode.Parent.Parent.Nodes.Item(Maxs)
                            Else
                                countNode = itemNode.Parent.Parent.Parent.Nodes.Item(Sums)
                                totalNode = itemNode.Parent.Parent.Parent.Nodes.Item(Counts)
                                avgNode = itemNode.Parent.Parent.Parent.Nodes.Item(Avgs)
                                minNode = itemNode.Parent.Parent.Parent.Nodes.Item(Mins)
                                maxNode = itemNode.Parent.Parent.Parent.Nodes.Item(Maxs)
                            End If
                        End If
                        ' Walks foreign keys outward from the current layout table, starting with
                        ' an empty join list and an empty path. It attaches join lists to existing
                        ' aggregate nodes and adds any that are missing.
                        AddRelatives(countNode, totalNode, avgNode, minNode, maxNode, New List(Of BlockEditor.Join), BEditor.CurLayoutTable, New List(Of String), joinNestedLevel)
                        ' Nodes that AddRelatives queued for removal are taken out of the tree
                        ' once the walk ends.
                        For Each item As TreeNode In _tempNodesToRemoved
                            item.Remove()
                        Next
                    End If
                Catch ex As Exception
                Finally
                    _ShouldAddRelativeJoinList = False
                End Try

                Dim uniqueName As String = BEditor.GetUniqueName(sumsObj.Name, False, True)
                Dim dragedNode As TreeNode = CType(CType(e.Item, TreeNode).Clone(), TreeNode)
                dragedNode.Tag = CType(CType(e.Item, TreeNode).Tag, SumsAndCountsTreeObject).Clone()
                If uniqueName IsNot Nothing Then
                    CType(dragedNode.Tag, SumsAndCountsTreeObject).Name = uniqueName
                End If
                trFields.DoDragDrop(dragedNode, DragDropEffects.Copy)
            ElseIf itemNode.Tag.GetType Is GetType(TotalsTreeObject) Then

                Dim totalsObj As TotalsTreeObject = TryCast(itemNode.Tag, TotalsTreeObject)

                ' The totals object's name is reduced to its table name part before a unique name
                ' is requested.
                Dim uniqueName As String = BEditor.GetUniqueName(TableNamingManager.GetTableNameFromTableUniqueName(totalsObj.Name), False, True)
                Dim dragedNode As TreeNode = CType(CType(e.Item, TreeNode).Clone(), TreeNode)
                dragedNode.Tag = CType(CType(e.Item, TreeNode).Tag, TotalsTreeObject).Clone()
                If uniqueName IsNot Nothing Then
                    CType(dragedNode.Tag, TotalsTreeObject).Name = uniqueName
                End If
                trFields.DoDragDrop(dragedNode, DragDropEffects.Copy)
            End If
        End Sub

        'Drag and drop, end
        Private Sub AddFields(ByVal tableDef As XmlTableDefinition, ByVal tableAlias As String, ByVal node As TreeNode, ByVal panelType As String)
            ' Adds one FieldValueTreeObject child per column of tableDef under node. Child names
            ' get the table alias as a prefix when there is one, e.g. alias o and column Amount
            ' give o.Amount, while the node text stays the display name. The node's Tag must be a
            ' FieldValueTreeObject, because its DatabaseTable is read before the null checks and
            ' shared with every child.
            Dim databaseTableObj As DatabaseTable = CType(node.Tag, FieldValueTreeObject).DatabaseTable
            If tableDef Is Nothing Then
                Return
            End If
            If tableDef.GetColumns Is Nothing Then
                Return
            End If
            For Each column As ColumnDefinition In tableDef.GetColumns
                Dim uniqueName As String = column.UniqueName
                If tableAlias <> "" Then
                    uniqueName = tableAlias & "." & uniqueName
                End If
                Dim valueTreeObject As New FieldValueTreeObject(uniqueName, column.DisplayName, True, panelType)
                valueTreeObject.DatabaseTable = databaseTableObj
                Dim valueNode As New TreeNode(column.DisplayName)
                valueNode.Tag = valueTreeObject
                node.Nodes.Add(valueNode)
            Next
        End Sub

        ''' <summary>
        ''' Lazy loading for the aggregate categories: a single "BOGUS" child marks a category that
        ''' was never filled. Expanding any one of them fills all five sibling categories at once,
        ''' because PopulatePanelNodes clears and refills them together when populateBogus is False.
        ''' Per-table nodes use a different "Bogus" placeholder, which AfterExpand handles.
        ''' </summary>
        Private Sub trFields_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles trFields.BeforeExpand
            If initializing Then
                Return
            End If
            'Try to expand a panelObjects node, we have to expand the sumNode/maxNode/minnode/avgNode/tableNode instead if the count of the
            'children is 1 and the child node text is equal to BOGUS
            If e.Node.Nodes.Count = 1 AndAlso e.Node.Nodes.Item(0).Text = "BOGUS" Then
                Dim connectionName As String = BEditor.CurrentDBConnection.ConnectionName
                Dim avgNode, maxNode, minNode, countNode, sumNode As TreeNode
                Dim nodeCollection As TreeNodeCollection
                ' A category at the root belongs to the current connection. Under a server node,
                ' the parent's Name holds the connection name that InitializeTreeView assigned.
                If e.Node.Parent Is Nothing Then
                    nodeCollection = trFields.Nodes
                Else
                    nodeCollection = e.Node.Parent.Nodes
                    connectionName = e.Node.Parent.Name
                End If
                For Each item As TreeNode In nodeCollection
                    Select Case item.Text
                        Case Sums
                            sumNode = item
                        Case Counts
                            countNode = item
                        Case Avgs
                            avgNode = item
                        Case Mins
                            minNode = item
                        Case Maxs
                            maxNode = item
                    End Select
                Next
                PopulatePanelNodes(connectionName, sumNode, countNode, avgNode, minNode, maxNode, False)
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the whole tree. PopulateExtendedNodes must capture expansion state before
        ''' Nodes.Clear, and SetExpandedNodes must restore it after all nodes exist. BeginUpdate,
        ''' with EndUpdate in Finally, suppresses repainting even on the early exit or an error.
        ''' </summary>
        Protected Overrides Sub InitializeTreeView()
            Try
                initializing = True

                trFields.BeginUpdate()
                PopulateExtendedNodes()
                trFields.Nodes.Clear()
                ' With no panel prototype, the tree holds only a text node. Exit Sub still runs
                ' the Finally block, which ends the update and resets initializing.
                If MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType Is Nothing Then
                    trFields.Nodes.Add("No object for dragging and dropping")
                    Exit Sub
                End If
                Dim dictEnumerator As IDictionaryEnumerator = BEditor.SchemaManager.ConnectionMap.GetEnumerator
                Dim sumsandcountnodedict As New Dictionary(Of String, TreeNode)
                ' With one connection, the loop body takes the Else branch on its single pass.
                While dictEnumerator.MoveNext
                    Dim sumNode As New TreeNode(Sums)
                    Dim countNode As New TreeNode(Counts)
                    Dim avgNode As New TreeNode(Avgs)
                    Dim minNode As New TreeNode(Mins)
                    Dim maxNode As New TreeNode(Maxs)
                    ' With several connections there is one server node per connection, named by
                    ' its connection name so BeforeExpand and the drag handler can read it. Only
                    ' the current connection gets fields, labels and totals. Every connection gets
                    ' the five aggregate categories, added in the order count, sum, average, max,
                    ' min, each starting with a placeholder.
                    If BEditor.SchemaManager.ConnectionMap.Count > 1 Then
                        Dim conn As BaseClasses.Configuration.DatabaseConnection = DirectCast(dictEnumerator.Value, BaseClasses.Configuration.DatabaseConnection)
                        Dim serverDbNode As New TreeNode(TableNamingManager.GetDatabaseAndServerDisplayText(conn.DatabaseServer, conn.DatabaseName))
                        serverDbNode.Name = conn.ConnectionName
                        trFields.Nodes.Add(serverDbNode)
                        If conn.ConnectionName = BEditor.CurrentDBConnection.ConnectionName Then
                            PopulateFields(serverDbNode.Nodes)
                            PopulateLabels(serverDbNode.Nodes)
                            serverDbNode.Nodes.Add(countNode)
                            serverDbNode.Nodes.Add(sumNode)
                            serverDbNode.Nodes.Add(avgNode)
                            serverDbNode.Nodes.Add(maxNode)
                            serverDbNode.Nodes.Add(minNode)
                            PopulatePanelNodes(conn.ConnectionName, sumNode, countNode, avgNode, minNode, maxNode, True)
                            PopulateTotal(serverDbNode.Nodes)
                        Else
                            serverDbNode.Nodes.Add(countNode)
                            serverDbNode.Nodes.Add(sumNode)
                            serverDbNode.Nodes.Add(avgNode)
                            serverDbNode.Nodes.Add(maxNode)
                            serverDbNode.Nodes.Add(minNode)
                            PopulatePanelNodes(conn.ConnectionName, sumNode, countNode, avgNode, minNode, maxNode, True)
                        End If
                    Else
                        PopulateFields(trFields.Nodes)
                        PopulateLabels(trFields.Nodes)
                        trFields.Nodes.Add(countNode)
                        trFields.Nodes.Add(sumNode)
                        trFields.Nodes.Add(avgNode)
                        trFields.Nodes.Add(maxNode)
                        trFields.Nodes.Add(minNode)
                        PopulatePanelNodes(BEditor.CurrentDBConnection.ConnectionName, sumNode, countNode, avgNode, minNode, maxNode, True)
                        PopulateTotal(trFields.Nodes)
                    End If
                End While
                ' Cleared before expansion is restored, so reopening a saved aggregate category
                ' does run the lazy load in BeforeExpand.
                initializing = False
                SetExpandedNodes()
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            Finally
                initializing = False
                trFields.EndUpdate()
            End Try
        End Sub

        ''' <summary>
        ''' Records the expansion state of the current tree into _ExpandedNodes and the two flags,
        ''' ahead of a rebuild. The list is cleared first so only the tree being replaced counts.
        ''' The flags are not cleared here, so a True flag survives until it is used. Errors are
        ''' ignored.
        ''' </summary>
        Private Sub PopulateExtendedNodes()
            Try
                _ExpandedNodes.Clear()
                If trFields Is Nothing OrElse trFields.Nodes.Count <= 0 Then
                    Exit Sub
                End If
                For Each currentNode As TreeNode In trFields.Nodes
                    PopulatExtendedNodesForSubTree(currentNode)
                Next
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Only expanded nodes are recorded, and only their children are visited, so a node hidden
        ''' under a collapsed parent is not remembered. The fields and labels group nodes become
        ''' flags, and their children are not walked. The path is built by following Parent links
        ''' and inserting each text at the front, which gives root-first order.
        ''' </summary>
        Private Sub PopulatExtendedNodesForSubTree(ByVal tNode As TreeNode)
            If tNode Is Nothing Then
                Exit Sub
            End If

            If tNode.IsExpanded Then
                If tNode.Text.StartsWith("Fields for ") Then
                    _ShouldExpandField = True
                ElseIf tNode.Text.StartsWith("Labels for ") Then
                    _ShouldExpandLabel = True
                Else
                    Dim tNodeList As List(Of String) = New List(Of String)
                    tNodeList.Add(tNode.Text)
                    Dim cNode As TreeNode = tNode.Parent
                    While cNode IsNot Nothing
                        tNodeList.Insert(0, cNode.Text)
                        cNode = cNode.Parent
                    End While
                    _ExpandedNodes.Add(tNodeList)
                    If tNode.Nodes.Count > 0 Then
                        For Each cTNode As TreeNode In tNode.Nodes
                            PopulatExtendedNodesForSubTree(cTNode)
                        Next
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reopens the nodes recorded by PopulateExtendedNodes by matching each text path against
        ''' every root, then reopens the remembered fields and labels groups. If no path matched,
        ''' the first root is expanded so the rebuilt tree does not appear fully collapsed. Errors
        ''' are ignored.
        ''' </summary>
        Private Sub SetExpandedNodes()
            Try
                Dim gottenNodeExpanded As Boolean = False
                If _ExpandedNodes Is Nothing OrElse _ExpandedNodes.Count = 0 OrElse trFields Is Nothing OrElse trFields.Nodes.Count = 0 Then
                    trFields.Nodes(0).Expand() ' just expand root node
                Else
                    'set the rest of extended node
                    For Each eNodeList As List(Of String) In _ExpandedNodes
                        For Each cNode As TreeNode In trFields.Nodes
                            If SetExpandedSubNodes(cNode, eNodeList) Then
                                gottenNodeExpanded = True
                            End If
                        Next
                    Next
                End If
                'set extended nodes for Field and Label nodes
                For Each cNode As TreeNode In trFields.Nodes
                    SetExpandedFieldAndLabelNodes(cNode)
                Next
                If Not gottenNodeExpanded Then
                    trFields.Nodes(0).Expand() ' just expand root node
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Compares the head of cList with cNode's text. On a match it expands the node, removes
        ''' the head, and tries each child against the shortened list. Because cList is the stored
        ''' list itself, the removal lasts: for path [A, B], a match at root A leaves [B] for A's
        ''' children and for any later root. Returns True if at least one node was expanded.
        ''' </summary>
        Private Function SetExpandedSubNodes(ByRef cNode As TreeNode, ByRef cList As List(Of String)) As Boolean
            If cNode Is Nothing OrElse cList Is Nothing OrElse cList.Count = 0 Then
                Return False
            End If
            Dim gottenNodeExpanded As Boolean = False
            If cNode.Text = cList(0) Then
                cNode.Expand()
                gottenNodeExpanded = True
                cList.RemoveAt(0)
                If cNode.Nodes.Count > 0 Then
                    For Each cTNode As TreeNode In cNode.Nodes
                        If SetExpandedSubNodes(cTNode, cList) Then
                            gottenNodeExpanded = True
                        End If
                    Next
                End If
            End If
            Return gottenNodeExpanded
        End Function

        ''' <summary>
        ''' Depth-first search for the first 'Fields for' node and the first 'Labels for' node. Each
        ''' flag is used once, so at most one group of each kind is reopened, together with its
        ''' ancestors.
        ''' </summary>
        Private Sub SetExpandedFieldAndLabelNodes(ByRef cNode As TreeNode)
            If cNode Is Nothing Then
                Exit Sub
            End If

            If _ShouldExpandField AndAlso cNode.Text.StartsWith("Fields for ") Then
                cNode.Expand()
                ExpandAncestor(cNode)
                _ShouldExpandField = False
            ElseIf _ShouldExpandLabel AndAlso cNode.Text.StartsWith("Labels for ") Then
                cNode.Expand()
                ExpandAncestor(cNode)
                _ShouldExpandLabel = False
            End If

            If cNode.Nodes.Count > 0 Then
                For Each node As TreeNode In cNode.Nodes
                    SetExpandedFieldAndLabelNodes(node)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Expands node and every ancestor up to the root, since an expanded node under a collapsed
        ''' parent stays hidden.
        ''' </summary>
        Private Sub ExpandAncestor(ByVal node As TreeNode)
            If node IsNot Nothing Then
                node.Expand()
            End If
            If node.Parent IsNot Nothing Then
                ExpandAncestor(node.Parent)
            End If
        End Sub

        ''' <summary>
        ''' Adds one 'Fields for &lt;table&gt;' group under nodes for each entry in
        ''' BEditor.DBTables. Each group is tagged with a group FieldValueTreeObject carrying the
        ''' entry's DatabaseTable, filled through AddFields, and has its children sorted. The entry
        ''' key serves both for the display text and as the key into the alias map. Any exception
        ''' ends the loop silently, keeping the groups already added.
        ''' </summary>
        Private Sub PopulateFields(ByVal nodes As TreeNodeCollection)
            Dim de As DictionaryEntry
            Dim tableFieldNode As TreeNode = Nothing
            Try
                Dim panelType As String = Nothing
                If BEditor.PanelProtoType IsNot Nothing Then
                    panelType = BEditor.PanelProtoType.PanelType
                End If
                ' Aliases come from the block editor's table definition, keyed the same way as
                ' DBTables. A table without an alias gets an empty prefix.
                Dim aliasMap As IDictionary = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.TableDefinition.GetAllTableAlias
                Dim dEnumerator As IDictionaryEnumerator = BEditor.DBTables.GetEnumerator
                While dEnumerator.MoveNext
                    de = CType(dEnumerator.Current, DictionaryEntry)
                    ' Columns come from the currently linked definition of the table. When that
                    ' definition is Nothing, AddFields adds no children and the group stays empty.
                    Dim tableDef As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(CType(de.Value, DatabaseTable).TableName)
                    tableFieldNode = New TreeNode
                    Dim tableDisplay As String = TableNamingManager.GetSchemaAndTableDisplayText(CStr(de.Key), False)
                    tableFieldNode.Text = "Fields for " & tableDisplay
                    Dim valueTreeObject As FieldValueTreeObject
                    valueTreeObject = New FieldValueTreeObject(tableFieldNode.Text, tableFieldNode.Text, False, panelType)
                    valueTreeObject.DatabaseTable = CType(de.Value, DatabaseTable)
                    tableFieldNode.Tag = valueTreeObject
                    nodes.Add(tableFieldNode)
                    Dim tableAlias As String = ""
                    If aliasMap.Contains(de.Key) Then
                        tableAlias = aliasMap.Item(de.Key).ToString
                    End If
                    AddFields(tableDef, tableAlias, tableFieldNode, panelType)
                    CommonUtils.SubNodesSort(tableFieldNode, 0, 1)
                End While
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Same as PopulateFields, but with FieldLabelTreeObject tags and 'Labels for' group text,
        ''' and no panel type. Field and label groups for the same table therefore list the same
        ''' columns.
        ''' </summary>
        Private Sub PopulateLabels(ByVal nodes As TreeNodeCollection)
            Dim de As DictionaryEntry
            Dim tableFieldNode As TreeNode = Nothing
            Try
                Dim aliasMap As IDictionary = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.TableDefinition.GetAllTableAlias
                Dim dEnumerator As IDictionaryEnumerator = BEditor.DBTables.GetEnumerator
                While dEnumerator.MoveNext
                    de = CType(dEnumerator.Current, DictionaryEntry)
                    Dim tableDef As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(CType(de.Value, DatabaseTable).TableName)
                    tableFieldNode = New TreeNode
                    Dim tableDisplay As String = TableNamingManager.GetSchemaAndTableDisplayText(CStr(de.Key), False)
                    tableFieldNode.Text = "Labels for " & tableDisplay
                    Dim valueTreeObject As FieldLabelTreeObject
                    valueTreeObject = New FieldLabelTreeObject(tableFieldNode.Text, tableFieldNode.Text, False)
                    valueTreeObject.DatabaseTable = CType(de.Value, DatabaseTable)
                    tableFieldNode.Tag = valueTreeObject
                    nodes.Add(tableFieldNode)
                    Dim tableAlias As String = ""
                    If aliasMap.Contains(de.Key) Then
                        tableAlias = aliasMap.Item(de.Key).ToString
                    End If
                    AddLabels(tableDef, tableAlias, tableFieldNode)
                    CommonUtils.SubNodesSort(tableFieldNode, 0, 1)
                End While
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Builds two roots, Page Total and Grand Total. Each root first gets a label child, tagged
        ''' with the editor's table name and the matching label constant, then one child per table
        ''' holding that table's numeric columns from AddTotals. A table node left with no children
        ''' is removed, so tables without a numeric column do not appear.
        ''' </summary>
        Private Sub PopulateTotal(ByVal nodes As TreeNodeCollection)
            Dim de As DictionaryEntry
            Try
                Dim pageTotalsTreeNode As New TreeNode(pageTotal)
                Dim pageTotalsTreeObject As New TotalsTreeObject(Nothing, Nothing, Nothing, False)
                pageTotalsTreeNode.Tag = pageTotalsTreeObject

                Dim grandTotalsTreeNode As New TreeNode(grandTotal)
                Dim grandTotalsTreeObject As New TotalsTreeObject(Nothing, Nothing, Nothing, False)
                grandTotalsTreeNode.Tag = grandTotalsTreeObject

                nodes.Add(pageTotalsTreeNode)
                nodes.Add(grandTotalsTreeNode)

                Dim pageLabelTreeNode As New TreeNode("Page Totals Label")
                pageTotalsTreeObject = New TotalsTreeObject(BEditor.TableDefinition.TableName, Nothing, pageTotalLabel, True)
                pageLabelTreeNode.Tag = pageTotalsTreeObject
                pageTotalsTreeNode.Nodes.Add(pageLabelTreeNode)

                Dim grandLabelTreeNode As New TreeNode("Grand Totals Label")
                grandTotalsTreeObject = New TotalsTreeObject(BEditor.TableDefinition.TableName, Nothing, grandTotalLabel, True)
                grandLabelTreeNode.Tag = grandTotalsTreeObject
                grandTotalsTreeNode.Nodes.Add(grandLabelTreeNode)


                Dim aliasMap As IDictionary = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.TableDefinition.GetAllTableAlias
                Dim dEnumerator As IDictionaryEnumerator = BEditor.DBTables.GetEnumerator
                While dEnumerator.MoveNext
                    de = CType(dEnumerator.Current, DictionaryEntry)
                    Dim tableDef As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(CType(de.Value, DatabaseTable).TableName)
                    Dim pageTableNode As New TreeNode
                    Dim grandTableNode As New TreeNode
                    Dim tableDisplay As String = TableNamingManager.GetSchemaAndTableDisplayText(CStr(de.Key), False)
                    pageTableNode.Text = tableDisplay
                    grandTableNode.Text = tableDisplay
                    Dim tableAlias As String = ""
                    If aliasMap.Contains(de.Key) Then
                        tableAlias = aliasMap.Item(de.Key).ToString
                    End If
                    pageTotalsTreeObject = New TotalsTreeObject(pageTableNode.Text, pageTableNode.Text, "", False)
                    pageTotalsTreeObject.DatabaseTable = CType(de.Value, DatabaseTable)
                    pageTableNode.Tag = pageTotalsTreeObject
                    pageTotalsTreeNode.Nodes.Add(pageTableNode)

                    grandTotalsTreeObject = New TotalsTreeObject(grandTableNode.Text, grandTableNode.Text, "", False)
                    grandTotalsTreeObject.DatabaseTable = CType(de.Value, DatabaseTable)
                    grandTableNode.Tag = grandTotalsTreeObject
                    grandTotalsTreeNode.Nodes.Add(grandTableNode)

                    AddTotals(tableDef, tableAlias, pageTableNode, pageTotal)
                    AddTotals(tableDef, tableAlias, grandTableNode, grandTotal)

                    If pageTableNode.Nodes.Count = 0 Then
                        pageTableNode.Remove()
                    End If
                    If grandTableNode.Nodes.Count = 0 Then
                        grandTableNode.Remove()
                    End If

                End While
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Label version of AddFields, with the same alias prefixing and the same shared
        ''' DatabaseTable. Here the parent's Tag must be a FieldLabelTreeObject.
        ''' </summary>
        Private Sub AddLabels(ByVal tableDef As XmlTableDefinition, ByVal tableAlias As String, ByVal node As TreeNode)
            Dim databaseTableObj As DatabaseTable = CType(node.Tag, FieldLabelTreeObject).DatabaseTable
            If tableDef Is Nothing Then
                Return
            End If
            If tableDef.GetColumns Is Nothing Then
                Return
            End If
            For Each column As ColumnDefinition In tableDef.GetColumns
                Dim uniqueName As String = column.UniqueName
                If tableAlias <> "" Then
                    uniqueName = tableAlias & "." & uniqueName
                End If
                Dim labelTreeObject As New FieldLabelTreeObject(uniqueName, column.DisplayName, True)
                labelTreeObject.DatabaseTable = databaseTableObj
                Dim labelNode As New TreeNode(column.DisplayName)
                labelNode.Tag = labelTreeObject
                node.Nodes.Add(labelNode)
            Next
        End Sub
        ''' <summary>
        ''' Like AddFields, but it adds only columns whose type AppWizardUtils.isNumber accepts.
        ''' Each child records totalType (pageTotal or grandTotal), so the two roots give different
        ''' objects for the same column.
        ''' </summary>
        Private Sub AddTotals(ByVal tableDef As XmlTableDefinition, ByVal tableAlias As String, ByVal node As TreeNode, ByVal totalType As String)
            Dim databaseTableObj As DatabaseTable = CType(node.Tag, TotalsTreeObject).DatabaseTable
            If tableDef Is Nothing Then
                Return
            End If
            If tableDef.GetColumns Is Nothing Then
                Return
            End If
            For Each column As ColumnDefinition In tableDef.GetColumns
                If AppWizardUtils.isNumber(column.Type) Then
                    Dim uniqueName As String = column.UniqueName
                    If tableAlias <> "" Then
                        uniqueName = tableAlias & "." & uniqueName
                    End If
                    Dim totalTreeObject As New TotalsTreeObject(uniqueName, column.DisplayName, totalType, True)
                    totalTreeObject.DatabaseTable = databaseTableObj
                    Dim labelNode As New TreeNode(column.DisplayName)
                    labelNode.Tag = totalTreeObject
                    node.Nodes.Add(labelNode)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Registers two compositors in the current CDF for a dropped aggregate. The first is a
        ''' Literal, named by the dropped object's first name, whose initialize formula looks up a
        ''' value from the data source. The second is a DataSource holding selects, a table and a
        ''' join list. Both take the InsideControl of the node selected in the page object tree.
        ''' Drop sets droppedObj.Name and the payload before calling this.
        ''' </summary>
        Private Sub AddControlToCBF(ByVal droppedObj As SumsAndCountsTreeObject, ByVal IsInsideItemTemplate As Boolean, ByVal IsInsideRecordOrRepeater As Boolean, ByVal dataSourceName As String, ByVal jList As List(Of BlockEditor.Join), ByVal joinedTableAlias As String)
            Dim Content_CompositorForLiteral As ComponentAttributeGroup
            Dim ControlNameFromToolBox As String
            Dim Content_CompositorForDataSource As ComponentAttributeGroup
            If droppedObj Is Nothing Then
                Return
            End If
            If droppedObj.Names Is Nothing Then
                Return
            End If
            ' The first entry of Names becomes the literal control name and the key of its
            ' compositor.
            ControlNameFromToolBox = droppedObj.Names(0)

            Content_CompositorForLiteral = New ComponentAttributeGroup(ControlNameFromToolBox, "Literal")
            Content_CompositorForDataSource = New ComponentAttributeGroup(dataSourceName, "DataSource")
            Dim hostingControlOfCurrentSelectedNode As String = MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideControlFromParent(MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode.Text)
            If hostingControlOfCurrentSelectedNode IsNot Nothing AndAlso hostingControlOfCurrentSelectedNode.Trim <> "" Then
                Content_CompositorForLiteral.CreateOrUpdateAttribute("InsideControl", hostingControlOfCurrentSelectedNode)
                Content_CompositorForDataSource.CreateOrUpdateAttribute("InsideControl", hostingControlOfCurrentSelectedNode)
            End If
            If IsInsideItemTemplate OrElse DesignAndPreviewPage.GetInsideItemTemplateForBlankPanel() Then
                Content_CompositorForLiteral.CreateOrUpdateAttribute("InsideItemTemplate", "True")
            End If
            Dim cbfJoinList As JoinsListType()
            Dim cbfJoinListOfAJoin As List(Of JoinType)
            Dim tableRelatedToIndexField As String = ""
            Dim tableDef As XmlTableDefinition
            Dim dataSourceNameWithItemTemplate As String
            'the condition that we need to add a join list are that 1) the join list is not null (if it is null, it means the column is from the same table as in the top-level dropdown 2) we are in the record panel
            If jList Is Nothing OrElse Not IsInsideRecordOrRepeater Then
                tableDef = droppedObj.Payload.TargetTable
                tableRelatedToIndexField = ""
            Else
                tableDef = BEditor.SchemaManager.GetCurrentlyLinkedTableDefinition(BEditor.CurLayoutTable)
                'add a select item according to the foreign key (it will bring join)
                tableRelatedToIndexField = CommonUtils.GetIndexFieldForRepeater(tableDef)
            End If
            Dim col As ColumnDefinition = Nothing
            If droppedObj.FieldName <> "" Then
                col = droppedObj.Payload.TargetTable.GetColumnByAnyName(droppedObj.FieldName)
            End If
            dataSourceNameWithItemTemplate = hostingControlOfCurrentSelectedNode
            If IsInsideItemTemplate OrElse DesignAndPreviewPage.GetInsideItemTemplateForBlankPanel() Then
                dataSourceNameWithItemTemplate &= "Row"
            End If
            'add a literal control to the CBF
            Dim literalPrototype As String = ""
            ' Defaults to an empty quoted literal inside the formula. With an index field the
            ' formula becomes LOOKUP(ds, <column code name>). A Currency column adds a "c" format
            ' argument.
            Dim indexFieldPrototype As String = """"""
            If tableDef IsNot Nothing AndAlso Not String.IsNullOrEmpty(tableRelatedToIndexField) Then
                indexFieldPrototype = NamingPolicy.GetColumnCodeName(tableDef.TableName, tableRelatedToIndexField)
            End If
            If col IsNot Nothing AndAlso col.Type = "Currency" Then
                literalPrototype = "LOOKUP(" + dataSourceName + ", " + indexFieldPrototype + ", ""c"")"
            Else
                literalPrototype = "LOOKUP(" + dataSourceName + ", " + indexFieldPrototype + ")"
            End If
            Content_CompositorForLiteral.CreateOrUpdatePassthroughAttribute("InternalUse:InitializeFormula", literalPrototype)
            Content_CompositorForLiteral.CreateOrUpdatePassthroughAttribute("InternalUse:ApplyInitializeFormula", "True")
            ' Controls placed in a record or repeater are treated as field values; all other
            ' placements are treated as field filters.
            If IsInsideRecordOrRepeater Then
                Content_CompositorForLiteral.CreateOrUpdatePassthroughAttribute("InternalUse:TreatAs", "FieldValue")
            Else
                Content_CompositorForLiteral.CreateOrUpdatePassthroughAttribute("InternalUse:TreatAs", "FieldFilter")
            End If
            'add a data source control to the CBF
            If Not String.IsNullOrEmpty(BEditor.CurLayoutTable) AndAlso Not String.IsNullOrEmpty(tableRelatedToIndexField) Then

                '   <Selects>
                '       <SelectType Position="0" Table="Customers" Field="CustomerID" />
                '       <SelectType Position="1" Table="Employees" Field="FirstName" SelectAs="FirstName" TableAlias="Employees" />
                '   </Selects>
                Dim textForSelectAs As String
                Dim selectTypes As SelectType() = New SelectType(1) {}
                selectTypes(0) = New SelectType
                selectTypes(0).Position = "0"
                selectTypes(0).Table = BEditor.CurLayoutTable
                selectTypes(0).Field = tableRelatedToIndexField
                selectTypes(1) = CommonUtils.GetSelectType(droppedObj.Payload)
                selectTypes(1).Position = "1"
                'make sure the sm rpt data sources dont have the same select as field values to avoid data corruption
                textForSelectAs = selectTypes(1).SelectAs
                Dim numOfSelects As Integer = 1
                While numOfSelects < 1000
                    If Not (String.Equals(selectTypes(0).Field, textForSelectAs, StringComparison.InvariantCultureIgnoreCase) OrElse String.Equals(selectTypes(0).SelectAs, textForSelectAs, StringComparison.InvariantCultureIgnoreCase)) Then
                        Exit While
                    Else
                        textForSelectAs = selectTypes(1).SelectAs + numOfSelects.ToString
                    End If
                    numOfSelects = numOfSelects + 1
                End While
                If numOfSelects >= 1000 Then
                    Throw New Exception("Unable to add control to CBF: aliasing failed")
                End If
                selectTypes(1).SelectAs = textForSelectAs
                selectTypes(1).TableAlias = joinedTableAlias
                Content_CompositorForDataSource.Selects = selectTypes
            Else
                Dim selectTypes As SelectType() = New SelectType(0) {}
                selectTypes(0) = CommonUtils.GetSelectType(droppedObj.Payload)
                selectTypes(0).Position = "0"
                Content_CompositorForDataSource.Selects = selectTypes
            End If

            ' The data source's Table comes from tableDef above: the layout table in the joined
            ' case, the payload's target table otherwise.
            Content_CompositorForDataSource.CreateOrUpdateAttribute("Table", tableDef.TableName)
            'add join
            cbfJoinListOfAJoin = New List(Of JoinType)
            ' Each join is converted together with its position index, and joins that yield no CDF
            ' join are skipped. All of them go into a single JoinsListType that names the dropped
            ' object's table and the alias chosen in the wizard. With no joins, the Join array is
            ' empty.
            If jList IsNot Nothing AndAlso jList.Count > 0 Then
                For i As Integer = 0 To jList.Count - 1
                    If jList.Item(i).GetJoinCdf(i) IsNot Nothing Then
                        cbfJoinListOfAJoin.Add(jList.Item(i).GetJoinCdf(i))
                    End If
                Next
            End If
            cbfJoinList = New JoinsListType(0) {}
            cbfJoinList(0) = New JoinsListType
            cbfJoinList(0).Join = cbfJoinListOfAJoin.ToArray
            cbfJoinList(0).TableToJoin = droppedObj.TableName
            cbfJoinList(0).TableToJoinAlias = joinedTableAlias
            Content_CompositorForDataSource.Joins = cbfJoinList

            'add to content
            MainForm.Instance.CurrentStateManager.CDF.AddCompositor(ControlNameFromToolBox, Content_CompositorForLiteral)
            MainForm.Instance.CurrentStateManager.CDF.AddCompositor(dataSourceName, Content_CompositorForDataSource)
        End Sub

        Public Overrides Function GetHTMLToInsert(ByVal e As GalvaVik.Designer.CustomDataGrid.DropEventArgs) As String
        End Function

        ''' <summary>
        ''' Turns a dropped node into HTML for the designer. Aggregates go through
        ''' SumsCountsWizardDialog, whose choices (data source name, join list and table alias) feed
        ''' AddControlToCBF. Any other object goes through BlockEditorUpdate. Returns Nothing when
        ''' the wizard is cancelled or aborted.
        ''' </summary>
        Public Overrides Function Drop(ByVal e As GalvaVik.Designer.CustomDataGrid.DropEventArgs) As UpdateForDrop

            If e.TreeNode.Tag.GetType Is GetType(SumsAndCountsTreeObject) Then
                Dim dropObj As SumsAndCountsTreeObject = CType(e.TreeNode.Tag, SumsAndCountsTreeObject)
                Dim incomingSumsAndCountsPayload As BlockEditor.SumsAndCountsPayload = dropObj.Payload

                Dim inheritedInsideItemTemplate As Boolean
                Dim insideItemTemplate As Boolean
                Dim dataSourceName As String
                Dim selectedModifiedJoinList As List(Of BlockEditor.Join)
                Dim joinedTableAlias As String
                ' insideItemTemplate becomes True when the section inherits an item template or
                ' the layout is a record or repeater panel. It goes to the wizard, and to
                ' AddControlToCBF as the record-or-repeater flag. The inherited value goes to
                ' AddControlToCBF as the item-template flag.
                inheritedInsideItemTemplate = DesignAndPreviewPage.GetInheritedInsideItemTemplate(BEditor.CurrentDataLayout, e.SectionName)
                insideItemTemplate = False
                Dim curLayout As String = ""
                If BEditor.PanelProtoType IsNot Nothing Then
                    curLayout = BEditor.PanelProtoType.PanelType
                End If
                If DesignAndPreviewPage.GetInheritedInsideItemTemplate(BEditor.CurrentDataLayout, e.SectionName) Then
                    insideItemTemplate = True
                ElseIf (BEditor.CurrentDataLayout.Type = LayoutType.RecordPanel OrElse BEditor.CurrentDataLayout.Type = LayoutType.RepeaterPanel OrElse PanelTemplateManager.IsRecordPanel(curLayout)) Then
                    insideItemTemplate = True
                End If

                'show aggregate wizard
                Dim dropWizard As New SumsCountsWizardDialog(incomingSumsAndCountsPayload, BEditor.CurLayoutTable, insideItemTemplate)
                Dim res As DialogResult = dropWizard.ShowDialog()
                If res = DialogResult.Cancel OrElse res = DialogResult.Abort Then
                    dropWizard.Dispose()
                    Return Nothing
                End If
                dataSourceName = dropWizard.CurrentWizard.DataSourceName
                selectedModifiedJoinList = dropWizard.CurrentWizard.SelectedModifiedJoinList
                ' A payload without joins means the aggregate is on the layout's own table. The
                ' join list is then dropped, and AddControlToCBF uses the payload's target table.
                If dropWizard.CurrentWizard.Payload.Joins Is Nothing Then
                    selectedModifiedJoinList = Nothing
                End If
                joinedTableAlias = dropWizard.CurrentWizard.JoinedtableAlias
                dropWizard.Dispose()
                Dim updateFromDropForSums As New UpdateForDrop
                ' The control name is the object's name plus "Control", made unique by the block
                ' editor. A name X gives XControl, or a unique variant of it, and that name
                ' becomes the literal's compositor key.
                Dim uniqueName As String = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.GetUniqueName(dropObj.Name & "Control", False, True)
                dropObj.Name = uniqueName
                AddControlToCBF(dropObj, inheritedInsideItemTemplate, insideItemTemplate, dataSourceName, selectedModifiedJoinList, joinedTableAlias)
                updateFromDropForSums.Html = dropObj.GetGenTagPrototype
                ' When the dropped object names a table, that table's linked definition is flagged
                ' as in use. The error message SetInUse may fill is not read here.
                If dropObj.TableName <> "" Then
                    Dim tableDef As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(dropObj.TableName)
                    Dim errorMessage As String = ""
                    Dim isInUse As Boolean = True
                    XmlTableDefinition.SetInUse(tableDef, Nothing, errorMessage, isInUse)
                End If
                Return updateFromDropForSums
            Else

                ' Other drag objects are handled by BlockEditorUpdate, which adds the control to
                ' the CBF. Its CurTreeObject, read back after that call, supplies the HTML.
                Dim dropObj As DragNDropObject = CType(e.TreeNode.Tag, DragNDropObject)
                Dim beUpdate As New BlockEditorUpdate(dropObj, BEditor.MasterDict, BEditor.PanelProtoType, BEditor.CurrentPanelName)
                beUpdate.AddCtrlToCBF(MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideitemTemplateOfCurrentLayout(e.SectionName), e.SectionName)
                dropObj = beUpdate.CurTreeObject
                Dim updateFromDropForFields As New UpdateForDrop
                updateFromDropForFields.Html = dropObj.GetGenTagPrototype
                Return updateFromDropForFields
            End If
        End Function

        ''' <summary>
        ''' Fills the five aggregate categories with one node per linked table of the connection.
        ''' Count nodes get no children and are skipped for virtual tables or for names already
        ''' present. Sum, min, max and average nodes get a "Bogus" child for AfterExpand to replace
        ''' with field nodes, or are drawn dark gray when the table has no fields. These payloads
        ''' carry no join list; AddRelatives attaches joins later.
        ''' </summary>
        Private Sub PopulateTotalPanelNodes(ByVal connectionName As String, ByVal sumNode As TreeNode, ByVal countNode As TreeNode, ByVal avgNode As TreeNode, ByVal minNode As TreeNode, ByVal maxNode As TreeNode)
            Dim tableNames As List(Of XmlTableDefinition) = BEditor.SchemaManager.GetCurrentlyLinkedTableDefinitions(connectionName, False)
            Dim ht As Dictionary(Of String, XmlTableDefinition) = CommonUtils.GetTableDefinitionHashTable(tableNames)
            Dim tableNameAndDisplayText As BaseClasses.Data.NameAndDisplay() = TableNamingManager.GetSchemaAndTablesDisplayText(connectionName, tableNames, False)
            For Each tableNameAndDisplayObj As BaseClasses.Data.NameAndDisplay In tableNameAndDisplayText
                ' The table definition is looked up by the Name from the display-text list, so
                ' that list and tableNames must agree on table names.
                Dim tableDef As XmlTableDefinition = DirectCast(ht(tableNameAndDisplayObj.Name), XmlTableDefinition)
                Dim fieldList As List(Of String) = tableDef.GetFields(True)
                Dim treeObject As SumsAndCountsTreeObject = New SumsAndCountsTreeObject(Nothing, Nothing, BlockEditor.SumsAndCountsPayload.Actions.Count, tableDef, "Show One Record", True)
                Dim table1Node As New TreeNode(tableNameAndDisplayObj.DisplayText)
                ' Count table nodes are named by the definition's TableName, while the other four
                ' categories use the display list's Name. The name lookups in AddRelatives and
                ' GetFieldNode depend on these keys.
                table1Node.Name = tableDef.TableName
                table1Node.Tag = treeObject
                'we dont add count self if table type is virtual because it is always the root table
                If Not countNode.Nodes.ContainsKey(table1Node.Name) AndAlso tableDef.Type <> TABLETYPES.VIRTUAL Then
                    countNode.Nodes.Add(table1Node)
                End If

                treeObject = New SumsAndCountsTreeObject(Nothing, Nothing, BlockEditor.SumsAndCountsPayload.Actions.Sum, tableDef, "Show One Record", False)
                table1Node = New TreeNode(tableNameAndDisplayObj.DisplayText)
                table1Node.Name = tableNameAndDisplayObj.Name
                table1Node.Tag = treeObject
                sumNode.Nodes.Add(table1Node)
                If fieldList.Count > 0 Then
                    table1Node.Nodes.Add("Bogus")
                Else
                    table1Node.ForeColor = Color.DarkGray
                End If

                treeObject = New SumsAndCountsTreeObject(Nothing, Nothing, BlockEditor.SumsAndCountsPayload.Actions.Min, tableDef, "Show One Record", False)
                table1Node = New TreeNode(tableNameAndDisplayObj.DisplayText)
                table1Node.Name = tableNameAndDisplayObj.Name
                table1Node.Tag = treeObject
                minNode.Nodes.Add(table1Node)
                If fieldList.Count > 0 Then
                    table1Node.Nodes.Add("Bogus")
                Else
                    table1Node.ForeColor = Color.DarkGray
                End If

                treeObject = New SumsAndCountsTreeObject(Nothing, Nothing, BlockEditor.SumsAndCountsPayload.Actions.Max, tableDef, "Show One Record", False)
                table1Node = New TreeNode(tableNameAndDisplayObj.DisplayText)
                table1Node.Name = tableNameAndDisplayObj.Name
                table1Node.Tag = treeObject
                maxNode.Nodes.Add(table1Node)
                If fieldList.Count > 0 Then
                    table1Node.Nodes.Add("Bogus")
                Else
                    table1Node.ForeColor = Color.DarkGray
                End If

                treeObject = New SumsAndCountsTreeObject(Nothing, Nothing, BlockEditor.SumsAndCountsPayload.Actions.Average, tableDef, "Show One Record", False)
                table1Node = New TreeNode(tableNameAndDisplayObj.DisplayText)
                table1Node.Name = tableNameAndDisplayObj.Name
                table1Node.Tag = treeObject
                avgNode.Nodes.Add(table1Node)
                If fieldList.Count > 0 Then
                    table1Node.Nodes.Add("Bogus")
                Else
                    table1Node.ForeColor = Color.DarkGray
                End If

            Next
        End Sub

        ''' <summary>
        ''' Second lazy stage for per-table aggregate nodes. When the first child is "Bogus", that
        ''' placeholder is replaced by one node per field, with text "&lt;Action&gt; of
        ''' &lt;field&gt;" such as "Sum of Amount" and a payload copying the parent's action and
        ''' table. Fields already present by Name, such as ones added by AddRelatives, are not added
        ''' twice. Children are sorted only when the alphabetized view menu item is checked.
        ''' </summary>
        Private Sub trFields_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trFields.AfterExpand
            If e.Node.Tag IsNot Nothing Then
                If e.Node.Tag.GetType IsNot GetType(SumsAndCountsTreeObject) Then
                    Exit Sub
                End If
            Else
                Exit Sub
            End If
            If e.Node.Nodes.Count > 0 AndAlso e.Node.Nodes(0).Text = "Bogus" Then
                e.Node.Nodes.RemoveAt(0)
                Dim parentTreeObject As SumsAndCountsTreeObject = DirectCast(e.Node.Tag, SumsAndCountsTreeObject)
                Dim tableDef As XmlTableDefinition = parentTreeObject.Payload.TargetTable
                Dim fieldlist As List(Of String) = tableDef.GetFields(True)
                If fieldlist IsNot Nothing AndAlso fieldlist.Count > 0 Then
                    For Each fstr As String In fieldlist
                        Dim newsumsAndCountsTreeObject As SumsAndCountsTreeObject = New SumsAndCountsTreeObject(Nothing, fstr, parentTreeObject.Payload.Action, tableDef, "Show One Record", True)
                        Dim subtree As TreeNode = New TreeNode(String.Concat(parentTreeObject.Payload.Action.ToString, " of ", fstr))
                        subtree.Name = fstr
                        subtree.Tag = newsumsAndCountsTreeObject
                        If Not e.Node.Nodes.ContainsKey(subtree.Name) Then
                            e.Node.Nodes.Add(subtree)
                        End If
                    Next
                    If MainForm.Instance.miView_DisplayAlphabetized.Checked Then
                        CommonUtils.SubNodesSort(e.Node, 0, 1)
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Empties the five categories. For components whose Type attribute is not "Master", it
        ''' reapplies the caption constants as Text and Name. It then either leaves a collapsed
        ''' "BOGUS" placeholder in each category for BeforeExpand, or fills them at once through
        ''' PopulateTotalPanelNodes under a wait cursor. Master components keep empty categories. In
        ''' every case without an error, the relatives pass is re-armed for the next aggregate drag.
        ''' </summary>
        Private Sub PopulatePanelNodes(ByVal connectionName As String, ByVal sumNode As TreeNode, ByVal countNode As TreeNode, ByVal avgNode As TreeNode, ByVal minNode As TreeNode, ByVal maxNode As TreeNode, ByVal populateBogus As Boolean)
            Dim saveCursor As Cursor = Me.Cursor
            Try
                sumNode.Nodes.Clear()
                countNode.Nodes.Clear()
                avgNode.Nodes.Clear()
                minNode.Nodes.Clear()
                maxNode.Nodes.Clear()

                If MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef.GetSelfAttribute("Type", Nothing) <> "Master" Then

                    Dim curTbl As String = BEditor.CurLayoutTable

                    sumNode.Text = Sums
                    minNode.Text = Mins
                    maxNode.Text = Maxs
                    avgNode.Text = Avgs
                    countNode.Text = Counts

                    sumNode.Name = Sums
                    minNode.Name = Mins
                    maxNode.Name = Maxs
                    avgNode.Name = Avgs
                    countNode.Name = Counts

                    If populateBogus Then

                        sumNode.Nodes.Add("BOGUS")
                        sumNode.Collapse()
                        minNode.Nodes.Add("BOGUS")
                        minNode.Collapse()
                        maxNode.Nodes.Add("BOGUS")
                        maxNode.Collapse()
                        avgNode.Nodes.Add("BOGUS")
                        avgNode.Collapse()
                        countNode.Nodes.Add("BOGUS")
                        countNode.Collapse()
                    Else
                        Me.Cursor = Cursors.WaitCursor
                        PopulateTotalPanelNodes(connectionName, sumNode, countNode, avgNode, minNode, maxNode)
                        Me.Cursor = saveCursor
                    End If
                End If
                _ShouldAddRelativeJoinList = True
            Catch ex As Exception
                Me.Cursor = saveCursor
                trFields.Nodes.Clear()
            End Try

        End Sub

        ''' <summary>
        ''' Finds the field child under the table child of an aggregate category, looking both up by
        ''' Name. Returns Nothing when the table node is absent, and also when the field node is
        ''' absent.
        ''' </summary>
        Private Function GetFieldNode(ByVal sumcountNode As TreeNode, ByVal tableName As String, ByVal fieldName As String) As TreeNode
            Dim node As TreeNode = sumcountNode.Nodes.Item(tableName)
            If node IsNot Nothing Then
                Return node.Nodes.Item(fieldName)
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' PopulatePanelNodes sets this True and the drag handler sets it False, so AddRelatives
        ''' runs at most once per population.
        ''' </summary>
        Dim _ShouldAddRelativeJoinList As Boolean = True
        ''' <summary>
        ''' Nodes that AddRelatives marks for removal; the drag handler removes them from the tree
        ''' after the walk.
        ''' </summary>
        Private _tempNodesToRemoved As New List(Of TreeNode)

        ''' <summary>
        ''' This is for populating sums and counts by fields and discriminations 
        ''' </summary>
        Private Sub AddRelatives(ByVal sumNode As TreeNode, ByVal countNode As TreeNode, ByVal avgNode As TreeNode, ByVal minNode As TreeNode, ByVal maxNode As TreeNode, ByVal jList As List(Of BlockEditor.Join), ByVal tablename As String, ByVal path As List(Of String), ByVal nestedLevel As Double)
            'readjust nested level
            nestedLevel -= 1
            ' Depth-first walk over foreign keys starting at tablename, where every call costs one
            ' level and a level below zero stops the branch. Each visited table gets Sum, Max, Min
            ' and Average nodes for its numeric fields plus a Count node, or adds jList to nodes
            ' that already exist. A table reached by several paths therefore collects one join
            ' list per path. With a budget of 6, a chain visits at most six tables, and fewer when
            ' its tables have many keys.
            Dim firstTimeLoopBack As String = Nothing
            If path.Contains(tablename) Then
                nestedLevel -= substructForSelf
            End If

            If nestedLevel < 0 Then
                Exit Sub
            End If
            ' safePath is a fresh copy of path plus this table, so sibling branches never see each
            ' other's tables in their path.
            Dim safePath As List(Of String) = New List(Of String)
            Dim panelType As String
            For Each fstr As String In path
                safePath.Add(fstr)
            Next
            safePath.Add(tablename)

            Dim tableDef As XmlTableDefinition = BEditor.SchemaManager.GetCurrentlyLinkedTableDefinition(tablename)

            ' The last join of the path is completed with this table's definition. An outgoing-key
            ' join arrives with ToTable Nothing, so this parent table fills it. A reference join
            ' already names its child table and is left as it is.
            If jList.Count > 0 Then
                If jList(jList.Count - 1).FromTable Is Nothing Then
                    jList(jList.Count - 1).FromTable = tableDef
                ElseIf jList(jList.Count - 1).ToTable Is Nothing Then
                    jList(jList.Count - 1).ToTable = tableDef
                End If
            End If
            panelType = Nothing
            If BEditor.PanelProtoType IsNot Nothing Then
                panelType = BEditor.PanelProtoType.PanelType
            End If

            Dim fieldList As List(Of ColumnDefinition) = GetNumericFields(tableDef)
            If fieldList IsNot Nothing AndAlso fieldList.Count > 0 Then
                For Each fstr As ColumnDefinition In fieldList
                    Dim fieldName As String = fstr.UniqueName
                    Dim fieldNameDisplay As String = TableNamingManager.GetFieldDisplayText(tablename, fieldName)
                    ' Each category must already hold a node for this table, which
                    ' PopulateTotalPanelNodes adds. If one is missing, an exception is raised; the
                    ' drag handler swallows it, ending the walk.
                    If Not GetFieldNode(sumNode, tablename, fieldName) Is Nothing Then
                        CType(GetFieldNode(sumNode, tablename, fieldName).Tag, SumsAndCountsTreeObject).Payload.AddJoinList(jList)
                    Else
                        Dim treeObject As SumsAndCountsTreeObject = New SumsAndCountsTreeObject(jList, fieldName, BlockEditor.SumsAndCountsPayload.Actions.Sum, tableDef, panelType, True)
                        Dim tempTree1 As New TreeNode(String.Concat(BlockEditor.SumsAndCountsPayload.Actions.Sum.ToString, " of ", fieldName))
                        tempTree1.Name = fieldName
                        tempTree1.Tag = treeObject
                        sumNode.Nodes.Item(tablename).Nodes.Add(tempTree1)
                        ' Fields whose database type is not numeric are queued in
                        ' _tempNodesToRemoved, so the drag handler removes them after the walk.
                        If Not fstr.IsDatabaseTypeNumeric Then
                            _tempNodesToRemoved.Add(tempTree1)
                        End If

                    End If
                    If Not GetFieldNode(maxNode, tablename, fieldName) Is Nothing Then
                        CType(GetFieldNode(maxNode, tablename, fieldName).Tag, SumsAndCountsTreeObject).Payload.AddJoinList(jList)
                    Else
                        Dim treeObject As SumsAndCountsTreeObject = New SumsAndCountsTreeObject(jList, fieldName, BlockEditor.SumsAndCountsPayload.Actions.Max, tableDef, panelType, True)
                        Dim maxTree As New TreeNode(String.Concat(BlockEditor.SumsAndCountsPayload.Actions.Max.ToString, " of ", fieldName))
                        maxTree.Name = fieldName
                        maxTree.Tag = treeObject
                        maxNode.Nodes.Item(tablename).Nodes.Add(maxTree)
                        If Not fstr.IsDatabaseTypeNumeric Then
                            _tempNodesToRemoved.Add(maxTree)
                        End If
                    End If
                    If Not GetFieldNode(minNode, tablename, fieldName) Is Nothing Then
                        CType(GetFieldNode(minNode, tablename, fieldName).Tag, SumsAndCountsTreeObject).Payload.AddJoinList(jList)
                    Else
                        Dim treeObject As SumsAndCountsTreeObject = New SumsAndCountsTreeObject(jList, fieldName, BlockEditor.SumsAndCountsPayload.Actions.Min, tableDef, panelType, True)
                        Dim minTree As New TreeNode(String.Concat(BlockEditor.SumsAndCountsPayload.Actions.Min.ToString, " of ", fieldName))
                        minTree.Name = fieldName
                        minTree.Tag = treeObject
                        minNode.Nodes.Item(tablename).Nodes.Add(minTree)
                        If Not fstr.IsDatabaseTypeNumeric Then
                            _tempNodesToRemoved.Add(minTree)
                        End If
                    End If
                    If Not GetFieldNode(avgNode, tablename, fieldName) Is Nothing Then
                        CType(GetFieldNode(avgNode, tablename, fieldName).Tag, SumsAndCountsTreeObject).Payload.AddJoinList(jList)
                    Else
                        Dim treeObject As SumsAndCountsTreeObject = New SumsAndCountsTreeObject(jList, fieldName, BlockEditor.SumsAndCountsPayload.Actions.Average, tableDef, panelType, True)
                        Dim avgTree As New TreeNode(String.Concat(BlockEditor.SumsAndCountsPayload.Actions.Average.ToString, " of ", fieldName))
                        avgTree.Name = fieldName
                        avgTree.Tag = treeObject
                        avgNode.Nodes.Item(tablename).Nodes.Add(avgTree)
                        If Not fstr.IsDatabaseTypeNumeric Then
                            _tempNodesToRemoved.Add(avgTree)
                        End If
                    End If
                Next            'done for the table with tableName
            End If
            ' Count nodes exist per table rather than per field. An existing Count node gains the
            ' join list, and a virtual table gets no Count node.
            If Not countNode.Nodes.Item(tablename) Is Nothing Then
                CType(countNode.Nodes.Item(tablename).Tag, SumsAndCountsTreeObject).Payload.AddJoinList(jList)
            Else
                'we dont add count self if table type is virtual because it is always the root table
                If tableDef.Type = TABLETYPES.VIRTUAL Then
                Else
                    Dim treeObject As SumsAndCountsTreeObject = New SumsAndCountsTreeObject(jList, Nothing, BlockEditor.SumsAndCountsPayload.Actions.Count, tableDef, panelType, True)
                    Dim tableNode As New TreeNode(TableNamingManager.GetSchemaAndTableDisplayText(tablename, False))
                    tableNode.Name = tablename
                    tableNode.Tag = treeObject
                    countNode.Nodes.Add(tableNode)
                End If
            End If

            ' Both the outgoing explicit keys and the incoming references of this table widen the
            ' branch. The children's level budget is cut by their total divided by divisionConst:
            ' with 4 keys and 2 references, the children start 0.1 lower.
            Dim FKList As ArrayList = BEditor.SchemaManager.GetCurrentlyLinkedTableDefinition(tablename).GetForeignKeys(False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit)
            Dim FKReferences As SchemaManagement.ForeignKey() = BEditor.SchemaManager.GetTableLinkedForeignKeyReferences(BEditor.CurrentDBConnection.DatabaseServer, BEditor.CurrentDBConnection.DatabaseName, tablename)
            nestedLevel -= (FKList.Count + FKReferences.Length) / divisionConst
            If FKList IsNot Nothing AndAlso FKList.Count > 0 Then
                ' One recursion per key column. Each branch gets its own cloned join list plus a
                ' new join from this table's column to the parent's column, with ToTable left for
                ' the next call to fill.
                For Each FK As SchemaManagement.ForeignKey In FKList
                    For j As Integer = 0 To FK.Columns.Count - 1
                        Dim newJoin As BlockEditor.Join = New BlockEditor.Join
                        newJoin.FromTable = tableDef
                        newJoin.FromField = CType(FK.Columns.Item(j), SchemaManagement.ForeignKeyColumn).Name
                        newJoin.ToField = CType(FK.Columns.Item(j), SchemaManagement.ForeignKeyColumn).ParentName
                        newJoin.ToTable = Nothing 'it is 1 to 1 join if toTable is null
                        Dim lst As List(Of BlockEditor.Join) = CloneJoinsList(jList)

                        lst.Add(newJoin)

                        AddRelatives(sumNode, countNode, avgNode, minNode, maxNode, lst, FK.ParentTable, safePath, nestedLevel)
                    Next
                Next
            End If

            If Not FKReferences Is Nothing AndAlso FKReferences.Length > 0 Then
                ' References whose child table is known recurse into that child. The join runs
                ' from this table's referenced column to the child's column and names the child
                ' table directly.
                For Each FK As SchemaManagement.ForeignKey In FKReferences
                    If FK.ChildTable IsNot Nothing Then
                        For j As Integer = 0 To FK.Columns.Count - 1
                            Dim newJoin As BlockEditor.Join = New BlockEditor.Join
                            newJoin.FromTable = tableDef
                            newJoin.FromField = CType(FK.Columns.Item(j), SchemaManagement.ForeignKeyColumn).ParentName
                            newJoin.ToField = CType(FK.Columns.Item(j), SchemaManagement.ForeignKeyColumn).Name
                            newJoin.ToTable = FK.ChildTable
                            Dim lst As List(Of BlockEditor.Join) = CloneJoinsList(jList)
                            lst.Add(newJoin)
                            AddRelatives(sumNode, countNode, avgNode, minNode, maxNode, lst, FK.ChildTableName, safePath, nestedLevel)
                        Next
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Copies a join list by calling Clone on each join. A branch can then fill in its last
        ''' join without changing the list held by a sibling branch or an existing payload.
        ''' </summary>
        Public Shared Function CloneJoinsList(ByVal jList As List(Of BlockEditor.Join)) As List(Of BlockEditor.Join)
            Dim newJoinList As New List(Of BlockEditor.Join)
            For Each j As BlockEditor.Join In jList
                newJoinList.Add(j.Clone)
            Next
            Return newJoinList
        End Function
        ''' <summary>
        ''' Returns the columns whose database type is numeric. The list is empty when the table has
        ''' no such column, and Nothing is returned when there is no table definition.
        ''' </summary>
        Private Function GetNumericFields(ByVal tableDefinition As XmlTableDefinition) As List(Of ColumnDefinition)
            If tableDefinition Is Nothing Then
                Return Nothing
            End If
            Dim fieldsList As New List(Of ColumnDefinition)
            If tableDefinition.GetColumns.Length > 0 Then
                For Each column As ColumnDefinition In tableDefinition.GetColumns
                    If column.IsDatabaseTypeNumeric Then
                        fieldsList.Add(column)
                    End If
                Next
            End If
            Return fieldsList
        End Function
    End Class

End Namespace
