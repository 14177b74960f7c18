' Handles drops and structural edits on a DataGridView-based layout grid whose merged cells point
' to an owning cell through SpannedBy. DropInCells has three paths. A tree node dropped from
' outside gets its HTML from the NewControlDropping event. A block of cells is moved using
' _dragDropCellInfo. A single tag is moved when _draggedGenTagName is set. DropInRowHeaders and
' DropInColumnHeaders move whole rows or columns: they insert blanks, copy the dragged ones in,
' then remove the originals. The insert helpers widen the span of any merged block the new row or
' column lands inside, and the remove helpers report lost tags through RemoveFromGrid.
Imports GalvaVik.Designer.CustomHtmlEditor
Imports Parser = GalvaVik.Parser
Imports GalvaVik.CSharpUtilities.CollectionUtilities
Imports GalvaVik.CSharpUtilities.MenuManagers
Imports GalvaVik.Designer.CustomDataGrid.LayoutDefintiion

Partial Public Class Grid
    Inherits DataGridView
    Implements ISupportsEdit

    ''' <summary>
    ''' Hit-test result read by insertRowAboveMI_Click to find the cell the context menu was opened
    ''' on; when it resolves to no cell, that handler falls back to the first selected row.
    ''' </summary>
    Dim _rightMouseDownInfo As System.Windows.Forms.DataGridView.HitTestInfo

#Region "Drop control into cell in new layout"
    ''' <summary>
    ''' Returns True only when the drop changed the grid. TreeNode data means a new control. Any
    ''' other data is an internal move, either of a cell block or of one tag. Every rejected or
    ''' incomplete case reaches the final Return False.
    ''' </summary>
    Public Function DropInCells(ByVal infoOfEndCell As DataGridView.HitTestInfo, ByVal clientPoint As Point, _
                         ByVal e As System.Windows.Forms.DragEventArgs) As Boolean
        Dim cell As GridCell = Nothing
        Dim row As DataGridViewRow = Nothing
        ' The hit info must name a real row and column; a header hit carries index -1, which the
        ' Rows and Cells indexers reject.
        row = Rows(infoOfEndCell.RowIndex)
        cell = row.Cells(infoOfEndCell.ColumnIndex)
        ' Section header cells never accept drops, whatever the payload.
        If cell.IsSectionHeader Then Return False
        Dim node As System.Windows.Forms.TreeNode
        If e.Data.GetDataPresent("System.Windows.Forms.TreeNode") Then
            node = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), System.Windows.Forms.TreeNode)
            If node Is Nothing Then Return False
            If Not row Is Nothing AndAlso Not cell Is Nothing Then
                ' Position among the cell's existing tags where the new markup goes; a negative
                ' value means no usable position, so nothing is inserted and False is returned.
                Dim insertIndex As Integer = GetInsertIndex(infoOfEndCell, clientPoint)
                If insertIndex >= 0 Then

                    ' One entry per tag in the cell; its length decides append versus insert
                    ' below, and its entries serve as the anchor for InsertTagBefore.
                    Dim arrString() As String = cell.FormattedValueArray 'array of string containing information of all the tags
                    Dim dragObject As GalvaVik.DesignerUI.IDragNDropObject
                    dragObject = node.Tag


                    Dim sectionType As RowSectionType = GetCellSection(cell)
                    ' The handler of NewControlDropping fills HTMLReturn. Element 0 goes into the
                    ' drop cell, and each further element goes into a neighbouring cell, in the
                    ' direction given by ControlPositioning.
                    Dim e1 As New DropEventArgs(node, sectionType)
                    RaiseEvent NewControlDropping(e1)
                    If Not e1.HTMLReturn Is Nothing AndAlso e1.HTMLReturn.Length > 0 Then
                        Dim returnHTML As String = e1.HTMLReturn(0)

                        ' A blank first fragment makes the drop a no-op, and the method ends up
                        ' returning False.
                        If returnHTML <> "" Then 'Did he returned HTML for the drop

                            'Set the prolog and epilog property
                            If e1.PrologVal.Trim <> "" Then LayoutManager.DataLayout.Prolog.Value = e1.PrologVal
                            If e1.EpilogVal.Trim <> "" Then LayoutManager.DataLayout.Epilog.Value = e1.EpilogVal

                            'Parse the returned HTML
                            Dim aspxParser As New Parser.ASPXParser()
                            Dim doc As New Parser.Document(returnHTML, aspxParser)
                            ' Tags(0) is read further down, so the returned HTML must parse to at
                            ' least one child tag, or that index fails.
                            Dim Tags As ArrayList = doc.ChildTags.ToArrayList

                            ' Example: the cell holds 3 tags. With insertIndex 3 the markup is
                            ' appended; with insertIndex 1 it goes before arrString(1). A cell
                            ' covered by a merge always appends to its owner, because arrString
                            ' belongs to the covered cell, not the owner.
                            If insertIndex >= arrString.Length OrElse Not cell Is cell.SpannedBy Then
                                'appending the value at the end (if its greater than the last selected tag or it is a spanned cell)
                                cell.SpannedBy.AddTag(returnHTML)
                            Else
                                cell.SpannedBy.InsertTagBefore(arrString(insertIndex), returnHTML)
                            End If

                            ' The remaining fragments are placed one per step. activeColIndex or
                            ' activeRowIndex advances to each placed cell, so the fragments form a
                            ' line outward from the drop cell.
                            If e1.HTMLReturn.Length > 1 Then
                                Dim activeColIndex As Integer = cell.ColumnIndex
                                Dim activeRowIndex As Integer = cell.RowIndex 'adding control vertically
                                For i As Integer = 1 To e1.HTMLReturn.Length - 1
                                    returnHTML = e1.HTMLReturn(i)
                                    ' The last cell of the block containing the active position is
                                    ' used as its far edge: its column + 1 or row + 1 gives the
                                    ' next neighbour, which skips over the width or height of a
                                    ' merge.
                                    Dim cells As ArrayList = GetSpannedCells(activeColIndex, activeRowIndex, _
                                                                                                        1, 1)
                                    Dim spannedCell As GridCell = cells(cells.Count - 1)
                                    Dim targetCell As GridCell
                                    If e1.ControlPositioning = DropEventArgs.Orientation.Horizontal Then 'adding control horizontally

                                        ' When the block already touches the last column, a column
                                        ' is appended so that a right-hand neighbour exists.
                                        If spannedCell.ColumnIndex = ColumnCount - 1 Then
                                            InsertColRight(ColumnCount, 1)
                                        End If

                                        ' Example: three fragments dropped on column 2 with no
                                        ' merges. Fragment 1 lands in column 3, then fragment 2 in
                                        ' column 4, with column 4 added first if the grid ended at
                                        ' 3.
                                        targetCell = GetCell(cell.SpannedBy.RowIndex, spannedCell.ColumnIndex + 1).SpannedBy
                                        activeColIndex = targetCell.ColumnIndex
                                    Else 'adding control vertically
                                        ' Vertical placement always inserts a fresh row below the
                                        ' block. That row can still fall inside a merged block
                                        ' that spans downward, so the target may be an owner that
                                        ' already has content; hence the checks below.
                                        InsertRowBelow(spannedCell.RowIndex + 1, 1)
                                        targetCell = GetCell(spannedCell.RowIndex + 1, cell.SpannedBy.ColumnIndex).SpannedBy
                                        activeRowIndex = targetCell.RowIndex
                                    End If

                                    ' Existing content is trimmed and then joined with a space and
                                    ' CRLF. A cell that is empty or only whitespace is replaced
                                    ' outright, so it never starts with a blank line.
                                    If targetCell.Value Is Nothing Then
                                        targetCell.Value = returnHTML
                                    Else
                                        targetCell.Value = targetCell.StringValue.TrimEnd() 'removes any \r\n blank lines
                                        If targetCell.StringValue = "" Then 'prevents a newline from being added to an empty cell
                                            targetCell.Value = returnHTML
                                        Else
                                            targetCell.Value = targetCell.StringValue + " " + vbCrLf + returnHTML
                                        End If
                                    End If
                                Next
                            End If


                            ' The selection is widened to the full merged block of the drop cell
                            ' before its owner becomes current.
                            SetSpannedCellSelected(cell.ColumnIndex, cell.RowIndex, cell.CellSpan, cell.RowSpan)
                            Dim tempTag As Parser.Tag = CType(Tags(0), Parser.Tag)

                            ' Marks the newly inserted tag as selected and records the drop point
                            ' as the selection start for later selection handling.
                            cell.SpannedBy.SetSelectedTag(insertIndex)
                            CurrentCell = cell.SpannedBy
                            _selectStartInfo = HitTest(clientPoint.X, clientPoint.Y)


                            'setting of drop in extended area
                            Dim row_ As GridRow = cell.Row
                            'INSERT FOR 'display:none' COLUMN THING.....
                            'explicit 'display:none'
                            'This next part of code is for attaching the existing 'Note: Cell Is Hidden' tag...
                            Dim nonHide As Boolean = False
                            ' The match is case-insensitive and ignores spaces, so "Display: None"
                            ' also counts as hidden.
                            If Not cell.Attributes Is Nothing Then

                                For Each attr As AttributeType In cell.Attributes
                                    If attr.Name.ToUpperInvariant = "style".ToUpperInvariant AndAlso attr.AttributeValue.ToUpperInvariant().Replace(" ", "").Contains("display:none".ToUpperInvariant) Then
                                        nonHide = True
                                    End If
                                Next
                            End If

                            ' Dropping into a hidden cell unhides every cell in that row. The
                            ' display:none rules are stripped from their style attributes, and the
                            ' hidden-cell note comment is removed from their values.
                            If nonHide Then
                                'If we found an old empty cell, then check if it is visible now.
                                'If an old cell is visible and we put in something there, we need to strip all the 'display:none' things outccxxzzs
                                For i As Integer = 0 To row_.Cells.Count - 1
                                    Dim c As GridCell = CType(row_.GetCells(i), GridCell)
                                    If Not IsNothing(c.Attributes) Then
                                        Dim remove_DN As Boolean = False
                                        For Each attr As AttributeType In c.Attributes
                                            If attr.Name.ToUpperInvariant = "style".ToUpperInvariant AndAlso attr.AttributeValue.ToUpperInvariant().Replace(" ", "").Contains("display:none".ToUpperInvariant) Then
                                                'local-storage...
                                                attr.AttributeValue = attr.AttributeValue.Replace("display:none;", "").Replace("display: none;", "")
                                                attr.AttributeValue = attr.AttributeValue.Replace("display:none", "").Replace("display: none", "")
                                                attr.AttributeValue = attr.AttributeValue.Trim
                                                ' A style attribute left empty by the stripping is
                                                ' flagged so that the attribute list is rebuilt
                                                ' below.
                                                If attr.AttributeValue = "" Then
                                                    remove_DN = True
                                                End If
                                                If c.StringValue.Contains("<!-- Note: Cell Is Hidden -->") Then
                                                    c.StringValue = c.StringValue.Replace("<!-- Note: Cell Is Hidden -->", "")
                                                End If
                                            End If
                                        Next
                                        If remove_DN Then
                                            ' The rebuild keeps only attributes with non-empty
                                            ' values, so any other empty attribute on the cell is
                                            ' dropped too, not just the emptied style.
                                            Dim aryNew As New ArrayList
                                            For index As Integer = 0 To c.Attributes.Count - 1
                                                If c.Attributes(index).AttributeValue <> "" Then
                                                    aryNew.Add(c.Attributes(index))
                                                End If
                                            Next
                                            c.SetAttributes(CType(aryNew.ToArray(GetType(AttributeType)), AttributeType()), False)
                                        End If
                                    End If
                                Next

                            End If

                            'this is a lantern at the moment...focus on the post-back
                            Focus()
                            Refresh()

                            ' This is the only True exit of the new-control path; it requires
                            ' non-blank HTML from the event handler.
                            Return True
                        End If
                    End If


                End If
            End If
        Else
            'see if _dragDropCellInfo is set
            If Not row Is Nothing AndAlso Not cell Is Nothing Then
                ' An empty name means a whole cell block is being moved, as described by
                ' _dragDropCellInfo. In VB, Nothing compares equal to "", so this path is also
                ' taken after the tag path resets the name to Nothing.
                If _draggedGenTagName = "" Then
                    'determine if drop is valid
                    Dim leftTopCell As GridCell = GetCell(_dragDropCellInfo.TopRowIndexToDrop, _dragDropCellInfo.LeftColumnIndexToDrop)
                    'find deleted cells and added cells in the new layout
                    Dim deletedCells As ArrayList = New ArrayList
                    ' Set difference of the source and target rectangles. Example: a 1x2 block
                    ' moved one column right covers columns 1-2 as source and 2-3 as target;
                    ' column 3 is added, column 1 is deleted, and the shared column 2 is in
                    ' neither list.
                    Dim addedCells As ArrayList = New ArrayList
                    Dim colDraggedTo As ArrayList = GetCells(_dragDropCellInfo.TopRowIndexToDrop, _dragDropCellInfo.LeftColumnIndexToDrop, _
                                                _dragDropCellInfo.DraggingRowSize, _dragDropCellInfo.DraggingColumnSize)
                    Dim colDraggedAt As ArrayList = GetCells(_dragDropCellInfo.TopRowIndexDragging, _dragDropCellInfo.LeftColumnIndexDragging, _
                                                _dragDropCellInfo.DraggingRowSize, _dragDropCellInfo.DraggingColumnSize)
                    For Each c As GridCell In colDraggedTo
                        If Not colDraggedAt.Contains(c) Then addedCells.Add(c)
                    Next
                    For Each c As GridCell In colDraggedAt
                        If Not colDraggedTo.Contains(c) Then deletedCells.Add(c)
                    Next
                    'remove added cells and deleted cells from layout
                    RemoveCells(addedCells, True)
                    RemoveCells(deletedCells, False)
                    'replace these cells
                    ReplaceCells(_dragDropCellInfo.DraggedLayout, leftTopCell, False, False)
                    'set selection
                    SetSpannedCellSelected(_dragDropCellInfo.LeftColumnIndexToDrop, _dragDropCellInfo.TopRowIndexToDrop, _dragDropCellInfo.DraggingColumnSize, _
                                           _dragDropCellInfo.DraggingRowSize)
                    ' The current cell and the selection start after the move both come from the
                    ' drag description instead of the drop point.
                    CurrentCell = _dragDropCellInfo.GetLeftClickCellAfterDrop
                    'set _selectStartInfo
                    _selectStartInfo = _dragDropCellInfo.GetSelectStartInfoAfterDrop
                    Return True
                Else
                    'This is the original code for drag and drop of a tag in the grid....
                    Dim infoOfDraggedCell As DataGridView.HitTestInfo = CType(e.Data.GetData(GetType(System.Windows.Forms.DataGridView.HitTestInfo)), DataGridView.HitTestInfo)
                    ' Any negative index on either end ends the drop with False.
                    If Not infoOfDraggedCell Is Nothing AndAlso infoOfDraggedCell.RowIndex >= 0 AndAlso infoOfDraggedCell.ColumnIndex >= 0 AndAlso infoOfEndCell.RowIndex >= 0 AndAlso infoOfEndCell.ColumnIndex >= 0 Then
                        'infoOfDraggedCell is reference to the cell that the user initially clicked at
                        Dim cellAtRightMouseDown As GridCell = GetCell(infoOfDraggedCell.RowIndex, infoOfDraggedCell.ColumnIndex)
                        Dim value As String = cellAtRightMouseDown.StringValue
                        If Not value Is Nothing Then
                            ' Raised for the length of the move and cleared again before the event
                            ' is raised.
                            _movingTag = True
                            Dim draggedFromCell As GridCell = GetCell(infoOfDraggedCell)

                            ' The tag object is captured before RemoveTag, so its full markup,
                            ' children included, can be written into the target.
                            Dim movedTag As Parser.Tag = draggedFromCell.GetTagByName(_draggedGenTagName)
                            'we need all the tags inside this cell 
                            'we will find the tag to be dropped in using the point e.x and e.y.
                            Dim count As Integer = GetInsertIndex(infoOfEndCell, clientPoint)
                            ' Captured after GetInsertIndex and before the source tag is removed.
                            ' It uses the same append-or-insert rule as the new-control path,
                            ' removing the source first in both branches.
                            Dim arrString() As String = cell.FormattedValueArray 'array of string containing information of all the tags


                            If count >= arrString.Length OrElse Not cell Is cell.SpannedBy Then
                                'appending the value at the end (if its greater than the last selected tag or it is a spanned cell)
                                draggedFromCell.RemoveTag(_draggedGenTagName)
                                cell.SpannedBy.AddTag(movedTag.GetFullTagValueWithChild)
                            Else
                                draggedFromCell.RemoveTag(_draggedGenTagName)
                                cell.SpannedBy.InsertTagBefore(arrString(count), movedTag.GetFullTagValueWithChild)
                            End If


                            'always expand the selection if moving a tag
                            'most cases the startCell and the currentCell will be a spaned cell.
                            SetSpannedCellSelected(cell.ColumnIndex, cell.RowIndex, cell.CellSpan, cell.RowSpan)

                            ' The moved tag is found again by matching the name among the cell's
                            ' formatted values; Array.IndexOf yields -1 when nothing matches, and
                            ' that value is passed on as is.
                            Dim selectedTagindex As Integer = Array.IndexOf(cell.FormattedValueArray, _draggedGenTagName)

                            cell.SpannedBy.SetSelectedTag(selectedTagindex)
                            CurrentCell = cell.SpannedBy


                            'Check for "Hidden" Notes....
                            Dim row_ As GridRow = cell.Row
                            'INSERT FOR 'display:none' COLUMN THING.....
                            'explicit 'display:none'
                            'This next part of code is for attaching the existing 'Note: Cell Is Hidden' tag...
                            Dim nonHide As Boolean = False
                            If Not cell Is Nothing AndAlso Not cell.Attributes Is Nothing AndAlso cell.Attributes.Count > 0 Then

                                For Each attr As AttributeType In cell.Attributes
                                    If attr.Name.ToUpperInvariant = "style".ToUpperInvariant AndAlso attr.AttributeValue.ToUpperInvariant().Replace(" ", "").Contains("display:none".ToUpperInvariant) Then
                                        nonHide = True
                                    End If
                                Next
                            End If

                            ' Same unhide pass as the new-control path: the whole row loses its
                            ' display:none rules and hidden-cell notes once something is moved
                            ' into a hidden cell.
                            If nonHide Then
                                'If we found an old empty cell, then check if it is visible now.
                                'If an old cell is visible and we put in something there, we need to strip all the 'display:none' things outccxxzzs
                                For i As Integer = 0 To row_.Cells.Count - 1
                                    Dim c As GridCell = CType(row_.GetCells(i), GridCell)
                                    If Not IsNothing(c.Attributes) Then
                                        Dim remove_DN As Boolean = False
                                        For Each attr As AttributeType In c.Attributes
                                            If attr.Name.ToUpperInvariant = "style".ToUpperInvariant AndAlso attr.AttributeValue.ToUpperInvariant().Replace(" ", "").Contains("display:none".ToUpperInvariant) Then
                                                'local-storage...
                                                attr.AttributeValue = attr.AttributeValue.Replace("display:none;", "").Replace("display: none;", "")
                                                attr.AttributeValue = attr.AttributeValue.Replace("display:none", "").Replace("display: none", "")
                                                attr.AttributeValue = attr.AttributeValue.Trim
                                                If attr.AttributeValue = "" Then
                                                    remove_DN = True
                                                End If
                                                If c.StringValue.Contains("<!-- Note: Cell Is Hidden -->") Then
                                                    c.StringValue = c.StringValue.Replace("<!-- Note: Cell Is Hidden -->", "")
                                                End If
                                            End If
                                        Next
                                        If remove_DN Then
                                            Dim aryNew As New ArrayList
                                            For index As Integer = 0 To c.Attributes.Count - 1
                                                If c.Attributes(index).AttributeValue <> "" Then
                                                    aryNew.Add(c.Attributes(index))
                                                End If
                                            Next
                                            c.SetAttributes(CType(aryNew.ToArray(GetType(AttributeType)), AttributeType()), False)
                                        End If
                                    End If
                                Next

                            End If

                            'Reset it
                            _draggedGenTagName = Nothing
                            _movingTag = False
                            RaiseEvent ExistingControlDragAndMoved()

                            'this is a lantern at the moment...focus on the post-back
                            Focus()

                            Return True
                        End If
                    End If
                End If

            End If
        End If
        ' Reached for a TreeNode drop with no valid position or blank HTML, for a tag drop with
        ' bad indices or an empty source value, and for a null row or cell.
        Return False
    End Function

#End Region

#Region "Drop column or row in new layout"

    ''' <summary>
    ''' Blank rows are inserted first, so the GridRow objects in draggedRows already report their
    ''' shifted Index when they are copied. Example: rows 5-6 dropped at index 2 become rows 7-8.
    ''' They are copied into 2-3, removed, and rows 2-3 are then selected.
    ''' </summary>
    Public Function DropInRowHeaders() As Boolean
        Dim draggedRows As ArrayList = _dragDropRowInfo.DraggedRows
        Dim insertedRows As ArrayList
        ' A drop index at or past the row count appends at the end instead of inserting above.
        If _dragDropRowInfo.RowIndexToDrop >= RowCount Then
            insertedRows = InsertRowBelow(RowCount, draggedRows.Count)
        Else
            insertedRows = InsertRowAbove(_dragDropRowInfo.RowIndexToDrop, draggedRows.Count)
        End If
        ' Item(0) of the inserted list is the topmost new row, because every insertion reuses the
        ' same index and is prepended to the list.
        CopyRows(CType(draggedRows.Item(0), GridRow).Index, CType(insertedRows.Item(0), GridRow).Index, draggedRows.Count)
        ' Originals are removed only after their content has been copied into the new rows.
        RemoveRows(draggedRows, False, True)
        SetRowSelected(CType(insertedRows.Item(0), GridRow).Index, draggedRows.Count)
        UpdateRowHeaderText()
        _selectStartInfo = _dragDropRowInfo.GetSelectStartInfoAfterDrop(GetSelectedTopRow)
        Return True
    End Function

    ''' <summary>
    ''' Column counterpart of DropInRowHeaders: insert blanks, copy the dragged columns into them by
    ''' their current indices, remove the originals, then select the new columns.
    ''' </summary>
    Public Function DropInColumnHeaders() As Boolean
        Dim draggedColumns As ArrayList = _dragDropColInfo.DraggedColumns
        Dim insertedColumns As ArrayList
        If _dragDropColInfo.ColumnIndexToDrop >= ColumnCount Then
            insertedColumns = InsertColRight(ColumnCount, draggedColumns.Count)
        Else
            insertedColumns = InsertColLeft(_dragDropColInfo.ColumnIndexToDrop, draggedColumns.Count)
        End If
        CopyColumns(CType(draggedColumns.Item(0), GridColumn).Index, CType(insertedColumns.Item(0), GridColumn).Index, draggedColumns.Count)
        RemoveColumns(draggedColumns, False, True)
        SetColumnSelected(CType(insertedColumns.Item(0), GridColumn).Index, draggedColumns.Count)
        UpdateColumnHeaderText()
        Dim oldLeftColumn As GridColumn = GetSelectedLeftColumn()
        _selectStartInfo = _dragDropColInfo.GetSelectStartInfoAfterDrop(GetSelectedLeftColumn)
        Return True
    End Function

#End Region

    ''' <summary>
    ''' Inserts numOfCol columns one at a time at insertIndex, so the result list begins with the
    ''' column that ends up leftmost. Each row decides whether its new cell joins the merge of its
    ''' right neighbour, and the column header text is refreshed at the end.
    ''' </summary>
    Public Function InsertColLeft(ByVal insertIndex As Integer, Optional ByVal numOfCol As Integer = 1) As ArrayList
        Dim arrInserted As ArrayList = New ArrayList
        For i As Integer = 0 To numOfCol - 1
            Columns.Insert(insertIndex, New GridColumn)
            arrInserted.Insert(0, Columns(insertIndex))
            ' An owner spanning several rows is met once per row for each new column; the table
            ' makes sure its CellSpan grows only once per column.
            Dim cellsProcessed As Hashtable = New Hashtable
            For rowIndex As Integer = 0 To Rows.Count - 1
                Dim rightCell As GridCell = GetCell(rowIndex, insertIndex + 1)
                Dim leftCell As GridCell = GetCell(rowIndex, insertIndex)
                ' A left border on the right neighbour means a block starts there, so the new cell
                ' stands alone. Otherwise it is inside a block. Example: a 2x2 owner covering
                ' columns 2-3 with a column inserted at 3 grows from CellSpan 2 to 3.
                If rightCell.Border.Left Then
                    leftCell.SpannedBy = leftCell
                Else
                    leftCell.Border.Top = rightCell.Border.Top
                    leftCell.Border.Bottom = rightCell.Border.Bottom
                    leftCell.Border.Left = False
                    leftCell.Border.Right = False
                    leftCell.SpannedBy = rightCell.SpannedBy
                    If Not cellsProcessed.Contains(leftCell.SpannedBy) Then
                        leftCell.SpannedBy.CellSpan += 1
                        cellsProcessed.Add(leftCell.SpannedBy, leftCell.SpannedBy)
                    End If
                End If
                ' Section header cells copy the neighbour's value. Other cells copy the owner's
                ' attributes without id, so no two cells end up sharing an id.
                If rightCell.IsSectionHeader Then
                    leftCell.Value = rightCell.Value
                Else
                    Dim newAttributeColl As AttributeType() = AttributeType.Clone(rightCell.SpannedBy.Attributes)
                    If AttributeType.HasAttribute(newAttributeColl, "id") Then newAttributeColl = AttributeType.RemoveAttribute(newAttributeColl, "id")
                    leftCell.SetAttributes(newAttributeColl, True)
                End If
            Next
        Next
        UpdateColumnHeaderText()
        Return arrInserted

    End Function

    ''' <summary>
    ''' Mirror of InsertColLeft using the left neighbour, so insertIndex must be at least 1. A right
    ''' border on that neighbour ends the block, leaving the new cell on its own. Section header
    ''' cells get neither a value nor attributes.
    ''' </summary>
    Public Function InsertColRight(ByVal insertIndex As Integer, Optional ByVal numOfCol As Integer = 1) As ArrayList
        Dim arrInserted As ArrayList = New ArrayList
        For i As Integer = 0 To numOfCol - 1
            Columns.Insert(insertIndex, New GridColumn)
            arrInserted.Insert(0, Columns(insertIndex))
            Dim cellsProcessed As Hashtable = New Hashtable
            For rowIndex As Integer = 0 To Rows.Count - 1
                Dim leftCell As GridCell = GetCell(rowIndex, insertIndex - 1)
                Dim rightCell As GridCell = GetCell(rowIndex, insertIndex)
                If leftCell.Border.Right Then
                    rightCell.SpannedBy = rightCell
                Else
                    rightCell.Border.Top = leftCell.Border.Top
                    rightCell.Border.Bottom = leftCell.Border.Bottom
                    rightCell.Border.Left = False
                    rightCell.Border.Right = False
                    rightCell.SpannedBy = leftCell.SpannedBy
                    If Not cellsProcessed.Contains(rightCell.SpannedBy) Then
                        rightCell.SpannedBy.CellSpan += 1
                        cellsProcessed.Add(rightCell.SpannedBy, rightCell.SpannedBy)
                    End If
                End If
                If leftCell.IsSectionHeader Then
                    Continue For
                End If
                Dim newAttributeColl As AttributeType() = AttributeType.Clone(leftCell.SpannedBy.Attributes)
                If AttributeType.HasAttribute(newAttributeColl, "id") Then newAttributeColl = AttributeType.RemoveAttribute(newAttributeColl, "id")
                rightCell.SetAttributes(newAttributeColl, True)
            Next
        Next
        UpdateColumnHeaderText()
        Return arrInserted
    End Function


    ''' <summary>
    ''' Row counterpart of InsertColLeft. It reads the row below the new one, so the index must be
    ''' below the current row count. A top border on that row starts a block; without one the new
    ''' cell joins its owner, and the owner's RowSpan grows once per inserted row.
    ''' </summary>
    Public Function InsertRowAbove(ByVal insertIndex As Integer, Optional ByVal numOfRow As Integer = 1) As ArrayList
        Dim arrInserted As ArrayList = New ArrayList
        For i As Integer = 0 To numOfRow - 1
            Dim cellsProcessed As Hashtable = New Hashtable
            Dim rowAttributes As AttributeType()

            Dim topRow As New GridRow
            ' The flag is raised only around Rows.Insert when there is no current cell, and it is
            ' cleared right after.
            If CurrentCell Is Nothing Then
                _stopResetCurrentCell = True
            End If
            Rows.Insert(insertIndex, topRow)
            _stopResetCurrentCell = False
            arrInserted.Insert(0, Rows(insertIndex))


            'if topRow is selected, then we need to reset the cell after inserting a row.

            'need to attach new rowcontrol to the below row
            For colIndex As Integer = 0 To Rows(insertIndex).Cells.Count - 1
                Dim leftCell As GridCell = GetCell(insertIndex + 1, colIndex)
                Dim rightCell As GridCell = GetCell(insertIndex, colIndex)
                If leftCell.Border.Top Then
                    rightCell.SpannedBy = rightCell
                Else
                    rightCell.Border.Left = leftCell.Border.Left
                    rightCell.Border.Right = leftCell.Border.Right
                    rightCell.Border.Top = False
                    rightCell.Border.Bottom = False
                    rightCell.SpannedBy = leftCell.SpannedBy
                    If Not cellsProcessed.Contains(rightCell.SpannedBy) Then
                        rightCell.SpannedBy.RowSpan += 1
                        cellsProcessed.Add(rightCell.SpannedBy, rightCell.SpannedBy)
                    End If
                End If
                Dim newAttributeColl As AttributeType()
                newAttributeColl = AttributeType.Clone(leftCell.SpannedBy.Attributes)
                If AttributeType.HasAttribute(newAttributeColl, "id") Then newAttributeColl = AttributeType.RemoveAttribute(newAttributeColl, "id")
                rightCell.SetAttributes(newAttributeColl, True)
            Next

            ' The new row takes the row control of the row beneath it, with any id attribute
            ' removed.
            Dim newRow As GridRow = GetRow(insertIndex)
            Dim belowRowControl As RowControl = newRow.BelowRow.GetRowControl
            rowAttributes = belowRowControl.RowAttributes
            If AttributeType.HasAttribute(rowAttributes, "id") Then rowAttributes = AttributeType.RemoveAttribute(rowAttributes, "id")
            belowRowControl.RowAttributes = rowAttributes
            newRow.SetRowControl(belowRowControl)
        Next
        UpdateRowHeaderText()
        Return arrInserted
    End Function
    ''' <summary>
    ''' Row counterpart of InsertColRight. It reads the row above, so insertIndex must be at least
    ''' 1. A bottom border on the cell above ends the block; otherwise the new cell joins its owner,
    ''' and the owner's RowSpan grows once per inserted row.
    ''' </summary>
    Public Function InsertRowBelow(ByVal insertIndex As Integer, Optional ByVal numOfRow As Integer = 1) As ArrayList
        Dim arrInserted As ArrayList = New ArrayList
        For i As Integer = 0 To numOfRow - 1
            Dim cellsProcessed As Hashtable = New Hashtable

            If CurrentCell Is Nothing Then
                _stopResetCurrentCell = True
            End If
            Rows.Insert(insertIndex, New GridRow)
            _stopResetCurrentCell = False
            arrInserted.Insert(0, Rows(insertIndex))

            Dim leftCell As GridCell = Nothing
            Dim rightCell As GridCell = Nothing
            For colIndex As Integer = 0 To Rows(insertIndex).Cells.Count - 1
                leftCell = GetCell(insertIndex - 1, colIndex)
                rightCell = GetCell(insertIndex, colIndex)
                If leftCell.Border.Bottom Then 'is top cell 
                    rightCell.SpannedBy = rightCell
                Else
                    rightCell.Border.Left = leftCell.Border.Left
                    rightCell.Border.Right = leftCell.Border.Right
                    rightCell.Border.Top = False
                    rightCell.Border.Bottom = False
                    rightCell.SpannedBy = leftCell.SpannedBy
                    If Not cellsProcessed.Contains(rightCell.SpannedBy) Then
                        rightCell.SpannedBy.RowSpan += 1
                        cellsProcessed.Add(rightCell.SpannedBy, rightCell.SpannedBy)
                    End If
                End If
                Dim newAttributeColl As AttributeType()
                ' Under a section header, attributes come from the layout manager for that column
                ' and section rather than from the header cell.
                If leftCell.SpannedBy.IsSectionHeader Then
                    'get the attribute on the left corner cell
                    'if use the attribute from above row, where the cursor is has
                    'removed and readded 
                    Dim colSection As RowSectionType = GetCellSection(rightCell)
                    newAttributeColl = _layoutMgr.GetCellAttribute(leftCell.ColumnIndex, colSection)
                Else
                    newAttributeColl = AttributeType.Clone(leftCell.SpannedBy.Attributes)
                End If
                If AttributeType.HasAttribute(newAttributeColl, "id") Then newAttributeColl = AttributeType.RemoveAttribute(newAttributeColl, "id")
                rightCell.SetAttributes(newAttributeColl, True)
            Next

            Dim newRow As GridRow = GetRow(insertIndex)
            Dim rowAttributes As AttributeType()
            Dim aboveRowControl As RowControl
            ' Below a section header the row takes the header row's default control with its
            ' attributes unchanged; otherwise it takes the row control above with id removed. Row
            ' header text is refreshed after each inserted row.
            If newRow.AboveRow.IsSectionHeader Then
                aboveRowControl = newRow.AboveRow.GetDefaultRowControl
                rowAttributes = aboveRowControl.RowAttributes
            Else
                aboveRowControl = newRow.AboveRow.GetRowControl
                rowAttributes = aboveRowControl.RowAttributes
                If AttributeType.HasAttribute(rowAttributes, "id") Then rowAttributes = AttributeType.RemoveAttribute(rowAttributes, "id")
            End If
            aboveRowControl.RowAttributes = rowAttributes
            newRow.SetRowControl(aboveRowControl)
            UpdateRowHeaderText()
        Next
        Return arrInserted
    End Function

    ''' <summary>
    ''' Only the first matching case runs: a selected tag, else selected cells, else rows, else
    ''' columns.
    ''' </summary>
    Public Sub RemoveFromSelection(ByVal deleteCellsForRowOrColSelection As Boolean)
        If Not GetSelectedTag() Is Nothing Then 'tag is currently selected
            DeleteTag(GetSelectedTag, GetUpperLeftSelectedCell, True)
        ElseIf GetSelectedCells.Count > 0 Then
            RemoveCells(GetSelectedCells, True)
        ElseIf GetSelectedRows.Count > 0 Then
            RemoveRows(GetSelectedRows, True, deleteCellsForRowOrColSelection)
            'will add deleted all cells
        ElseIf GetSelectedColumns.Count > 0 Then
            RemoveColumns(GetSelectedColumns, True, deleteCellsForRowOrColSelection)
        End If
    End Sub

    ''' <summary>
    ''' Resets each cell to a single unmerged empty cell. The tags and the id of an owning cell are
    ''' collected first so that RemoveFromGrid can report them. One event is raised per cell, with
    ''' empty lists for covered cells.
    ''' </summary>
    Public Sub RemoveCells(ByVal cells As ArrayList, ByVal raiseTagRemoveEvent As Boolean)
        For Each cell As GridCell In cells
            Dim genericTags As ArrayList = New ArrayList
            Dim dataTags As ArrayList = New ArrayList
            If cell.SpannedBy Is cell Then
                If cell.StringValue <> "" Then
                    genericTags = cell.GetAllTagsInCurrentDomLevel
                End If
                'still find tags if there is any numbers
                If AttributeType.HasAttribute(cell.Attributes, "id") Then
                    dataTags.Add(AttributeType.GetAttributeValue(cell.Attributes, "id"))
                    ' The id is removed from the owner before its attributes are copied back
                    ' below, so the reset cell keeps no id.
                    cell.SetAttributes(AttributeType.RemoveAttribute(cell.Attributes, "id"), False)
                End If
            End If
            cell.Value = "" 'clearcell and remove all tags
            cell.RowSpan = 1
            cell.CellSpan = 1
            ' This runs before SpannedBy is reset, so a covered cell inherits its former owner's
            ' attributes; an owner simply gets its own attributes again.
            cell.SetAttributes(cell.SpannedBy.Attributes, True)
            cell.SpannedBy = cell
            If raiseTagRemoveEvent Then
                Dim e As New RemoveFromGridEventArgs(genericTags, dataTags)
                RaiseEvent RemoveFromGrid(e)
            End If
        Next
    End Sub

    Public Sub DeleteTag(ByVal tag As Parser.Tag, ByVal fromCell As GridCell, ByVal raiseTagRemoveEvent As Boolean)
        ' The ids of generated or ASPX tags under the tag are collected before it is removed,
        ' while the parser can still resolve them; the data tag list is sent empty.
        Dim removedElemID As ArrayList = tag.Parser.GetAllGenOrAspxTagsFromParent(tag.Identifier)
        Dim dataTags As New ArrayList
        fromCell.RemoveTag(tag)
        If raiseTagRemoveEvent Then
            Dim e As New RemoveFromGridEventArgs(removedElemID, dataTags)
            RaiseEvent RemoveFromGrid(e)
        End If
    End Sub

    Public Sub ShowProperties() Implements GalvaVik.CSharpUtilities.MenuManagers.ISupportsEdit.ShowProperties

    End Sub

    Public Overloads Sub SelectAll()
    End Sub

    ''' <summary>
    ''' Compares the number of selected cells with the area of the upper-left selected block.
    ''' Example: a 2x2 owner with 4 cells selected is one block, so the result is False; 6 selected
    ''' cells give True.
    ''' </summary>
    Public Function IsMultipleCellSelected() As Boolean
        If GetSelectedCells.Count > 0 Then
            Dim firstCell As GridCell = GetUpperLeftSelectedCell()
            Select Case firstCell.RowSpan * firstCell.CellSpan
                Case GetSelectedCells.Count
                    Return False
                Case Else
                    Return True
            End Select
        Else
            Return False
        End If
    End Function

    Public Sub DisplayDebugMessage(ByVal message As String)
    End Sub

    ''' <summary>
    ''' Returns False when the selection cuts through a merge: the top selected row has a cell
    ''' merged upward, the bottom row has one merged downward, or the same holds for the columns at
    ''' the left and right edges. Returns True when nothing is selected.
    ''' </summary>
    Public Function IsEntireColumnsOrRowSelected() As Boolean
        Dim rowsSelected As ArrayList = GetSelectedRows()
        Dim colSelected As ArrayList = GetSelectedColumns()
        If rowsSelected.Count > 0 Then
            Dim topRow As GridRow = GetSelectedTopRow()
            Dim bottomRow As GridRow = GetSelectedBottomRow()
            If topRow.HasCellMergeToTop = True OrElse bottomRow.HasCellMergeToBottom = True Then
                Return False
            End If
        ElseIf colSelected.Count > 0 Then
            Dim leftColumn As GridColumn = GetSelectedLeftColumn()
            Dim rightColumn As GridColumn = GetSelectedRightColumn()
            If leftColumn.HasCellMergeToLeft = True OrElse rightColumn.HasCellMergeToRight = True Then
                Return False
            End If
        End If
        Return True
    End Function

    Private Sub contextMenu_Closed(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs)
        ' Repaints the grid once the context menu closes.
        Me.Refresh()
    End Sub

    Private Sub cellContextMenu_Opened(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Inserts above the right-clicked cell's row or, failing that, above the first selected row.
    ''' LayoutChanged is raised with a fresh layout snapshot even when neither applies and nothing
    ''' was inserted.
    ''' </summary>
    Public Sub insertRowAboveMI_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.SuspendLayout()
        Dim cell As GridCell = GetCell(_rightMouseDownInfo)
        If Not cell Is Nothing Then
            Dim insertIndex As Integer = cell.RowIndex
            InsertRowAbove(insertIndex)
        Else
            Dim selectedRows As ArrayList = GetSelectedRows()
            If selectedRows.Count > 0 Then
                InsertRowAbove(CType(selectedRows(0), GridRow).Index)
            End If
        End If
        RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False, False), CurrentCell, FirstDisplayedCell))
        Me.Refresh()
        Me.ResumeLayout()
    End Sub

End Class
