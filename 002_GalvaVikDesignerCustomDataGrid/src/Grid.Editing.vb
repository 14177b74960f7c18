' Adds keyboard navigation, double-click handling, scroll tracking, edit-menu state queries,
' clipboard operations and cell merge, unmerge and move operations to the Grid, a DataGridView
' subclass. Most clipboard work and menu-state answers are delegated: the grid raises SendCommand
' with a DataGridCommand, and the handlers act on the grid or put an answer in ReturnObj. Merging
' is held in SpannedBy: every cell points to the owner cell of its block, and only the owner's
' RowSpan and CellSpan give the block's size. After a structural edit the grid raises
' LayoutChanged with a fresh GetDataLayout snapshot, refreshes, and then calls
' RaiseCurrentTagChangedIfNecessary. Ids and tags that leave the grid are reported through
' RemoveFromGrid.
Imports System.Windows.Forms
Imports System.drawing
Imports System.ComponentModel

Imports Microsoft.Win32

Imports Actipro.SyntaxEditor
Imports GalvaVik.Designer
Imports System.Web.UI
Imports GalvaVik.CSharpUtilities
Imports GalvaVik.CSharpUtilities.MenuManagers

Imports System.Collections.Generic

Partial Public Class Grid
    Inherits System.Windows.Forms.DataGridView
    Implements ISupportsEdit

#Region "Public functions from interface"

    ''' <summary>
    ''' Moves the selection by key in one of three modes, chosen by what is selected when the key
    ''' arrives: cells first, then whole rows, then whole columns. Only the first non-empty mode is
    ''' handled. The base OnKeyDown is not called, so DataGridView's built-in key navigation does
    ''' not run and all movement comes from the branches below.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' BeginInit and SuspendLayout are paired with ResumeLayout and EndInit at the end of the
        ' method, so rows and columns appended mid-navigation and the selection changes are laid
        ' out once.
        CType(Me, ISupportInitialize).BeginInit()
        SuspendLayout()

        ' The three selections are read once, before any row or column is inserted, so the mode
        ' choice is not affected by the changes below.
        Dim cells As ArrayList = GetSelectedCells()
        Dim rowList As ArrayList = GetSelectedRows()
        Dim colTags As ArrayList = GetSelectedColumns()

        If (cells.Count > 0) Then
            Dim selCell As GridCell = Nothing
            ' Up or Shift+Enter scans upward in the column of the upper-left selected cell,
            ' skipping section-header rows. For example, with the edge at row 5 and a header at
            ' row 4, cellIdx becomes 2 and row 3 is taken. When GetCell returns Nothing the scan
            ' stops and the selection does not move.
            If e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Enter AndAlso IsShiftKeyDown) Then
                Dim cellIdx As Integer = 1
                Dim edgeCell As GridCell = GetUpperLeftSelectedCell()
                Dim cell As GridCell = Nothing
                Do
                    cell = GetCell(edgeCell.RowIndex - cellIdx, edgeCell.ColumnIndex)
                    If cell Is Nothing Then
                        Exit Do
                    ElseIf cell.IsSectionHeader Then
                        cellIdx += 1
                        Continue Do
                    Else
                        ' Taking SpannedBy means that landing anywhere inside a merged block
                        ' selects the block's owner cell.
                        selCell = cell.SpannedBy
                        Exit Do
                    End If
                Loop
            ElseIf e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Enter Then
                Dim cellIdx As Integer = 1
                Dim edgeCell As GridCell = GetLowerLeftSelectedCell()
                ' On the last row, one row is appended first, so Down or Enter at the bottom edge
                ' grows the grid instead of stopping.
                If edgeCell.RowIndex = RowCount - 1 Then
                    InsertRowBelow(RowCount, 1)
                End If
                Dim cell As GridCell = Nothing
                Do
                    cell = GetCell(edgeCell.RowIndex + cellIdx, edgeCell.ColumnIndex)
                    If cell Is Nothing Then
                        Exit Do
                    ElseIf cell.IsSectionHeader Then
                        cellIdx += 1
                        Continue Do
                    Else
                        selCell = cell.SpannedBy
                        Exit Do
                    End If
                Loop
            ElseIf e.KeyCode = Keys.Left OrElse (e.KeyCode = Keys.Tab AndAlso IsShiftKeyDown) Then
                Dim edgeCell As GridCell = GetUpperLeftSelectedCell()
                Dim targetCell As GridCell = GetCell(edgeCell.RowIndex, edgeCell.ColumnIndex - 1)
                If targetCell IsNot Nothing AndAlso Not targetCell.IsSectionHeader Then
                    selCell = targetCell.SpannedBy
                End If
            ElseIf e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Tab Then
                Dim edgeCell As GridCell = GetUpperRightSelectedCell()
                Dim addedAColumn As Boolean = False

                ' Right or Tab from the last column appends a column first, and the flag records
                ' this so the view can be scrolled to the new column afterwards.
                If edgeCell.ColumnIndex = ColumnCount - 1 Then
                    InsertColRight(ColumnCount, 1)
                    addedAColumn = True
                End If

                Dim targetCell As GridCell = GetCell(edgeCell.RowIndex, edgeCell.ColumnIndex + 1)
                If targetCell IsNot Nothing AndAlso Not targetCell.IsSectionHeader Then
                    selCell = targetCell.SpannedBy
                End If

                ' Setting FirstDisplayedScrollingColumnIndex can throw in some DataGridView
                ' states. The empty Catch lets the key press still finish with its selection
                ' change.
                Try
                    If addedAColumn Then
                        FirstDisplayedScrollingColumnIndex = ColumnCount - 1
                    End If
                Catch
                End Try
            ElseIf e.KeyCode = Keys.End AndAlso IsCtrlKeyDown() Then
                ' Ctrl+End targets the bottom-right data cell. If either GetLastRowWithData or
                ' GetLastColumnWithData returns Nothing, the selection stays where it is.
                Dim row As GridRow = GetLastRowWithData()
                Dim col As GridColumn = GetLastColumnWithData()
                If row IsNot Nothing AndAlso col IsNot Nothing Then
                    selCell = GetCell(row.Index, col.Index).SpannedBy
                End If
            ElseIf e.KeyCode = Keys.End Then
                ' End keeps the row of the first selected cell and jumps to the last column that
                ' has data.
                Dim col As GridColumn = GetLastColumnWithData()
                Dim firstSelCell As GridCell = GetFirstSelectedCell()

                If firstSelCell IsNot Nothing AndAlso col IsNot Nothing Then
                    selCell = GetCell(firstSelCell.RowIndex, col.Index).SpannedBy
                End If
            ElseIf e.KeyCode = Keys.Home AndAlso IsCtrlKeyDown() Then
                selCell = GetFirstNonHeaderCell()
            ElseIf e.KeyCode = Keys.Home Then
                Dim firstSelCell As GridCell = GetFirstSelectedCell()
                ' Home goes to column 0 of the first selected cell's row; this branch uses that
                ' cell directly rather than its SpannedBy owner.
                selCell = GetCell(firstSelCell.RowIndex, 0)
            ElseIf e.KeyCode = Keys.Oemplus OrElse e.KeyCode = Keys.Add Then
                ' The plus key asks SendCommand handlers to insert an attribute on the selected
                ' tag. selCell stays Nothing, so the selection does not change.
                Dim tag As Parser.Tag = GetSelectedTag()
                Dim selectArg As New DataGridCommand(CommandType.InsertAttribute, New Object() {tag})
                RaiseEvent SendCommand(selectArg)
            ElseIf e.KeyCode = Keys.OemMinus OrElse e.KeyCode = Keys.Subtract Then
                Dim tag As Parser.Tag = GetSelectedTag()
                ' The minus key sends ZoomOut without arguments, and the selection does not move.
                Dim selectArg As New DataGridCommand(CommandType.ZoomOut)
                RaiseEvent SendCommand(selectArg)
            End If

            ' The target is selected as a 1×1 region and made current. _selectStartInfo stores a
            ' hit test at the top-left of its display rectangle as the new selection start.
            If selCell IsNot Nothing Then
                SetSpannedCellSelected(selCell.ColumnIndex, selCell.RowIndex, 1, 1)
                CurrentCell = selCell
                Me._selectStartInfo = Me.HitTest(GetCellDisplayRectangle(selCell.ColumnIndex, selCell.RowIndex, True).X, GetCellDisplayRectangle(selCell.ColumnIndex, selCell.RowIndex, True).Y)
            End If
        ElseIf rowList.Count > 0 Then
            Dim selRow As GridRow = Nothing
            ' In row mode, Up walks AboveRow past section-header rows. If it reaches the top with
            ' nothing found, the row selection is left unchanged.
            If e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Enter AndAlso IsShiftKeyDown) Then
                Dim edgeRow As GridRow = GetSelectedTopRow()
                selRow = edgeRow.AboveRow
                While selRow IsNot Nothing AndAlso selRow.IsSectionHeader
                    selRow = selRow.AboveRow
                End While
                If selRow IsNot Nothing Then
                    SetRowSelected(selRow.Index, 1)
                End If
            ElseIf e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Enter Then
                ' Down walks BelowRow past headers. If it runs off the bottom, a row is appended
                ' and the new last row is selected, so in row mode Down always selects a row.
                Dim edgeRow As GridRow = GetSelectedBottomRow()
                selRow = edgeRow.BelowRow
                While selRow IsNot Nothing AndAlso selRow.IsSectionHeader
                    selRow = selRow.BelowRow
                End While
                If selRow Is Nothing Then
                    InsertRowBelow(RowCount, 1)
                    selRow = GetRow(RowCount - 1)
                End If
                SetRowSelected(selRow.Index, 1)
            ElseIf e.KeyCode = Keys.Right Then
                ' Right in row mode switches to cell mode. It selects the whole block owning the
                ' first cell of the top selected row, using the block's own spans. selRow stays
                ' Nothing, so the scrolling step below is skipped.
                Dim edgeRow As GridRow = GetSelectedTopRow()
                Dim selCell As GridCell = CType(edgeRow.GetCells()(0), GridCell).SpannedBy
                SetSpannedCellSelected(selCell.ColumnIndex, selCell.RowIndex, selCell.CellSpan, selCell.RowSpan)
                CurrentCell = selCell
                Me._selectStartInfo = Me.HitTest(GetCellDisplayRectangle(selCell.ColumnIndex, selCell.RowIndex, True).X, GetCellDisplayRectangle(selCell.ColumnIndex, selCell.RowIndex, True).Y)
            End If
            If selRow IsNot Nothing Then
                ' The selection start is anchored on the row header (column -1). The view then
                ' scrolls one row at a time toward the row until it is displayed. For example,
                ' with row 40 and first displayed row 10, it steps 11, 12, and so on. Exceptions
                ' from the scroll setter end the loop silently.
                Me._selectStartInfo = Me.HitTest(GetCellDisplayRectangle(-1, selRow.Index, True).X, GetCellDisplayRectangle(-1, selRow.Index, True).Y)
                Try
                    While Not selRow.Displayed
                        If FirstDisplayedScrollingRowIndex > selRow.Index Then
                            FirstDisplayedScrollingRowIndex -= 1
                        Else
                            FirstDisplayedScrollingRowIndex += 1
                        End If
                    End While
                Catch ex As Exception
                End Try

            End If
        ElseIf colTags.Count > 0 Then
            Dim selCol As GridColumn = Nothing
            ' Column mode has no header skipping: Left stops at the first column, and Right or Tab
            ' at the last column appends one and selects it.
            If e.KeyCode = Keys.Left OrElse (e.KeyCode = Keys.Tab AndAlso IsShiftKeyDown()) Then
                Dim edgeColumn As GridColumn = GetSelectedLeftColumn()
                selCol = edgeColumn.LeftColumn
                If selCol IsNot Nothing Then
                    SetColumnSelected(selCol.Index(), 1)
                End If
            ElseIf e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Tab Then
                Dim edgeColumn As GridColumn = GetSelectedRightColumn()
                selCol = edgeColumn.RightColumn
                If selCol Is Nothing Then
                    InsertColRight(ColumnCount, 1)
                    selCol = GetColumn(ColumnCount - 1)
                End If
                SetColumnSelected(selCol.Index, 1)
            ElseIf e.KeyCode = Keys.Down Then
                ' Down from column mode starts at the top cell of the leftmost selected column and
                ' follows BelowCell owners past section headers. If the bottom is reached while
                ' still on a header, nothing is selected.
                Dim edgeColumn As GridColumn = GetSelectedLeftColumn()
                Dim selCell As GridCell = CType(edgeColumn.GetCells()(0), GridCell).SpannedBy
                While selCell IsNot Nothing AndAlso selCell.IsSectionHeader
                    If selCell.BelowCell Is Nothing Then
                        Exit While
                    Else
                        selCell = selCell.BelowCell.SpannedBy
                    End If
                End While
                If selCell IsNot Nothing AndAlso Not selCell.IsSectionHeader() Then
                    SetSpannedCellSelected(selCell.ColumnIndex, selCell.RowIndex, selCell.CellSpan, selCell.RowSpan)
                    CurrentCell = selCell
                    Me._selectStartInfo = Me.HitTest(GetCellDisplayRectangle(selCell.ColumnIndex, selCell.RowIndex, True).X, GetCellDisplayRectangle(selCell.ColumnIndex, selCell.RowIndex, True).Y)
                End If
            End If
            If selCol IsNot Nothing Then
                ' The anchor uses the column header (row -1). Scrolling then steps one column at a
                ' time toward the selected column until it is displayed, the same as for rows
                ' above.
                Me._selectStartInfo = Me.HitTest(GetCellDisplayRectangle(selCol.Index, -1, True).X, GetCellDisplayRectangle(selCol.Index, -1, True).Y)
                Try
                    If Not selCol.Displayed Then
                        While Not selCol.Displayed
                            If FirstDisplayedScrollingColumnIndex > selCol.Index Then
                                FirstDisplayedScrollingColumnIndex -= 1
                            Else
                                FirstDisplayedScrollingColumnIndex += 1
                            End If
                        End While
                    End If
                Catch ex As Exception
                End Try
            End If
        End If


        ' The two closing calls run in reverse order of the opening ones; the repaint and the tag
        ' notification happen after layout resumes.
        ResumeLayout()
        CType(Me, ISupportInitialize).EndInit()
        Me.Refresh()
        RaiseCurrentTagChangedIfNecessary(False)
    End Sub

    ''' <summary>
    ''' Reacts only to double-clicks on data cells, because HitTest gives -1 for header rows and
    ''' columns. Handlers first receive the tag (possibly Nothing). Then no tag opens the toolbox, a
    ''' non-PANEL tag opens properties, and a PANEL tag opens neither.
    ''' </summary>
    Protected Overrides Sub OnMouseDoubleClick(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)
        Dim hti As HitTestInfo = HitTest(e.X, e.Y)
        If hti.RowIndex <> -1 AndAlso hti.ColumnIndex <> -1 Then
            Dim tag As Parser.Tag = GetDoubleClickProcessTag()
            Dim selectArg As New DataGridCommand(CommandType.ShowDoubleClickProcessTag, New Object() {tag})
            RaiseEvent SendCommand(selectArg)
            If tag Is Nothing Then
                ShowHideToolBox(CommandType.ShowHideToolBox)
                Return
            ElseIf tag.LocalName <> "PANEL" Then
                ShowHideToolBox(CommandType.ShowHideProperties)
            End If
        End If
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        MyBase.OnLostFocus(e)
    End Sub


#End Region


#Region "Scroll event; used for remembering scroll position and possibly changing selected cells"

    ''' <summary>
    ''' Holds the last NewValue seen by OnScroll, for both horizontal and vertical scrolls, since
    ''' the orientation is not checked.
    ''' </summary>
    Private _scrollPosition As Integer

    ReadOnly Property ScrollPosition() As Integer
        Get
            Return _scrollPosition
        End Get
    End Property

    Protected Overrides Sub OnScroll(ByVal e As System.Windows.Forms.ScrollEventArgs)
        _scrollPosition = e.NewValue

        MyBase.OnScroll(e)
    End Sub

#End Region

#Region "Accessors to check for menu and toolbar enable/disable states"
    ''' <summary>
    ''' The answer comes from SendCommand handlers through ReturnObj. If no handler sets it,
    ''' Convert.ToBoolean(Nothing) gives False. CanCut and CanCopy send the same CanCopyOrCut query.
    ''' </summary>
    ReadOnly Property CanCut() As Boolean Implements GalvaVik.CSharpUtilities.MenuManagers.ISupportsEdit.CanCut
        Get
            Dim selectArg As New DataGridCommand(CommandType.CanCopyOrCut, New Object() {Me})
            RaiseEvent SendCommand(selectArg)
            Return Convert.ToBoolean(selectArg.ReturnObj)
        End Get
    End Property

    ReadOnly Property CanCopy() As Boolean Implements GalvaVik.CSharpUtilities.MenuManagers.ISupportsEdit.CanCopy
        Get
            Dim selectArg As New DataGridCommand(CommandType.CanCopyOrCut, New Object() {Me})
            RaiseEvent SendCommand(selectArg)
            Return Convert.ToBoolean(selectArg.ReturnObj)
        End Get
    End Property

    ReadOnly Property CanPaste() As Boolean Implements GalvaVik.CSharpUtilities.MenuManagers.ISupportsEdit.CanPaste
        Get
            ' Paste availability is decided by the handlers, with the same False default when
            ' ReturnObj stays Nothing.
            Dim selectArg As New DataGridCommand(CommandType.CanPaste, New Object() {Me})
            RaiseEvent SendCommand(selectArg)
            Return Convert.ToBoolean(selectArg.ReturnObj)
        End Get
    End Property

    ReadOnly Property CanDelete() As Boolean Implements GalvaVik.CSharpUtilities.MenuManagers.ISupportsEdit.CanDelete
        Get
            ' Delete is offered only when IsEntireColumnsOrRowSelected is true and at least one
            ' cell in the selected region has a non-empty StringValue.
            If IsEntireColumnsOrRowSelected() = False Then
                Return False
            End If
            Dim cells As ArrayList = GetCellsInSelectedRegion()
            For Each cell As GridCell In cells
                If cell.StringValue <> "" Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Undo, redo, select-all and properties are reported as unavailable and hidden, matching the
    ''' empty Undo and Redo methods below.
    ''' </summary>
    ReadOnly Property CanUndo() As Boolean Implements GalvaVik.CSharpUtilities.MenuManagers.ISupportsEdit.CanUndo
        Get
            Return False
        End Get
    End Property

    ReadOnly Property CanRedo() As Boolean Implements GalvaVik.CSharpUtilities.MenuManagers.ISupportsEdit.CanRedo
        Get
            Return False
        End Get
    End Property

    ReadOnly Property CanSelectAll() As Boolean Implements GalvaVik.CSharpUtilities.MenuManagers.ISupportsEdit.CanSelectAll
        Get
            Return False
        End Get
    End Property

    ReadOnly Property CanShowProperties() As Boolean Implements GalvaVik.CSharpUtilities.MenuManagers.ISupportsEdit.CanShowProperties
        Get
            Return False
        End Get
    End Property

    ReadOnly Property RedoVisible() As Boolean Implements GalvaVik.CSharpUtilities.MenuManagers.ISupportsEdit.RedoVisible
        Get
            Return False
        End Get
    End Property

    ReadOnly Property UndoVisible() As Boolean Implements GalvaVik.CSharpUtilities.MenuManagers.ISupportsEdit.UndoVisible
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property DragDropColumnInfo() As DragDropColumnInfo
        Get
            Return _dragDropColInfo
        End Get
    End Property

    Public ReadOnly Property DragDropRowInfo() As DragDropRowInfo
        Get
            Return _dragDropRowInfo
        End Get
    End Property

    Public ReadOnly Property DragDropCellInfo() As DragDropCellInfo
        Get
            Return _dragDropCellInfo
        End Get
    End Property

    ''' <summary>
    ''' True when every selected cell has the first listed cell as its SpannedBy, so a fully
    ''' selected merged block counts as one cell. For example, a 2×2 block whose owner is listed
    ''' first gives four cells all pointing to it, so the result is True. An empty selection gives
    ''' False.
    ''' </summary>
    ReadOnly Property IsOnlyOneCellSelected() As Boolean
        Get
            Dim selectedCells As ArrayList = GetSelectedCells()
            Dim retVal As Boolean = True

            If selectedCells.Count = 0 Then
                retVal = False
            Else
                Dim fc As GridCell = CType(selectedCells(0), GridCell)
                For Each cell As GridCell In selectedCells
                    If cell.SpannedBy IsNot fc Then
                        retVal = False
                    End If
                Next
            End If
            Return retVal
        End Get
    End Property

#End Region

#Region "Public functions from interface"

    ''' <summary>
    ''' Copying is done by the SendCommand handlers, which receive the grid itself and read its
    ''' selection. The grid only repaints afterwards.
    ''' </summary>
    Public Sub Copy() Implements GalvaVik.CSharpUtilities.MenuManagers.ISupportsEdit.Copy
        ' store the stuff in the clipboard
        Dim selectArg As DataGridCommand

        Dim selectedTag As Parser.Tag = GetSelectedTag()

        Dim selectedCells As ArrayList = GetSelectedCells()
        Dim selectedRows As ArrayList = GetSelectedRows()
        Dim selectedColumns As ArrayList = GetSelectedColumns()
        selectArg = New DataGridCommand(CommandType.Copy, New Object() {Me})
        RaiseEvent SendCommand(selectArg)

        Me.Refresh()
    End Sub

    Public Sub Cut() Implements GalvaVik.CSharpUtilities.MenuManagers.ISupportsEdit.Cut
        Dim selectArg As DataGridCommand, cellArgs As LayoutChangedArgs

        ' Cut copies through the handlers first, then removes the selection. If that leaves no
        ' rows or no columns, the prototype layout from _layoutMgr is reloaded so the grid is
        ' never left empty.
        selectArg = New DataGridCommand(CommandType.Copy, New Object() {Me})
        RaiseEvent SendCommand(selectArg)
        RemoveFromSelection(True)
        If Me.RowCount = 0 OrElse Me.ColumnCount = 0 Then
            LoadLayout(_layoutMgr.GetPrototype(), True)
        End If
        cellArgs = New LayoutChangedArgs(Me.GetDataLayout(False, False, False), CurrentCell, FirstDisplayedCell)
        RaiseEvent LayoutChanged(cellArgs)

        Me.Refresh()
        RaiseCurrentTagChangedIfNecessary(True)

    End Sub


    Public Sub Paste() Implements GalvaVik.CSharpUtilities.MenuManagers.ISupportsEdit.Paste
        Dim selectArg As DataGridCommand, cellArgs As LayoutChangedArgs
        ' Handlers paste into the grid passed to them. The layout snapshot is taken only after
        ' they return, so LayoutChanged reflects the pasted content.
        selectArg = New DataGridCommand(CommandType.Paste, New Object() {Me})
        RaiseEvent SendCommand(selectArg)

        cellArgs = New LayoutChangedArgs(Me.GetDataLayout(False, False, False), CurrentCell, FirstDisplayedCell)
        RaiseEvent LayoutChanged(cellArgs)
        Me.Refresh()

        Me.Refresh()
        RaiseCurrentTagChangedIfNecessary(True)
    End Sub

    Public Sub Delete() Implements GalvaVik.CSharpUtilities.MenuManagers.ISupportsEdit.Delete
        ' Proforma grids are not edited in place; handlers are asked to prompt for recreating the
        ' page, and nothing is removed.
        If Utils.IsProforma(Me) Then
            RaiseSendCommand(New DataGridCommand(CommandType.PromptRecreatePage, Nothing))
            Return
        End If
        RemoveFromSelection(False)
        Dim cellArgs As LayoutChangedArgs
        cellArgs = New LayoutChangedArgs(Me.GetDataLayout(False, False, False), CurrentCell, FirstDisplayedCell)
        RaiseEvent LayoutChanged(cellArgs)
        Me.Refresh()
        RaiseCurrentTagChangedIfNecessary(True)
    End Sub

    Public Sub Redo() Implements GalvaVik.CSharpUtilities.MenuManagers.ISupportsEdit.Redo

    End Sub

    Public Sub Undo() Implements GalvaVik.CSharpUtilities.MenuManagers.ISupportsEdit.Undo

    End Sub
#End Region

#Region "Public functions: useful methods for other classes"

    ''' <summary>
    ''' Merges the given cells into one block owned by the first cell in the list, so callers pass
    ''' the top-left cell first and a non-empty list. The block size is the bounding box of the row
    ''' and column indices. For example, cells spanning rows 2–3 and columns 1–3 give RowSpan 2 and
    ''' CellSpan 3.
    ''' </summary>
    Public Sub MergeCells(ByVal cells As ArrayList)
        Dim attributeList As New ArrayList()
        Dim curCell As GridCell
        curCell = CType(CurrentCell, GridCell)
        ' Clearing CurrentCell ends any cell edit, so values and spans can change without an
        ' active editor.
        CurrentCell = Nothing

        Dim mergedValue As String = ""
        Dim leftIdx As Integer = 1000, rightIdx As Integer = -1
        Dim topIdx As Integer = 1000, bottomIdx As Integer = -1
        Dim mergeCell As GridCell = Nothing

        For Each cell As GridCell In cells
            Dim rowIdx As Integer = cell.RowIndex
            Dim colIdx As Integer = cell.ColumnIndex
            If rowIdx < topIdx Then
                topIdx = rowIdx
            End If
            If rowIdx > bottomIdx Then
                bottomIdx = rowIdx
            End If
            If colIdx < leftIdx Then
                leftIdx = colIdx
            End If
            If colIdx > rightIdx Then
                rightIdx = colIdx
            End If

            If mergeCell Is Nothing Then
                mergeCell = cell
            Else
                ' Non-owner cells lose their attributes. Their ids are collected so RemoveFromGrid
                ' can report them; that event is raised with no tag list.
                If AttributeType.HasAttribute(cell.Attributes, "id") Then
                    attributeList.Add(AttributeType.GetAttributeValue(cell.Attributes, "id"))
                End If
                cell.SetAttributes(Nothing, False)
            End If
            Dim bdr As Border = New Border(False)
            ' Each value is appended after a space and CR LF, and trailing whitespace is trimmed
            ' each time, so empty cells add nothing. For example, "A", "", "B" builds " \r\nA
            ' \r\nB", which the final Trim turns into "A \r\nB".
            mergedValue += " " & ControlChars.Cr & ControlChars.Lf & cell.StringValue
            mergedValue = mergedValue.TrimEnd()
            ' Every cell is blanked, the owner included, and the owner receives the joined text
            ' afterwards.
            cell.Value = ""
            cell.SpannedBy = mergeCell
        Next
        RaiseEvent RemoveFromGrid(New RemoveFromGridEventArgs(Nothing, attributeList))

        mergeCell.Value = mergedValue.Trim
        mergeCell.RowSpan = bottomIdx - topIdx + 1
        mergeCell.CellSpan = rightIdx - leftIdx + 1
    End Sub

    Public Sub MergeRows(ByVal rows As ArrayList)
        If rows.Count = 0 Then
            Exit Sub
        End If

        Dim row As GridRow = CType(rows(0), GridRow)
        Dim cell As GridCell
        For Each cell In row.Cells
            ' Merges downward across rows.Count rows from each cell of the first row that owns its
            ' block, keeping the cell's own CellSpan. The rows are assumed to be contiguous from rows(0).
            If cell.IsSectionHeader = False AndAlso cell.SpannedBy Is cell Then
                ' The block is merged downward over rows.Count rows from this cell's position,
                ' keeping its column width.
                Dim cells As ArrayList = GetSpannedCells(cell.ColumnIndex, cell.RowIndex, cell.CellSpan, rows.Count)
                MergeCells(cells)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Merges colCount columns starting at index, once per block. A cell is used only when it is on
    ''' the top row of its block, and the merge keeps that block's RowSpan. For example, a block on
    ''' rows 4–5 is merged at row 4, and row 5 is skipped because its owner is on row 4.
    ''' </summary>
    Public Sub MergeColumns(ByVal index As Integer, ByVal colCount As Integer)
        Dim cell As GridCell
        Dim row As GridRow
        For Each row In Rows
            cell = GetCell(row.Index, index)
            If cell.IsSectionHeader = False AndAlso cell.SpannedBy.RowIndex = cell.RowIndex Then
                Dim cells As ArrayList = GetSpannedCells(cell.ColumnIndex, cell.RowIndex, colCount, cell.SpannedBy.RowSpan)
                MergeCells(cells)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Splits every block that crosses the boundary between colIndex and colIndex + 1. The cell at
    ''' the owner's row in column colIndex + 1 becomes owner of the right part. The Hashtable keeps
    ''' a block from being split again when later rows reach the same owner.
    ''' </summary>
    Public Sub UnmergeWithRight(ByVal colIndex As Integer)
        If colIndex + 1 >= Me.ColumnCount Then
            Exit Sub
        End If

        Dim attributeList As New ArrayList()
        Dim spannedCellsTable As New System.Collections.Hashtable
        Dim row As GridRow
        For Each row In Rows
            Dim cell As GridCell = GetCell(row.Index, colIndex)
            Dim spannedBy As GridCell = cell.SpannedBy
            If Not spannedCellsTable.Contains(spannedBy) Then
                Dim anythingToDo As Boolean = False
                Dim newCell As GridCell = GetCell(spannedBy.RowIndex, colIndex + 1)
                Dim row1 As Integer
                ' Here row1 counts columns across CellSpan and col counts rows across RowSpan. The
                ' GetCell call passes them in row, column order.
                For row1 = 0 To spannedBy.CellSpan - 1
                    Dim col As Integer
                    For col = 0 To spannedBy.RowSpan - 1
                        Dim spanCell As GridCell = GetCell(col + spannedBy.RowIndex, row1 + spannedBy.ColumnIndex)
                        If spanCell.ColumnIndex > colIndex Then
                            spanCell.SpannedBy = newCell
                            anythingToDo = True
                        End If
                    Next
                Next

                If anythingToDo Then
                    ' For example, an owner at column 2 with CellSpan 4 split at colIndex 3 gives
                    ' a new owner at column 4 with CellSpan 4 − 4 + 2 = 2, and the old owner keeps
                    ' 4 − 2 = 2. RowSpan is copied unchanged.
                    newCell.CellSpan = spannedBy.CellSpan - newCell.ColumnIndex + spannedBy.ColumnIndex
                    newCell.RowSpan = spannedBy.RowSpan
                    spannedBy.CellSpan = newCell.ColumnIndex - spannedBy.ColumnIndex
                    spannedCellsTable.Add(spannedBy, "")
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Splits every block that crosses the boundary between rowIndex and rowIndex + 1, iterating
    ''' columns. The cell at rowIndex + 1 in the owner's column becomes owner of the lower part.
    ''' Blocks that do not extend below rowIndex are left as they are.
    ''' </summary>
    Public Sub UnmergeWithBelow(ByVal rowIndex As Integer)
        If rowIndex + 1 >= Me.RowCount Then
            Exit Sub
        End If

        Dim attributeList As New ArrayList()
        Dim spannedCellsTable As New System.Collections.Hashtable
        Dim col As GridColumn
        For Each col In Columns
            Dim cell As GridCell = GetCell(rowIndex, col.Index)
            Dim spannedBy As GridCell = cell.SpannedBy
            If Not spannedCellsTable.Contains(spannedBy) Then
                Dim anythingToDo As Boolean = False
                Dim newCell As GridCell = GetCell(rowIndex + 1, spannedBy.ColumnIndex)
                Dim row1 As Integer
                For row1 = 0 To spannedBy.RowSpan - 1
                    Dim col1 As Integer
                    For col1 = 0 To spannedBy.CellSpan - 1
                        Dim spanCell As GridCell = GetCell(row1 + spannedBy.RowIndex, col1 + spannedBy.ColumnIndex)
                        If spanCell.RowIndex > rowIndex Then
                            spanCell.SpannedBy = newCell
                            anythingToDo = True
                        End If
                    Next
                Next

                If anythingToDo Then
                    ' For example, an owner at row 1 with RowSpan 3 split at rowIndex 2 gives a
                    ' new owner at row 3 with RowSpan 3 − 3 + 1 = 1, and the old owner keeps 3 − 1
                    ' = 2.
                    newCell.RowSpan = spannedBy.RowSpan - newCell.RowIndex + spannedBy.RowIndex
                    newCell.CellSpan = spannedBy.CellSpan
                    spannedBy.RowSpan = newCell.RowIndex - spannedBy.RowIndex
                    spannedCellsTable.Add(spannedBy, "")
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Turns each selected cell in the rectangle into its own 1×1 owner. Unselected cells in the
    ''' rectangle are left untouched.
    ''' </summary>
    Public Sub UnmergeCells(ByVal rowIndex As Integer, ByVal colIndex As Integer, _
    ByVal rowCount As Integer, ByVal colCount As Integer)

        Dim i, j As Integer
        For i = 0 To rowCount - 1
            For j = 0 To colCount - 1
                Dim cell As GridCell = GetCell(rowIndex + i, colIndex + j)
                If cell.Selected Then
                    ' Attributes are read from the old owner before SpannedBy is reset, and the id
                    ' is dropped. Every freed cell, the old owner included, ends up with the
                    ' owner's other attributes and no id.
                    Dim attributes As AttributeType() = AttributeType.Clone(cell.SpannedBy.Attributes)
                    If AttributeType.HasAttribute(attributes, "id") Then
                        attributes = AttributeType.RemoveAttribute(attributes, "id")
                    End If
                    cell.SetAttributes(attributes, True)
                    cell.SpannedBy = cell
                    cell.RowSpan = 1
                    cell.CellSpan = 1
                    cell.ClearSelectedTag()
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Splits at each of the rowCount − 1 inner boundaries. For example, rowIndex 4 and rowCount 3
    ''' call UnmergeWithBelow for 4 and 5, separating rows 4, 5 and 6. A rowCount of 1 or less does
    ''' nothing.
    ''' </summary>
    Public Sub UnmergeRows(ByVal rowIndex As Integer, ByVal rowCount As Integer)
        Dim i As Integer
        For i = 0 To rowCount - 2
            UnmergeWithBelow(i + rowIndex)
        Next
    End Sub

    ''' <summary>
    ''' The column version of UnmergeRows: it splits at each of the colCount − 1 inner boundaries,
    ''' starting at colIndex.
    ''' </summary>
    Public Sub UnmergeColumns(ByVal colIndex As Integer, ByVal colCount As Integer)
        Dim i As Integer
        For i = 0 To colCount - 2
            UnmergeWithRight(i + colIndex)
        Next
    End Sub

    ''' <summary>
    ''' Copies a cutRowCount × cutColCount region cell by cell to the same offsets from toCell.
    ''' GetCellsInRowAndCol supplies one list per row. Source cells are not cleared here.
    ''' </summary>
    Public Sub MoveContentFromCellsToCells(ByVal fromCell As GridCell, _
    ByVal toCell As GridCell, ByVal cutRowCount As Integer, ByVal cutColCount As Integer)
        Dim i, j, tempRowIndex, tempColIndex As Integer
        Dim allCells As ArrayList = GetCellsInRowAndCol(fromCell.RowIndex, fromCell.ColumnIndex, cutRowCount, cutColCount)
        Dim listOfDeletedTags As New ArrayList()
        Dim listOfDeletedIds As New ArrayList()
        Dim removeFromGridEventArgs As RemoveFromGridEventArgs

        Dim cells As GridCell(), toCel As GridCell
        For i = 0 To allCells.Count - 1
            cells = CType(CType(allCells(i), ArrayList).ToArray(GetType(GridCell)), GridCell())
            For j = 0 To cells.Length - 1
                tempRowIndex = i + toCell.RowIndex
                tempColIndex = j + toCell.ColumnIndex
                toCel = GetCell(tempRowIndex, tempColIndex)
                ' Only destination owners are checked, so each overwritten block reports its tags
                ' and id once. Cells with an empty StringValue contribute no tags.
                If toCel.SpannedBy Is toCel Then
                    If toCel.StringValue <> "" Then
                        listOfDeletedTags.AddRange(toCel.GetGenAndASPXTagsInAllDomLevel())
                    End If
                    If AttributeType.HasAttribute(toCel.Attributes, "id") Then
                        listOfDeletedIds.Add(AttributeType.GetAttributeValue(toCel.Attributes, "id"))
                    End If
                End If
                toCel.SetColumnControl(cells(j).GetColumnControl)
                ' The destination keeps the source's offset to its owner. For example, source
                ' (5,2) owned by (4,1) copied to (10,2) is owned by (9,1), so merges keep their
                ' shape.
                toCel.SpannedBy = GetCell(toCel.RowIndex - cells(j).RowIndex + cells(j).SpannedBy.RowIndex, toCel.ColumnIndex - cells(j).ColumnIndex + cells(j).SpannedBy.ColumnIndex)
            Next
        Next
        removeFromGridEventArgs = New RemoveFromGridEventArgs(listOfDeletedTags, listOfDeletedIds)
        ' All overwritten tags and ids are reported in a single RemoveFromGrid event after the
        ' whole region is written.
        RaiseEvent RemoveFromGrid(removeFromGridEventArgs)
    End Sub

    Public Sub CopyRows(ByVal fromRow As Integer, ByVal toRow As Integer, ByVal rowCount As Integer)
        Dim rowIndex As Integer = 0
        Dim cell As GridCell = Me.GetUpperLeftSelectedCell
        Dim row As GridRow = Me.GetSelectedTopRow
        ' Returns without changes when there is neither a selected cell nor a selected row.
        If cell IsNot Nothing Then
            rowIndex = cell.RowIndex
        ElseIf row IsNot Nothing Then
            rowIndex = row.Index
        Else
            Exit Sub
        End If

        ' Content moves across the full width of the grid. Row attributes are then moved
        ' separately, since MoveContentFromCellsToCells handles only cells.
        MoveContentFromCellsToCells(GetCell(fromRow, 0), GetCell(toRow, 0), rowCount, ColumnCount)
        Dim attributeList As New ArrayList()
        Dim destinationRows As ArrayList
        Dim j As Integer
        Dim sourceRows As ArrayList = GetRows(fromRow, rowCount)
        ' All source attributes are cloned and cleared before any destination is written. When the
        ' source and destination ranges overlap, a shared row first loses its old attributes and
        ' then receives the moved ones.
        For Each row In sourceRows
            attributeList.Add(AttributeType.Clone(row.Attributes))
            row.SetAttributes(Nothing, False)
        Next

        destinationRows = GetRows(toRow, rowCount)

        For j = 0 To attributeList.Count - 1
            Dim rw As GridRow = CType(destinationRows(j), GridRow)
            rw.SetAttributes(CType(attributeList(j), AttributeType()), False)
        Next
    End Sub

    Public Sub CopyColumns(ByVal fromCol As Integer, ByVal toCol As Integer, ByVal colCount As Integer)
        Dim colIndex As Integer = 0
        Dim cell As GridCell = Me.GetUpperLeftSelectedCell
        Dim col As GridColumn = Me.GetSelectedLeftColumn
        If cell IsNot Nothing Then
            colIndex = cell.ColumnIndex
        ElseIf col IsNot Nothing Then
            colIndex = col.Index()
        Else
            Exit Sub
        End If
        Dim srcColumns As ArrayList = GetColumns(fromCol, colCount)
        Dim srcColIndex As Integer = CType(srcColumns(0), GridColumn).Index
        Dim i As Integer
        ' Content is moved section by section: for each row section that has a first cell, its
        ' GetSectionRowSize rows are moved for colCount columns.
        For i = 0 To _layoutMgr.RowSections.Length - 1
            Dim cat As Integer = GetSectionRowSize(i)
            Dim srcCell As GridCell = GetFirstCellInSection(i)
            If srcCell IsNot Nothing Then
                Dim srcFromCell As GridCell = GetCell(srcCell.RowIndex, fromCol)
                Dim srcToCell As GridCell = GetCell(srcCell.RowIndex, toCol)

                MoveContentFromCellsToCells(srcFromCell, srcToCell, cat, colCount)
            End If
        Next
        ' The current cell is cleared, and the previously selected left column is reselected for
        ' as many columns as were copied.
        CurrentCell = Nothing
        SetColumnSelected(colIndex, srcColumns.Count)
    End Sub

#End Region

#Region "Private fields and methods"

    ''' <summary>
    ''' Supplies the prototype layout reloaded by Cut and the RowSections iterated by CopyColumns.
    ''' </summary>
    Private _layoutMgr As BaseLayout


#End Region

#Region "Events and EventHandlers for the class"

    ''' <summary>
    ''' Raised with the tags and ids that leave the grid when cells are merged or overwritten.
    ''' </summary>
    Public Event RemoveFromGrid As RemoveFromGridEventHandler

    ''' <summary>
    ''' The channel through which the grid sends commands and asks questions; handlers may answer
    ''' through the command's ReturnObj.
    ''' </summary>
    Public Event SendCommand As SendCommandEventHandler

#End Region


End Class
