' Implements the drag-over, drag-leave and drop handling of a Grid (a DataGridView) that hosts
' tags, cells, rows and columns of a page layout. OnDragOver runs on every mouse move during a
' drag. It auto-scrolls near the grid edges, works out whether the hover point is a legal target,
' and stores that target in one of the drag-info objects so the grid can repaint a drop marker.
' Which info object is non-Nothing, or whether _draggedGenTagName is set, decides the kind of drag
' in progress. OnDragDrop sends the drop to a cell, row-header or column-header handler and raises
' LayoutChanged on success. OnDragDrop and OnDragLeave both clear the shared drag state and
' repaint.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Text
Imports System.Windows.Forms
Imports GalvaVik.DesignerUI
Imports GalvaVik.Designer.MemberInfos
Imports GalvaVik.CSharpUtilities.Icons
Imports GalvaVik.CSharpUtilities.MenuManagers
Imports GalvaVik.IsxEditor.DotNetWrappers
Imports GalvaVik.CSharpUtilities.Time

Imports _ContentType = GalvaVik.Designer.MemberInfos.ExtendedInfo.ContentType
Imports ContentType = GalvaVik.Designer.CustomDataGrid.DataGridCell.ContentType
Imports InsertType = GalvaVik.Designer.CustomDataGrid.DataGridCell.GridCellInsertType

Partial Public Class Grid
    Inherits DataGridView
    Implements ISupportsEdit

#Region "Variables for drag-n-drop"

    ''' <summary>
    ''' Hit-test result where the current selection began; tag drags read the source cell and its
    ''' selected tag from it.
    ''' </summary>
    Private _selectStartInfo As DataGridView.HitTestInfo

    ''' <summary>
    ''' Cycles 0, 1, 2 across OnDragOver calls; the grid actually scrolls only on calls where it is
    ''' 0, so auto-scroll moves one row or column every third drag-over event.
    ''' </summary>
    Private _autoScrollCounter As Integer

    ''' <summary>
    ''' Name of the tag being dragged inside a cell; an empty string means the drag is not a tag
    ''' drag and one of the drag-info objects below applies instead.
    ''' </summary>
    Private _draggedGenTagName As String

    ''' <summary>
    ''' At most one of these three is expected to be set during an internal drag; OnDragOver checks
    ''' which one is set to decide the drop rules and writes the target index into it for painting.
    ''' </summary>
    Private _dragDropColInfo As DragDropColumnInfo
    Private _dragDropRowInfo As DragDropRowInfo
    Private _dragDropCellInfo As DragDropCellInfo

#End Region ' Variables for drag-n-drop

    ''' <summary>
    ''' Raised after a successful drop, carrying the new data layout, the current cell and the first
    ''' displayed cell.
    ''' </summary>
    Public Event LayoutChanged As LayoutChangedEventHandler

#Region "Drag-n-drop support"

    ''' <summary>
    ''' Decides the drop effect for the pointer position and keeps the drop-target indexes up to
    ''' date, repainting only when a target index actually changes so that frequent drag-over events
    ''' do not repaint the grid each time.
    ''' </summary>
    Protected Overrides Sub OnDragOver(ByVal e As DragEventArgs)
        DisplayDebugMessage("OnDragOver is called")
        MyBase.OnDragOver(e)

        ' doAutoScroll is True when the pointer is in a scroll zone, whether or not this call
        ' scrolls; in that case the anchor _autoScrollPoint is not moved, so scrolling keeps going
        ' while the pointer stays beyond the anchor.
        Dim doAutoScroll As Boolean = False
        Dim gridPos As Point = PointToClient(New Point(e.X, e.Y))
        Dim ht As DataGridView.HitTestInfo = Me.HitTest(gridPos.X, gridPos.Y)
        Dim newCell As GridCell = Nothing

        ' Scrolling happens only on counter 0 and only when an anchor exists (both coordinates
        ' above 0; OnDragLeave resets it to the empty point, which turns scrolling off until the
        ' next anchor).
        If Me._autoScrollCounter = 0 Then
            If Me._autoScrollPoint.X > 0 AndAlso Me._autoScrollPoint.Y > 0 Then
                ' Vertical scrolling is skipped while columns are selected, and horizontal
                ' scrolling while rows are selected, so a column drag only scrolls sideways and a
                ' row drag only up or down.
                If GetSelectedColumns.Count = 0 Then
                    ' Top zone is the header height below the grid's top edge on screen; e.g. top
                    ' at screen Y 100 with a 23-pixel header scrolls up while e.Y is 123 or less
                    ' and the pointer is above the anchor.
                    If e.Y <= PointToScreen(Point.Empty).Y + Me.Columns(0).HeaderCell.Size.Height AndAlso FirstDisplayedScrollingRowIndex > 0 AndAlso gridPos.Y < Me._autoScrollPoint.Y Then
                        FirstDisplayedScrollingRowIndex = FirstDisplayedScrollingRowIndex - 1
                        doAutoScroll = True
                    End If
                    ' Bottom zone is the last 20 screen pixels of the grid; the pointer must also
                    ' have moved below the anchor.
                    If e.Y >= PointToScreen(New Point(Me.Width, Me.Height)).Y - 20 AndAlso FirstDisplayedScrollingRowIndex < RowCount - 1 AndAlso gridPos.Y > Me._autoScrollPoint.Y Then
                        FirstDisplayedScrollingRowIndex = FirstDisplayedScrollingRowIndex + 1
                        doAutoScroll = True
                    End If
                End If

                If GetSelectedRows.Count = 0 Then
                    If e.X <= PointToScreen(Point.Empty).X + Me.Rows(0).HeaderCell.Size.Width AndAlso FirstDisplayedScrollingColumnIndex >= 0 AndAlso gridPos.X < Me._autoScrollPoint.X Then
                        ' Setting the index to 1 and then back to 0 is used when column 0 is
                        ' already first but the grid is still scrolled horizontally.
                        If FirstDisplayedScrollingColumnIndex = 0 AndAlso ColumnCount > 1 AndAlso ScrollPosition > 0 Then
                            ' Does not seem to scroll to 0 by setting FirstDisplayedScrollingColumnIndex to 0
                            ' This must be a bug in the Microsoft DataGrid
                            FirstDisplayedScrollingColumnIndex = 1
                            FirstDisplayedScrollingColumnIndex = 0
                            doAutoScroll = True
                        ElseIf FirstDisplayedScrollingColumnIndex > 0 Then
                            FirstDisplayedScrollingColumnIndex = FirstDisplayedScrollingColumnIndex - 1
                            doAutoScroll = True
                        End If
                    End If
                    If e.X >= PointToScreen(New Point(Me.Width, Me.Height)).X - 20 AndAlso FirstDisplayedScrollingColumnIndex < ColumnCount - 1 AndAlso gridPos.X > Me._autoScrollPoint.X Then
                        FirstDisplayedScrollingColumnIndex = FirstDisplayedScrollingColumnIndex + 1
                        doAutoScroll = True
                    End If
                End If
            End If
        Else
            ' These checks match the scrolling branch but do not scroll; they only keep
            ' doAutoScroll True so the anchor stays fixed between scroll steps. Here the left zone
            ' needs the first column index above 0, unlike the >= 0 test used when scrolling.
            If Me._autoScrollPoint.X > 0 AndAlso Me._autoScrollPoint.Y > 0 Then
                If GetSelectedColumns.Count = 0 Then
                    If e.Y <= PointToScreen(Point.Empty).Y + Me.Columns(0).HeaderCell.Size.Height AndAlso FirstDisplayedScrollingRowIndex > 0 AndAlso gridPos.Y < Me._autoScrollPoint.Y Then
                        doAutoScroll = True
                    End If
                    If e.Y >= PointToScreen(New Point(Me.Width, Me.Height)).Y - 20 AndAlso FirstDisplayedScrollingRowIndex < RowCount - 1 AndAlso gridPos.Y > Me._autoScrollPoint.Y Then
                        doAutoScroll = True
                    End If
                End If

                If GetSelectedRows.Count = 0 Then
                    If e.X <= PointToScreen(Point.Empty).X + Me.Rows(0).HeaderCell.Size.Width AndAlso FirstDisplayedScrollingColumnIndex > 0 AndAlso gridPos.X < Me._autoScrollPoint.X Then
                        doAutoScroll = True
                    End If
                    If e.X >= PointToScreen(New Point(Me.Width, Me.Height)).X - 20 AndAlso FirstDisplayedScrollingColumnIndex < ColumnCount - 1 AndAlso gridPos.X > Me._autoScrollPoint.X Then
                        doAutoScroll = True
                    End If
                End If
            End If
            If doAutoScroll Then
                newCell = GetCell(FirstDisplayedScrollingRowIndex, FirstDisplayedScrollingColumnIndex)
            End If
        End If

        If Not doAutoScroll Then
            Me._autoScrollPoint = gridPos
        End If

        ' Counter goes 0 -> 1 -> 2 -> 3, reset to 0, giving the three-call cycle.
        Me._autoScrollCounter = Me._autoScrollCounter + 1
        If Me._autoScrollCounter > 2 Then
            Me._autoScrollCounter = 0
        End If

        ' Both indexes are valid, so the pointer is over a data cell; section-header cells never
        ' accept a drop.
        If ht.RowIndex >= 0 AndAlso ht.ColumnIndex >= 0 Then
            Dim pc As GridCell = GetCell(ht)
            If pc.IsSectionHeader Then
                e.Effect = DragDropEffects.None
            Else
                ' External drop from a tree: the node's Tag must be an IDragNDropObject that
                ' accepts the cell's section, and there must be a valid insert position in the
                ' cell.
                If e.Data.GetDataPresent(GetType(TreeNode).FullName) Then
                    Dim tn As TreeNode = CType(e.Data.GetData(GetType(TreeNode).FullName), TreeNode)

                    If tn Is Nothing Then
                        e.Effect = DragDropEffects.None
                    Else
                        Dim ido As IDragNDropObject
                        ido = CType(tn.Tag, IDragNDropObject)
                        If ido.CanDrop(GetCellSection(pc)) AndAlso GetInsertIndex(ht, gridPos) >= 0 Then
                            If SharedUtils.IsModernFamily() Then
                                ' In the modern family, layouts whose name contains "Filters",
                                ' "ButtonsInside" or "ButtonsSearch" at a position after the start
                                ' refuse Charts, Footer, Header, Menu and Panel objects; other
                                ' object types fall through to Copy.
                                If Me.GetDataLayout(False, False, False).Name.IndexOf("Filters") > 0 OrElse Me.GetDataLayout(False, False, False).Name.IndexOf("ButtonsInside") > 0 OrElse Me.GetDataLayout(False, False, False).Name.IndexOf("ButtonsSearch") > 0 Then
                                    Select Case ido.ObjectType
                                        Case "Charts"
                                            e.Effect = DragDropEffects.None
                                            Exit Sub
                                        Case "Footer"
                                            e.Effect = DragDropEffects.None
                                            Exit Sub
                                        Case "Header"
                                            e.Effect = DragDropEffects.None
                                            Exit Sub
                                        Case "Menu"
                                            e.Effect = DragDropEffects.None
                                            Exit Sub
                                        Case "Panel"
                                            e.Effect = DragDropEffects.None
                                            Exit Sub
                                    End Select
                                End If
                            End If
                            e.Effect = DragDropEffects.Copy
                        Else
                            e.Effect = DragDropEffects.None
                        End If
                    End If
                Else
                    ' Internal drags are handled only while the grid has focus. With no tag name
                    ' and no row or column drag info, the drag is a block of cells.
                    If Me.Focused Then
                        If Me._draggedGenTagName = "" Then
                            If Me._dragDropRowInfo Is Nothing Then
                                If Me._dragDropColInfo Is Nothing Then
                                    If Me._dragDropCellInfo Is Nothing Then
                                        e.Effect = DragDropEffects.None
                                        Exit Sub
                                    End If
                                    ' Previous target indexes are kept so the Finally block
                                    ' repaints only when the target rectangle moves.
                                    Dim oldTopRowIndexToDrop As Integer = Me._dragDropCellInfo.TopRowIndexToDrop
                                    Dim oldBottomRowIndexToDrop As Integer = Me._dragDropCellInfo.BottomRowIndexToDrop
                                    Dim oldLeftColumnIndexToDrop As Integer = Me._dragDropCellInfo.LeftColumnIndexToDrop
                                    Dim oldRightColumnIndexToDrop As Integer = Me._dragDropCellInfo.RightColumnIndexToDrop

                                    ' The offset holds the pointer's position inside the dragged
                                    ' block, with X as the row offset and Y as the column offset,
                                    ' so the block's new top-left is the hit cell minus that
                                    ' offset.
                                    Dim newTopLeftCell As GridCell = Me.GetCell(ht.RowIndex - Me._draggingCellOffset.X, ht.ColumnIndex - Me._draggingCellOffset.Y)

                                    ' Drag and drop to the same place
                                    Dim topLeftCell As GridCell = Me.GetCell(Me._dragDropCellInfo.TopRowIndexDragging, Me._dragDropCellInfo.LeftColumnIndexDragging)

                                    ' Move is set first, and each failed check below switches it
                                    ' to None; the Finally block then clears the target indexes
                                    ' for None.
                                    e.Effect = DragDropEffects.Move

                                    ' Target rectangle from the hit cell: e.g. hit row 5, row
                                    ' offset 1 and a block 3 rows high give top 4 and bottom 6;
                                    ' the columns are worked out the same way with the column
                                    ' offset and block width.
                                    Me._dragDropCellInfo.TopRowIndexToDrop = ht.RowIndex - Me._draggingCellOffset.X
                                    Me._dragDropCellInfo.BottomRowIndexToDrop = ht.RowIndex - Me._draggingCellOffset.X + Me._dragDropCellInfo.DraggingRowSize - 1
                                    Me._dragDropCellInfo.LeftColumnIndexToDrop = ht.ColumnIndex - Me._draggingCellOffset.Y
                                    Me._dragDropCellInfo.RightColumnIndexToDrop = ht.ColumnIndex - Me._draggingCellOffset.Y + Me._dragDropCellInfo.DraggingColumnSize - 1

                                    ' Error Check
                                    Try
                                        ' 1. Check runout
                                        If newTopLeftCell Is Nothing Then
                                            e.Effect = DragDropEffects.None
                                            Exit Sub
                                        End If

                                        ' 2. Check drop on itself
                                        If topLeftCell Is newTopLeftCell Then
                                            e.Effect = DragDropEffects.None
                                            Exit Sub
                                        End If

                                        ' 3. Check overlay section header
                                        If GetCellSection(topLeftCell) <> GetCellSection(newTopLeftCell) Then
                                            e.Effect = DragDropEffects.None
                                            Exit Sub
                                        End If

                                        ' 4. Check overlay section header
                                        If HasSectionHeader(Me._dragDropCellInfo.TopRowIndexToDrop, Me._dragDropCellInfo.DraggingRowSize) Then
                                            e.Effect = DragDropEffects.None
                                            Exit Sub
                                        End If

                                        ' 5. Check overlay group
                                        Dim spannedCells As ArrayList = Me.GetSpannedCells(Me._dragDropCellInfo.LeftColumnIndexToDrop, Me._dragDropCellInfo.TopRowIndexToDrop, Me._dragDropCellInfo.DraggingColumnSize, Me._dragDropCellInfo.DraggingRowSize)
                                        Dim draggingCells As ArrayList = Me.GetSpannedCells(Me._dragDropCellInfo.LeftColumnIndexDragging, Me._dragDropCellInfo.TopRowIndexDragging, Me._dragDropCellInfo.DraggingColumnSize, Me._dragDropCellInfo.DraggingRowSize)
                                        If spannedCells.Count <> draggingCells.Count Then
                                            e.Effect = DragDropEffects.None
                                            Exit Sub
                                        End If
                                    Catch
                                    Finally
                                        If e.Effect = DragDropEffects.None Then
                                            Me._dragDropCellInfo.TopRowIndexToDrop = -1
                                            Me._dragDropCellInfo.BottomRowIndexToDrop = -1
                                            Me._dragDropCellInfo.LeftColumnIndexToDrop = -1
                                            Me._dragDropCellInfo.RightColumnIndexToDrop = -1
                                        End If

                                        ' Repaint only when some edge of the target rectangle
                                        ' changed, including a change to the -1 "no target"
                                        ' values.
                                        If Me._dragDropCellInfo.TopRowIndexToDrop <> oldTopRowIndexToDrop OrElse Me._dragDropCellInfo.BottomRowIndexToDrop <> oldBottomRowIndexToDrop OrElse Me._dragDropCellInfo.LeftColumnIndexToDrop <> oldLeftColumnIndexToDrop OrElse Me._dragDropCellInfo.RightColumnIndexToDrop <> oldRightColumnIndexToDrop Then
                                            Refresh()
                                        End If
                                    End Try
                                Else
                                    ' A column drag hovering over data cells is refused, and any
                                    ' column drop marker is cleared.
                                    e.Effect = DragDropEffects.None
                                    If Me._dragDropColInfo.ColumnIndexToDrop <> -1 Then
                                        Me._dragDropColInfo.ColumnIndexToDrop = -1
                                        Refresh()
                                    End If
                                    Exit Sub
                                End If
                            Else
                                ' A row drag hovering over data cells is refused, and any row drop
                                ' marker is cleared.
                                e.Effect = DragDropEffects.None
                                If Me._dragDropRowInfo.RowIndexToDrop <> -1 Then
                                    Me._dragDropRowInfo.RowIndexToDrop = -1
                                    Refresh()
                                End If
                                Exit Sub
                            End If
                        Else
                            ' Tag drag: the source cell and tag come from where the selection
                            ' started, not from the cell under the pointer.
                            Dim theSelectedCellInfo As GridCell
                            theSelectedCellInfo = Me.GetCell(Me._selectStartInfo)

                            Dim theSelectedTag As Parser.Tag
                            theSelectedTag = theSelectedCellInfo.GetSelectedTag()
                            ' Field-label tags (matched without regard to case) may be dropped
                            ' into another section; every other tag must stay in the section of
                            ' its source cell.
                            Dim BizPresTag As Boolean = theSelectedTag.Name.ToUpperInvariant().Contains("GEN:FIELDLABEL".ToUpperInvariant())

                            ' Cannot drag and drop outside the original cell 
                            If BizPresTag = False Then
                                If GetCellSection(Me.GetCell(Me._selectStartInfo)) <> GetCellSection(pc) Then
                                    Me.GetCell(Me._selectStartInfo)

                                    e.Effect = DragDropEffects.None
                                    Exit Sub
                                End If
                            End If
                            ' A negative insert index means the pointer is outside any insert
                            ' position in the cell.
                            Dim newIndex As Integer = Me.GetInsertIndex(ht, gridPos)
                            Dim IsValid As Boolean = True

                            ' Check runout
                            If newIndex < 0 Then
                                IsValid = False
                            Else
                                ' Check drop off in the same place
                                Dim oldIndex As Integer = -1
                                ' Looks for the dragged tag among the hovered cell's controls; if
                                ' several entries match, the last one wins. If the tag is not in
                                ' this cell, oldIndex stays -1 and only the insert-index check
                                ' applies.
                                Dim ctrls() As String = pc.FormattedValueArray()

                                For counter As Integer = 0 To ctrls.Length - 1
                                    If ctrls(counter) = Me._draggedGenTagName Then
                                        oldIndex = counter
                                    End If
                                Next

                                ' Inserting at the tag's own index or just after it leaves the
                                ' order unchanged: with controls [A, B, C] and B dragged (oldIndex
                                ' 1), insert index 1 or 2 is refused, while 0 or 3 is allowed.
                                If oldIndex >= 0 Then
                                    If oldIndex = newIndex Then
                                        IsValid = False
                                    End If
                                    If oldIndex + 1 = newIndex Then
                                        IsValid = False
                                    End If
                                    ' Also refused when the control just before the insert point
                                    ' is selected.
                                    If newIndex > 0 AndAlso newIndex - 1 < ctrls.Length AndAlso pc.IsSelectedCtrl(newIndex - 1) Then
                                        IsValid = False
                                    End If
                                End If
                            End If
                            If IsValid Then
                                e.Effect = DragDropEffects.Move
                            Else
                                e.Effect = DragDropEffects.None
                            End If
                        End If
                    End If
                End If
            End If
        Else
            ' Column index valid but row index not: a column drag over the header area. The old
            ' target is saved so the Finally block repaints only when it changes.
            If ht.ColumnIndex >= 0 AndAlso Me._dragDropColInfo IsNot Nothing Then
                ' Drag column drop hitting row header
                Dim oldColumnIndexToDrop As Integer = Me._dragDropColInfo.ColumnIndexToDrop
                Try
                    Me._dragDropColInfo.ColumnIndexToDrop = -1

                    If Me.IsAllSectionEmpty() = True Then
                        e.Effect = DragDropEffects.None
                        Exit Sub
                    End If

                    Dim selectedColumns As ArrayList = Me.GetSelectedColumns()
                    If selectedColumns.Count = 0 Then
                        e.Effect = DragDropEffects.None
                        Exit Sub
                    End If
                    Dim firstSelectedColumn As GridColumn = CType(selectedColumns.Item(0), GridColumn)
                    Dim lastSelectedColumn As GridColumn = CType(selectedColumns.Item(selectedColumns.Count - 1), GridColumn)

                    ' Cleared again so every early exit below leaves no drop marker.
                    Me._dragDropColInfo.ColumnIndexToDrop = -1

                    ' The selected block cannot move if its outer edge cells are merged with
                    ' columns outside the selection.
                    If firstSelectedColumn.HasCellMergeToLeft() = True OrElse lastSelectedColumn.HasCellMergeToRight() = True Then
                        e.Effect = DragDropEffects.None
                        Exit Sub
                    End If

                    ' colIndex is an insertion gap between columns colIndex - 1 and colIndex;
                    ' either neighbour may be Nothing at the grid ends.
                    Dim colIndex As Integer = Me.GetColumnInsertIndexUnderMouse(ht, gridPos)

                    Dim columnLeft As GridColumn = Me.GetColumn(colIndex - 1)
                    Dim columnRight As GridColumn = Me.GetColumn(colIndex)

                    ' Disable runout
                    '              |drop|--- 
                    ' |selected|--- 
                    ' ---|selected|
                    '          ---|drop|
                    If (columnLeft IsNot Nothing AndAlso columnLeft.HasCellMergeToRight() = True) OrElse (columnRight IsNot Nothing AndAlso columnRight.HasCellMergeToLeft() = True) Then
                        e.Effect = DragDropEffects.None
                        Exit Sub
                    End If

                    ' Disable selected column with column group
                    If (columnLeft IsNot Nothing AndAlso columnLeft.Selected) OrElse (columnRight IsNot Nothing AndAlso columnRight.Selected) Then
                        e.Effect = DragDropEffects.None
                        Exit Sub
                    End If

                    e.Effect = DragDropEffects.Move

                    ' Stored only after every check passes; painting uses this gap index to draw
                    ' the column drop marker.
                    Me._dragDropColInfo.ColumnIndexToDrop = colIndex
                Catch
                Finally
                    If oldColumnIndexToDrop <> Me._dragDropColInfo.ColumnIndexToDrop Then
                        Refresh()
                    End If
                End Try
            ElseIf ht.RowIndex >= 0 Then
                ' Drag row drop hitting column header
                Dim oldRowIndexToDrop As Integer = Me._dragDropRowInfo.RowIndexToDrop
                Try
                    Dim selectedRows As ArrayList = Me.GetSelectedRows()
                    Me._dragDropRowInfo.RowIndexToDrop = -1
                    If selectedRows.Count = 0 Then
                        e.Effect = DragDropEffects.None
                        Exit Sub
                    End If

                    Dim firstSelectedRow As GridRow = CType(selectedRows.Item(0), GridRow)
                    Dim lastSelectedRow As GridRow = CType(selectedRows.Item(selectedRows.Count - 1), GridRow)

                    If firstSelectedRow.HasCellMergeToTop() = True OrElse lastSelectedRow.HasCellMergeToBottom() = True Then
                        e.Effect = DragDropEffects.None
                        Exit Sub
                    End If

                    ' rowIndex is the gap between rows rowIndex - 1 (rowTop) and rowIndex
                    ' (rowBottom).
                    Dim rowIndex As Integer = Me.GetRowInsertIndexUnderMouse(ht, gridPos)

                    Dim rowTop As GridRow = Me.GetRow(rowIndex - 1)
                    Dim rowBottom As GridRow = Me.GetRow(rowIndex)

                    ' Disable runout
                    '              |drop|--- 
                    ' |selected|--- 
                    ' ---|selected|
                    '          ---|drop|
                    If (rowTop IsNot Nothing AndAlso rowTop.HasCellMergeToBottom() = True) OrElse (rowBottom IsNot Nothing AndAlso rowBottom.HasCellMergeToTop() = True) Then
                        e.Effect = DragDropEffects.None
                        Exit Sub
                    End If

                    ' Disable selected rows with row group
                    If (rowTop IsNot Nothing AndAlso rowTop.Selected) OrElse (rowBottom IsNot Nothing AndAlso rowBottom.Selected) Then
                        e.Effect = DragDropEffects.None
                        Exit Sub
                    End If

                    Dim hitsSectionHeader As Boolean = False
                    ' Case 1: drop to last row
                    If rowTop Is Nothing AndAlso CType(rowBottom.Cells.Item(0), GridCell).IsSectionHeader Then
                        hitsSectionHeader = True
                    ElseIf rowTop IsNot Nothing AndAlso rowTop.Index > lastSelectedRow.Index Then
                        ' Case 2: drop down
                        hitsSectionHeader = Me.HasSectionHeader(lastSelectedRow.Index, rowTop.Index - lastSelectedRow.Index + 1)
                    Else
                        ' Case 3: drop up
                        hitsSectionHeader = Me.HasSectionHeader(rowBottom.Index, firstSelectedRow.Index - rowBottom.Index)
                    End If

                    ' Disable hit section header
                    If hitsSectionHeader Then
                        e.Effect = DragDropEffects.None
                        Exit Sub
                    End If

                    ' Set only after every check passes, for the row drop marker.
                    Me._dragDropRowInfo.RowIndexToDrop = rowIndex

                    e.Effect = DragDropEffects.Move
                Catch
                Finally
                    If oldRowIndexToDrop <> Me._dragDropRowInfo.RowIndexToDrop Then
                        Refresh()
                    End If
                End Try
            Else
                ' Neither index is valid, e.g. the top-left header corner, so nothing can be
                ' dropped there.
                e.Effect = DragDropEffects.None
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ends a drag that leaves the grid: resetting the anchor to the empty point turns auto-scroll
    ''' off, clearing the drag infos removes every drop target, and the refresh erases the markers.
    ''' </summary>
    Protected Overrides Sub OnDragLeave(ByVal e As EventArgs)
        DisplayDebugMessage("OnDragLeave is called")
        MyBase.OnDragLeave(e)
        Me._autoScrollPoint = Nothing

        Me._dragDropColInfo = Nothing
        Me._dragDropRowInfo = Nothing
        Me._dragDropCellInfo = Nothing

        Refresh()
    End Sub

    ''' <summary>
    ''' Sends the drop to a handler based on where it lands, then reports layout and tag changes;
    ''' the Finally block always clears drag state and repaints, including after the early proforma
    ''' exit.
    ''' </summary>
    Protected Overrides Sub OnDragDrop(ByVal e As DragEventArgs)
        Try
            ' For proforma pages, any drop only asks for the page to be recreated, and no layout
            ' change is made here.
            If Utils.IsProforma(Me) Then
                ' Do not worry about what is dropped or dragged.  Just report that the page needs to be recreated.
                RaiseSendCommand(New DataGridCommand(CommandType.PromptRecreatePage, Nothing))
                Exit Sub
            End If
            DisplayDebugMessage("OnDragDrop is called")
            MyBase.OnDragDrop(e)
            Me._autoScrollPoint = Nothing

            ' Point is relative to the screen...convert it to relative to the DataGrid
            Dim clientPoint As Point = PointToClient(New Point(e.X, e.Y))
            Dim ht As DataGridView.HitTestInfo = Me.HitTest(clientPoint.X, clientPoint.Y)

            Dim success As Boolean = False
            ' Cell hits go to DropInCells with the point and event data; row or column header hits
            ' go to their own handlers, which work from the stored drag state. Any other spot
            ' leaves success False.
            If ht.RowIndex >= 0 AndAlso ht.ColumnIndex >= 0 Then
                success = DropInCells(ht, clientPoint, e)
            ElseIf ht.RowIndex >= 0 Then
                success = DropInRowHeaders()
            ElseIf ht.ColumnIndex >= 0 Then
                success = DropInColumnHeaders()
            End If

            If success Then
                RaiseEvent LayoutChanged(New LayoutChangedArgs(Me.GetDataLayout(False, False, False), Me.CurrentCell, Me.FirstDisplayedCell))
            End If

            ' After a successful drop into a cell, the cell's selected tag is passed on so the
            ' file's contents are updated.
            If success AndAlso Not IsNothing(ht) AndAlso ht.RowIndex >= 0 AndAlso ht.ColumnIndex >= 0 Then
                Dim theCell As GridCell = GetCell(ht)
                Dim theSelectedTag As Parser.Tag
                theSelectedTag = theCell.GetSelectedTag
                If Not IsNothing(theSelectedTag) Then
                    'Calling this function here so that the file gets checked out and saves updated contents with changes
                    RaiseUpdateCBFEventIfNecessary(theSelectedTag, theCell.Row)
                End If
            End If

            ' Runs whether or not the drop succeeded, so the current-tag state matches the grid
            ' after every drop attempt.
            RaiseCurrentTagChangedIfNecessary(False)
        Catch ex As Exception

        Finally
            ' Clears all three drag infos so that the next OnDragOver starts with no drag kind
            ' set.
            Me._dragDropCellInfo = Nothing
            Me._dragDropRowInfo = Nothing
            Me._dragDropColInfo = Nothing
            Refresh()
        End Try
    End Sub

#End Region

End Class
