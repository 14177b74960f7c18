' Builds a drag source tree of filter controls for the table the block editor is showing, and
' turns a dropped node into layout tags. InitializeTreeView stores a template object in each
' node's Tag. ItemDrag clones that template with each name made unique on the page. Drop registers
' the clone with the page's component definition and returns its tag prototype as HTML, while
' GetHTMLToInsert gives the same prototype without touching the component definition.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.CustomDataGrid
Imports GalvaVik.DesignerUI.Main
Imports XmlTableDefinition = GalvaVik.Designer.SchemaManagement.XmlTableDefinition
Imports ColumnDefinition = GalvaVik.Designer.SchemaManagement.ColumnDefinition

Namespace DesignerUI

    ''' <summary>
    ''' Toolbox tab of the filters that sit above a table panel's columns: one filter per filterable
    ''' column of the panel's table (a range for the columns that allow one, a list otherwise), the
    ''' sort-by list and the selected-filters display. A dragged item gets names unique on the page.
    ''' </summary>
    Friend Class AboveColumnFiltersTab
        Inherits Global.GalvaVik.BaseToolBoxTab

        ''' <summary>
        ''' The tree is created here and docked to fill the tab; its nodes come later from
        ''' InitializeTreeView.
        ''' </summary>
        Friend Sub New()
            MyBase.New()
            Me.trFields = New System.Windows.Forms.TreeView()
            Me.trFields.BorderStyle = System.Windows.Forms.BorderStyle.None
            Me.trFields.Dock = System.Windows.Forms.DockStyle.Fill
            Me.trFields.Name = "trFields"
            Me.Controls.Add(Me.trFields)
            Me.Text = "Column Filters"
            Me.Name = "AboveColumnFilters"
        End Sub

        Protected Overrides Sub InitializeTreeView()
            ' BeginUpdate and EndUpdate bracket the rebuild so the tree repaints once, and Clear
            ' makes a repeated call replace the nodes rather than add to them. With no table
            ' definition the tree stays empty.
            trFields.BeginUpdate()
            trFields.Nodes.Clear()
            Dim tableDef As XmlTableDefinition = BEditor.TableDefinition
            If tableDef IsNot Nothing Then
                Dim root As New TreeNode("Filter by " & TableNamingManager.GetSchemaAndTableDisplayText(tableDef.TableName, False))
                For Each colDef As ColumnDefinition In tableDef.GetColumns()
                    If Not AppWizardUtils.isFilterable(colDef.Type) Then Continue For
                    ' Columns that can take a range get a TextBox filter; every other filterable
                    ' column gets a DropDownList.
                    Dim filterStyle As String = "DropDownList"
                    If AppWizardUtils.CanHaveRangeFilter(tableDef, colDef) Then filterStyle = "TextBox"
                    ' The join list starts empty, and the column's unique name fills two name
                    ' arguments of the template object.
                    Dim treeObject As New AboveColumnFiltersTreeObject(New List(Of BlockEditor.Join)(), colDef.TableAliasName, tableDef, tableDef.TableName, _
                        tableDef.TableCodeName, colDef.UniqueName, colDef.UniqueName, filterStyle, True)
                    Dim node As New TreeNode(colDef.UniqueName)
                    node.Tag = treeObject
                    root.Nodes.Add(node)
                Next
                trFields.Nodes.Add(root)
                ' Sort by and Selected filters are top-level siblings of the column root, built
                ' from the table's name and code name only.
                AddItem("Sort by", New AboveColumnFiltersTreeObject(Nothing, "", tableDef.TableName, tableDef.TableCodeName, "OrderSort", "", "OrderSort", True))
                AddItem("Selected filters", New AboveColumnFiltersTreeObject(Nothing, "", tableDef.TableName, tableDef.TableCodeName, "ShowSelectedFilter", "", "ShowFilter", True))
                ' The root is expanded after all nodes are added, so the column filters show
                ' without a click.
                root.Expand()
            End If
            trFields.EndUpdate()
        End Sub

        Private Sub AddItem(ByVal text As String, ByVal treeObject As AboveColumnFiltersTreeObject)
            Dim node As New TreeNode(text)
            node.Tag = treeObject
            trFields.Nodes.Add(node)
        End Sub

        ''' <summary>
        ''' The tree keeps its template item; the dragged copy carries the new names.
        ''' </summary>
        Private Sub trFields_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles trFields.ItemDrag
            ' Drags of anything but a node that carries a filter tree object are ignored.
            Dim node As TreeNode = TryCast(e.Item, TreeNode)
            If node Is Nothing Then Return
            Dim template As AboveColumnFiltersTreeObject = TryCast(node.Tag, AboveColumnFiltersTreeObject)
            If template Is Nothing Then Return
            node.TreeView.SelectedNode = node
            Dim dragged As AboveColumnFiltersTreeObject = template.Clone()
            ' Names are made unique afresh on each drag, always starting from the template's
            ' unchanged names.
            dragged.FilterName = UniqueNameOrSame(template.FilterName)
            dragged.ButtonName = UniqueNameOrSame(template.ButtonName)
            dragged.FilterToName = UniqueNameOrSame(template.FilterToName)
            dragged.DateRangeLabelName = UniqueNameOrSame(template.DateRangeLabelName)
            Dim draggedNode As TreeNode = CType(node.Clone(), TreeNode)
            draggedNode.Tag = dragged
            trFields.DoDragDrop(draggedNode, System.Windows.Forms.DragDropEffects.Copy)
        End Sub

        Private Function UniqueNameOrSame(ByVal name As String) As String
            ' Null or empty names pass through, and when GetUniqueName returns Nothing the
            ' original name is kept.
            If String.IsNullOrEmpty(name) Then Return name
            Dim newName As String = BEditor.GetUniqueName(name, False, True)
            If newName Is Nothing Then Return name
            Return newName
        End Function

        Public Overrides Function GetHTMLToInsert(ByVal e As DropEventArgs) As String
            Dim treeObject As AboveColumnFiltersTreeObject = TryCast(e.TreeNode.Tag, AboveColumnFiltersTreeObject)
            If treeObject Is Nothing Then Return ""
            Return String.Concat(treeObject.GetGenTagPrototype())
        End Function

        ''' <summary>
        ''' The dropped filter is added to the page's component definition inside the current panel,
        ''' and its tags go into the layout.
        ''' </summary>
        Public Overrides Function Drop(ByVal e As DropEventArgs) As UpdateForDrop
            Dim treeObject As AboveColumnFiltersTreeObject = TryCast(e.TreeNode.Tag, AboveColumnFiltersTreeObject)
            If treeObject Is Nothing Then Return Nothing
            ' The update gets the block editor's master dictionary, panel prototype and current
            ' panel name. The control is then added as a Filters row under the item template of
            ' the current layout for the drop section.
            Dim blocksUpdate As New BlockEditorUpdate(treeObject, BEditor.MasterDict, BEditor.PanelProtoType, BEditor.CurrentPanelName)
            blocksUpdate.AddCtrlToCBF(MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideitemTemplateOfCurrentLayout(e.SectionName), RowSectionType.Filters)
            Dim result As New UpdateForDrop()
            result.Html = treeObject.GetGenTagPrototype()
            Return result
        End Function

    End Class

End Namespace
