' Builds a designer toolbox tab whose tree lists draggable filter items for the current panel. The
' items are a "Filter" group of per-table field filters, a search filter, an order-sort item and,
' for one panel type, a show-selected filter. InitializeTreeView rebuilds the tree and keeps which
' nodes were open by recording the text paths of expanded nodes before clearing, then replaying
' them. Dragging a node copies its FiltersTreeObject with fresh control names. Drop routes field
' filters through license and join-path checks, and possibly a wizard, before AddCtrlToCBF builds
' a temporary panel holding the new control and adds the compositors it yields to the CDF. The
' isCtrlAdded field, set by AddSearchFilter and AddDropDownFilter, gates that last step.
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Definition
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Generated
Imports JoinsListType = GalvaVik.Designer.Cdf.Generated.JoinsListType
Imports JoinType = GalvaVik.Designer.Cdf.Generated.JoinType
Imports ComponentDefinition = GalvaVik.Designer.Cdf.ComponentDefinition
Imports GalvaVik.Designer.SchemaManagement.Common
Imports GalvaVik.Designer
Imports GalvaVik.Designer.CustomDataGrid
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.DesignerUI.TableProperties


Namespace DesignerUI
Partial Friend Class FiltersTab
    Inherits BaseToolBoxTab

#Region "Variables"


    ''' <summary>
    ''' Set to True only after AddSearchFilter or AddDropDownFilter finishes without throwing, and
    ''' AddCtrlToCBF generates compositors only while it is True. Nothing in this class sets it back
    ''' to False, so once one control has been added it stays True for every later drop.
    ''' </summary>
    Dim isCtrlAdded As Boolean = False
    ''' <summary>
    ''' Top "Filter" node of the tree; PopulatePanelNodes replaces it on every rebuild and hangs the
    ''' table groups under it. PopulateFields declares a local of the same name, which hides this
    ''' field inside that method.
    ''' </summary>
    Dim rootFilterNode As TreeNode = New TreeNode()
    Dim NestLevel As Integer = 5
    ''' <summary>
    ''' These values are stored in FiltersTreeObject.FilterType and compared in ItemDrag, Drop and
    ''' AddCtrlToCBF to pick a branch; dropDownFilter is also the text and key of the root group
    ''' node. A fourth type, "ShowFilter", is used as a plain literal.
    ''' </summary>
    Friend Const searchFilter As String = "Search"
    Friend Const dropDownFilter As String = "Filter"
    Friend Const OrderSort As String = "OrderSort"
    ''' <summary>
    ''' Result flag of IsFilterTableParent, which sets it to True on a match and also reads it to
    ''' stop further recursion. Nothing in this class resets it to False, so a True from an earlier
    ''' call remains in effect for later ones.
    ''' </summary>
    Dim parentTable As Boolean = False

#End Region


#Region "Initialization"

    Friend Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "Treeview things..."

    ''' <summary>
    ''' Starts a copy drag of a filter node. The node is selected, then both the TreeNode and its
    ''' FiltersTreeObject tag are cloned, and the clone's control names are swapped for names from
    ''' BEditor.GetUniqueName. The object left in the tree is never renamed, so every drag starts
    ''' from the same base names. Which names are renamed depends on FilterType and, for field
    ''' filters, on FilterStyle.
    ''' </summary>
    Private Sub TreeView1_ItemDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles trFields.ItemDrag
        ' Select the node being dragged whether it contains the node to be dragged or not.
        '  This of course can be taken out if context menu is not needed
        Dim treeNodeToBeDragged As TreeNode = TryCast(e.Item, TreeNode)
        ' ItemDrag can carry something other than a TreeNode; there is then nothing to drag.
        If treeNodeToBeDragged Is Nothing Then
            Return
        End If
        treeNodeToBeDragged.TreeView.SelectedNode = treeNodeToBeDragged

        ' Only item nodes carry a FiltersTreeObject tag; group nodes such as "Filter" or the
        ' "Filter by" table groups, and the placeholder message node, have no such tag and cannot
        ' be dragged.
        Dim dragNodeObj As FiltersTreeObject = TryCast(treeNodeToBeDragged.Tag, FiltersTreeObject)

        If dragNodeObj Is Nothing Then
            ' Do not drag items other than control object.
            '  This is the only type of object that we support now.
            Return
        End If
        ' The clone is what travels with the drag and is renamed, so the source object keeps its
        ' original names.
        Dim treeNodeClone As TreeNode = CType(treeNodeToBeDragged.Clone, TreeNode)
        Dim treeObjectClone As FiltersTreeObject = dragNodeObj.Clone()
        ' A FilterType matching none of the four cases starts no drag at all.
        Select Case dragNodeObj.FilterType
            Case FiltersTab.searchFilter
                ' A Nothing result leaves the name copied by Clone as it was; the same rule holds
                ' for every GetUniqueName call below.
                Dim newName1 As String = BEditor.GetUniqueName(dragNodeObj.LabelName, False, True)

                If Not newName1 Is Nothing Then
                    treeObjectClone.LabelName = newName1
                End If

                Dim newName2 As String = BEditor.GetUniqueName(dragNodeObj.FilterName, False, True)
                If Not newName2 Is Nothing Then
                    treeObjectClone.FilterName = newName2
                End If

                Dim newName3 As String = BEditor.GetUniqueName(dragNodeObj.ButtonName, False, True)
                If Not newName3 Is Nothing Then
                    treeObjectClone.ButtonName = newName3
                End If

                treeNodeClone.Tag = treeObjectClone

                trFields.DoDragDrop(treeNodeClone, System.Windows.Forms.DragDropEffects.Copy)
            ' Order-sort items rename only the filter name and the label.
            Case FiltersTab.OrderSort
                Dim newName4 As String = BEditor.GetUniqueName(dragNodeObj.FilterName, False, True)
                If Not newName4 Is Nothing Then
                    treeObjectClone.FilterName = newName4
                End If

                Dim newName5 As String = BEditor.GetUniqueName(dragNodeObj.LabelName, False, True)
                If Not newName5 Is Nothing Then
                    treeObjectClone.LabelName = newName5
                End If

                treeNodeClone.Tag = treeObjectClone

                trFields.DoDragDrop(treeNodeClone, System.Windows.Forms.DragDropEffects.Copy)
            ' Field filters rename a different set per style: TextBox (the range style from
            ' AddFields) renames five names, DropDownList two and ListBox three. AddDropDownFilter
            ' later reads up to five entries from Names for a range filter and up to three
            ' otherwise.
            Case FiltersTab.dropDownFilter
                ' A style other than these three renames nothing, but the clone is still tagged
                ' and dragged below.
                Select Case dragNodeObj.FilterStyle
                    Case "TextBox"
                        ' Alter the  labels if needed
                        Dim newName7 As String = BEditor.GetUniqueName(dragNodeObj.LabelName, False, True)
                        If Not newName7 Is Nothing Then
                            treeObjectClone.LabelName = newName7
                        End If

                        Dim newName = BEditor.GetUniqueName(dragNodeObj.FilterName, False, True)
                        If Not newName Is Nothing Then
                            treeObjectClone.FilterName = newName
                        End If

                        Dim newName10 = BEditor.GetUniqueName(dragNodeObj.DateRangeLabelName, False, True)
                        If Not newName10 Is Nothing Then
                            treeObjectClone.DateRangeLabelName = newName10
                        End If

                        Dim newName11 = BEditor.GetUniqueName(dragNodeObj.FilterToName, False, True)
                        If Not newName11 Is Nothing Then
                            treeObjectClone.FilterToName = newName11
                        End If

                        Dim newName9 As String = BEditor.GetUniqueName(dragNodeObj.ButtonName, False, True)
                        If Not newName9 Is Nothing Then
                            treeObjectClone.ButtonName = newName9
                        End If
                    Case "DropDownList"
                        Dim newName6 = BEditor.GetUniqueName(dragNodeObj.LabelName, False, True)
                        If Not newName6 Is Nothing Then
                            treeObjectClone.LabelName = newName6
                        End If

                        Dim newName10 = BEditor.GetUniqueName(dragNodeObj.FilterName, False, True)
                        If Not newName10 Is Nothing Then
                            treeObjectClone.FilterName = newName10
                        End If
                    Case "ListBox"
                        Dim newName7 = BEditor.GetUniqueName(dragNodeObj.LabelName, False, True)
                        If Not newName7 Is Nothing Then
                            treeObjectClone.LabelName = newName7
                        End If

                        Dim newName8 = BEditor.GetUniqueName(dragNodeObj.FilterName, False, True)
                        If Not newName8 Is Nothing Then
                            treeObjectClone.FilterName = newName8
                        End If

                        Dim newName9 = BEditor.GetUniqueName(dragNodeObj.ButtonName, False, True)
                        If Not newName9 Is Nothing Then
                            treeObjectClone.ButtonName = newName9
                        End If

                End Select
                ' Reached after any of the three style branches, so the tag and the drag are
                ' shared by all field filter styles.
                treeNodeClone.Tag = treeObjectClone

                trFields.DoDragDrop(treeNodeClone, System.Windows.Forms.DragDropEffects.Copy)
            ' Show-selected items have no named constant; they rename the filter name and the
            ' label.
            Case "ShowFilter"

                Dim newName7 As String = BEditor.GetUniqueName(dragNodeObj.FilterName, False, True)
                If Not newName7 Is Nothing Then
                    treeObjectClone.FilterName = newName7
                End If

                Dim newName6 As String = BEditor.GetUniqueName(dragNodeObj.LabelName, False, True)
                If Not newName6 Is Nothing Then
                    treeObjectClone.LabelName = newName6
                End If

                treeNodeClone.Tag = treeObjectClone

                trFields.DoDragDrop(treeNodeClone, System.Windows.Forms.DragDropEffects.Copy)
        End Select
    End Sub

#End Region

    ''' <summary>
    ''' Order matters here: expanded paths must be captured before Nodes.Clear destroys the old
    ''' nodes, and they can only be restored after PopulatePanelNodes has added the new ones.
    ''' BeginUpdate and EndUpdate hold back repainting for the whole rebuild.
    ''' </summary>
    Protected Overrides Sub InitializeTreeView()
        trFields.BeginUpdate()
        PopulateExtendedNodes()
        trFields.Nodes.Clear()
        PopulatePanelNodes()
        SetExpandedNodes()
        trFields.EndUpdate()
    End Sub

    ''' <summary>
    ''' Each entry is the list of node texts from a root down to one expanded node, for example the
    ''' root "Filter" followed by the text of a table group under it. SetExpandedSubNodes empties
    ''' these lists while replaying them.
    ''' </summary>
    Private _ExpandedNodes As New List(Of List(Of String))

    ''' <summary>
    ''' Clearing first keeps paths from an earlier rebuild from piling up; any error simply leaves
    ''' the list partly filled.
    ''' </summary>
    Private Sub PopulateExtendedNodes()
        Try
            _ExpandedNodes.Clear()
            If Not trFields Is Nothing AndAlso trFields.Nodes.Count > 0 Then
                Dim tNode As TreeNode
                For Each tNode In trFields.Nodes
                    PopulatExtendedNodesForSubTree(tNode)
                Next tNode
            End If
        Catch ex As Exception
            ' do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Only expanded nodes are recorded and only their children are visited, so an expanded node
    ''' under a collapsed parent is not kept. The path is built by walking Parent links and
    ''' inserting each text at the front; an expanded "A" with an expanded child "B" yields {"A"}
    ''' and then {"A","B"}.
    ''' </summary>
    Private Sub PopulatExtendedNodesForSubTree(ByVal tNode As TreeNode)
        If tNode Is Nothing Then
            Return
        End If

        If tNode.IsExpanded Then
            Dim cList As New List(Of String)
            cList.Add(tNode.Text)

            Dim pNode As TreeNode = tNode.Parent
            While Not (pNode Is Nothing)
                cList.Insert(0, pNode.Text)
                pNode = pNode.Parent
            End While

            _ExpandedNodes.Add(cList)

            If tNode.Nodes.Count > 0 Then
                Dim subNode As TreeNode
                For Each subNode In tNode.Nodes
                    PopulatExtendedNodesForSubTree(subNode)
                Next subNode
            End If
        End If
    End Sub

    ''' <summary>
    ''' On a first build, when nothing is recorded, a default view is opened: the first root, its
    ''' first child and everything under that child's first child. Otherwise every recorded path is
    ''' tried against every root. Exceptions are swallowed, for example when the tree has no nodes
    ''' and Nodes(0) fails.
    ''' </summary>
    Private Sub SetExpandedNodes()
        Try
            Dim foundANodeToExpand As Boolean = False
            If _ExpandedNodes Is Nothing OrElse _ExpandedNodes.Count = 0 OrElse trFields Is Nothing OrElse trFields.Nodes.Count = 0 Then
                trFields.Nodes(0).Expand()
                If trFields.Nodes(0).Nodes.Count > 0 Then
                    trFields.Nodes(0).Nodes(0).Expand()
                    'UR 5.0 - expand all subnodes in table node
                    If trFields.Nodes(0).Nodes(0).Nodes.Count > 0 Then
                        trFields.Nodes(0).Nodes(0).Nodes(0).ExpandAll()
                    End If
                End If
            Else
                Dim cList As List(Of String)
                For Each cList In _ExpandedNodes
                    Dim cNode As TreeNode
                    For Each cNode In trFields.Nodes
                        If SetExpandedSubNodes(cNode, cList) Then
                            foundANodeToExpand = True
                        End If
                    Next cNode
                Next cList
            End If

            ' In the default branch the flag stays False, so the first root is expanded again,
            ' which changes nothing; in the replay branch this only opens the first root when no
            ' path matched.
            If Not foundANodeToExpand Then
                trFields.Nodes(0).Expand()
            End If
        Catch ex As Exception
            ' do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Matches the head of the path against this node's text; on a match the node is expanded, the
    ''' head is removed and the children are tried with the shortened list. The List object itself
    ''' is changed in place, so every sibling and deeper call sees what is left. For {"Filter","G"}:
    ''' the root "Filter" matches and leaves {"G"}; child "G" matches and leaves an empty list,
    ''' after which all remaining calls return False at the first check.
    ''' </summary>
    Private Function SetExpandedSubNodes(ByRef cNode As TreeNode, ByRef cList As List(Of String)) As Boolean
        If cNode Is Nothing OrElse cList Is Nothing OrElse cList.Count = 0 Then
            Return False
        End If

        Dim didExpand As Boolean = False

        If cNode.Text = cList.Item(0) Then
            cNode.Expand()
            didExpand = True
            cList.RemoveAt(0)

            If cNode.Nodes.Count > 0 Then
                Dim subNode As TreeNode
                For Each subNode In cNode.Nodes
                    If SetExpandedSubNodes(subNode, cList) Then
                        didExpand = True
                    End If
                Next subNode
            End If
        End If
        Return didExpand
    End Function

    ''' <summary>
    ''' Builds the roots in this order: the "Filter" group, "Search Filter", then "Order Sort" and
    ''' "ShowSelectedFilter" when their conditions hold. Panels without a prototype, and record
    ''' panels whose data source is not a workflow one, get only a message node. Any exception stops
    ''' the build silently and leaves whatever nodes were already added.
    ''' </summary>
    Private Sub PopulatePanelNodes()
        Try

            If MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType Is Nothing OrElse _
                (PanelTemplateManager.IsRecordPanel(MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType.PanelType) AndAlso Not _
                 PanelTemplateManager.IsWorkFlowPanel(MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType.PanelDataSourceType)) Then
                ' The message node has no tag, so ItemDrag ignores it.
                trFields.Nodes.Add("No object for dragging and dropping")
                Exit Sub
            End If

            'populate the dropdown only
            rootFilterNode = New TreeNode
            rootFilterNode.Text = dropDownFilter
            rootFilterNode.Name = dropDownFilter

            trFields.Nodes.Add(rootFilterNode)

            ' populating the drop down first 
            Dim td As XmlTableDefinition
            Dim databaseNode As TreeNode
            ' Each linked table gets a "Filter by" group. With more than one connection, the
            ' groups sit under one node per database and server display text; Add with a key sets
            ' the node's Name, so the Item lookup by that text finds the node again for the next
            ' table from the same database.
            For Each td In BEditor.SchemaManager.GetCurrentlyLinkedTableDefinitions(False)
                If BEditor.SchemaManager.ConnectionMap.Count > 1 Then
                    'group the tables by database and database aliases
                    Dim databaseName As String = TableNamingManager.GetDatabaseNameFromTableUniqueName(td.TableName)
                    Dim databaseServerName As String = TableNamingManager.GetServerNameFromTableUniqueName(td.TableName)
                    Dim databaseAndServerDisplayText As String = TableNamingManager.GetDatabaseAndServerDisplayText(databaseServerName, databaseName)

                    If (rootFilterNode.Nodes.Item(databaseAndServerDisplayText) Is Nothing) Then
                        databaseNode = rootFilterNode.Nodes.Add(databaseAndServerDisplayText, databaseAndServerDisplayText)
                    Else
                        databaseNode = rootFilterNode.Nodes.Item(databaseAndServerDisplayText)
                    End If
                    ' Each table starts with a new empty join list, since tables listed here are
                    ' reached directly rather than through joins.
                    PopulateFields(databaseNode.Nodes, New List(Of BlockEditor.Join), td)
                Else
                    PopulateFields(rootFilterNode.Nodes, New List(Of BlockEditor.Join), td)
                End If

            Next

            ' Sorting runs while trFields holds only the Filter group, so the search, sort and
            ' show-selected roots added below keep their insertion order after it. The
            ' alphabetized view option adds a second sort call.
            If BEditor.SchemaManager.ConnectionMap.Count > 1 Then
                CommonUtils.TreeSort(trFields, 2, 1)
                If MainForm.Instance.miView_DisplayAlphabetized.Checked = True Then
                    CommonUtils.TreeSort(trFields, 3, Integer.MaxValue)
                End If
            Else
                CommonUtils.TreeSort(trFields, 1, 1)

                If MainForm.Instance.miView_DisplayAlphabetized.Checked = True Then
                    CommonUtils.TreeSort(trFields, 2, Integer.MaxValue)
                End If
            End If

            ' The search and order-sort items are built from the page's own table rather than from
            ' any linked table.
            Dim tablename As String = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.TableDefinition.TableCodeName
            Dim tabledef As XmlTableDefinition = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.TableDefinition

            Dim dt As New DatabaseTable(tabledef.Connection.DatabaseServer, tabledef.Connection.DatabaseServerDisplayName, _
                tabledef.Connection.DatabaseName, tabledef.TableAliasName, tabledef.TableName, tabledef.Type)

            ' Underscores are dropped from the alias to make the label, so an alias "order_items"
            ' gives "orderitems".
            Dim labelName As String = tabledef.TableAliasName.Replace("_", "")

            Dim tNode As New TreeNode("Search Filter")

            ' Tagged with searchFilter as FilterType and no style.
            Dim dragNodeObj2 As New FiltersTreeObject(tabledef.TableName, labelName, _
                  tabledef.TableCodeName, tablename, tablename, searchFilter, Nothing, True)

            tNode.Tag = dragNodeObj2
            trFields.Nodes.Add(tNode)

            ' add the sort label
            If Not MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType.StyleName.ToString().Contains("ShowQuickSelectorTable") Then
                tablename = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.TableDefinition.TableCodeName
                Dim eNode As New TreeNode("Order Sort")

                dragNodeObj2 = New FiltersTreeObject(tabledef.TableName, labelName, _
                     tabledef.TableCodeName, tablename, tablename, OrderSort, "DropDownList", True)

                eNode.Tag = dragNodeObj2
                trFields.Nodes.Add(eNode)
            End If


            ' The show-selected item appears only when the panel type text is exactly "View And
            ' Edit Multiple Records"; its FilterType is the literal "ShowFilter".
            If BEditor.PanelProtoType.PanelType = "View And Edit Multiple Records" Then
                Dim sNode As New TreeNode("ShowSelectedFilter")

                Dim dragNodeObj1 As New FiltersTreeObject(tabledef.TableName, labelName, _
                    tabledef.TableCodeName, "ShowSelectedFilter", "", "ShowFilter", Nothing, True)

                sNode.Tag = dragNodeObj1
                trFields.Nodes.Add(sNode)
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Function CloneJoinsList(ByVal jList As List(Of BlockEditor.Join)) As List(Of BlockEditor.Join)
        Dim newList As List(Of BlockEditor.Join) = New List(Of BlockEditor.Join)
        For Each j As BlockEditor.Join In jList
            newList.Add(j.Clone())
        Next
        Return newList
    End Function

    ''' <summary>
    ''' Virtual tables get no group at all. The group's text is also its Name, so the Item lookup
    ''' acts as a duplicate check under the given collection. Exceptions are swallowed here, which
    ''' lets the loop in PopulatePanelNodes go on with the remaining tables.
    ''' </summary>
    Private Sub PopulateFields(ByVal nodes As TreeNodeCollection, ByVal jList As List(Of BlockEditor.Join), ByVal tabledef As XmlTableDefinition)
        Try
            If tabledef.Type = TABLETYPES.VIRTUAL Then
                Return
            End If

            'populate the filter drop down here.
            Dim tablename As String = tabledef.TableCodeName

            ' Creates the root node
            Dim rootFilterNode As New TreeNode

            ' Put the table name in the node header.
            rootFilterNode.Text = "Filter by " & TableNamingManager.GetSchemaAndTableDisplayText(tabledef.TableName, False)
            rootFilterNode.Name = "Filter by " & TableNamingManager.GetSchemaAndTableDisplayText(tabledef.TableName, False)

            ' Adds the node to the tree view
            If Not trFields Is Nothing Then
                Dim node2 = nodes.Item(rootFilterNode.Text)

                Dim found As Boolean = nodes.ContainsKey(rootFilterNode.Text)

                If nodes.Item(rootFilterNode.Text) Is Nothing Then
                    nodes.Add(rootFilterNode)
                End If
            End If

            ' All field items from this method use dropDownFilter as their FilterType.
            AddFields(jList, tabledef, rootFilterNode, dropDownFilter)
        Catch ex As Exception
            ' will live with this for now.
        End Try
    End Sub
    ''' <summary>
    ''' Adds one child per filterable column, each tagged with a FiltersTreeObject carrying the join
    ''' list and the page table's alias for this table (empty when the alias map has no entry).
    ''' Range-capable columns get the "TextBox" style; the rest get "DropDownList" unless a
    ''' generated filter control comes back as "ListBox". A column already present under the node
    ''' keeps its node, and the new join list is merged into its payload instead.
    ''' </summary>
    Private Sub AddFields(ByVal jList As List(Of BlockEditor.Join), ByVal tableDef As XmlTableDefinition, ByVal node As TreeNode, ByVal filterType As String)
        Dim tblAlias As String = ""
        Dim aliasHash As IDictionary = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.TableDefinition.GetAllTableAlias
        If (aliasHash.Contains(tableDef.TableName)) Then
            tblAlias = aliasHash.Item(tableDef.TableName).ToString()
        End If
        If tableDef Is Nothing Then
            Return
        End If

        ' Don't add non-filterable columns to the tree control.
        For Each colDef As ColumnDefinition In tableDef.GetColumns
            Dim id As String = colDef.UniqueName
            ' Columns whose type is not filterable never appear in the tree.
            If AppWizardUtils.isFilterable(colDef.Type) Then
                Dim dragNodeObj As FiltersTreeObject
                If AppWizardUtils.CanHaveRangeFilter(tableDef, colDef) Then
                    dragNodeObj = New FiltersTreeObject(jList, tblAlias, tableDef, tableDef.TableName, _
                       tableDef.TableCodeName, colDef.UniqueName, colDef.UniqueName, filterType, "TextBox", True)
                Else
                    ' For dropdown lists to expand to content according to content in DropDown.
                    Dim fstyle As String = "DropDownList"
                    ' This filter control is built only to learn which style the panel's settings
                    ' would give; apart from its FilterStyle it is discarded.
                    Dim filterObj As FilterObject = New FilterObject(tableDef.TableName, colDef.UniqueName, FilterInfo.FilterFormatType.AboveTable)
                    Dim filterCtrl As FilterControl = New FilterControl()
                    Dim currentPanelControl As PanelControl = New PanelControl()
                    currentPanelControl.Name = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentPanelName
                    Dim filterOptionPath As String = AppInfoSettings.Current.GetPanelOptionPath(MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType.StyleName.ToString())
                    filterCtrl = BlockEditorUpdate.GenerateFilterControl(filterObj, currentPanelControl, tableDef, filterOptionPath)
                    If filterCtrl.FilterStyle = "ListBox" Then
                        fstyle = "ListBox"
                    End If
                    dragNodeObj = New FiltersTreeObject(jList, tblAlias, tableDef, tableDef.TableName, _
                       tableDef.TableCodeName, colDef.UniqueName, colDef.UniqueName, filterType, fstyle, True)
                End If
                Dim childNode As New TreeNode(dragNodeObj.FieldName)
                childNode.Tag = dragNodeObj
                childNode.Name = dragNodeObj.FieldName

                ' The key tested is the column's UniqueName; when it is already present, no second
                ' node is made and the join list is added to the existing payload.
                If Not node.Nodes.ContainsKey(id) Then
                    node.Nodes.Add(childNode)
                Else
                    CType(node.Nodes(id).Tag, FiltersTreeObject).Payload.AddJoinList(jList)
                End If
            End If


        Next

    End Sub


#Region "Drop Overrides"

    Public Overrides Function GetHTMLToInsert(ByVal e As DropEventArgs) As String

    End Function


    ''' <summary>
    ''' Walks foreign-key references starting at filterTableName and recurses into each referencing
    ''' child table, setting parentTable to True once childTableName is reached. Self-references are
    ''' skipped, and once the flag is True no further recursion starts. Example: B references A and
    ''' C references B; a call with A and C finds child B, recurses with B, finds child C, recurses
    ''' with C, which equals the target and sets the flag.
    ''' </summary>
    Public Sub IsFilterTableParent(ByVal filterTableName As String, ByVal childTableName As String, ByVal td As XmlTableDefinition)

        Dim linkedFKeys As ForeignKey()

        If filterTableName.Equals(childTableName) Then
            parentTable = True
            Return
        Else

            linkedFKeys = Common.SchemaMgr.GetTableLinkedForeignKeyReferences(td.Connection.DatabaseServer, td.Connection.DatabaseName, filterTableName)
            If linkedFKeys.Length > 0 Then
                For i As Integer = 0 To linkedFKeys.Length - 1
                    If (Not linkedFKeys(i).ChildTableName.Equals(filterTableName) AndAlso parentTable = False) Then
                        IsFilterTableParent(linkedFKeys(i).ChildTableName, childTableName, td)
                    End If
                Next
            End If
        End If

    End Sub
    ''' <summary>
    ''' Dispatches on FilterType. Search items add their control and fall through to the shared HTML
    ''' step. Order-sort items are added through BlockEditorUpdate and return their own result
    ''' early, so they skip the small-device cleanup. Field filters pass license and table checks
    ''' before DropLicensed, and show-selected items go through BlockEditorUpdate. Any exception, a
    ''' refusal and a cancelled wizard all return Nothing.
    ''' </summary>
    Public Overrides Function Drop(ByVal e As DropEventArgs) As UpdateForDrop

        ' create a filterTree
        Dim treeObject As FiltersTreeObject = CType(e.TreeNode.Tag, FiltersTreeObject)
        Dim pageTable As XmlTableDefinition = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.TableDefinition
        ' Stays Nothing for search drops, so AddCtrlToCBF attaches no joins to them.
        Dim jList As List(Of BlockEditor.Join) = Nothing

        Dim pageNeedsTable As Boolean
        Dim isPanelsFilterTable As Boolean
        Dim isParentTbl As Boolean
        Dim pagebuilderAction As Boolean

        Dim filterFKeys As List(Of String)

        Try
            Select Case treeObject.FilterType
                Case FiltersTab.searchFilter

                    ' the summary textbox 
                    AddCtrlToCBF(treeObject, pageTable, jList, MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideitemTemplateOfCurrentLayout(e.SectionName))

                    'UR 3.0 make the pagebuilder React to the change
                Case FiltersTab.OrderSort
                    Dim blocksUpdate As New BlockEditorUpdate(treeObject, BEditor.MasterDict, BEditor.PanelProtoType, BEditor.CurrentPanelName)
                    blocksUpdate.AddCtrlToCBF(MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideitemTemplateOfCurrentLayout(e.SectionName), RowSectionType.Filters)

                    Dim sortResult As UpdateForDrop = New UpdateForDrop()
                    sortResult.Html = treeObject.GetGenTagPrototype()
                    Return sortResult

                Case FiltersTab.dropDownFilter

                    ' For a virtual page table, filterFKeys collects the distinct TableAliasName
                    ' values of its columns, and isParentTbl becomes True when the dropped table's
                    ' name is one of them. Example: a virtual table with columns from "Orders" and
                    ' "Customers"; dropping a field of "Customers" sets isParentTbl. For a
                    ' non-virtual page table the list stays empty and isParentTbl stays False.
                    filterFKeys = New List(Of String)
                    isParentTbl = False

                    'For filter tables on virtual tables
                    If (pageTable.Type = TABLETYPES.VIRTUAL) Then
                        For Each colDef As ColumnDefinition In pageTable.GetColumns
                            If (Not filterFKeys.Contains(colDef.TableAliasName)) Then
                                filterFKeys.Add(colDef.TableAliasName)
                            End If
                        Next
                    End If
                    If filterFKeys.Count > 0 Then
                        If filterFKeys.Contains(treeObject.TableName) Then
                            isParentTbl = True
                        End If
                    End If

                    'check if filter panel is parent of report table panel
                    If (Not treeObject.TableName.Equals(BEditor.CurLayoutTable)) Then
                        If isParentTbl = False Then
                            pageNeedsTable = False
                        Else
                            pageNeedsTable = True
                        End If
                    Else
                        pageNeedsTable = True
                    End If


                    If (Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.AdvanceFiltering)) Then
                        isPanelsFilterTable = False
                    Else
                        isPanelsFilterTable = True
                    End If
                    ' With AdvanceFiltering licensed every field filter drop goes ahead; without
                    ' it only drops that pageNeedsTable accepts go ahead, and a filter on any
                    ' other table shows the feature message and returns Nothing.
                    If pageNeedsTable AndAlso Not isPanelsFilterTable Then
                        pagebuilderAction = True
                    ElseIf isPanelsFilterTable Then
                        pagebuilderAction = True
                    ElseIf (Not pageNeedsTable) AndAlso (Not isPanelsFilterTable) Then  'panel can have only one table
                        GalvaVik.Tools.LicenseManager.ShowFeatureMessage(LicenseFeatures.Features.AdvanceFiltering)
                        Return Nothing
                    End If
                    If pagebuilderAction Then
                        ' False from DropLicensed means the join wizard was cancelled or aborted,
                        ' so the drop is abandoned.
                        If Not DropLicensed(e, treeObject, pageTable, isParentTbl, filterFKeys) Then Return Nothing
                    Else
                        Return Nothing
                    End If

                Case "ShowFilter"
                    Dim blocksUpdate As New BlockEditorUpdate(treeObject, BEditor.MasterDict, BEditor.PanelProtoType, BEditor.CurrentPanelName)
                    blocksUpdate.AddCtrlToCBF(MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideitemTemplateOfCurrentLayout(e.SectionName), RowSectionType.Filters)
            End Select
        Catch ex As System.Exception
            ' Show nothing, we can do nothing now.
            Return Nothing
        Finally
        End Try

        ' Set that the page was modified.
        Dim result As UpdateForDrop = New UpdateForDrop()
        ' The HTML is kept as an array of strings, one entry per piece, which the small-device
        ' step below edits in place.
        result.Html = treeObject.GetGenTagPrototype()

        ' DotNetNuke GUID change
        If (GetDeviceSize = Designer.Cdf.Constants.DeviceSizeEnum.Small) Then
            Dim arrHtml() As String
            arrHtml = result.Html
            Dim html As String
            For i As Integer = 0 To arrHtml.Length - 1
                html = CType(arrHtml(i), String)
                If html.IndexOf("<span class=""rft"">") >= 0 Then
                    html = html.Replace("<span class=""rft"">", "")
                    html = html.Replace("</span>", "")
                    arrHtml(i) = html
                End If
            Next
            result.Html = arrHtml
        End If
        Return result
    End Function

    ''' <summary>
    ''' A dropdown filter's drop past the AdvanceFiltering check: the join path to the page, the
    ''' filter added to the CDF. False when the wizard is cancelled.
    ''' </summary>
    Friend Function DropLicensed(ByVal e As DropEventArgs, ByVal treeObject As FiltersTreeObject, ByVal pageTable As XmlTableDefinition, ByVal isParentTbl As Boolean, ByVal filterFKeys As List(Of String)) As Boolean
        Dim jList As List(Of BlockEditor.Join) = Nothing
        Dim drpDwnList As New List(Of String)
        Dim isJoinList As Boolean = True
        Dim filterTdef As XmlTableDefinition
        Dim wizardDialog As FiltersWizardDialog

        If (Not treeObject.TableName.Equals(BEditor.CurLayoutTable) And isParentTbl = False) Then

            filterTdef = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(treeObject.TableName)
            XmlTableDefinition.SetInUse(filterTdef, Nothing, "", True)

            If pageTable.Type = TABLETYPES.VIRTUAL Then
                wizardDialog = New FiltersWizardDialog(filterFKeys, treeObject.TableName, Nothing, True)
            Else
                drpDwnList.Add(BEditor.CurLayoutTable)
                wizardDialog = New FiltersWizardDialog(drpDwnList, treeObject.TableName, Nothing, True)

            End If

            If wizardDialog IsNot Nothing Then
                If (wizardDialog.wizardControl._IsMultipleJoinsListed = True) Then
                    Dim dlgReturn As DialogResult = wizardDialog.ShowDialog()
                    If dlgReturn = Windows.Forms.DialogResult.Abort OrElse dlgReturn = Windows.Forms.DialogResult.Cancel Then
                        Return False
                    End If
                End If
                jList = wizardDialog.CurrentWizard.SelectedModifiedJoinList
                If jList Is Nothing Then
                    isJoinList = False
                End If
            End If
        End If
        ' isJoinList is passed in the active position, so a missing join path writes an empty
        ' ControlsToFilter instead of a joined one.
        AddCtrlToCBF(treeObject, pageTable, jList, MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideitemTemplateOfCurrentLayout(e.SectionName), isJoinList)
        Return True
    End Function

#End Region


    ''' <summary>
    ''' Builds a fresh PanelControl from the prototype's type, styles, template, device size and
    ''' name, then adds only the dropped search or field filter to it. When isCtrlAdded is set, the
    ''' panel is wrapped in a new PageDefinition, PageCreator turns it into compositors, and each
    ''' named compositor not yet in the CDF is added. Because the panel is new on every call, only
    ''' the dropped control's compositors come out. Any failure is replaced by a generic exception,
    ''' so the original error is not passed on.
    ''' </summary>
    Public Sub AddCtrlToCBF(ByVal droppedObj As FiltersTreeObject, ByVal tableDef As XmlTableDefinition, ByVal jList As List(Of BlockEditor.Join), Optional ByVal InsideItemTemplate As Boolean = False, Optional ByVal active As Boolean = True)
        Dim CurrentPanel As PanelControl = Nothing
        Dim CurrentPage As PageDefinition = Nothing
        Try
            ' Both option paths stay a single space when there is no panel prototype.
            Dim appInfoOptionPath As String = " "
            Dim pageInfoOptionPath As String = " "
            Dim drpDwnList As New List(Of JoinType)
            If CurrentPanel Is Nothing AndAlso BEditor.PanelProtoType IsNot Nothing Then
                CurrentPanel = New PanelControl()

                CurrentPanel.PanelType = BEditor.PanelProtoType.PanelType
                CurrentPanel.StyleName = BEditor.PanelProtoType.StyleName
                CurrentPanel.XSLTemplateName = BEditor.PanelProtoType.XSLTemplateName
                CurrentPanel.DeviceSize = BEditor.PanelProtoType.DeviceSize
                CurrentPanel.PanelStyle = BEditor.PanelProtoType.PanelStyle
                CurrentPanel.Name = BEditor.CurrentPanelName

                appInfoOptionPath = AppInfoSettings.Current.GetPanelOptionPath(BEditor.PanelProtoType.StyleName.ToString)
                pageInfoOptionPath = AppInfoSettings.Current.GetPageOptionPath(appInfoOptionPath)
            End If

            If CurrentPage Is Nothing Then
                CurrentPage = New PageDefinition()
            End If

            ' Only search and field filters are added to the panel here; other FilterType values
            ' leave it empty.
            Select Case droppedObj.FilterType
                Case FiltersTab.searchFilter
                    AddSearchFilter(droppedObj, FilterInfo.FilterFormatType.AboveTable, CurrentPanel)
                Case FiltersTab.dropDownFilter
                    AddDropDownFilter(droppedObj, FilterInfo.FilterFormatType.AboveTable, CurrentPanel, appInfoOptionPath)
            End Select
            ' Each join is converted with its position in the list, and Nothing results are
            ' skipped; three joins whose second one converts to Nothing give two entries.
            If (jList IsNot Nothing AndAlso dropDownFilter = droppedObj.FilterType) Then
                For index As Integer = 0 To jList.Count - 1
                    If jList(index).GetJoinCdf(index) IsNot Nothing Then
                        drpDwnList.Add(jList(index).GetJoinCdf(index))
                    End If
                Next index
            End If

            Dim joinListTable() As JoinsListType
            Dim controlToFilter() As ControlToFilterType
            If isCtrlAdded Then
                Dim filterList As ArrayList = New ArrayList()
                filterList.Add(CurrentPanel)
                CurrentPage.Panels = CType(filterList.ToArray(GetType(PanelControl)), PanelControl())
                Dim cdefinition As ComponentDefinition = PageCreator.GetCBFComponets(CurrentPage, Common.SchemaMgr)
                If cdefinition IsNot Nothing Then
                    If cdefinition.GetCompositors("") IsNot Nothing Then
                        For Each cgs As ComponentAttributeGroup In cdefinition.GetCompositors("")
                            ' Compositors already in the CDF, or with a blank name, are left out
                            ' so a drop never replaces existing ones.
                            If Not MainForm.Instance.CurrentStateManager.CDF.IsCompositorExisting(cgs.Name) AndAlso Not cgs.Name.Trim() = "" Then
                                ' The inside control is looked up from the text of the node
                                ' selected in the page object tree; an empty result removes any
                                ' "InsideControl" attribute, otherwise the attribute is created or
                                ' updated.
                                Dim insidContrl As String = MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideControlFromParent(MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode.Text)
                                If insidContrl = "" Then
                                    If cgs.IsAttributePresent("InsideControl") Then
                                        cgs.RemoveAttribute("InsideControl", False)
                                    End If
                                Else
                                    cgs.CreateOrUpdateAttribute("InsideControl", insidContrl)
                                End If
                                ' Add tabledirectory/tablenext tablename in cbf if the droppeditem is not layouttable for joining child table with layout table
                                If (dropDownFilter = droppedObj.FilterType) Then
                                    If (Not droppedObj.TableName.Equals(BEditor.CurLayoutTable)) Then
                                        If (cgs.Type = "FieldFilter" OrElse cgs.Type = "DateFilter") Then 'the filter can be NumericRange or DateRangeFilter also
                                            If (active) Then
                                                ReDim controlToFilter(0)
                                                controlToFilter(0) = New ControlToFilterType
                                                controlToFilter(0).Active = active
                                                controlToFilter(0).ControlName = insidContrl
                                                ReDim joinListTable(0)
                                                joinListTable(0) = New JoinsListType()
                                                joinListTable(0).Join = drpDwnList.ToArray()
                                                joinListTable(0).TableToJoin = droppedObj.TableName
                                                joinListTable(0).TableToJoinAlias = ""
                                                controlToFilter(0).JoinList = joinListTable
                                                cgs.ControlsToFilter = controlToFilter
                                            Else
                                                cgs.ControlsToFilter = New List(Of ControlToFilterType)().ToArray()
                                            End If

                                        End If
                                    End If
                                End If
                                MainForm.Instance.CurrentStateManager.CDF.AddCompositor(cgs.Name, cgs)
                                ' Pagination compositors also get their labels hooked up to the
                                ' panel's pagination in the CDF.
                                If (cgs.GetAttribute("Type", Nothing).Equals("Pagination")) Then
                                    PanelBinder.HookupPaginationLabels(BEditor.CurrentPanelName, CurrentPanel.Pagination, MainForm.Instance.CurrentStateManager.CDF, False)
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Failed to add new control.")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a search control for the page table: Names(0), Names(1) and Names(2) supply the
    ''' search text, control name and button name. Case sensitivity and the operator default to True
    ''' and "Contains" but are taken from the prototype's first search control whenever a prototype
    ''' exists. The control is appended to the panel, HasSearch is set when it is the first one, and
    ''' isCtrlAdded is set only after success; the early return for a missing page table skips that.
    ''' </summary>
    Private Sub AddSearchFilter(ByVal treeObject As FiltersTreeObject, ByVal format As FilterInfo.FilterFormatType, ByRef CurrentPanel As PanelControl)
        Try
            Dim schemaMgr As SchemaManager = Common.SchemaMgr
            Dim searchControl As PageSearchControl
            Dim searchableFields As ArrayList

            Dim tabledef As XmlTableDefinition = Nothing

            tabledef = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.TableDefinition
            If tabledef Is Nothing Then
                Return
            End If

            PageDefinitionPopulator.TableDef = tabledef
            CurrentPanel.TableName = tabledef.TableName

            ' Modify the page search.txt
            searchControl = New PageSearchControl
            searchControl.SearchForText = treeObject.Names(0)
            searchControl.Name = treeObject.Names(1)
            searchControl.IsCaseSensitive = True
            If Not (BEditor.PanelProtoType Is Nothing) Then
                searchControl.IsCaseSensitive = BEditor.PanelProtoType.SearchControls(0).IsCaseSensitive
            End If
            searchControl.SearchButtonName = treeObject.Names(2)
            searchableFields = PageDefinitionPopulator.GetSearchFieldArray(tabledef, schemaMgr)

            ' An empty field list leaves Fields as the control created it.
            If (searchableFields.Count > 0) Then
                searchControl.Fields = CType(searchableFields.ToArray(GetType(String)), String())
            End If
            searchControl.TableName = tabledef.TableName
            searchControl.Operator = "Contains"
            If Not (BEditor.PanelProtoType Is Nothing) Then
                searchControl.Operator = BEditor.PanelProtoType.SearchControls(0).Operator
            End If
            searchControl.ParentName = CurrentPanel.Name

            If (CurrentPanel.SearchControls Is Nothing) Then
                CurrentPanel.SearchControls = New PageSearchControl() {}
            End If

            If (CurrentPanel.SearchControls.Length <= 0) Then
                CurrentPanel.HasSearch = True
            End If
            ' The array grows by one slot and the new control fills the last one; an empty array
            ' becomes length 1 with the control at index 0.
            Array.Resize(CurrentPanel.SearchControls, CurrentPanel.SearchControls.Length + 1)
            CurrentPanel.SearchControls.SetValue(searchControl, CurrentPanel.SearchControls.Length - 1)

        Catch ex As Exception
            Dim errMsg As String = "Failed to update the search in the page definition"
            Throw New Exception(errMsg)
        End Try
        isCtrlAdded = True
    End Sub

    ''' <summary>
    ''' Resolves the column on the page table when the dropped table is the layout table or a
    ''' virtual source, and on the dropped table's own definition otherwise; the panel's TableName
    ''' follows the same choice. A virtual source may first get the column added to the virtual
    ''' table. The filter control is then generated, named from Names, appended, and filter-button
    ''' consumers are refreshed. Early returns for a missing table or column leave isCtrlAdded
    ''' unchanged.
    ''' </summary>
    Private Sub AddDropDownFilter(ByVal treeObject As FiltersTreeObject, ByVal format As FilterInfo.FilterFormatType, ByRef CurrentPanel As PanelControl, ByVal AppInfoOptionPath As String)
        Try
            Dim tabledef As XmlTableDefinition = Nothing
            Dim linkedtabledef As XmlTableDefinition
            Dim column As ColumnDefinition
            Dim uniqueName As String
            Dim filterObj As FilterObject
            Dim filterFKeys As List(Of String) = New List(Of String)
            ' Modify the page filter
            Dim filterCtrl As FilterControl
            tabledef = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.TableDefinition
            If tabledef Is Nothing Then
                Return
            End If

            linkedtabledef = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.SchemaManager.GetCurrentlyLinkedTableDefinition(treeObject.TableName)
            If (linkedtabledef Is Nothing) Then
                Return
            End If

            ' For a virtual page table, filterFKeys is rebuilt the same way as in Drop, and a
            ' field from one of its sources is added to the virtual table when missing.
            If tabledef.Type = TABLETYPES.VIRTUAL Then
                For Each colDef As ColumnDefinition In tabledef.GetColumns
                    If (Not filterFKeys.Contains(colDef.TableAliasName)) Then
                        filterFKeys.Add(colDef.TableAliasName)
                    End If
                Next
                If (filterFKeys.Contains(treeObject.TableName)) Then
                    AddNewColumnToQueryIfNecessary(treeObject.TableName, treeObject.TableAliasName, treeObject.FieldName)
                End If
            End If

            ' Sources of a virtual table are looked up by alias-qualified name, for example alias
            ' "C" and field "Name" give "C.Name"; everything else uses the bare field name.
            If (filterFKeys.Contains(treeObject.TableName)) Then
                uniqueName = GetColumnUniqueName(treeObject.TableAliasName, treeObject.FieldName)
            Else
                uniqueName = GetColumnUniqueName("", treeObject.FieldName)
            End If

            If treeObject.TableName.Equals(BEditor.CurLayoutTable) Then
                column = tabledef.GetColumnByAnyName(uniqueName)
            Else
                If tabledef.Type = TABLETYPES.VIRTUAL Then
                    If (filterFKeys.Contains(treeObject.TableName)) Then
                        column = tabledef.GetColumnByAnyName(uniqueName)
                    Else
                        column = linkedtabledef.GetColumnByAnyName(uniqueName)
                    End If
                Else
                    column = linkedtabledef.GetColumnByAnyName(uniqueName)
                End If
            End If


            If (column Is Nothing) Then
                Return
            End If

            If treeObject.TableName.Equals(BEditor.CurLayoutTable) Then
                CurrentPanel.TableName = tabledef.TableName
            Else
                If tabledef.Type = TABLETYPES.VIRTUAL Then
                    If (filterFKeys.Contains(treeObject.TableName)) Then
                        CurrentPanel.TableName = tabledef.TableName
                    Else
                        CurrentPanel.TableName = linkedtabledef.TableName
                    End If
                Else
                    CurrentPanel.TableName = linkedtabledef.TableName
                End If

            End If


            filterObj = New FilterObject(treeObject.TableName, treeObject.FieldName, format)
            filterCtrl = New FilterControl
            ' If GenerateFilterControl returns Nothing, the property access below throws and the
            ' catch rethrows the generic message.
            filterCtrl = GenerateFilterControl(filterObj, CurrentPanel, linkedtabledef, AppInfoOptionPath)
            If (format = FilterInfo.FilterFormatType.AboveTable) Then
                ' More than three names marks a range filter: label, from name, range text and to
                ' name, with Names(4) used as the panel's filter button name outside the modern
                ' family. Otherwise the label and name are set, and a ListBox outside the modern
                ' family takes Names(2) as the button name.
                If (treeObject.Names.Length > 3) Then
                    filterCtrl.FilterLabel = treeObject.Names(0)
                    filterCtrl.FromFilterName = treeObject.Names(1)
                    filterCtrl.RangeFilterText = treeObject.Names(2)
                    filterCtrl.ToFilterName = treeObject.Names(3)
                    If Not SharedUtils.IsModernFamily() Then
                        CurrentPanel.AboveTableFilterButtonName = treeObject.Names(4)
                    End If
                Else
                    If Not SharedUtils.IsModernFamily() AndAlso filterCtrl.FilterStyle = "ListBox" Then
                        CurrentPanel.AboveTableFilterButtonName = treeObject.Names(2)
                    End If
                    filterCtrl.FilterLabel = treeObject.Names(0)
                    filterCtrl.Name = treeObject.Names(1)
                End If
            End If
            ' TableName is set to the page table even when the FilterObject was built for the
            ' dropped table; FieldName is the resolved column's UniqueName, which is
            ' alias-qualified for virtual sources.
            filterCtrl.TableName = tabledef.TableName
            filterCtrl.FieldName = column.UniqueName

            If (CurrentPanel.Filters Is Nothing) Then
                CurrentPanel.Filters = New FilterControl() {}
            End If


            If (CurrentPanel.Filters.Length <= 0) Then
                CurrentPanel.HasFilter = True
            End If
            Array.Resize(CurrentPanel.Filters, CurrentPanel.Filters.Length + 1)
            CurrentPanel.Filters.SetValue(filterCtrl, CurrentPanel.Filters.Length - 1)

            ' Each above-table TextBox or ListBox filter passes a button-consumer name: its Name,
            ' or when that is blank the from and to names joined by a comma, or whichever of the
            ' two is set. A range filter with a blank Name, from "A" and to "B" passes "A,B".
            For Each filter As FilterControl In CurrentPanel.Filters
                ' We dont really need to process all filters, but its safe to process all of them again instead of just the
                ' last one
                If filter.Format.ToString.Equals("AboveTable") Then
                    If (filter.FilterStyle.Equals("TextBox") OrElse filter.FilterStyle.Equals("ListBox")) Then
                        Dim name As String = filter.Name
                        If (name Is Nothing OrElse name.Trim() = "") Then
                            If Not IsNothing(filter.FromFilterName) AndAlso filter.FromFilterName.Trim() <> "" AndAlso _
                            Not IsNothing(filter.ToFilterName) AndAlso filter.ToFilterName.Trim() <> "" Then
                                name = filter.FromFilterName & "," & filter.ToFilterName
                            ElseIf Not IsNothing(filter.FromFilterName) AndAlso filter.FromFilterName.Trim() <> "" Then
                                name = filter.FromFilterName
                            ElseIf Not IsNothing(filter.ToFilterName) AndAlso filter.ToFilterName.Trim() <> "" Then
                                name = filter.ToFilterName
                            End If
                        End If
                        PageDefinitionPopulator.SetFilterButtonConsumers(CurrentPanel, name)
                    End If
                End If
            Next

        Catch ex As Exception
            Dim errMsg As String = "Failed to update this filters in the page definition"
            Throw New Exception(errMsg)
        End Try
        isCtrlAdded = True
    End Sub

    ''' <summary>
    ''' Works only on a virtual page table. The source column is found by display name in the linked
    ''' source table, and nothing happens when the virtual table already holds its alias-qualified
    ''' name. Otherwise the column is added as a virtual column, the page table is saved, a
    ''' table-changed event is raised and the schema manager is marked for refresh, in that order.
    ''' </summary>
    Friend Sub AddNewColumnToQueryIfNecessary(ByVal tableName As String, ByVal tableAlias As String, ByVal colDisplayName As String)
        Dim tabledef As XmlTableDefinition = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.TableDefinition

        ' UR 4.0: individual table is not up to date here because it is read-only
        If (tabledef.Type <> TABLETYPES.VIRTUAL) Then
            Return
        End If

        Dim msgType As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance
        Dim changedTableAction As EntityChangeEventArgs.EntityAction = EntityChangeEventArgs.EntityAction.Changed
        Dim schemaMgr As SchemaManager = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.SchemaManager

        ' Make sure the column does not already exist - UR3.0406
        Dim filteredTableDef As XmlTableDefinition = schemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
        Dim filteredCol As ColumnDefinition = filteredTableDef.GetColumnByDisplayName(colDisplayName)
        Dim uniqueName As String = GetColumnUniqueName(tableAlias, filteredCol.DisplayName)
        If (tabledef.GetColumnByAnyName(uniqueName) IsNot Nothing) Then
            Return
        End If

        tabledef.AddColumnAsVirtual(tableAlias, tableName, filteredCol)
        ApplicationFunctions.SaveTableDefinition(tabledef)
        TabUtils.RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.Table, changedTableAction, AppWizardUtils.JoinConnectionTable(tabledef.ConnectionName, tabledef.TableName), False)
        schemaMgr.IsNeedsRefresh = True
    End Sub

    ''' <summary>
    ''' Only a virtual page table uses qualified names: alias "C" with "Name" gives "C.Name", while
    ''' a blank or Nothing alias, or a non-virtual page, gives "Name" unchanged.
    ''' </summary>
    Private Function GetColumnUniqueName(ByVal tableAlias As String, ByVal colDisplayName As String) As String
        If MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.TableDefinition Is Nothing OrElse _
            MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.TableDefinition.Type <> TABLETYPES.VIRTUAL Then
            Return colDisplayName
        End If

        If Not tableAlias Is Nothing AndAlso tableAlias.Trim() <> "" Then
            'UR 4.0
            Return tableAlias & "." & colDisplayName
        Else
            Return colDisplayName
        End If
    End Function

    ''' <summary>
    ''' Starts from the prototype's first filter style with type FieldFilter, then applies rules in
    ''' order, each able to override the last: non-time date columns become TextBox and DateFilter;
    ''' ListBox stays a multi-select ListBox only under the MultiSelectListBoxFilter license and
    ''' otherwise drops to DropDownList; range-capable columns become range TextBoxes;
    ''' quick-selector columns become QuickSelector. A date column that also qualifies for a quick
    ''' selector thus ends as QuickSelector with type DateFilter. Any exception returns Nothing.
    ''' </summary>
    Private Function GenerateFilterControl(ByVal filterobj As FilterObject, ByVal panel As PanelControl, ByVal tblDef As XmlTableDefinition, ByVal filterOptionPath As String) As FilterControl
        If filterobj Is Nothing Then
            Return Nothing
        End If

        Dim fctrltmp As FilterControl
        Try

            'Lets add defaults for filterstyle and filter type.
            fctrltmp = New FilterControl()
            Dim colDef As ColumnDefinition = tblDef.GetColumnByAnyName(filterobj.FieldName)
            Dim filterOptsPath As String = filterOptionPath & "/" & "Filters"
            fctrltmp.FieldName = filterobj.FieldName

            fctrltmp.FilterStyle = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PanelProtoType.Filters(0).FilterStyle
            fctrltmp.FilterType = "FieldFilter"
            ' The format is parsed from the name of the FilterObject's format, ignoring case.
            fctrltmp.Format = [Enum].Parse(GetType(FilterFormatType), filterobj.FormatType.ToString(), True)
            ' if the column is a timestamp, use text box as the default filter style
            If (AppWizardUtils.isDate(colDef.Type) AndAlso (Not BaseClasses.Data.DataTypes.IsDbTypeTime(colDef.DatabaseType))) Then
                fctrltmp.FilterStyle = "TextBox"
                fctrltmp.FilterType = "DateFilter"
            End If
            fctrltmp.ParentName = panel.Name
            fctrltmp.TableName = filterobj.TableName

            ' storing the default filter type
            Select Case fctrltmp.FilterStyle
                Case "ListBox"
                    If (LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.MultiSelectListBoxFilter)) Then
                        fctrltmp.FilterStyle = "ListBox"
                        fctrltmp.ListBoxMode = "Multiple"
                    Else
                        fctrltmp.FilterStyle = "DropDownList"
                    End If
            End Select
            If (AppWizardUtils.CanHaveRangeFilter(tblDef, colDef)) Then
                fctrltmp.IsRangeFilter = True
                fctrltmp.FilterStyle = "TextBox"
            End If

            If (AppWizardUtils.ShouldGenerateQuickSelector(colDef, panel.DeviceSizeEnum, MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.SchemaManager)) Then
                fctrltmp.FilterStyle = "QuickSelector"
                ' In Visual Basic a Nothing string equals "", so the mode becomes "Single" unless
                ' the licensed ListBox branch has already set "Multiple".
                If (fctrltmp.ListBoxMode = "") Then
                    fctrltmp.ListBoxMode = "Single"
                End If
            End If

        Catch ex As Exception
            Return Nothing
        End Try

        Return fctrltmp
    End Function

End Class

End Namespace
