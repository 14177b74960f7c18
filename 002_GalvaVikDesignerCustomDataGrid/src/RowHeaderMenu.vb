' Context menu for row headers built on BaseMenu, following the column header menu with rows and
' columns swapped. The Set overrides give the merge and layout items row wording and place them in
' their groups, and the Reset overrides recompute state from the selected rows. Merge and split
' come from scanning every grid column across the selected rows and from merges that cross the
' selection edges. Layout only refreshes insert-row items through EnableDisableInsertRow.
Option Explicit On

Public Class RowHeaderMenu
    Inherits BaseMenu

    Public Sub New(ByVal grid As Grid)
        MyBase.New(grid)
    End Sub
#Region "Override From BaseMenu"
    Protected Overrides Sub SetMergeMIGroupItem()

        mergeMI.Size = New Drawing.Size(116, 22)
        mergeMI.Text = "Merge Rows"

        unmergeMI.Size = New Drawing.Size(116, 22)
        unmergeMI.Text = "Split Rows"

        mergeMIGroup.AddRange(New ToolStripMenuItem() {mergeMI, unmergeMI})

    End Sub

    Protected Overrides Sub SetLayoutMIGroupItem()

        ' insertRowMI gets only text; its Above and Below children are paired with it in
        ' subMenuItem and are not added to layoutMIGroup.
        insertRowMI.Text = "Insert Row"

        insertRowAboveMI.Size = New Drawing.Size(116, 22)
        insertRowAboveMI.Text = "Above"

        insertRowBelowMI.Size = New Drawing.Size(116, 22)
        insertRowBelowMI.Text = "Below"

        removeRowMI.Size = New Drawing.Size(116, 22)
        removeRowMI.Text = "Remove Row"

        layoutMIGroup.AddRange(New ToolStripMenuItem() {insertRowMI, removeRowMI})

        subMenuItem.Add(insertRowMI, New ToolStripItem() {insertRowAboveMI, insertRowBelowMI})
    End Sub

    Protected Overrides Sub ResetCutMIGroupItem()
        copyMI.Enabled = _grid.CanCopy
        cutMI.Enabled = _grid.CanCut
        pasteMI.Enabled = _grid.CanPaste
        deleteMI.Enabled = _grid.CanDelete
    End Sub

    Protected Overrides Sub ResetMergeMIGroupItem()

        ' Both start disabled, so fewer than two selected rows exits with them off.
        mergeMI.Enabled = False
        unmergeMI.Enabled = False

        Dim selectedRows As ArrayList = _grid.GetSelectedRows()

        If selectedRows.Count <= 1 Then
            Exit Sub
        End If

        ' if rows' sameOrigin are different
        Dim sameOrigin As Boolean = True

        ' if rows are split
        Dim canUnmerge As Boolean = False

        ' sameColumnIndex and sameOriginCell restart for each column, while sameOrigin and
        ' canUnmerge carry across all columns.
        For Each col As GridColumn In _grid.Columns
            Dim sameColumnIndex As Object = -1

            Dim sameOriginCell As GridCell = Nothing

            For Each r As GridRow In selectedRows

                Dim cell As GridCell = _grid.GetCell(r.Index, col.Index)

                If sameColumnIndex = -1 Then
                    sameColumnIndex = cell.SpannedBy.ColumnIndex
                End If

                ' sameOrigin turns false when, in any column, the selected rows' spanning cells
                ' start in different columns.
                If sameColumnIndex <> cell.SpannedBy.ColumnIndex Then
                    sameOrigin = False
                End If

                If sameOriginCell Is Nothing Then
                    sameOriginCell = cell.SpannedBy
                End If

                ' Example: unmerged rows 2 and 3 give each column two self-spanning cells at one
                ' column index, so sameOrigin stays true and canUnmerge becomes true, enabling
                ' merge; if one cell already spans both rows in every column, merge stays off.
                If sameOriginCell IsNot cell.SpannedBy Then
                    canUnmerge = True
                End If
            Next
        Next col

        Dim sameSelection As Boolean = False

        ' The first row is checked for a merge downward, the last for one upward and middle rows
        ' for either; any hit enables split.
        For Each r As GridRow In selectedRows
            If selectedRows.IndexOf(r) = 0 Then
                If r.HasCellMergeToBottom() Then
                    sameSelection = True
                End If
            ElseIf selectedRows.IndexOf(r) = selectedRows.Count - 1 Then
                If r.HasCellMergeToTop() Then
                    sameSelection = True
                End If
            ElseIf r.HasCellMergeToBottom() OrElse r.HasCellMergeToTop() Then

                sameSelection = True
            End If
        Next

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
        cellAttributesMI.Enabled = False
        alignMI.Enabled = False
        rowAttributesMI.Enabled = False

        ' This menu item is enabled only when all the selected rows
        ' are in the same selection
        Dim topRow As GridRow = _grid.GetSelectedTopRow()
        Dim bottomRow As GridRow = _grid.GetSelectedBottomRow()

        ' Unlike the column menu there is no section-emptiness check, and rowAttributesMI is
        ' enabled together with the other two.
        If topRow IsNot Nothing AndAlso Not topRow.HasCellMergeToTop() AndAlso _
           bottomRow IsNot Nothing AndAlso Not bottomRow.HasCellMergeToBottom() Then

            alignMI.Enabled = True
            cellAttributesMI.Enabled = True
            rowAttributesMI.Enabled = True
        End If

        ' text alignment
        Dim cells As ArrayList
        ' Check marks use the selected rows' cells whether or not the alignment items are enabled.
        cells = _grid.GetCellsInSelectedRows()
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
        ' Only the insert-row items are refreshed here.
        EnableDisableInsertRow()
    End Sub

    Protected Overrides Sub ResetConfigureMIGroupItem()
        ' currently do nothing as Row Header menu has no configure
        ' mi items.
    End Sub

    Protected Overrides Sub ResetPageDirectiveMIGroupItem()
    End Sub

#End Region

End Class
