' Answers lookup queries on a DataGridView-derived grid. It turns indices, hit-test results and
' the current selection into GridCell, GridRow and GridColumn objects and the Parser tags inside
' them. Many queries resolve a cell to its span anchor through SpannedBy, and many skip
' section-header cells. The span-aware queries call GetSpannedCells, which grows a rectangle until
' no spanned cell crosses its edge. List results come back as new ArrayList instances in the
' enumeration order of the Rows and Cells collections, and single lookups return Nothing when an
' index is off the grid.
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows.Forms
Imports GalvaVik.CSharpUtilities.MenuManagers
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.CodeDom

Partial Public Class Grid
    Inherits DataGridView
    Implements ISupportsEdit

#Region "Get Methods"
    ''' <summary>
    ''' Takes a rectangle given as start column, start row and counts, and widens it until every
    ''' spanned cell it touches lies wholly inside. It returns the non-section-header cells of that
    ''' final box. The first pass computes the union of the anchors' span rectangles. The second
    ''' pass checks whether the cells on the box edge have borders on their outer sides. If any edge
    ''' is open and the box changed, the method recurses on the new box.
    ''' </summary>
    Public Function GetSpannedCells(ByVal fromCol As Integer, _
                                        ByVal fromRow As Integer, _
                                        ByVal numOfCol As Integer, _
                                        ByVal numOfRow As Integer) As ArrayList
        ' bounds and fromRow2 track the smallest anchor column and row, so they start high at
        ' 1000. toCol and toRow are exclusive right and bottom edges, so they start at -1.
        Dim bounds As Integer = 1000
        Dim c As Integer
        Dim toRow As Integer = -1
        Dim r As Integer
        Dim fromRow2 As Integer = 1000
        Dim toCol As Integer = -1
        Dim cell As GridCell
        Dim result As New ArrayList
        Dim openTag As Boolean = False

        ' Finds the region thats being selected 
        For r = fromRow To fromRow + numOfRow - 1
            For c = fromCol To fromCol + numOfCol - 1
                ' GetCell returns Nothing for positions past the grid edge, such as when the
                ' requested counts overrun RowCount or ColumnCount, and the null test skips those.
                cell = Me.GetCell(r, c)
                If Not cell Is Nothing Then
                    If Not cell.IsSectionHeader Then
                        ' Example: a 1x1 request at column 2, row 1 lands on a cell anchored at
                        ' column 1, row 1 with CellSpan 3 and RowSpan 2. That gives bounds=1,
                        ' toCol=4, fromRow2=1, toRow=3, so the box covers columns 1 to 3 and rows
                        ' 1 to 2.
                        If cell.SpannedBy.ColumnIndex < bounds Then bounds = cell.SpannedBy.ColumnIndex
                        If cell.SpannedBy.ColumnIndex + cell.SpannedBy.CellSpan > toCol Then toCol = cell.SpannedBy.ColumnIndex + cell.SpannedBy.CellSpan
                        If cell.SpannedBy.RowIndex < fromRow2 Then fromRow2 = cell.SpannedBy.RowIndex
                        If cell.SpannedBy.RowIndex + cell.SpannedBy.RowSpan > toRow Then toRow = cell.SpannedBy.RowIndex + cell.SpannedBy.RowSpan
                    End If
                End If
            Next
        Next

        ' Lets see if the selected region have open tags
        For r = fromRow2 To toRow - 1
            ' Only cells on the box perimeter can set openTag. A missing Top border on the top
            ' row, Bottom on the last row, Left on the first column or Right on the last column
            ' means the region continues outside the box.
            For c = bounds To toCol - 1
                cell = Me.GetCell(r, c)
                If Not cell.IsSectionHeader Then
                    If r = fromRow2 AndAlso Not cell.Border.Top Then openTag = True
                    If r = toRow - 1 AndAlso Not cell.Border.Bottom Then openTag = True
                    If c = bounds AndAlso Not cell.Border.Left Then openTag = True
                    If c = toCol - 1 AndAlso Not cell.Border.Right Then openTag = True
                End If

            Next
        Next

        'Since their are open tags
        'Find the boundries of cell that have open tags
        If openTag AndAlso (bounds <> fromCol OrElse fromRow2 <> fromRow OrElse toCol - bounds <> numOfCol OrElse toRow - fromRow2 <> numOfRow) Then
            ' The recursive call runs the first pass again over the enlarged box. Cells are
            ' collected once every outer edge of the box has its border or the box stops growing.
            Return GetSpannedCells(bounds, fromRow2, toCol - bounds, toRow - fromRow2)
        End If

        ' no open tags means I have found the correct boundries of seleted region
        ' lets get the selected cells within these boundaries
        For r = fromRow2 To toRow - 1
            ' If the first pass found no usable cell, fromRow2 stays 1000 and toRow stays -1. Then
            ' this loop never runs and an empty list is returned.
            For c = bounds To toCol - 1
                cell = Me.GetCell(r, c)
                If Not cell.IsSectionHeader Then
                    result.Add(cell)
                End If
            Next
        Next
        Return result
    End Function


    ''' <summary>
    ''' Expands the columns across every row through GetSpannedCells, then keeps each grid column
    ''' that owns at least one returned cell. The result is in Columns order, and the Exit For adds
    ''' each column once.
    ''' </summary>
    Public Function GetSpannedColumns(ByVal fromCol As Integer, _
                                      ByVal numOfCol As Integer) As ArrayList
        Dim cells As ArrayList = Me.GetSpannedCells(fromCol, 0, numOfCol, Me.RowCount)
        Dim result As New ArrayList
        For Each col As GridColumn In Me.Columns
            For Each c As GridCell In cells
                If c.ColumnIndex = col.Index Then
                    result.Add(col)
                    Exit For
                End If
            Next
        Next
        Return result
    End Function
    ''' <summary>
    ''' Mirror of GetSpannedColumns: expands rows across all columns and returns each GridRow that
    ''' owns a returned cell, once and in Rows order.
    ''' </summary>
    Public Function GetSpannedRows(ByVal fromRow As Integer, _
                                   ByVal numOfRow As Integer) As ArrayList
        Dim cells As ArrayList = Me.GetSpannedCells(0, fromRow, Me.ColumnCount, numOfRow)
        Dim result As New ArrayList
        For Each row As GridRow In Me.Rows
            For Each c As GridCell In cells
                If c.RowIndex = row.Index Then
                    result.Add(row)
                    Exit For
                End If
            Next
        Next
        Return result
    End Function

#Region "Get Cells in Selected Region Methods"
    ''' <summary>
    ''' Returns an array list of cells within selection region.
    ''' </summary>
    '''  <remarks>Doesn't return cells in selected row header, selected column header or selected cell header</remarks>
    Public Function GetCellsInSelectedRegion() As ArrayList
        ' Selection kinds are checked in a fixed priority: individual cells first, then whole
        ' rows, then whole columns. Only one kind contributes even when several are selected at
        ' the same time.
        Dim result As ArrayList
        Dim selectedCells As ArrayList = Me.GetSelectedCells
        Dim selectedRows As ArrayList = Me.GetSelectedRows
        Dim selectedColumns As ArrayList = Me.GetSelectedColumns

        ' If there are cells selected
        If selectedCells.Count > 0 Then
            result = selectedCells
            ' if there are rows selected
        ElseIf selectedRows.Count > 0 Then
            result = Me.GetCellsInSelectedRows
            ' if there are columns selected
        ElseIf selectedColumns.Count > 0 Then
            ' False drops section-header cells from the column-based result.
            result = Me.GetCellsInSelectedColumns(False)
        Else
            result = New ArrayList()
        End If
        Return result
    End Function

    ''' <summary>
    ''' Walks every cell row by row and collects those flagged Selected, with no filtering of
    ''' section headers or span anchors.
    ''' </summary>
    Public Function GetSelectedCells() As ArrayList
        Dim selectedCells As New ArrayList
        For Each row As GridRow In Me.Rows
            For Each gc As GridCell In row.Cells
                If gc.Selected Then
                    selectedCells.Add(gc)
                End If
            Next
        Next
        Return selectedCells
    End Function

    ' Returns the First Cell in the selection. It can be anywhere in the selection, not necessary left top
    Public Function GetFirstSelectedCell() As GridCell
        ' Returns the first selected cell met in row-then-cell enumeration order, or Nothing when
        ' nothing is selected.
        For Each row As GridRow In Me.Rows
            For Each gc As GridCell In row.Cells
                If gc.Selected Then
                    Return gc
                End If
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Keeps only selected cells that are their own SpannedBy, so a selected multi-cell span
    ''' contributes its anchor once.
    ''' </summary>
    Public Function GetSelectedSpannedCells() As ArrayList
        Dim selectedCells As New ArrayList
        For Each row As GridRow In Me.Rows
            For Each gc As GridCell In row.Cells
                If gc.Selected AndAlso gc.SpannedBy Is gc Then
                    selectedCells.Add(gc)
                End If
            Next
        Next
        Return selectedCells
    End Function

    ''' <summary>
    ''' Concatenates TagsWithIndentifiers of every cell in each selected row. A cell's tags appear
    ''' once per selected row it belongs to.
    ''' </summary>
    Public Function GetTagsInSelectedRows() As ArrayList
        Dim selectedTags As New ArrayList
        For Each row As GridRow In Me.GetSelectedRows
            For Each gc As GridCell In row.GetCells
                selectedTags.AddRange(gc.TagsWithIndentifiers)
            Next
        Next
        Return selectedTags
    End Function

    ''' <summary>
    ''' Same as the row version but per selected column; GridColumn.GetCells supplies the cells.
    ''' </summary>
    Public Function GetTagsInSelectedColumns() As ArrayList
        Dim selectedTags As New ArrayList
        For Each col As GridColumn In Me.GetSelectedColumns
            For Each gc As GridCell In col.GetCells
                selectedTags.AddRange(gc.TagsWithIndentifiers)
            Next
        Next
        Return selectedTags
    End Function


    ''' <summary>
    ''' Gathers tags from GetSelectedCells, so only individually selected cells contribute, in
    ''' row-major order.
    ''' </summary>
    Public Function GetTagsInSelectedCells() As ArrayList
        Dim selectedTags As New ArrayList
        For Each gc As GridCell In Me.GetSelectedCells
            selectedTags.AddRange(gc.TagsWithIndentifiers)
        Next
        Return selectedTags
    End Function

    ''' <summary>
    ''' Returns the selected tag of the first cell, in row-major order, that reports
    ''' HasSelectedTags; later cells with selected tags are ignored.
    ''' </summary>
    Public Function GetSelectedTag() As Parser.Tag
        For Each row As GridRow In Me.Rows
            For Each gc As GridCell In row.Cells
                If gc.HasSelectedTags Then
                    Return gc.GetSelectedTag
                End If
            Next
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Columns come back in the order the Columns collection enumerates them.
    ''' </summary>
    Public Function GetSelectedColumns() As ArrayList
        Dim selectedCells As New ArrayList
        For Each col As GridColumn In Me.Columns
            If col.Selected Then selectedCells.Add(col)
        Next
        Return selectedCells
    End Function

    Public Function GetSelectedRows() As ArrayList
        Dim selectedRows As New ArrayList
        For Each row As GridRow In Me.Rows
            If row.Selected Then selectedRows.Add(row)
        Next
        Return selectedRows
    End Function

    'Return selected Rows and their respective cells
    Public Function GetCellsInSelectedRows() As ArrayList
        ' Returns every cell of each selected row, one per column, including section headers and
        ' non-anchor cells inside spans.
        Dim rows As ArrayList = Me.GetSelectedRows
        Dim results As New ArrayList
        For Each row As GridRow In rows
            For Each col As GridColumn In Me.Columns
                results.Add(Me.GetCell(row.Index, col.Index))
            Next
        Next
        Return results
    End Function

    Public Function GetSpannedCellsInSelectedRows() As ArrayList
        ' Like GetCellsInSelectedRows but keeps only span anchors, so each spanned block in a
        ' selected row is listed once.
        Dim rows As ArrayList = Me.GetSelectedRows
        Dim results As New ArrayList
        For Each row As GridRow In rows
            For Each col As GridColumn In Me.Columns
                Dim cell As GridCell = Me.GetCell(row.Index, col.Index)
                If cell.SpannedBy Is cell Then results.Add(cell)
            Next
        Next
        Return results
    End Function

    ''' <summary>
    ''' Takes the first entry of GetSelectedColumns, so left means first in Columns enumeration
    ''' order; Nothing when no column is selected.
    ''' </summary>
    Public Function GetSelectedLeftColumn() As GridColumn
        Dim results As ArrayList = Me.GetSelectedColumns
        If results.Count > 0 Then Return DirectCast(results(0), GridColumn)
        Return Nothing
    End Function
    ''' <summary>
    ''' Last entry of GetSelectedColumns, or Nothing when none is selected.
    ''' </summary>
    Public Function GetSelectedRightColumn() As GridColumn
        Dim results As ArrayList = Me.GetSelectedColumns
        If results.Count > 0 Then Return DirectCast(results(results.Count - 1), GridColumn)
        Return Nothing
    End Function

    ''' <summary>
    ''' First selected row in Rows order, or Nothing.
    ''' </summary>
    Public Function GetSelectedTopRow() As GridRow
        Dim results As ArrayList = Me.GetSelectedRows
        If results.Count > 0 Then Return DirectCast(results(0), GridRow)
        Return Nothing
    End Function

    Public Function GetSelectedRowIndex() As Integer
        ' Reads the row from the stored right-mouse-down hit information, not from the selection
        ' state. A header hit therefore yields the index the hit test recorded.
        Return _rightMouseDownInfo.RowIndex
    End Function

    Public Function GetSelectedBottomRow() As GridRow
        Dim results As ArrayList = Me.GetSelectedRows
        ' Last selected row in Rows order, or Nothing.
        If results.Count > 0 Then Return DirectCast(results(results.Count - 1), GridRow)
        Return Nothing
    End Function

    ''' <summary>
    ''' Output is row-major: for each grid row, the cells of the selected columns in selection-list
    ''' order.
    ''' </summary>
    Public Function GetCellsInSelectedColumns(Optional ByVal includeSectionHeader As Boolean = True) As ArrayList
        Dim columns As ArrayList = Me.GetSelectedColumns
        Dim results As New ArrayList
        For Each row As GridRow In Me.Rows
            For Each col As GridColumn In columns
                Dim gridCell As GridCell = Me.GetCell(row.Index, col.Index)
                If includeSectionHeader Then
                    results.Add(Me.GetCell(row.Index, col.Index))
                Else
                    If Not gridCell.IsSectionHeader Then
                        results.Add(Me.GetCell(row.Index, col.Index))
                    End If
                End If
            Next
        Next
        Return results
    End Function
    Public Function GetSpannedCellsInSelectedColumns() As ArrayList
        ' Keeps cells in selected columns that are span anchors and not section headers, in
        ' row-major order.
        Dim columns As ArrayList = Me.GetSelectedColumns
        Dim results As New ArrayList
        For Each row As GridRow In Me.Rows
            For Each col As GridColumn In columns
                Dim cell As GridCell = Me.GetCell(row.Index, col.Index)
                If Not cell.IsSectionHeader AndAlso cell.SpannedBy Is cell Then
                    results.Add(Me.GetCell(row.Index, col.Index))
                End If
            Next
        Next
        Return results
    End Function
#End Region

#Region "Convenience Methods that Build a Selection Region around the Selected Cells"

    ' Returns Cell in the Upper Left Corner of the Selcted Cells
    Public Function GetUpperLeftSelectedCell() As GridCell
        ' Builds the corner from the selected cells' smallest row and smallest column
        ' independently.
        Return Me.GetUpperLeftCell(Me.GetSelectedCells)
    End Function

    'Returns Cell in the Upper Right Corner of Selected Cells
    Public Function GetUpperRightSelectedCell() As GridCell
        Return Me.GetUpperRightCell(Me.GetSelectedCells)
    End Function

    'Returns Cell in the Lower Left Corner of Selected Cells
    Public Function GetLowerLeftSelectedCell() As GridCell
        Return Me.GetLowerLeftCell(Me.GetSelectedCells)
    End Function

    'Returns Cell in the Lower Right Corner of Selected Cells
    Public Function GetLowerRightSelectedCell() As GridCell
        Return Me.GetLowerRightCell(Me.GetSelectedCells)
    End Function


    ' Returns Cell in the Upper Left Corner of the Input Cells
    Private Function GetUpperLeftCell(ByVal cells As ArrayList) As GridCell
        ' The row and column minima are found separately, so the returned cell need not be in the
        ' input. For cells at (row 0, col 2) and (row 3, col 0) the result is the cell at row 0,
        ' col 0. With an empty list the starting values reach GetCell unchanged, and GetCell
        ' returns Nothing when they fall outside the grid.
        Dim leftMost As Integer = 100000
        Dim upperMost As Integer = 100000

        For Each gc As GridCell In cells
            If gc.RowIndex < upperMost Then upperMost = gc.RowIndex
            If gc.ColumnIndex < leftMost Then leftMost = gc.ColumnIndex
        Next

        Return Me.GetCell(upperMost, leftMost)
    End Function

    'Returns Cell in the Upper Right Corner of Input Cells
    Private Function GetUpperRightCell(ByVal cells As ArrayList) As GridCell
        ' Smallest row with largest column. An empty list leaves rightMost at -1, which fails
        ' GetCell's range test and yields Nothing.
        Dim rightMost As Integer = -1
        Dim upperMost As Integer = 100000

        For Each gc As GridCell In cells
            If gc.RowIndex < upperMost Then upperMost = gc.RowIndex
            If gc.ColumnIndex > rightMost Then rightMost = gc.ColumnIndex
        Next

        Return Me.GetCell(upperMost, rightMost)
    End Function

    'Returns Cell in the Lower Left Corner of Input Cells
    Private Function GetLowerLeftCell(ByVal cells As ArrayList) As GridCell
        ' Largest row with smallest column. An empty list leaves lowerMost at -1, so GetCell
        ' returns Nothing.
        Dim leftMost As Integer = 100000
        Dim lowerMost As Integer = -1

        For Each gc As GridCell In cells
            If gc.RowIndex > lowerMost Then lowerMost = gc.RowIndex
            If gc.ColumnIndex < leftMost Then leftMost = gc.ColumnIndex
        Next

        Return Me.GetCell(lowerMost, leftMost)
    End Function

    'Returns Cell in the Lower Right Corner of Input Cells
    Private Function GetLowerRightCell(ByVal cells As ArrayList) As GridCell
        ' Largest row and largest column; the negative start values make an empty list produce
        ' Nothing from GetCell.
        Dim rightMost As Integer = -100000
        Dim lowerMost As Integer = -100000

        For Each gc As GridCell In cells
            If gc.RowIndex > lowerMost Then lowerMost = gc.RowIndex
            If gc.ColumnIndex > rightMost Then rightMost = gc.ColumnIndex
        Next

        Return Me.GetCell(lowerMost, rightMost)
    End Function
#End Region

#Region "Sorted Selected Cells In Row And Col"
    'Returns cells thats selected as 2 dimensional arraylist. The result are sorted so that first dim represent rows and second col.
    Public Function GetSelectedCellsInRowAndCol() As ArrayList
        ' Produces a jagged list with one inner list per row that has a selection. Rows without
        ' selected cells are omitted, so the outer index is not the grid row index. Example:
        ' selections only in rows 2 and 5 give two inner lists at positions 0 and 1.
        Dim results As New ArrayList
        For Each row As GridRow In Me.Rows
            Dim rowResults As New ArrayList
            For Each gc As GridCell In row.Cells
                If gc.Selected Then rowResults.Add(gc)
            Next
            If rowResults.Count > 0 Then results.Add(rowResults)
        Next
        Return results
    End Function
    Public Function GetCellsInRowAndCol(ByVal rowIndex As Integer, _
                                       ByVal colIndex As Integer, _
                                       ByVal rowCount As Integer, _
                                       ByVal colCount As Integer) As ArrayList
        ' Scans every cell and keeps those inside the half-open rectangle [rowIndex,
        ' rowIndex+rowCount) by [colIndex, colIndex+colCount). One inner list is made per row that
        ' has a hit. Zero or negative counts yield an empty outer list.
        Dim results As New ArrayList
        For Each row As GridRow In Me.Rows
            Dim rowResults As New ArrayList
            For Each gc As GridCell In row.Cells
                If gc.RowIndex >= rowIndex AndAlso gc.RowIndex < rowIndex + rowCount Then
                    If gc.ColumnIndex >= colIndex AndAlso gc.ColumnIndex < colIndex + colCount Then
                        rowResults.Add(gc)
                    End If
                End If
            Next
            If rowResults.Count > 0 Then results.Add(rowResults)
        Next
        Return results
    End Function
#End Region

    ' Gets the tag for context menu
    Public Function GetTagForContextMenu() As Parser.Tag
        'If there is a selected tag, return it
        If Me.HasSelectedTag(Nothing) Then Return Me.GetSelectedTag()
        ' Without a selected tag, the context menu targets a single spanned block. The first
        ' selected cell in row-major order is taken as the spanner, and every selected cell, that
        ' one included, must have it as SpannedBy or the result is Nothing.
        Dim selectedCells As ArrayList = Me.GetSelectedCells
        If selectedCells.Count = 0 Then Return Nothing

        'Context Menu will be for tags in the topmostmost upperLeft corner spanning cells
        Dim firstSpanner As GridCell = DirectCast(selectedCells(0), GridCell)
        For Each gc As GridCell In selectedCells
            If gc.SpannedBy IsNot firstSpanner Then Return Nothing
        Next
        ' Only a spanner showing exactly one tag gives a result; zero or several displayed tags
        ' return Nothing.
        If firstSpanner.GetDisplayedTag.Length = 1 Then
            Return firstSpanner.GetDisplayedTag(0)
        End If
        Return Nothing
    End Function

    Public Function GetDisplayedTagById(ByVal id As String) As Parser.Tag
        ' Searches displayed tags row by row, left to right, and returns the first whose
        ' Identifier equals id. Nothing is returned when no cell shows such a tag.
        Dim rows As ArrayList = Me.GetRows(0, Me.RowCount)
        For Each row As GridRow In rows
            Dim cells As ArrayList = row.GetCells
            For Each cell As GridCell In cells
                For Each t As Parser.Tag In cell.GetDisplayedTag
                    If t.Identifier = id Then Return t
                Next
            Next
        Next
        Return Nothing
    End Function

    ' Returns the first Cell containing the tag identified by the IdentificationName.  
    ' Cells are searched in top row first, left column first order than nested tags are searched
    ' Hidden tags are not searched.
    Public Function GetCellWithTag(ByVal id As String) As GridCell
        ' Same search as GetDisplayedTagById but returns the cell holding the match instead of the
        ' tag.
        Dim rows As ArrayList = Me.GetRows(0, Me.RowCount)
        For Each row As GridRow In rows
            Dim cells As ArrayList = row.GetCells
            For Each cell As GridCell In cells
                For Each t As Parser.Tag In cell.GetDisplayedTag
                    If t.Identifier = id Then Return cell
                Next
            Next
        Next
        Return Nothing
    End Function

#Region "Get Cell, Column, Row Methods"
    ' Gets an indexed Cell, Column or Row From The Grid
    Public Function GetDoubleClickProcessTag() As Parser.Tag
        ' _selectStartInfo is the stored hit at the start of a selection; a hit outside the cell
        ' area resolves to Nothing here.
        If Me.GetCell(_selectStartInfo) Is Nothing Then Return Nothing

        ' Work on the span anchor so a double-click anywhere inside a spanned block targets the
        ' same tags.
        Dim c As GridCell = Me.GetCell(_selectStartInfo).SpannedBy
        If Not c.IsSectionHeader Then
            ' A single tag is chosen without any tag selection; with several, only an explicitly
            ' selected tag is returned. Section-header anchors never yield a tag.
            Dim tags() As Parser.Tag = c.TagsWithIndentifiers
            If tags.Length = 1 Then
                Return tags(0)
            ElseIf c.HasSelectedTags Then
                Return c.GetSelectedTag
            Else
                Return Nothing
            End If
        End If
        Return Nothing
    End Function

    Public Function GetCell(ByVal rowIndex As Integer, ByVal colIndex As Integer) As GridCell
        ' Rejects negative and too-large indices, so header hits, which report -1, get Nothing
        ' instead of an exception.
        If rowIndex >= 0 AndAlso rowIndex < Me.RowCount AndAlso colIndex >= 0 AndAlso colIndex < Me.ColumnCount Then
            Return DirectCast(Me.Rows(rowIndex).Cells(colIndex), GridCell)
        End If
        Return Nothing
    End Function
    Public Function GetCells(ByVal rowIndex As Integer, ByVal colIndex As Integer, ByVal rowCount As Integer, ByVal colCount As Integer) As ArrayList
        ' Scans all cells rather than indexing, so a rectangle partly or wholly off the grid
        ' simply returns the cells that exist.
        Dim result As New ArrayList
        For Each row As GridRow In Me.Rows
            For Each gc As GridCell In row.Cells
                If gc.RowIndex >= rowIndex AndAlso gc.ColumnIndex >= colIndex Then
                    If gc.RowIndex < rowIndex + rowCount AndAlso gc.ColumnIndex < colIndex + colCount Then
                        result.Add(gc)
                    End If
                End If
            Next
        Next
        Return result
    End Function

    Public Function GetColumn(ByVal colIndex As Integer) As GridColumn
        If colIndex >= 0 AndAlso colIndex < Me.ColumnCount Then
            Return DirectCast(Me.Columns(colIndex), GridColumn)
        End If
        Return Nothing
    End Function
    Public Function GetColumns(ByVal colIndex As Integer, ByVal colCount As Integer) As ArrayList
        Dim results As New ArrayList
        ' Out-of-range indices are skipped. Example: GetColumns(-1, 3) returns columns 0 and 1
        ' when the grid has at least two columns.
        For col As Integer = colIndex To colIndex + colCount - 1
            If col >= 0 AndAlso col < Me.ColumnCount Then
                results.Add(Me.Columns(col))
            End If
        Next

        Return results
    End Function

    Public Function GetRow(ByVal rowIndex As Integer) As GridRow
        If rowIndex >= 0 AndAlso rowIndex < Me.RowCount Then
            Return DirectCast(Me.Rows(rowIndex), GridRow)
        End If
        Return Nothing
    End Function
    Public Function GetRows(ByVal rowIndex As Integer, ByVal rowCount As Integer) As ArrayList
        Dim results As New ArrayList
        ' Same clipping as GetColumns. GetRows(0, RowCount) is how the tag searches above
        ' enumerate every row.
        For row As Integer = rowIndex To rowIndex + rowCount - 1
            If row >= 0 AndAlso row < Me.RowCount Then
                results.Add(Me.Rows(row))
            End If
        Next
        Return results
    End Function

    Public Function GetCell(ByVal hit As DataGridView.HitTestInfo) As GridCell
        If hit Is Nothing Then Return Nothing
        ' Delegates to the index overload, so a null hit or any header hit yields Nothing.
        Return Me.GetCell(hit.RowIndex, hit.ColumnIndex)
    End Function
    Public Function GetRowHeaderCell(ByVal hit As DataGridView.HitTestInfo) As RowHeaderCell
        If hit Is Nothing Then Return Nothing
        ' A row-header hit has a valid row and a negative column index; any other hit returns
        ' Nothing.
        If hit.RowIndex >= 0 AndAlso hit.RowIndex < Me.RowCount AndAlso hit.ColumnIndex < 0 Then
            Dim row As GridRow = DirectCast(Me.Rows(hit.RowIndex), GridRow)
            Return DirectCast(row.HeaderCell, RowHeaderCell)
        End If
        Return Nothing
    End Function
    Public Function GetColumnHeaderCell(ByVal hit As DataGridView.HitTestInfo) As ColumnHeaderCell
        If hit Is Nothing Then Return Nothing
        ' A column-header hit has a valid column and a negative row index.
        If hit.ColumnIndex >= 0 AndAlso hit.ColumnIndex < Me.ColumnCount AndAlso hit.RowIndex < 0 Then
            Dim col As GridColumn = DirectCast(Me.Columns(hit.ColumnIndex), GridColumn)
            Return DirectCast(col.HeaderCell, ColumnHeaderCell)
        End If
        Return Nothing
    End Function
    Public Function GetColumnsWithSelectedCells() As ArrayList
        Dim results As New ArrayList
        For Each c As GridColumn In Me.Columns
            ' Uses GridColumn.GetSelectedCell, so a column qualifies when any of its cells is
            ' selected, without the whole column being selected.
            If c.GetSelectedCell.Count > 0 Then results.Add(c)
        Next
        Return results
    End Function
    Public Function GetRowsWithSelectedCells() As ArrayList
        Dim results As New ArrayList
        For Each r As GridRow In Me.Rows
            ' Row counterpart: a row is included when at least one of its cells is selected.
            If r.GetSelectedCell.Count > 0 Then results.Add(r)
        Next
        Return results
    End Function
#End Region
#End Region
End Class
