' Builds a layout-designer grid on top of DataGridView and handles its setup, selection, menus and
' drag starts. Construction fixes sizing and colours. Initialize creates four context menus, loads
' either a stored layout or the layout manager's prototype, and then restores a saved scroll and
' selection position. LoadLayout rebuilds the columns, section headers and rows for each row
' section, then hides columns in placeholder rows that no bound row shows. The
' SetCurrentCellAddressCore, CurrentCell and Focus overrides share _stopResetCurrentCell so that
' focusing or moving the current cell leaves the selection alone, and the mouse handlers do
' nothing until Initialize has set _layoutMgr.
Imports System.Collections
Imports System.Text
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms
Imports GalvaVik
Imports GalvaVik.Parser

Partial Public Class Grid
    Inherits DataGridView
    Implements GalvaVik.CSharpUtilities.MenuManagers.ISupportsEdit

#Region " Member Variables "

    Private _autoScrollPoint As New Point
    ''' <summary>
    ''' Set on each left press; OnMouseMove compares it with the current location, so a press
    ''' without movement never starts a drag.
    ''' </summary>
    Private _leftMouseDownLoc As Point 'it is used in selecting a cell
    ''' <summary>
    ''' Tag under the mouse at the last right press, or Nothing when that press missed a tag;
    ''' cleared by LoadLayout and at the start of each right press.
    ''' </summary>
    Private _rightMouseDownTag As Parser.Tag = Nothing
    Private _rightMouseDownPoint As New Point
    Private _panelName As String
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Offset from the merged block's owner cell to the cell actually pressed, with X holding the
    ''' row distance and Y the column distance: pressing row 5, column 3 of a block owned by row 4,
    ''' column 1 gives (1, 2).
    ''' </summary>
    Private _draggingCellOffset As New Point

    Private _movingTag As Boolean = False

    ''' <summary>
    ''' stopResetCurrentCell is used to null out the default call of SetCurrentCellAddressCore in OnMouseDown just so that _currentCell won't be automatically
    ''' reset to original.  GalvaVik.CustomDataGrid.Grid_MouseDown will set SetCurrentCellAddressCore back to CurrentCell when _currentCell reset is desired
    ''' </summary>
    ''' <remarks></remarks>
    Private _stopResetCurrentCell As Boolean = False

    Private _rows As ArrayList

    ''' <summary>
    ''' All four menus are created in Initialize, each with this grid, and all share
    ''' contextMenu_Closed; OnMouseDown picks one by what a right press hit.
    ''' </summary>
    Private cellMenu As CellMenu
    Private sectionHeaderMenu As SectionHeaderMenu
    Private columnHeaderMenu As ColumnHeaderMenu
    Private rowHeaderMenu As RowHeaderMenu

    Private _cellTextSpace As Integer = 10
    Private _fontHeight As Integer = 15

#End Region

#Region " Public Methods "

#Region " - Events - "

    Public Event NewControlDropping As NewControlDroppingEventHandler
    Public Event ExistingControlDragAndMoved As ExistingControlDragAndMovedEventHandler
    Public Event CellChanged As CellChangedEventHandler

#End Region

#End Region

#Region " Displaying "

    ''' <summary>
    ''' Reset to empty by both Initialize and LoadLayout.
    ''' </summary>
    Private _currentTagtId As String = ""

#End Region

#Region " Interactive Functions - tag "

    ' used for checking for the Shift or Ctrl keys
    Private Declare Function GetKeyState Lib "user32" (ByVal nVirtKey As Long) As Integer

#End Region

#Region " Add a Control "

    Private Sub InitializeComponent()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Grid
        '
        Me.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.None
        Me.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.None
        Me.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.BackgroundColor = System.Drawing.Color.White
        Me.EnableHeadersVisualStyles = False
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' After the fixed grid settings, keeps a Graphics from CreateGraphics, which LoadLayout uses
    ''' to measure the row header width.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()

        Me._graphics = Me.CreateGraphics
    End Sub

    ''' <summary>
    ''' Wires the menus, loads a layout, then places the view and selection from position; if any
    ''' step of placing throws, the first non-header cell becomes current instead.
    ''' </summary>
    Public Sub Initialize(ByVal layoutMgr As BaseLayout, ByVal position As Position)
        _layoutMgr = layoutMgr
        _currentTagtId = ""

        Me.cellMenu = New CellMenu(Me)
        Me.sectionHeaderMenu = New SectionHeaderMenu(Me)
        Me.columnHeaderMenu = New ColumnHeaderMenu(Me)
        Me.rowHeaderMenu = New RowHeaderMenu(Me)
        ' Looping over one array gives each of the four menus the same Closed handler.
        For Each menu As BaseMenu In New BaseMenu() {cellMenu, sectionHeaderMenu, columnHeaderMenu, rowHeaderMenu}
            AddHandler menu.Closed, AddressOf contextMenu_Closed
        Next

        ' The stored layout is used only when it has rows and its first row has at least one cell;
        ' otherwise the prototype is loaded and table attributes start empty.
        If Not layoutMgr.DataLayout Is Nothing _
            AndAlso Not layoutMgr.DataLayout.Row Is Nothing _
            AndAlso layoutMgr.DataLayout.Row.Length > 0 _
            AndAlso layoutMgr.DataLayout.Row(0).Cell.Length > 0 Then
            ' Passing False leaves the choice of current cell to the position step below instead
            ' of LoadLayout.
            Me.LoadLayout(layoutMgr.DataLayout, False)
            _tableAttributes = AttributeType.Clone(layoutMgr.DataLayout.TableAttributes)
        Else
            Me.LoadLayout(layoutMgr.GetPrototype, True)
            ' Converting an empty ArrayList with ToArray(Type) yields a zero-length AttributeType
            ' array rather than Nothing.
            _tableAttributes = New ArrayList().ToArray(GetType(Parser.AttributeType))
        End If

        Try
            ' A saved position counts only when both UpperRow and LeftColumn are set, meaning
            ' neither is -1.
            If Not position Is Nothing AndAlso Not position.UpperRow = -1 AndAlso Not position.LeftColumn = -1 Then
                ' Grows the grid so the saved selected cell exists: with SelectedRow 30 on a
                ' 25-row grid, rows grow to 31; a SelectedRow of -1 asks for 0 rows and adds none.
                Me.EnsureMinSize(position.SelectedRow + 1, position.SelectedColumn + 1)

                Dim upperLeftCell As GridCell = Me.GetCell(position.UpperRow, position.LeftColumn)
                Me.FirstDisplayedCell = upperLeftCell
                Dim selectedCell As GridCell = Me.GetCell(position.SelectedRow, position.SelectedColumn)
                ' A -1 selected row or column means no selection was saved, so the upper-left cell
                ' is used.
                If position.SelectedRow = -1 OrElse position.SelectedColumn = -1 Then
                    selectedCell = upperLeftCell
                End If

                ' A section header cannot hold the selection, so it moves to the cell one row
                ' below, in the same column.
                If selectedCell.IsSectionHeader Then
                    selectedCell = Me.GetCell(selectedCell.RowIndex + 1, selectedCell.ColumnIndex)
                End If

                Me.SetSpannedCellSelected(selectedCell.ColumnIndex, selectedCell.RowIndex, selectedCell.CellSpan, selectedCell.RowSpan)
                Me.CurrentCell = CType(selectedCell, DataGridViewCell)
                ' An empty control name means no tag was selected.
                If position.SelectedControlName <> "" Then
                    Me.SetTagSelected(position.SelectedControlName, False)
                End If
            Else
                ' Without a saved position, the grid scrolls to the layout manager's default
                ' column and selects that column's cell in the row returned by
                ' GetFirstCellInSection(0).
                Me.FirstDisplayedScrollingColumnIndex = layoutMgr.GetDefaultSelectedColumnIndex
                Dim firstCell As GridCell = Me.GetCell(Me.GetFirstCellInSection(0).RowIndex, Me.FirstDisplayedScrollingColumnIndex)
                Me.SetSpannedCellSelected(firstCell.ColumnIndex, firstCell.RowIndex, firstCell.CellSpan, firstCell.RowSpan)
                Me.CurrentCell = CType(firstCell, DataGridViewCell)
            End If
        Catch
            'cell can not be found, i.e., the grid was weird
            Me.CurrentCell = CType(Me.GetFirstNonHeaderCell, DataGridViewCell)
        End Try

        ' Hit-testing the top-left corner of the current cell's visible rectangle makes
        ' _selectStartInfo describe the current cell as if it had been pressed; OnMouseMove and
        ' OnDragEnter use it as the drag start.
        Me._selectStartInfo = Me.HitTest(GetCellDisplayRectangle(CurrentCell.ColumnIndex, CurrentCell.RowIndex, True).X, GetCellDisplayRectangle(CurrentCell.ColumnIndex, CurrentCell.RowIndex, True).Y)

        Me.RaiseCurrentTagChangedIfNecessary(True)
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from layout in three passes: rows for each section in RowSections order
    ''' with virtual mode on, then cells with virtual mode off, then hiding of unused placeholder
    ''' columns. It ends with minimum sizes, the row header width and both scrollbars.
    ''' </summary>
    Private Sub LoadLayout(ByVal layout As DataLayout, Optional ByVal autoSelectFirstCell As Boolean = True)
        Me.SuspendLayout()
        ' The current cell is released before the columns are cleared, so no cell from the old
        ' layout stays current.
        Me.CurrentCell = Nothing
        Me.Columns.Clear()
        Me.ScrollBars = ScrollBars.None 'to get rid of internal exception when loading projects encountered by users.
        Me.VirtualMode = True           'to get rid of internal exception when loading projects encountered by users.  This one is not causing much problem.

        ' Press, menu and drag state is cleared so that nothing refers to cells of the old layout.
        Me._selectStartInfo = Nothing
        Me._rightMouseDownInfo = Nothing
        Me._rightMouseDownTag = Nothing
        _rightMouseDownPoint = New Point 'this is to avoid mystery that every time you click on selection new fields, SetDroppedLocationBasedOnContextMenuPosition gets executed
        Me._draggedGenTagName = Nothing
        Me._currentTagtId = ""

        ' The same counter variable is passed to InitializeRows and InitializeGridCells for every
        ' section.
        Dim branchingRowCounter As Integer = 1

        Me.InitializeCols(layout)
        ' boundRows gets the last grid row of each section that has layout rows; unboundRows gets
        ' the single blank row added for each section that has none.
        Dim boundRows As New List(Of GridRow)
        Dim unboundRows As New List(Of GridRow)

        For Each sectionType As RowSectionType In _layoutMgr.RowSections
            Dim sectionHeaderText As String = _layoutMgr.GetSectionHeaderText(sectionType, layout)
            If sectionHeaderText <> "" Then Me.InsertSectionHeader(sectionHeaderText, sectionType)

            If layout.GetRowsByType(sectionType).Length > 0 Then
                Me.InitializeRows(layout, sectionType, branchingRowCounter)
                boundRows.Add(Me.GetRow(Me.RowCount - 1))
            Else
                ' A section with no layout rows still gets one blank row at the bottom, so every
                ' section has at least one row.
                Me.InsertRowBelow(Me.RowCount, 1)
                unboundRows.Add(Me.GetRow(Me.RowCount - 1))
            End If
        Next

        ' Virtual mode stays on only while rows are inserted; cells are initialized after it is
        ' turned off.
        Me.VirtualMode = False

        For Each sectionType As RowSectionType In _layoutMgr.RowSections
            Me.InitializeGridCells(layout, sectionType, branchingRowCounter)
            Me.InitializeEmptyCellsInSection(sectionType)
        Next

        'determine which cells need to be hidden
        Dim shouldPreserveCell() As Boolean = New Boolean(Me.ColumnCount - 1) {}
        ' A column is preserved when any bound row's owner cell in it has no style, or has a style
        ' without "display:none" (compared in lower case). If every bound row styles column 3 as
        ' "display:none", column 3 stays unpreserved.
        For Each row As GridRow In boundRows
            Dim cells As ArrayList = row.GetCells
            For i As Integer = 0 To Me.ColumnCount - 1
                Dim cell As GridCell = CType(cells(i), GridCell)
                If AttributeType.HasAttribute(cell.SpannedBy.Attributes, "style") Then
                    Dim styleValue As String = AttributeType.GetAttributeValue(cell.SpannedBy.Attributes, "style")
                    If Not styleValue.ToLower.Contains("display:none") Then
                        shouldPreserveCell(i) = True
                    End If
                Else
                    shouldPreserveCell(i) = True
                End If
            Next
        Next

        For Each row As GridRow In unboundRows
            Dim cells As ArrayList = row.GetCells
            For i As Integer = 0 To cells.Count - 1
                Dim firstCell As GridCell = Me.GetFirstNonHeaderCell
                Dim cell As GridCell = CType(cells(i), GridCell)
                ' Only owner cells (cells spanned by themselves) get the style, so a merged block
                ' is changed once. An existing style of "color:red" becomes
                ' "display:none;color:red".
                If Not shouldPreserveCell(i) AndAlso cell Is cell.SpannedBy Then
                    Dim styleString As String = AttributeType.GetAttributeValue(cell.SpannedBy.Attributes, "style")

                    Dim attributes() As AttributeType = cell.Attributes
                    attributes = AttributeType.AddOrUpdateAttribute(attributes, "style", "display:none;" & styleString)
                    cell.SetAttributes(attributes, False)
                End If
            Next
        Next

        ' Ensures at least 20 columns; a row minimum of 0 never inserts rows.
        Me.EnsureMinSize(0, 20)

        Me.Focus()

        ' When autoSelectFirstCell is True, selects just the single first cell of section 0,
        ' whatever its span, and records it as the drag start.
        If autoSelectFirstCell Then
            ' Set CurrentCell to first cell and prepare to drag.
            Me.CurrentCell = Nothing
            If Me.RowCount > 0 AndAlso Me.ColumnCount > 0 Then
                Me.CurrentCell = Me.GetFirstCellInSection(0)
                Me.SetSpannedCellSelected(Me.CurrentCell.ColumnIndex, Me.CurrentCell.RowIndex, 1, 1)

                Me._selectStartInfo = HitTest(GetCellDisplayRectangle(CurrentCell.ColumnIndex, CurrentCell.RowIndex, True).X, GetCellDisplayRectangle(CurrentCell.ColumnIndex, CurrentCell.RowIndex, True).Y)
            End If
        End If

        ' The row header is as wide as four "Z" characters in the row header font, plus 14 pixels.
        Me.RowHeadersWidth = System.Convert.ToInt32(Me._graphics.MeasureString("ZZZZ", RowHeaderCell.Font).Width) + 14
        ' Ensures at least 23 rows, after the column minimum above.
        Me.EnsureMinSize(23, 0)

        ' setting scrollbars after rows and cols have all been set
        Me.ScrollBars = ScrollBars.Both

        ' after initialization, select the first tag
        Me.RaiseCurrentTagChangedIfNecessary(True)
        Me.ResumeLayout(False)
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Appends columns at the right and rows at the bottom until the counts reach the minimums, and
    ''' never removes any. With 15 columns and colSize 20, five columns are inserted from index 15;
    ''' a minimum of zero leaves that dimension unchanged.
    ''' </summary>
    Public Sub EnsureMinSize(ByVal rowSize As Integer, ByVal colSize As Integer)
        If Me.ColumnCount < colSize Then
            Me.InsertColRight(Me.ColumnCount, colSize - Me.ColumnCount)
        End If
        If Me.RowCount < rowSize Then
            Me.InsertRowBelow(Me.RowCount, rowSize - Me.RowCount)
        End If
    End Sub

    ''' <summary>
    ''' Columns are handled as in the overload above, but rows are inserted after the section's last
    ''' row, or right after its header row when the section is empty, so the new rows belong to that
    ''' section. A section with 2 rows and rowSize 5 gets 3 rows after its last row.
    ''' </summary>
    Public Sub EnsureMinSize(ByVal section As RowSectionType, ByVal rowSize As Integer, ByVal colSize As Integer)
        If Me.ColumnCount < colSize Then
            Me.InsertColRight(Me.ColumnCount, colSize - Me.ColumnCount)
        End If

        Dim rowsInSection As ArrayList = Me.GetRowsInSection(section)
        If rowsInSection.Count < rowSize Then
            Dim numRowsToAdd As Integer = rowSize - rowsInSection.Count
            If rowsInSection.Count = 0 Then
                Dim sectionHeaderRow As GridRow = Me.GetSectionHeaderRow(section)
                Me.InsertRowBelow(sectionHeaderRow.Index + 1, numRowsToAdd)
            Else
                Dim lastRowInSection As GridRow = CType(rowsInSection(rowsInSection.Count - 1), GridRow)
                Me.InsertRowBelow(lastRowInSection.Index + 1, numRowsToAdd)
            End If

        End If
    End Sub

#End Region

#Region " Override of the Refresh "

    ''' <summary>
    ''' Recomputes every column width and every row height before the base repaint, so sizes follow
    ''' cell content each time Refresh runs; each column must be a GridColumn and each row a
    ''' GridRow.
    ''' </summary>
    Public Overrides Sub Refresh()

        For Each gc As GridColumn In Me.Columns
            gc.UpdateColumnWidth()
        Next

        For Each gr As GridRow In Me.Rows
            gr.UpdateRowHeight()
        Next

        MyBase.Refresh()
    End Sub

#End Region

#Region " Selection  "

    ''' <summary>
    ''' When _stopResetCurrentCell is set, the requested address is replaced by the current cell's
    ''' own address, so the call leaves the current cell where it is. With no current cell the
    ''' request passes: Mono's grid makes the first cell current when rows are added and reads
    ''' that row back at once, so refusing it there would throw.
    ''' </summary>
    Protected Overrides Function SetCurrentCellAddressCore(ByVal columnIndex As Integer, ByVal rowIndex As Integer, ByVal setAnchorCellAddress As Boolean, ByVal validateCurrentCell As Boolean, ByVal throughMouseClick As Boolean) As Boolean
        ' Goes through the overloaded Focus, which raises _stopResetCurrentCell only while the
        ' base Focus runs, so a current-cell change triggered by focusing keeps the current cell.
        If Not Me.Focused Then Me.Focus()

        If _stopResetCurrentCell AndAlso CurrentCell IsNot Nothing Then
            columnIndex = CurrentCell.ColumnIndex
            rowIndex = CurrentCell.RowIndex
        End If

        Return MyBase.SetCurrentCellAddressCore(columnIndex, rowIndex, setAnchorCellAddress, validateCurrentCell, throughMouseClick)
    End Function

    ''' <summary>
    ''' Setting the current cell leaves the cells' own selection flags and selected tags as they
    ''' were. Mono's grid clears the selection and selects the new current cell whenever
    ''' CurrentCell is set, so the flags are put back afterwards.
    ''' </summary>
    Public Shadows Property CurrentCell() As DataGridViewCell
        Get
            Return MyBase.CurrentCell
        End Get
        Set(ByVal value As DataGridViewCell)
            ' Maps each selected cell to the index of its selected tag; being a key also marks the
            ' cell to be reselected.
            Dim kept As New Hashtable
            For Each c As GridCell In GetSelectedCells()
                kept(c) = c.GetTagIndex(c.GetSelectedTag())
            Next
            MyBase.CurrentCell = value
            ' Every cell in every row is visited, so cells selected only by the base setter are
            ' deselected again.
            For Each row As GridRow In Me.Rows
                For Each c As GridCell In row.Cells
                    c.Selected = kept.Contains(c)
                    If kept.Contains(c) Then c.SetSelectedTag(CInt(kept(c)))
                Next
            Next
        End Set
    End Property

    ''' <summary>
    ''' Does nothing when the grid already has focus, so the flag is raised only around an actual
    ''' focus change.
    ''' </summary>
    Overloads Sub Focus()

        If Not Me.Focused Then
            Me._stopResetCurrentCell = True
            MyBase.Focus()
            Me._stopResetCurrentCell = False
        End If
    End Sub

#End Region

#Region " Mouse Message Handling "

    ''' <summary>
    ''' After the grid's own handling, a press on a cell selects the whole merged block of its
    ''' owner and makes the owner current. A left press also picks the tag under the mouse and
    ''' records where a drag of the block, or of that tag, starts. A right press records the hit
    ''' and the tag under it for the menu commands and opens the menu of what was hit: a section
    ''' header, a cell, a row header or a column header.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' Before Initialize has set the layout manager, only the base handling runs.
        If _layoutMgr Is Nothing Then Return

        Dim hit As HitTestInfo = Me.HitTest(e.X, e.Y)
        Dim cell As GridCell = Me.GetCell(hit)
        Dim owner As GridCell = Nothing
        If cell IsNot Nothing Then
            owner = cell.SpannedBy
            ' A right press on an already selected block keeps the selection for the menu. A press
            ' with Shift or Ctrl leaves both the selection and the current cell as the base grid
            ' handled them.
            If e.Button = MouseButtons.Right AndAlso owner.Selected Then
                ' A right press inside the selection keeps it for the menu.
            ElseIf Not IsShiftKeyDown() AndAlso Not IsCtrlKeyDown() Then
                Me.SetSpannedCellSelected(owner.ColumnIndex, owner.RowIndex, owner.CellSpan, owner.RowSpan)
                Me.CurrentCell = owner
            End If
        End If

        If e.Button = MouseButtons.Left Then
            _leftMouseDownLoc = e.Location
            _selectStartInfo = hit
            _draggedGenTagName = Nothing
            If owner IsNot Nothing Then
                ' GetTagIndexUnderMouse gives -1 when no tag is under the mouse; the -1 is still
                ' passed to SetSelectedTag, and _draggedGenTagName then stays Nothing.
                Dim index As Integer = owner.GetTagIndexUnderMouse(e.Location)
                owner.SetSelectedTag(index)
                If index >= 0 Then _draggedGenTagName = owner.FormattedValueArray()(index)
                _draggingCellOffset = New Point(cell.RowIndex - owner.RowIndex, cell.ColumnIndex - owner.ColumnIndex)
            End If
            Me.Refresh()
            Me.RaiseCurrentTagChangedIfNecessary(False)
        ElseIf e.Button = MouseButtons.Right Then
            _rightMouseDownInfo = hit
            _rightMouseDownPoint = e.Location
            _rightMouseDownTag = Nothing
            Dim menu As BaseMenu = Nothing
            If owner IsNot Nothing Then
                _rightMouseDownTag = owner.GetTagUnderMouse(e.Location)
                If _rightMouseDownTag IsNot Nothing Then owner.SetSelectedTag(owner.GetTagIndex(_rightMouseDownTag))
                ' A section header owner opens the section header menu and any other cell opens
                ' the cell menu; row and column headers are chosen by hit type, and any other area
                ' opens no menu.
                menu = If(owner.IsSectionHeader, CType(sectionHeaderMenu, BaseMenu), cellMenu)
            ElseIf hit.Type = DataGridViewHitTestType.RowHeader Then
                menu = rowHeaderMenu
            ElseIf hit.Type = DataGridViewHitTestType.ColumnHeader Then
                menu = columnHeaderMenu
            End If
            Me.Refresh()
            If menu IsNot Nothing Then
                menu.Reset()
                menu.Show(Me, e.Location)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts a drag of _selectStartInfo while the left button is held without Shift and the mouse
    ''' has left the press point. A press on a cell drags only when a current cell exists and is not
    ''' a section header; a press with just one index set, such as a header, drags as well.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)

        Dim nextHit As HitTestInfo = Me.HitTest(e.X, e.Y)

        If IsNothing(Me._selectStartInfo) Then Return


        If (e.Button And MouseButtons.Left) = MouseButtons.Left AndAlso Not IsShiftKeyDown() Then
            ' Only the exact press pixel counts as no movement; moving one pixel starts the drag.
            If _leftMouseDownLoc.X = e.Location.X AndAlso _leftMouseDownLoc.Y = e.Location.Y Then
                Return
            End If
            If Me._selectStartInfo.ColumnIndex >= 0 AndAlso _selectStartInfo.RowIndex >= 0 Then
                If Not Me.CurrentCell Is Nothing Then
                    If CType(Me.CurrentCell, GridCell).IsSectionHeader Then
                        Return
                    End If
                    Me.DoDragDrop(_selectStartInfo, DragDropEffects.Move)
                End If

            ElseIf Me._selectStartInfo.ColumnIndex >= 0 OrElse Me._selectStartInfo.RowIndex >= 0 Then

                Me.DoDragDrop(_selectStartInfo, DragDropEffects.Move)

            End If

        End If
    End Sub

#End Region

#Region " Grid Events "

    ''' <summary>
    ''' Unless the data carries a TreeNode, takes a snapshot of the selection, checking cells first,
    ''' then rows, then columns. The cell snapshot holds the current layout, the first selected
    ''' cell, and counts of the rows and columns containing selected cells, so a 2-by-3 selection
    ''' gives 2 and 3. The effect is reset to None on every entry.
    ''' </summary>
    Protected Overrides Sub OnDragEnter(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        DisplayDebugMessage("OnDragEnter is called")
        MyBase.OnDragEnter(drgevent)
        Dim selectedTag As Parser.Tag = Me.GetSelectedTag
        Dim selectedCells As ArrayList = Me.GetSelectedCells
        Dim selectedRows As ArrayList = Me.GetSelectedRows
        Dim selectedColumns As ArrayList = Me.GetSelectedColumns

        If Not drgevent.Data.GetDataPresent("System.Windows.Forms.TreeNode") Then
            If selectedCells.Count > 0 Then
                Dim firstSelectedCell As GridCell = CType(selectedCells(0), GridCell)
                Dim currentLayout As DataLayout = Me.GetDataLayout(True, True, False)
                Dim rowCount As Integer = Me.GetRowsWithSelectedCells.Count
                Dim colCount As Integer = Me.GetColumnsWithSelectedCells.Count

                Me._dragDropCellInfo = New DragDropCellInfo(Me, currentLayout, firstSelectedCell.RowIndex, firstSelectedCell.ColumnIndex, rowCount, colCount, _selectStartInfo)
            ElseIf selectedRows.Count > 0 Then
                Me._dragDropRowInfo = New DragDropRowInfo(Me, selectedRows, Me._selectStartInfo)
            ElseIf selectedColumns.Count > 0 Then
                Me._dragDropColInfo = New DragDropColumnInfo(Me, selectedColumns, Me._selectStartInfo)
            End If
        End If

        drgevent.Effect = DragDropEffects.None

        Me.Refresh()
    End Sub

#End Region

#Region " Utility "

#Region "Version Conflict"
    ''' <summary>
    ''' Always returns False.
    ''' </summary>
    Public Function VersionConflictPageRecreateContinue() As Boolean
        'This function is commented out is because this functionality is removed until a better way is thought about
        Dim msg As New ToolStripMenuItem()

        Return False
    End Function
#End Region

#End Region

End Class
