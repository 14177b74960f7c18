' Context menu for column headers built on BaseMenu. The Set overrides give the merge and layout
' items column wording and sizes and place them in their groups, and the Reset overrides recompute
' state from the selected columns. Merge and split are decided by scanning every grid row across
' the selected columns and by checking merges that cross the selection edges. The layout,
' configure and page directive Reset overrides do nothing.
Option Explicit On

Public Class ColumnHeaderMenu
    Inherits BaseMenu


    Public Sub New(ByVal grid As Grid)
        MyBase.New(grid)
    End Sub
#Region "Override From BaseMenu"
    Protected Overrides Sub SetMergeMIGroupItem()

        mergeMI.Size = New Drawing.Size(116, 22)
        mergeMI.Text = "Merge Columns"

        unmergeMI.Size = New Drawing.Size(116, 22)
        unmergeMI.Text = "Split Columns"


        mergeMIGroup.AddRange(New ToolStripMenuItem() {mergeMI, unmergeMI})

    End Sub

    Protected Overrides Sub SetLayoutMIGroupItem()

        ' insertColMI gets only text; it is the parent that the Left and Right items are paired
        ' with in subMenuItem.
        insertColMI.Text = "Insert Column"

        insertColLeftMI.Size = New Drawing.Size(116, 22)
        insertColLeftMI.Text = "Left"

        insertColRightMI.Size = New Drawing.Size(116, 22)
        insertColRightMI.Text = "Right"

        removeColMI.Size = New Drawing.Size(116, 22)
        removeColMI.Text = "Remove Column"

        layoutMIGroup.AddRange(New ToolStripMenuItem() {insertColMI, removeColMI})

        ' The Left and Right children are registered against their parent here and are not added
        ' to layoutMIGroup themselves.
        subMenuItem.Add(insertColMI, New ToolStripItem() {insertColLeftMI, insertColRightMI})
    End Sub

    Protected Overrides Sub ResetCutMIGroupItem()
        copyMI.Enabled = _grid.CanCopy
        cutMI.Enabled = _grid.CanCut
        pasteMI.Enabled = _grid.CanPaste
        deleteMI.Enabled = _grid.CanDelete
    End Sub

    Protected Overrides Sub ResetMergeMIGroupItem()
        ' Both items start disabled, so an empty or single-column selection exits with them off.
        mergeMI.Enabled = False
        unmergeMI.Enabled = False

        Dim selectedColumns As ArrayList = _grid.GetSelectedColumns()

        If selectedColumns.Count <= 1 Then
            Exit Sub
        End If

        ' if columns' sameOrigin are different
        Dim sameOrigin As Boolean = True

        ' if columns are split
        Dim canUnmerge As Boolean = False

        ' sameRowIndex and sameOriginCell restart for each row, while sameOrigin and canUnmerge
        ' accumulate over all rows.
        For Each r As GridRow In _grid.Rows
            Dim sameRowIndex As Object = -1

            ' if any two cells in the same row have different origins, then
            ' they can not be merged
            Dim sameOriginCell As GridCell = Nothing

            For Each col As GridColumn In selectedColumns
                ' Don't want to go through the columns collection and pick up
                ' column directives that haven't been generated out yet

                Dim cell As GridCell = _grid.GetCell(r.Index, col.Index)

                ' sameOrigin turns false when, in any row, the selected columns' spanning cells
                ' start on different rows.
                If sameRowIndex = -1 Then
                    sameRowIndex = cell.SpannedBy.RowIndex
                End If

                If sameRowIndex <> cell.SpannedBy.RowIndex Then
                    sameOrigin = False
                End If

                If sameOriginCell Is Nothing Then
                    sameOriginCell = cell.SpannedBy
                End If

                ' Example: two unmerged columns give each row two self-spanning cells on the same
                ' row, so sameOrigin stays true and canUnmerge becomes true, enabling merge; if
                ' one cell already spans both columns in every row, canUnmerge stays false.
                If sameOriginCell IsNot cell.SpannedBy Then
                    canUnmerge = True
                End If
            Next col
        Next

        Dim sameSelection As Boolean = False

        ' The first column is checked for a merge to its right, the last for one to its left and
        ' any middle column for either; any hit enables split.
        For Each c As GridColumn In selectedColumns
            If selectedColumns.IndexOf(c) = 0 Then
                If c.HasCellMergeToRight() Then
                    sameSelection = True
                End If
            ElseIf selectedColumns.IndexOf(c) = selectedColumns.Count - 1 Then
                If c.HasCellMergeToLeft() Then
                    sameSelection = True
                End If
            ElseIf c.HasCellMergeToLeft() OrElse c.HasCellMergeToRight() Then
                sameSelection = True
            End If
        Next c

        ' Merge needs both results of the row scan, while split depends only on sameSelection.
        If sameOrigin Then
            If canUnmerge Then
                mergeMI.Enabled = True
            End If
        End If

        If sameSelection Then
            unmergeMI.Enabled = True
        End If
    End Sub

    Protected Overrides Sub ResetAttributeMIGroupItem()
        ' rowAttributesMI stays disabled for column selections; the other two items are enabled
        ' only below.
        rowAttributesMI.Enabled = False
        alignMI.Enabled = False
        cellAttributesMI.Enabled = False

        Dim leftColumn As GridColumn = _grid.GetSelectedLeftColumn()
        Dim rightColumn As GridColumn = _grid.GetSelectedRightColumn()

        ' Neither edge may cut through a merge, and every section must be empty.
        If leftColumn IsNot Nothing AndAlso Not leftColumn.HasCellMergeToLeft() AndAlso _
           rightColumn IsNot Nothing AndAlso Not rightColumn.HasCellMergeToRight() AndAlso _
           _grid.IsAllSectionEmpty() Then

            alignMI.Enabled = True
            cellAttributesMI.Enabled = True
        End If

        ' text alignment
        Dim cells As ArrayList
        ' Check marks are computed from the selected columns' cells even when the alignment items
        ' stay disabled.
        cells = _grid.GetCellsInSelectedColumns(False)
        Dim ta As TextAlignmentType = Utils.GetTextAlignment(cells)
        leftAlignMI.Checked = (ta = TextAlignmentType.Left)
        centerAlignMI.Checked = (ta = TextAlignmentType.Center)
        rightAlignMI.Checked = (ta = TextAlignmentType.Right)
        justifyAignMI.Checked = (ta = TextAlignmentType.Justify)

        ' vertical alignment
        Dim va As VerticalAlignmentType = Utils.GetVerticalAlignment(cells)
        middleAlignMI.Checked = (va = VerticalAlignmentType.Middle)
        bottomAlignMI.Checked = (va = VerticalAlignmentType.Bottom)
        topAlignMI.Checked = (va = VerticalAlignmentType.Top)
    End Sub

    Protected Overrides Sub ResetLayoutMIGroupItem()
        ' Do nothing to LayoutMIGroup
        ' since column header does not have extra behaviour from baseMenu.
    End Sub

    Protected Overrides Sub ResetConfigureMIGroupItem()
        ' currently do nothing as Column Header menu has no configure
        ' mi items.
    End Sub

    Protected Overrides Sub ResetPageDirectiveMIGroupItem()
    End Sub

#End Region

End Class
