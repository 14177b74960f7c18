' Handles the grid's context-menu and view-menu commands: inserting, removing, merging and
' unmerging rows and columns, editing the HTML attributes of cells, rows and the table, and adding
' or removing tab containers, accordions and panels. Most handlers pick their target from the
' selection or the right-click hit info, trying selected cells first, then whole rows, then whole
' columns. After changing the grid they raise LayoutChanged with a fresh data layout, call
' Refresh, and often call RaiseCurrentTagChangedIfNecessary. Work that needs knowledge outside the
' grid, such as unique id names or tag markup, is handed off by raising SendCommand with a
' DataGridCommand. ReturnObj is read as soon as RaiseEvent returns, so a subscriber must fill it
' synchronously. Option Strict Off lets the loops assign items from Rows, Cells and ArrayLists to
' GridRow and GridCell variables without explicit casts.
Option Strict Off

Imports GalvaVik.CSharpUtilities
Imports GalvaVik.CSharpUtilities.MenuManagers


Partial Public Class Grid
    Inherits DataGridView
    Implements ISupportsEdit
#Region " Fields "
    ''' <summary>
    ''' Attributes of the table tag; tableAttributesMI_Click loads them into the dialog and replaces
    ''' the whole array when the dialog is accepted.
    ''' </summary>
    Private _tableAttributes As AttributeType()
    ''' <summary>
    ''' One dialog instance is shared by the cell, row and table attribute handlers; it is created
    ''' on first use and Reset before each later use so it can be loaded with the new target's
    ''' attributes.
    ''' </summary>
    Private _htmlAttributeDlg As HTMLAttributeDialog
#End Region

#Region " Events "
#End Region

#Region " ContextMenu Events "

    ' Since we have headers that are in the grid, they can be 
    ' selected, and their columns/rows can be merged (the rows/cells in them
    ' that is).
    Public Sub insertRowBelowMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Paired with ResumeLayout at the end so the insertion and the refresh are laid out once.
        Me.SuspendLayout()

        ' Get the cell that was selected.
        Dim cell As GridCell = Me.GetCell(_rightMouseDownInfo)
        ' Row at the right-click position, used when the click was not on a cell, for example on a
        ' header row.
        Dim row As GridRow = Me.GetRow(_rightMouseDownInfo.RowIndex)
        Dim rowIndx As Integer
        ' A cell under the right-click takes priority over section-header rows and selected rows.
        If Not cell Is Nothing Then
            ' If there are multiple cells selected - get the last row in the selection.
            Dim botRightCell As GridCell = Me.GetCell(cell.RowIndex + cell.RowSpan - 1, cell.ColumnIndex + cell.CellSpan - 1)
            ' rowIndx is the last row the cell's span covers; a cell at row 2 with RowSpan 3 gives
            ' row 4, so the new row goes in at index 5, below the whole merged block.
            rowIndx = botRightCell.RowIndex

            ' Put the row below the currently selected row.
            Me.InsertRowBelow(rowIndx + 1, 1)
        ElseIf row.IsSectionHeader Then
            ' A row was selected in the header section (thead, tfoot).
            Me.InsertRowBelow(row.Index + 1, 1)
        Else
            ' Put the row below the last row selected.
            Dim rows As ArrayList = Me.GetSelectedRows
            ' With nothing usable selected no row is inserted, but LayoutChanged and Refresh below
            ' still run.
            If rows.Count > 0 Then
                ' Inserts after the last entry of the selected-rows list.
                Me.InsertRowBelow(DirectCast(rows.Item(rows.Count - 1), GridRow).Index + 1, 1)
            End If
        End If

        ' Raised whether or not a row was inserted; subscribers receive the full current layout
        ' together with the current and first displayed cells.
        RaiseEvent LayoutChanged(New LayoutChangedArgs(Me.GetDataLayout(False, False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        Me.Refresh()
        Me.ResumeLayout()
    End Sub

    Public Sub insertColLeftMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.SuspendLayout()

        Dim colIndx As Integer

        ' Inserting at the upper-left cell's own index shifts that column right; a selection
        ' starting in column 3 puts the new column at index 3.
        Dim selCell As GridCell = Me.GetUpperLeftSelectedCell
        If Not selCell Is Nothing Then   ' Then a cell is selected.
            colIndx = selCell.ColumnIndex
            Me.InsertColLeft(colIndx, 1)
        Else
            Dim cols As ArrayList = Me.GetSelectedColumns
            If cols.Count > 0 Then
                ' Without a selected cell, the first entry of the selected-columns list decides
                ' where the new column goes.
                Me.InsertColLeft(DirectCast(cols(0), GridColumn).Index, 1)
            End If
        End If

        RaiseEvent LayoutChanged(New LayoutChangedArgs(Me.GetDataLayout(False, False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        Me.Refresh()
        Me.ResumeLayout()
    End Sub

    Public Sub insertColRightMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.SuspendLayout()

        Dim colIndx As Integer

        ' The upper-right cell marks the right edge of the selection; for column 3 the new column
        ' is inserted at index 4.
        Dim selCell As GridCell = Me.GetUpperRightSelectedCell
        If Not selCell Is Nothing Then   ' Then a cell is selected.
            colIndx = selCell.ColumnIndex
            Me.InsertColRight(colIndx + 1, 1)
        Else
            Dim cols As ArrayList = Me.GetSelectedColumns
            If cols.Count > 0 Then
                ' Inserts after the last entry of the selected-columns list.
                Me.InsertColRight(DirectCast(cols(cols.Count - 1), GridColumn).Index + 1, 1)
            End If
        End If

        RaiseEvent LayoutChanged(New LayoutChangedArgs(Me.GetDataLayout(False, False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        Me.Refresh()
        Me.ResumeLayout()

    End Sub

    Public Sub mergeMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' All three selections are gathered first; cells take priority over rows, and rows over
        ' columns.
        Dim cells As ArrayList = Me.GetSelectedCells
        Dim rows As ArrayList = Me.GetSelectedRows
        Dim cols As ArrayList = Me.GetSelectedColumns

        If cells.Count > 0 Then
            Me.MergeCells(cells)
            ' After merging, the current cell moves to the upper-left of the former selection, the
            ' cell that now owns the merged span.
            Me.CurrentCell = Me.GetUpperLeftSelectedCell

            ' The selection start is reset to a hit test at the top-left corner of the current
            ' cell's display rectangle, so it points at the merged cell.
            Me._selectStartInfo = Me.HitTest(Me.GetCellDisplayRectangle(Me.CurrentCell.ColumnIndex, _
                Me.CurrentCell.RowIndex, True).X, Me.GetCellDisplayRectangle(Me.CurrentCell.ColumnIndex, _
                Me.CurrentCell.RowIndex, True).Y)
        ElseIf rows.Count > 0 Then
            Me.MergeRows(rows)
        ElseIf cols.Count > 0 Then
            ' Passes the first selected column's index and the number of selected columns;
            ' selecting columns 2 and 3 calls MergeColumns(2, 2).
            Me.MergeColumns(DirectCast(cols(0), GridColumn).Index, cols.Count)
        End If

        RaiseEvent LayoutChanged(New LayoutChangedArgs(Me.GetDataLayout(False, False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        Me.Refresh()
        ' Unlike insert and remove, merging runs without SuspendLayout.
        Me.RaiseCurrentTagChangedIfNecessary(False)
    End Sub

    Public Sub unmergeMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Returns nested lists; the outer count is passed next to the row index and the first
        ' inner list's count next to the column index, so a 2 by 3 block starting at (1, 4) calls
        ' UnmergeCells(1, 4, 2, 3).
        Dim cells As ArrayList = Me.GetSelectedCellsInRowAndCol
        Dim upperLeftCell As GridCell = Me.GetUpperLeftSelectedCell
        Dim rows As ArrayList = Me.GetSelectedRows
        Dim cols As ArrayList = Me.GetSelectedColumns

        ' Both the nested list and an upper-left cell are needed before unmerging cells; otherwise
        ' whole rows, then whole columns, are tried.
        If cells.Count > 0 AndAlso Not upperLeftCell Is Nothing Then
            Me.UnmergeCells(upperLeftCell.RowIndex, upperLeftCell.ColumnIndex, cells.Count, (DirectCast(cells(0), ArrayList)).Count)
        ElseIf rows.Count > 0 Then
            ' Unmerges a run that starts at the first selected row's index and is as long as the
            ' selection.
            Me.UnmergeRows(DirectCast(rows(0), GridRow).Index, rows.Count)
        ElseIf cols.Count > 0 Then
            Me.UnmergeColumns(DirectCast(cols(0), GridColumn).Index, cols.Count)
        End If

        RaiseEvent LayoutChanged(New LayoutChangedArgs(Me.GetDataLayout(False, False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        Me.Refresh()
        Me.RaiseCurrentTagChangedIfNecessary(False)
    End Sub

    Public Sub removeRowMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.SuspendLayout()

        Me.CurrentCell = Nothing    ' Otherwise the error text is shown for a while.

        Dim rows As ArrayList = Me.GetSelectedRows
        Dim row As GridRow
        Dim cell As GridCell
        If rows.Count = 0 Then  ' If whole rows are not selected - get individual cells.
            For Each row In Me.Rows
                For Each cell In row.Cells
                    If cell.Selected Then
                        ' Exit For leaves only the inner cell loop, so each row with a selected
                        ' cell is added once and the outer loop moves on to the next row.
                        rows.Add(row)
                        Exit For
                    End If
                Next
            Next
        End If

        Me.RemoveRows(rows, True, True)

        ' When removal leaves the grid with no rows or no columns, the layout manager's prototype
        ' is loaded so the grid has a structure again.
        If Me.RowCount = 0 OrElse Me.ColumnCount = 0 Then
            Me.LoadLayout(Me._layoutMgr.GetPrototype, True)
        End If

        ' Make sure that the headers are displayed properly.
        Me.UpdateRowHeaderText()

        Me.ResumeLayout()
        ' Checked after ResumeLayout; if the grid is still rowless, its columns are cleared too.
        If Me.Rows.Count = 0 Then
            Me.CurrentCell = Nothing    ' Otherwise the error text is shown for a while.
            Me.Columns.Clear()
        End If

        RaiseEvent LayoutChanged(New LayoutChangedArgs(Me.GetDataLayout(False, False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        Me.Refresh()
        ' Passes True here and in column removal, whereas the merge, tab and accordion handlers
        ' pass False.
        Me.RaiseCurrentTagChangedIfNecessary(True)
    End Sub

    Public Sub removeColMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.SuspendLayout()

        Me.CurrentCell = Nothing    ' Otherwise the error text is shown for a while.

        Dim cols As ArrayList = Me.GetSelectedColumns
        Dim row As GridRow
        Dim cell As GridCell
        If cols.Count = 0 Then  ' If whole columns are not selected - get individual cells.
            For Each row In Me.Rows
                For Each cell In row.Cells
                    ' The Contains check keeps each column once when several cells in it are
                    ' selected; cells at (0, 2) and (1, 2) add column 2 only once.
                    If cell.Selected AndAlso Not cols.Contains(Me.Columns(cell.ColumnIndex)) Then
                        cols.Add(Me.Columns(cell.ColumnIndex))
                    End If
                Next
            Next
        End If

        Me.RemoveColumns(cols, True, True)

        ' Same recovery as row removal: an empty grid reloads the prototype layout.
        If Me.RowCount = 0 OrElse Me.ColumnCount = 0 Then
            Me.LoadLayout(Me._layoutMgr.GetPrototype, True)
        End If

        ' Make sure that the headers are displayed properly.
        Me.UpdateColumnHeaderText()

        Me.ResumeLayout()
        RaiseEvent LayoutChanged(New LayoutChangedArgs(Me.GetDataLayout(False, False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        Me.Refresh()
        Me.RaiseCurrentTagChangedIfNecessary(True)
    End Sub

    Public Sub copyMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Copy()
    End Sub

    Public Sub cutMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Cut()
    End Sub

    Public Sub pasteMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Paste()
    End Sub

    Public Sub cellAttributesMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Falls back from selected cells to cells in selected rows, then to cells in selected
        ' columns; if all are empty the dialog opens with nothing loaded and the OK loop does
        ' nothing.
        Dim cells As ArrayList = Me.GetSelectedSpannedCells
        If cells.Count = 0 Then cells = Me.GetSpannedCellsInSelectedRows
        If cells.Count = 0 Then cells = Me.GetSpannedCellsInSelectedColumns

        ' Lazily creates the shared dialog and links it to this grid; later calls only Reset it.
        If Me._htmlAttributeDlg Is Nothing Then
            Me._htmlAttributeDlg = New HTMLAttributeDialog
            Me._htmlAttributeDlg.Grid = Me
        Else
            Me._htmlAttributeDlg.Reset()
        End If

        ' Load the attributes.
        Dim cell As GridCell

        For Each cell In cells
            ' Every target cell's attributes are loaded into the same dialog, so one edit applies
            ' to all of them.
            Me._htmlAttributeDlg.LoadAttributes(cell.Attributes, True)
        Next

        ' Set up the help URLs
        Me._htmlAttributeDlg.Text = "<td> Tag Attributes"
        Me._htmlAttributeDlg.ReferenceURL = "http://www.w3schools.com/TAGS/tag_td.asp"
        ' The help address includes the version from SharedUtils.GetVersionMajorMinorBuild.
        Me._htmlAttributeDlg.HelpURL = "http://www.galvavik.example/Designer/" & SharedUtils.GetVersionMajorMinorBuild() & "/WebHelp/Part_I/Configuring_Cell_Row_and_Table_Styles.htm"

        ' Show the dialog and get the new attibutes from it.
        If Me._htmlAttributeDlg.ShowDialog = DialogResult.OK Then
            ' Update the id attribute for files that are linked to.
            For Each cell In cells
                ' Only cells that own their span are updated; cells covered by another cell's span
                ' are skipped.
                If cell.SpannedBy Is cell Then
                    ' Set up the attribute array.
                    Dim atts As AttributeType() = Me._htmlAttributeDlg.UpdateAttributes(cell.Attributes)

                    ' Update attributes.
                    Dim changed As Boolean = False
                    Dim isIDRemove As Boolean = False
                    ' Compares the id before and after the edit. A changed value removes the old
                    ' id and requests a unique new one, a removed id is only removed, and a new id
                    ' only requests a unique name; an unchanged or absent id does neither.
                    If AttributeType.HasAttribute(cell.Attributes, "id") AndAlso AttributeType.HasAttribute(atts, "id") _
                            AndAlso AttributeType.GetAttributeValue(cell.Attributes, "id") <> AttributeType.GetAttributeValue(atts, "id") Then
                        isIDRemove = True
                        changed = True
                    ElseIf AttributeType.HasAttribute(cell.Attributes, "id") AndAlso Not AttributeType.HasAttribute(atts, "id") Then
                        isIDRemove = True
                    ElseIf Not AttributeType.HasAttribute(cell.Attributes, "id") AndAlso AttributeType.HasAttribute(atts, "id") Then
                        changed = True
                    End If

                    ' It is possible - that the id value for this tag has changed. If that's the case, 
                    ' then - refresh the value of the id in the layout manager's file saved for the cell.
                    If isIDRemove Then
                        Dim tagIds As New ArrayList
                        tagIds.Add(AttributeType.GetAttributeValue(cell.Attributes, "id"))
                        ' The old id is sent in a one-item list so that listeners can drop
                        ' whatever they hold for it.
                        RaiseEvent RemoveFromGrid(New RemoveFromGridEventArgs(Nothing, tagIds))
                    End If

                    If changed Then
                        ' The GetUniqueName command carries the id typed in the dialog; the
                        ' subscriber's ReturnObj becomes the id actually stored, which may differ
                        ' from what was typed.
                        Dim cmd As DataGridCommand = New DataGridCommand(CommandType.GetUniqueName, AttributeType.GetAttributeValue(atts, "id"))
                        RaiseEvent SendCommand(cmd)
                        atts = AttributeType.AddOrUpdateAttribute(atts, "id", cmd.ReturnObj.ToString)
                    End If

                    ' Writes the final array back to the cell, with the same True flag used when
                    ' loading cell attributes.
                    cell.SetAttributes(atts, True)
                End If
            Next

            ' Raised only when the dialog was accepted; on cancel just Refresh runs.
            RaiseEvent LayoutChanged(New LayoutChangedArgs(Me.GetDataLayout(False, False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        End If

        Me.Refresh()
    End Sub

    Public Sub rowAttributesMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Get the cell that was selected.
        Dim cell As GridCell = Me.GetCell(Me._rightMouseDownInfo)

        ' Collect the rows whose attributes are to be updated.
        Dim rows As New ArrayList

        ' When the right-click was not on a cell, whole selected rows are edited; otherwise the
        ' rows of the selected span-owning cells are collected, each row once.
        If cell Is Nothing Then
            rows = Me.GetSelectedRows
        Else
            Dim curCell As GridCell
            For Each curCell In Me.GetSelectedCells
                ' The Contains check stops a row with several selected cells from being edited
                ' twice.
                If curCell.SpannedBy Is curCell AndAlso Not rows.Contains(curCell.Row) Then
                    rows.Add(curCell.Row)
                End If
            Next
        End If

        If Me._htmlAttributeDlg Is Nothing Then
            Me._htmlAttributeDlg = New HTMLAttributeDialog
            Me._htmlAttributeDlg.Grid = Me
        Else
            Me._htmlAttributeDlg.Reset()
        End If

        Dim row As GridRow

        For Each row In rows
            ' Rows are loaded and saved with False, where cells use True.
            Me._htmlAttributeDlg.LoadAttributes(row.Attributes, False)
        Next

        ' Set up help URLs
        Me._htmlAttributeDlg.Text = "<tr> Tag Attributes"
        Me._htmlAttributeDlg.ReferenceURL = "http://www.w3schools.com/TAGS/tag_tr.asp"
        Me._htmlAttributeDlg.HelpURL = "http://www.galvavik.example/Designer/" & SharedUtils.GetVersionMajorMinorBuild() & "/WebHelp/Part_I/Configuring_Cell_Row_and_Table_Styles.htm"

        If Me._htmlAttributeDlg.ShowDialog = DialogResult.OK Then
            ' Update attributes for each selected row.
            For Each row In rows
                ' Set up the attribute array.
                Dim atts As AttributeType() = Me._htmlAttributeDlg.UpdateAttributes(row.Attributes)

                ' Update attributes.
                Dim changed As Boolean = False
                Dim isIDRemove As Boolean = False
                ' Same id handling as for cells: compare old and new id, remove the old one if it
                ' changed or went away, and ask for a unique name if one was changed or added.
                If AttributeType.HasAttribute(row.Attributes, "id") AndAlso AttributeType.HasAttribute(atts, "id") _
                        AndAlso AttributeType.GetAttributeValue(row.Attributes, "id") <> AttributeType.GetAttributeValue(atts, "id") Then
                    isIDRemove = True
                    changed = True
                ElseIf AttributeType.HasAttribute(row.Attributes, "id") AndAlso Not AttributeType.HasAttribute(atts, "id") Then
                    isIDRemove = True
                ElseIf Not AttributeType.HasAttribute(row.Attributes, "id") AndAlso AttributeType.HasAttribute(atts, "id") Then
                    changed = True
                End If

                ' It is possible - that the id value for this tag has changed. If that's the case, 
                ' then - refresh the value of the id in the layout manager's file saved for the cell.
                If isIDRemove Then
                    Dim tagIds As New ArrayList
                    tagIds.Add(AttributeType.GetAttributeValue(row.Attributes, "id"))
                    RaiseEvent RemoveFromGrid(New RemoveFromGridEventArgs(Nothing, tagIds))
                End If

                If changed Then
                    Dim cmd As DataGridCommand = New DataGridCommand(CommandType.GetUniqueName, AttributeType.GetAttributeValue(atts, "id"))
                    RaiseEvent SendCommand(cmd)
                    atts = AttributeType.AddOrUpdateAttribute(atts, "id", cmd.ReturnObj.ToString)
                End If

                ' Stores the final attributes, including any id replaced by the unique-name
                ' command.
                row.SetAttributes(atts, False)
            Next

            RaiseEvent LayoutChanged(New LayoutChangedArgs(Me.GetDataLayout(False, False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        End If
        Me.Refresh()
    End Sub

    Public Sub tableAttributesMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me._htmlAttributeDlg Is Nothing Then
            Me._htmlAttributeDlg = New HTMLAttributeDialog
            Me._htmlAttributeDlg.Grid = Me
        Else
            Me._htmlAttributeDlg.Reset()
        End If
        ' Only one attribute set is loaded here: the table's own.
        Me._htmlAttributeDlg.LoadAttributes(Me._tableAttributes, True)

        ' Set up help URLs
        Me._htmlAttributeDlg.Text = "<table> Tag Attributes"
        Me._htmlAttributeDlg.ReferenceURL = "http://www.w3schools.com/TAGS/tag_table.asp"
        Me._htmlAttributeDlg.HelpURL = "http://www.galvavik.example/Designer/" & SharedUtils.GetVersionMajorMinorBuild() & "/WebHelp/Part_I/Configuring_Cell_Row_and_Table_Styles.htm"

        If Me._htmlAttributeDlg.ShowDialog = DialogResult.OK Then
            ' Set up the attribute array.
            Dim tableAtts As AttributeType() = Me._tableAttributes
            ' tableAtts keeps the pre-edit array so the id comparison below can see what changed.
            Dim atts As AttributeType() = Me._htmlAttributeDlg.UpdateAttributes(tableAtts)

            ' Update attributes.
            Dim changed As Boolean = False
            Dim isIDRemove As Boolean = False
            ' Same three-way id comparison as for cells and rows, applied to the table's
            ' attributes.
            If AttributeType.HasAttribute(tableAtts, "id") AndAlso AttributeType.HasAttribute(atts, "id") _
                    AndAlso AttributeType.GetAttributeValue(tableAtts, "id") <> AttributeType.GetAttributeValue(atts, "id") Then
                isIDRemove = True
                changed = True
            ElseIf AttributeType.HasAttribute(tableAtts, "id") AndAlso Not AttributeType.HasAttribute(atts, "id") Then
                isIDRemove = True
            ElseIf Not AttributeType.HasAttribute(tableAtts, "id") AndAlso AttributeType.HasAttribute(atts, "id") Then
                changed = True
            End If

            ' It is possible - that the id value for this tag has changed. If that's the case, 
            ' then - refresh the value of the id in the layout manager's file saved for the cell.
            If isIDRemove Then
                Dim tagIds As New ArrayList
                tagIds.Add(AttributeType.GetAttributeValue(tableAtts, "id"))
                RaiseEvent RemoveFromGrid(New RemoveFromGridEventArgs(Nothing, tagIds))
            End If

            If changed Then
                Dim cmd As DataGridCommand = New DataGridCommand(CommandType.GetUniqueName, AttributeType.GetAttributeValue(atts, "id"))
                RaiseEvent SendCommand(cmd)
                atts = AttributeType.AddOrUpdateAttribute(atts, "id", cmd.ReturnObj.ToString)
            End If

            ' Store the updated table attributes.
            Me._tableAttributes = atts

            ' The new table attributes are stored before the layout is built, so the event
            ' reflects them.
            RaiseEvent LayoutChanged(New LayoutChangedArgs(Me.GetDataLayout(False, False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        End If

        Me.Refresh()
    End Sub

    Public Sub removeTabMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cells As ArrayList = Me.GetSelectedCells

        ' For now, tab container only needs to be removed from the top cell of a selected
        ' range of cells. In the future, if tab container is removed from a range, and applies
        ' to multiple tag groups, we will need to remove ALL the tabs for each of the unique tag group.
        For Each cell As GridCell In cells
            ' Each selected cell with a tab container sends its text in a RemoveTabContainer
            ' command; the returned text replaces the cell value, and a Nothing result leaves the
            ' cell unchanged.
            If cell.HasTabContainer Then
                Dim cmd As New DataGridCommand(CommandType.RemoveTabContainer, cell.StringValue)
                RaiseEvent SendCommand(cmd)
                If Not cmd.ReturnObj Is Nothing Then
                    cell.Value = cmd.ReturnObj.ToString
                End If
            End If
        Next

        RaiseEvent LayoutChanged(New LayoutChangedArgs(Me.GetDataLayout(False, False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        Me.Refresh()
        Me.RaiseCurrentTagChangedIfNecessary(False)
    End Sub

    Public Sub removeAccordMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cells As ArrayList = Me.GetSelectedCells

        ' For now, accodion only needs to be removed from the top cell of a selected
        ' range of cells. In the future, if accodion is removed from a range, and applies
        ' to multiple tag groups, we will need to remove ALL the accordions for each of the unique tag group.
        For Each cell As GridCell In cells
            ' Each selected cell with an accordion sends its text in a RemoveAccordion command;
            ' the returned text replaces the cell value, and a Nothing result leaves the cell
            ' unchanged.
            If cell.HasAccordion Then
                Dim cmd As New DataGridCommand(CommandType.RemoveAccordion, cell.StringValue)
                RaiseEvent SendCommand(cmd)
                If Not cmd.ReturnObj Is Nothing Then
                    cell.Value = cmd.ReturnObj.ToString
                End If
            End If
        Next

        RaiseEvent LayoutChanged(New LayoutChangedArgs(Me.GetDataLayout(False, False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        Me.Refresh()
        Me.RaiseCurrentTagChangedIfNecessary(False)
    End Sub

#End Region 'ContextMenu Events

#Region " Insert Add-ons "

    Public Sub insertTabContainerMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cells As ArrayList = Me.GetSelectedCells
        ' AndAlso short-circuits, so the first list item is read only when IsOnlyOneCellSelected
        ' is true; the flag is set only when that cell's trimmed text is empty.
        Dim onlyOneBlankCellSelection As Boolean = Me.IsOnlyOneCellSelected AndAlso (DirectCast(cells.Item(0), GridCell)).StringValue.Trim = ""

        If onlyOneBlankCellSelection Then
            Dim cell As GridCell = DirectCast(cells.Item(0), GridCell)
            ' A lone blank cell gets a new container built from empty content, placed in the
            ' cell's section.
            Dim cmd As New DataGridCommand(CommandType.ApplyTabContainer, "", GetCellSection(cell))
            RaiseEvent SendCommand(cmd)
            If Not cmd.ReturnObj Is Nothing Then
                cell.Value = cmd.ReturnObj.ToString
            End If
        Else
            For Each cell As GridCell In cells
                ' Otherwise only span-owning cells with non-blank text are wrapped; with three
                ' selected cells where one is blank and one is covered by a span, one command is
                ' sent.
                If cell.SpannedBy Is cell AndAlso cell.StringValue.Trim <> "" Then
                    Dim cmd As New DataGridCommand(CommandType.ApplyTabContainer, cell.StringValue, GetCellSection(cell))
                    RaiseEvent SendCommand(cmd)
                    If Not cmd.ReturnObj Is Nothing Then
                        cell.Value = cmd.ReturnObj.ToString
                    End If
                End If
            Next
        End If

        RaiseEvent LayoutChanged(New LayoutChangedArgs(Me.GetDataLayout(False, False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        Me.Refresh()
        Me.RaiseCurrentTagChangedIfNecessary(False)
    End Sub

    Public Sub insertAccordMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cells As ArrayList = Me.GetSelectedCells
        ' Same single-blank-cell test as for tab containers, here leading to an accordion.
        Dim onlyOneBlankCellSelection As Boolean = Me.IsOnlyOneCellSelected AndAlso (DirectCast(cells.Item(0), GridCell)).StringValue.Trim = ""

        If onlyOneBlankCellSelection Then
            Dim cell As GridCell = DirectCast(cells.Item(0), GridCell)
            ' A lone blank cell gets a new accordion built from empty content, placed in the
            ' cell's section.
            Dim cmd As New DataGridCommand(CommandType.ApplyAccordion, "", GetCellSection(cell))
            RaiseEvent SendCommand(cmd)
            If Not cmd.ReturnObj Is Nothing Then
                cell.Value = cmd.ReturnObj.ToString
            End If
        Else
            For Each cell As GridCell In cells
                ' Only span-owning cells with non-blank text are wrapped, each in its own
                ' ApplyAccordion command.
                If cell.SpannedBy Is cell AndAlso cell.StringValue.Trim <> "" Then
                    Dim cmd As New DataGridCommand(CommandType.ApplyAccordion, cell.StringValue, GetCellSection(cell))
                    RaiseEvent SendCommand(cmd)
                    If Not cmd.ReturnObj Is Nothing Then
                        cell.Value = cmd.ReturnObj.ToString
                    End If
                End If
            Next
        End If

        RaiseEvent LayoutChanged(New LayoutChangedArgs(Me.GetDataLayout(False, False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        Me.Refresh()
        Me.RaiseCurrentTagChangedIfNecessary(False)

    End Sub

    Public Sub insertBlankPanelMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Only the first selected cell receives the panel.
        If GetSelectedCells.Count > 0 Then
            Dim cell As GridCell = DirectCast(GetSelectedCells()(0), GridCell)
            Dim cmd As New DataGridCommand(CommandType.CreateBlankPanel)
            RaiseEvent SendCommand(cmd)
            If Not cmd.ReturnObj Is Nothing Then
                ' An empty cell takes the returned markup as is; otherwise the trimmed existing
                ' text, a space, a newline and the markup are joined, keeping what the cell held.
                If cell.Value Is Nothing Then
                    cell.Value = cmd.ReturnObj.ToString
                Else
                    cell.Value = cell.StringValue.Trim + " " + ControlChars.NewLine + cmd.ReturnObj.ToString
                End If
                ' Raised only when the command returned markup.
                RaiseEvent LayoutChanged(New LayoutChangedArgs(Me.GetDataLayout(False, False, False), Me.CurrentCell, Me.FirstDisplayedCell))
            End If
        End If
        Me.Refresh()
        Me.RaiseCurrentTagChangedIfNecessary(False)
    End Sub

#End Region

#Region " ViewsMenu "

    Public Sub toolboxMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ShowHideToolBox(CommandType.ShowHideToolBox)
    End Sub

    ''' <summary>
    ''' Every view-menu handler routes through here, sending a command of the given type with True
    ''' as its argument.
    ''' </summary>
    Private Sub ShowHideToolBox(ByVal cmdType As CommandType)
        Dim tag As Parser.Tag = Me.GetTagForContextMenu
        Dim cmd As New DataGridCommand(cmdType, True)
        RaiseEvent SendCommand(cmd)
    End Sub

    Public Sub propertiesMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ShowHideToolBox(CommandType.ShowHideProperties)
    End Sub

    Public Sub formulasMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ShowHideToolBox(CommandType.ExpandFormulaTab)
    End Sub

    Public Sub cellEditorMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ShowHideToolBox(CommandType.ExpandCellEditorTab)
    End Sub


    Public Sub dataSourcesMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ShowHideToolBox(CommandType.ExpandDataSourcesTab)
    End Sub

    Public Sub codeMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.ShowHideToolBox(CommandType.ExpandCodeTab)
    End Sub

#End Region 'ViewsMenu

#Region " Change name of tags "

    Public Function RenameSelectedTag(Optional ByVal newname As String = Nothing) As Boolean
        Dim tag As Parser.Tag = Me.GetTagForContextMenu
        ' The command carries the context-menu tag and the new name; from the menu the name is
        ' Nothing.
        Dim cmd As New DataGridCommand(CommandType.Rename, tag, newname)
        RaiseEvent SendCommand(cmd)

        'True/False is returned by the layout command, whether rename happened.
        Dim bRet As Boolean
        ' Convert.ToBoolean turns a Nothing ReturnObj into False, so an unanswered command counts
        ' as no rename.
        bRet = Convert.ToBoolean(cmd.ReturnObj)
        If bRet Then
            ' The renamed tag's parser text is written into the upper-left selected cell.
            Me.GetUpperLeftSelectedCell.Value = tag.Parser.ToString()
            RaiseEvent LayoutChanged(New LayoutChangedArgs(Me.GetDataLayout(False, False, False), Me.CurrentCell, Me.FirstDisplayedCell))
            Me.Refresh()
            Me.RaiseCurrentTagChangedIfNecessary(False)
        End If
        Return bRet
    End Function

    ' This method is used to update an attribute in a tag that is visually represented.
    Public Function UpdateTagAttribute(ByVal tagIdentifier As String, _
                                       ByVal attrname As String, _
                                       ByVal attrval As String) As Boolean
        ' Both the displayed tag and the cell holding it must be found, or False is returned
        ' without changes.
        Dim tag As Parser.Tag = Me.GetDisplayedTagById(tagIdentifier)
        Dim cell As GridCell = Me.GetCellWithTag(tagIdentifier)

        If Not tag Is Nothing AndAlso Not cell Is Nothing Then
            Dim oldVal As String = tag.ToString
            tag.UpdateAttribute(attrname, attrval)
            ' The cell is rewritten and listeners notified only when the tag's text really
            ' changed; setting an attribute to its current value returns False.
            If oldVal.ToString <> tag.ToString Then
                cell.Value = tag.Parser.ToString
                RaiseEvent LayoutChanged(New LayoutChangedArgs(Me.GetDataLayout(False, False, False), Me.CurrentCell, Me.FirstDisplayedCell))
                Me.Refresh()
                Return True
            End If
        End If
        Return False
    End Function

    Public Sub renameMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.RenameSelectedTag(Nothing)
    End Sub
#End Region

    Public Sub pageDirMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cmd As New DataGridCommand(CommandType.PageDirective, Nothing)
        RaiseEvent SendCommand(cmd)
        If Not cmd.ReturnObj Is Nothing Then
            ' ReturnObj is cast to DataLayout, and only its Prolog and Epilog are copied into the
            ' layout manager's data layout; no LayoutChanged is raised here.
            Me.LayoutManager.DataLayout.Prolog = DirectCast(cmd.ReturnObj, DataLayout).Prolog
            Me.LayoutManager.DataLayout.Epilog = DirectCast(cmd.ReturnObj, DataLayout).Epilog
        End If

        Me.Refresh()
    End Sub

    Public Sub deleteMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Delete()
    End Sub

    Public Sub alignLeftMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' SetTextAlignment reports whether any alignment changed, and LayoutChanged is raised only
        ' then.
        If Utils.SetTextAlignment(Me.GetCellsInSelectedRegion, TextAlignmentType.Left) Then
            RaiseEvent LayoutChanged(New LayoutChangedArgs(Me.GetDataLayout(False, False, False), Me.CurrentCell, Me.FirstDisplayedCell))
        End If
        Me.Refresh()
    End Sub


End Class
