#Region " Imports "

Imports System.ComponentModel

Imports GalvaVik.CSharpUtilities
Imports GalvaVik.Utilities
Imports GalvaVik.CSharpUtilities.MenuManagers
Imports GalvaVik.Export.Windows

Imports GalvaVik.BaseForms
Imports GalvaVik.Designer.CustomDataGrid.Layout
Imports GalvaVik.Parser

#End Region

'-------------------------------------------------------------------------------
'Class:	    Grid
'Purpose:	This class is the custom grid class used to design HTML layouts
'-------------------------------------------------------------------------------

Partial Public Class Grid
    Inherits System.Windows.Forms.DataGridView
    Implements ISupportsEdit

    Public Sub alignCenterMI_Click(ByVal sender As Object, ByVal e As EventArgs)
        'Modify the align center attribute for all cells in the selected region of the grid
        If Utils.SetTextAlignment(GetCellsInSelectedRegion, TextAlignmentType.Center) Then
            ' The layout is rebuilt and announced only when Utils reports a change. Refresh
            ' runs either way, and the other alignment handlers follow the same pattern.
            RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False, False), CurrentCell, FirstDisplayedCell))
        End If

        Refresh()
    End Sub

    Public Sub alignRightMI_Click(ByVal sender As Object, ByVal e As EventArgs)
        'Modify the align right attribute for all cells in the selected region of the grid
        If Utils.SetTextAlignment(GetCellsInSelectedRegion, TextAlignmentType.Right) Then
            RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False, False), CurrentCell, FirstDisplayedCell))
        End If

        Refresh()
    End Sub

    Public Sub alignJustiyMI_Click(ByVal sender As Object, ByVal e As EventArgs)
        'Modify the align justify attribute for all cells in the selected region of the grid
        If Utils.SetTextAlignment(GetCellsInSelectedRegion, TextAlignmentType.Justify) Then
            RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False, False), CurrentCell, FirstDisplayedCell))
        End If

        Refresh()
    End Sub

    Public Sub alignTopMI_Click(ByVal sender As Object, ByVal e As EventArgs)
        'Modify the align top attribute for all cells in the selected region of the grid
        If Utils.SetVerticalAlignment(GetCellsInSelectedRegion, VerticalAlignmentType.Top) Then
            RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False, False), CurrentCell, FirstDisplayedCell))
        End If

        Refresh()
    End Sub

    Public Sub alignMiddleMI_Click(ByVal sender As Object, ByVal e As EventArgs)
        'Modify the align middle attribute for all cells in the selected region of the grid
        If Utils.SetVerticalAlignment(GetCellsInSelectedRegion, VerticalAlignmentType.Middle) Then
            RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False, False), CurrentCell, FirstDisplayedCell))
        End If

        Refresh()
    End Sub

    Public Sub alignBottomMI_Click(ByVal sender As Object, ByVal e As EventArgs)
        'Modify the align bottom attribute for all cells in the selected region of the grid
        If Utils.SetVerticalAlignment(GetCellsInSelectedRegion, VerticalAlignmentType.Bottom) Then
            RaiseEvent LayoutChanged(New LayoutChangedArgs(GetDataLayout(False, False, False), CurrentCell, FirstDisplayedCell))
        End If

        Refresh()
    End Sub

    Public Sub RaiseSendCommand(ByVal cmd As DataGridCommand)
        RaiseEvent SendCommand(cmd)
    End Sub

    Private _updateQuickEditorFunc As UpdateQuickEditorDelegate

    Public Sub SetUpdateQuickEditorFunc(ByVal updateQuickEditorFunc As UpdateQuickEditorDelegate)
        _updateQuickEditorFunc = updateQuickEditorFunc
    End Sub

    Private Function GetColumnName(ByVal col As Integer) As String
        Dim entire As Integer
        Dim remainder As Integer
        Dim tmp As String = ""

        ' Spreadsheet-style names: 0 gives "A", 25 gives "Z", 26 gives "AA", 52 gives "BA" and
        ' 702 gives "AAA". col must not be negative.
        entire = col \ 26
        remainder = col Mod 26

        Select Case entire
            Case 0
                tmp = Convert.ToChar(Convert.ToInt32("A"c) + remainder).ToString
            Case Else
                tmp = GetColumnName(entire - 1) + GetColumnName(remainder)
        End Select

        Return tmp
    End Function
    '-------------------------------------------------------------------------------
    '  Function:   	    Initialize Columns
    '  Purpose:		    Displays the list of columns in the layout, and resizes each column to the correct
    '                   default width of that column based on its attribute.
    '-------------------------------------------------------------------------------
    Private Sub InitializeCols(ByVal layout As DataLayout)
        'Add and resize columns
        If layout Is Nothing Then Exit Sub
        Dim layoutRows() As RowControl = layout.Row
        Dim colBinding() As Integer = GetRequiredColumnsWidth(layout)

        If layoutRows IsNot Nothing AndAlso layoutRows.Length > 0 Then
            ' colBinding is Nothing only when layout.Row is Nothing, which the check above
            ' rules out.
            Dim numCol As Integer = colBinding.Length
            Dim gridCols(numCol - 1) As GridColumn
            'Add columns
            If Me.ColumnCount = 0 Then
                For iCol As Integer = 0 To numCol - 1
                    Dim col As New GridColumn
                    col.HeaderText = GetColumnName(iCol)
                    col.Width = colBinding(iCol)
                    gridCols(iCol) = col
                Next
            End If
            Me.Columns.AddRange(gridCols)
        End If
    End Sub

    ''' <summary>
    ''' Scans row-major from (startRow, startCol) and wraps to column 0 on each later row.
    ''' Returns Point(row, column), which is the reverse of GetFirstEmptyCellLocation. When
    ''' every slot is Nothing it returns (0, 0), which cannot be told apart from a hit at the
    ''' origin.
    ''' </summary>
    Private Function GetFirstNonEmptyObj(ByVal objs As Object(,), ByVal startRow As Integer, ByVal startCol As Integer) As Point
        Dim numRow As Integer = objs.GetLength(0)
        Dim numCol As Integer = objs.GetLength(1)
        Dim i As Integer = startRow
        Dim j As Integer = startCol

        While i < numRow
            While j < numCol
                If objs(i, j) IsNot Nothing Then
                    Return New Point(i, j)
                End If
                j += 1
            End While
            j = 0
            i += 1
        End While

        Return New Point
    End Function

    '-------------------------------------------------------------------------------
    ' Function:		GetRequiredColumnsWidth
    ' Purpose:		Given the layout, return an array of column width by matching
    '               the number of aspFields in a given column to the corresponding entry
    '               in the array that defines the default width of each column
    '-------------------------------------------------------------------------------
    Private Function GetRequiredColumnsWidth(ByVal dataLayout As DataLayout) As Integer()
        Dim colBinding() As Integer
        Dim layoutRows() As RowControl = dataLayout.Row

        If layoutRows Is Nothing Then Return Nothing

        Dim firstNonEmptyLoc As Point
        Dim numRowInSection As Integer = dataLayout.GetNumOfBlockInRow
        Dim numCol As Integer
        ' Gallery and repeating table rows can hold different numbers of blocks, so the column
        ' count is the largest over all rows. numCol starts at 0.
        If dataLayout.Type = LayoutType.GalleryLayout OrElse dataLayout.Type = LayoutType.RepeatingTable Then
            If dataLayout.Row.Length > 1 Then
                'Multiple rows gallery columns defined only in the first row
                Dim thatRow As RowControl = Nothing
                For Each thatRow In dataLayout.Row
                    Dim numBlock As Integer = dataLayout.GetNumOfBlockInColForGallery(thatRow)
                    If numBlock > numCol Then
                        numCol = numBlock
                    End If
                Next
            Else
                numCol = dataLayout.GetNumOfBlockInCol(Nothing)
            End If
        Else
            numCol = dataLayout.GetNumOfBlockInCol(Nothing)
        End If

        ' Occupancy map where a slot that is not Nothing is free. Both arrays start out
        ' pointing to the same parser in each slot. Once a layout cell is placed, its slot and
        ' every slot its RowSpan x CellSpan covers become Nothing, so later cells skip them.
        ' Spans must fit inside numRowInSection x numCol or the index is out of range.
        Dim spannedCellLocCell(numRowInSection - 1, numCol - 1) As ASPXParser 'Also serve as a lookup to find whether a location is available
        Dim gridParserCell(numRowInSection - 1, numCol - 1) As ASPXParser
        For i As Integer = 0 To numRowInSection - 1
            For j As Integer = 0 To numCol - 1
                gridParserCell(i, j) = New ASPXParser
                spannedCellLocCell(i, j) = gridParserCell(i, j)
            Next
        Next

        firstNonEmptyLoc = New Point(0, 0)
        'Where is row control to display one row at a time in the layout
        For iRow As Integer = 0 To dataLayout.Row.Length - 1
            'Go through cells and parse contents into gridcolumn
            For iCol As Integer = 0 To dataLayout.Row(iRow).Cell.Length - 1
                Dim gridCells As Object 'this field store the mapping of grid cell to Rowcontrol meaning that one gridcell can be mapped to more than one control cell if it's spanned
                Dim iGridRowIndex As Integer
                Dim iGridColIndex As Integer
                Dim colText As String

                If dataLayout.Type = LayoutType.GalleryLayout OrElse dataLayout.Type = LayoutType.RepeatingTable Then
                    'Set the first non empty location index col as the current row.
                    'For as many columns as the specified row has in the gallery
                    firstNonEmptyLoc = New Point(iRow, 0)
                End If
                ' For gallery and repeating table layouts the search restarts at (iRow, 0) for
                ' every cell, so each layout row fills its own grid row. Other layout types
                ' continue from the last placed cell.
                firstNonEmptyLoc = GetFirstNonEmptyObj(spannedCellLocCell, firstNonEmptyLoc.X, firstNonEmptyLoc.Y)
                gridCells = spannedCellLocCell(firstNonEmptyLoc.X, firstNonEmptyLoc.Y)

                iGridRowIndex = firstNonEmptyLoc.X
                iGridColIndex = firstNonEmptyLoc.Y

                'Replace contents of first cell in an existing row to the row control cell contents
                colText = layoutRows(iRow).Cell(iCol).Value
                If colText <> Nothing Then
                    ' Only the top-left slot of a span receives the cell text, so a spanned
                    ' cell's width counts toward its first column alone.
                    gridParserCell(iGridRowIndex, iGridColIndex).Parse(colText)
                End If
                'This call may be unecessary (we should never be overwriting a cell)
                'We should always know how many real cells exist
                'Add new gridCell to gridCells and replace the row control cell's contents
                spannedCellLocCell(iGridRowIndex, iGridColIndex) = Nothing
                'Value and Map Manipulation for the spanned Cell Configuration
                For iRow1 As Integer = iGridRowIndex To layoutRows(iRow).Cell(iCol).RowSpan + iGridRowIndex - 1
                    For iCol1 As Integer = iGridColIndex To layoutRows(iRow).Cell(iCol).CellSpan + iGridColIndex - 1
                        ' The anchor slot is already cleared above, so this loop clears only
                        ' the rest of the span.
                        If iRow1 <> iGridRowIndex OrElse iCol1 <> iGridColIndex Then
                            spannedCellLocCell(iRow1, iCol1) = Nothing
                        End If
                    Next
                Next
            Next
            'Assume each subsequent row shows after the previous row and the same columns as the previous row
        Next

        Dim metaParser As New ASPXParser
        Dim colWidth As Integer

        ReDim colBinding(numCol - 1)

        For iCol As Integer = 0 To numCol - 1
            colWidth = 100
            For iRow As Integer = 0 To numRowInSection - 1
                'Get width of each cell, find max and replace in enclosing column 
                metaParser = gridParserCell(iRow, iCol)
                Dim modelList As ArrayList = metaParser.GenAndAspInCurrentDomLevel

                For Each modelTag As Tag In modelList
                    If modelTag.HasIdentifier Then
                        Using txtFont As New Font("Arial", 13, FontStyle.Regular, GraphicsUnit.Pixel, CType(0, Byte))
                        Dim colWidthInPixels As Integer
                        colWidthInPixels = _
                            CInt(CDec(SharedUtils.MeasureDisplayStringWidth(Graphic, modelTag.Identifier, txtFont)))

                        If colWidth < colWidthInPixels Then
                            colWidth = colWidthInPixels
                        End If
                        End Using
                    End If
                Next
            Next
            ' Width is at least 100 px, or the widest identifier measured in 13 px Arial, plus
            ' 14 px on each side. Example: a widest identifier of 150 px gives 178, and a
            ' column with no identifiers gives 128.
            colBinding(iCol) = colWidth + 14 + 14
        Next

        Return colBinding

    End Function

    '-------------------------------------------------------------------------------
    ' Function:		GetRequiredRowHeight
    ' Purpose:		Given the layout, return an array of row height by matching
    '               the number of aspFields in a given column to the corresponding entry
    '               in the array that defines the default width of each column
    '-------------------------------------------------------------------------------
    Private Function GetRequiredRowHeight(ByVal dataLayout As DataLayout, ByVal sectionType As RowSectionType) As Integer()
        Dim rowBinding() As Integer
        Dim layoutRows() As RowControl = dataLayout.GetRowsByType(sectionType)
        If layoutRows Is Nothing Then Return Nothing
        Dim firstNonEmptyLoc As Point
        Dim numBlock As Integer
        Dim numCol As Integer
        Dim numRowInSection As Integer = dataLayout.GetNumOfBlockInRowForSection(sectionType)
        ' Columns are counted over all layout rows, not only this section's. This matches
        ' GetRequiredColumnsWidth, so every section uses the same grid width.
        If dataLayout.Type = LayoutType.GalleryLayout OrElse dataLayout.Type = LayoutType.RepeatingTable Then
            If dataLayout.Row.Length > 1 Then
                'Multiple rows gallery columns defined only in the first row
                Dim thatRow As RowControl = Nothing
                For Each thatRow In dataLayout.Row
                    numBlock = dataLayout.GetNumOfBlockInColForGallery(thatRow)
                    If numBlock > numCol Then
                        numCol = numBlock
                    End If
                Next
            Else
                numCol = dataLayout.GetNumOfBlockInCol(Nothing)
            End If
        Else
            numCol = dataLayout.GetNumOfBlockInCol(Nothing)
        End If

        Dim spannedCellLocCell(numRowInSection - 1, numCol - 1) As ASPXParser 'Also serve as a lookup to find whether a location is available
        Dim gridParserCell(numRowInSection - 1, numCol - 1) As ASPXParser
        For i As Integer = 0 To numRowInSection - 1
            For j As Integer = 0 To numCol - 1
                gridParserCell(i, j) = New ASPXParser
                spannedCellLocCell(i, j) = gridParserCell(i, j)
            Next
        Next

        firstNonEmptyLoc = New Point(0, 0)
        'Where is row control to display one row at a time in the layout
        For iRow As Integer = 0 To layoutRows.Length - 1
            'Go through cells and parse contents into gridcolumn
            For iCol As Integer = 0 To layoutRows(iRow).Cell.Length - 1
                Dim gridCells As Object 'this field store the mapping of grid cell to Rowcontrol meaning that one gridcell can be mapped to more than one control cell if it's spanned
                Dim iGridRowIndex As Integer
                Dim iGridColIndex As Integer
                Dim colText As String

                If dataLayout.Type = LayoutType.GalleryLayout OrElse dataLayout.Type = LayoutType.RepeatingTable Then
                    'Set the first non empty location index col as the current row.
                    'For as many columns as the specified row has in the gallery
                    firstNonEmptyLoc = New Point(iRow, 0)
                End If
                firstNonEmptyLoc = GetFirstNonEmptyObj(spannedCellLocCell, firstNonEmptyLoc.X, firstNonEmptyLoc.Y)
                gridCells = spannedCellLocCell(firstNonEmptyLoc.X, firstNonEmptyLoc.Y)

                iGridRowIndex = firstNonEmptyLoc.X
                iGridColIndex = firstNonEmptyLoc.Y

                'Replace contents of first cell in an existing row to the row control cell contents
                colText = layoutRows(iRow).Cell(iCol).Value
                If colText <> Nothing Then
                    gridParserCell(iGridRowIndex, iGridColIndex).Parse(colText)
                End If
                'This call may be unecessary (we should never be overwriting a cell)
                'We should always know how many real cells exist
                'Add new gridCell to gridCells and replace the row control cell's contents
                spannedCellLocCell(iGridRowIndex, iGridColIndex) = Nothing
                'Value and Map Manipulation for the spanned Cell Configuration
                For iRow1 As Integer = iGridRowIndex To layoutRows(iRow).Cell(iCol).RowSpan + iGridRowIndex - 1
                    For iCol1 As Integer = iGridColIndex To layoutRows(iRow).Cell(iCol).CellSpan + iGridColIndex - 1
                        If iRow1 <> iGridRowIndex OrElse iCol1 <> iGridColIndex Then
                            spannedCellLocCell(iRow1, iCol1) = Nothing
                        End If
                    Next
                Next
            Next
            'Assume each subsequent row shows after the previous row and the same columns as the previous row
        Next

        Dim metaParser As New ASPXParser
        Dim cellTextHeight, rowHeight As Integer

        ReDim rowBinding(numRowInSection - 1)

        For iRow As Integer = 0 To numRowInSection - 1

            cellTextHeight = 0
            For iCol As Integer = 0 To numCol - 1
                'Get height of each cell, find max and replace in enclosing row 
                metaParser = gridParserCell(iRow, iCol)
                Dim modelList As ArrayList = metaParser.GenAndAspInCurrentDomLevel

                Dim modelTagsWithId As New ArrayList
                For Each modelTag As Tag In modelList
                    If modelTag.HasIdentifier Then
                        modelTagsWithId.Add(modelTag)
                    End If
                Next

                ' Each identifier tag in the cell takes one line of font height plus spacing.
                ' Example: with _fontHeight 13 and _cellTextSpace 4, three identifiers give
                ' 51.
                rowHeight = (_fontHeight + _cellTextSpace) * modelTagsWithId.Count

                If cellTextHeight < rowHeight Then
                    cellTextHeight = rowHeight
                End If
            Next
            ' Adds 17 px plus one more spacing, with a floor of 34 px. Example: 51 + 17 + 4 =
            ' 72, while an empty row gives 21 and is raised to 34.
            rowBinding(iRow) = cellTextHeight + 17 + _cellTextSpace

            If rowBinding(iRow) < 34 Then
                rowBinding(iRow) = 34
            End If

        Next

        Return rowBinding
    End Function
    '-------------------------------------------------------------------------------
    '  Function:   	    InitializeRows
    '  Purpose:		    Given the layout, figure out the height of each row
    '                   decided by the max cell height in each row - estimation
    '-------------------------------------------------------------------------------
    Private Sub InitializeRows(ByVal dataLayout As DataLayout, ByVal rowSection As RowSectionType, ByRef rowStartHeaderNumber As Integer)
        Dim layoutRows() As RowControl = dataLayout.GetRowsByType(rowSection)
        Dim rowHeightBinding() As Integer = GetRequiredRowHeight(dataLayout, rowSection)

        If layoutRows IsNot Nothing AndAlso layoutRows.Length > 0 Then
            Dim iCol As Integer = 0
            Dim iRow As Integer
            ' The number of grid rows follows the block count of the section, not
            ' layoutRows.Length, because spanned cells can need more grid rows than there are
            ' layout rows.
            Dim numRow As Integer = rowHeightBinding.Length
            'Add rows
            Dim gridRows(numRow - 1) As GridRow
            For iRow = 0 To numRow - 1
                Dim thisRow As New GridRow
                thisRow.Height = rowHeightBinding(iRow)
                gridRows(iRow) = thisRow
                ' rowStartHeaderNumber is ByRef, so numbering continues across sections.
                ' Example: starting at 1 with three rows writes 1, 2, 3 and leaves 4 for the
                ' next section.
                CType(thisRow.HeaderCell, RowHeaderCell).HeaderText = Convert.ToString(rowStartHeaderNumber)
                rowStartHeaderNumber += 1
            Next
            ' The flag is True only around this bulk add.
            _stopResetCurrentCell = True
            Me.Rows.AddRange(gridRows)
            _stopResetCurrentCell = False
        End If
    End Sub

    '-------------------------------------------------------------------------------
    '  Function:   	    InitializeGridCells
    '  Purpose:         Creates the GridCells corresponding to the layout.  Also populates the
    '                   GridRow with RowControls that belong to the layout.
    '-------------------------------------------------------------------------------
    Private Sub InitializeGridCells(ByVal dataLayout As DataLayout, ByVal rowSection As RowSectionType, ByRef rowStartHeaderNumber As Integer)
        Dim layoutRows() As RowControl = dataLayout.GetRowsByType(rowSection)
        If layoutRows IsNot Nothing AndAlso layoutRows.Length > 0 Then
            Dim lastCell As GridCell = GetFirstCellInSection(rowSection)

            ' Sized to the whole grid, but only the first rows are filled with this section's
            ' cells. Slots left Nothing count as occupied, so the search below never places a
            ' cell outside the section.
            Dim gridCells(RowCount - 1, ColumnCount - 1) As GridCell 'Also serve as a lookup to find whether a location is available
            Dim rowsInSection As ArrayList = GetRowsInSection(rowSection)

            ''Initialize binding map of GridCell to Layout.GridCell.  
            'More than one GridCell can occupy the same Layout.GridCell if the Layout.GridCell is spanned
            For iRow As Integer = 0 To rowsInSection.Count - 1
                Dim gridRow As GridRow = CType(rowsInSection(iRow), GridRow)
                For iCol As Integer = 0 To ColumnCount - 1
                    gridCells(iRow, iCol) = CType(gridRow.Cells(iCol), GridCell)
                Next
            Next

            'Go through cells and populate grid cell with the control cell's contents
            'Assume each subsequent row shows after the previous row and the same columns as the previous row
            Dim firstNolLoc As Point = New Point(0, 0)
            For iRow As Integer = 0 To layoutRows.Length - 1
                'Go through cells and parse contents into gridcell
                For iCol As Integer = 0 To layoutRows(iRow).Cell.Length - 1
                    'Map the row control's contents to the gridcell in the first unoccupied location
                    'this field store the mapping of grid cell to Rowcontrol meaning that one gridcell can be mapped to more than one control cell if it's spanned
                    firstNolLoc = GetFirstNonEmptyObj(gridCells, firstNolLoc.X, firstNolLoc.Y)
                    Dim gridCell As GridCell = gridCells(firstNolLoc.X, firstNolLoc.Y)
                    'Populate the GridCell with the RowControl
                    'This call passes the sharedProperty of the rowControl into the gridcell.
                    'When the gridCell's Attribute property is set with the new values, the sharedProperties are parsed for the change
                    gridCell.SetColumnControl(layoutRows(iRow).Cell(iCol))
                    'A gridcell is always spanned by itself
                    gridCell.SpannedBy = gridCell
                    'This call may be unecessary (we should never be overwriting a cell)
                    'We should always know how many real cells exist
                    gridCells(firstNolLoc.X, firstNolLoc.Y) = Nothing
                    'Associate the GridCell with the RowControl
                    If iCol = 0 Then
                        ' Only the first layout cell of each layout row attaches the
                        ' RowControl, and it goes to the grid row where that cell landed.
                        CType(Me.Rows(gridCell.RowIndex), GridRow).SetRowControl(layoutRows(iRow))
                    End If
                    'Map the gridcell's value to cells underlying it using a given row is spanned by the cells underlying it
                    For iRow2 As Integer = gridCell.RowIndex To layoutRows(iRow).Cell(iCol).RowSpan + gridCell.RowIndex - 1
                        For iCol2 As Integer = gridCell.ColumnIndex To layoutRows(iRow).Cell(iCol).CellSpan + gridCell.ColumnIndex - 1
                            If iRow2 <> gridCell.RowIndex OrElse iCol2 <> gridCell.ColumnIndex Then
                                Dim thisGridCell As GridCell = GetCell(iRow2, iCol2)
                                ' Covered cells point at their owner, and owners point at
                                ' themselves. Every populated cell therefore has a SpannedBy,
                                ' which GetLastRowWithData and GetLastColumnWithData read
                                ' without a check.
                                thisGridCell.SpannedBy = gridCell
                                ' gridCells is indexed from the section's first row, but
                                ' gridCell.RowIndex and iRow2 are absolute grid rows, so
                                ' lastCell's row and column are subtracted before the slot is
                                ' cleared. Example: if the section starts at grid row 5, a
                                ' covered cell at row 7 clears gridCells(2, ...).
                                gridCells(iRow2 - lastCell.RowIndex, iCol2 - lastCell.ColumnIndex) = Nothing
                            End If
                        Next
                    Next
                Next
            Next

        End If
    End Sub

    Private Sub InitializeEmptyCellsInSection(ByVal rowSection As RowSectionType)
        Dim rowsInSection As ArrayList = GetRowsInSection(rowSection)
        For Each gridRow As GridRow In rowsInSection
            For Each gridCell As GridCell In gridRow.Cells
                If gridCell.Value Is Nothing Then
                    If gridCell.LeftCell IsNot Nothing Then
                        ' An unfilled cell copies the attributes of the cell that owns its
                        ' left neighbour, minus "id" so the id is not duplicated. Cells in the
                        ' first column get no attributes, only the empty value.
                        Dim attrs As AttributeType() = AttributeType.Clone(gridCell.LeftCell.SpannedBy.Attributes)
                        If AttributeType.HasAttribute(attrs, "id") Then
                            attrs = AttributeType.RemoveAttribute(attrs, "id")
                        End If
                        gridCell.SetAttributes(attrs, True)
                    End If
                    ' After this the cell's Value is no longer Nothing, so
                    ' GetFirstEmptyCellLocation will not report it.
                    gridCell.Value = ""
                End If
            Next
        Next
    End Sub

    Public Sub ReplaceCells(ByVal dataLayout As DataLayout, ByVal startFromCell As GridCell, _
        Optional ByVal replaceRowAttribute As Boolean = False, Optional ByVal replaceCellAttribute As Boolean = False)
        Dim numCol As Integer
        Dim numRow As Integer
        numRow = dataLayout.GetNumOfBlockInRow
        numCol = dataLayout.GetNumOfBlockInCol(Nothing)

        ' Layout cells take cells from this list in order. A cell that is placed or covered by
        ' a span is removed, so later layout cells skip it. The list must hold at least as
        ' many cells as the layout places, or cellsToReplace(0) fails.
        Dim cellsToReplace As ArrayList = GetSpannedCells(startFromCell.ColumnIndex, startFromCell.RowIndex, numCol, numRow)

        Dim idsToRemove As New ArrayList
        Dim iRow As Integer
        Dim iCell As Integer
        Dim gridCell, thisGridCell As GridCell
        Dim gridRow As GridRow
        Dim sectionIndex As Integer
        For iRow = 0 To dataLayout.Row.Length - 1
            For iCell = 0 To dataLayout.Row(iRow).Cell.Length - 1
                gridCell = CType(cellsToReplace(0), GridCell)
                ' The old id is stripped and collected before the new control is set. All
                ' collected ids are sent in one RemoveFromGrid event after the loop, even when
                ' none were found.
                If AttributeType.HasAttribute(gridCell.Attributes, "id") Then
                    idsToRemove.Add(AttributeType.GetAttributeValue(gridCell.Attributes, "id"))
                    gridCell.SetAttributes(AttributeType.RemoveAttribute(gridCell.Attributes, "id"), False)
                End If

                gridCell.SetColumnControl(dataLayout.Row(iRow).Cell(iCell))
                gridCell.SpannedBy = gridCell
                sectionIndex = GetSectionIndex(gridCell.RowIndex)
                cellsToReplace.RemoveAt(0)

                If iCell = 0 Then
                    If replaceRowAttribute Then
                        gridRow = GetRow(gridCell.RowIndex)
                        ' Row ids are collected only when replaceRowAttribute is set.
                        If AttributeType.HasAttribute(gridRow.Attributes, "id") Then
                            idsToRemove.Add(AttributeType.GetAttributeValue(gridRow.Attributes, "id"))
                        End If
                        gridRow.SetRowControl(dataLayout.Row(iRow))
                    End If
                End If

                'Map the gridcell's value to cells underlying it using a given row is spanned by the cells underlying it
                For iRow1 As Integer = gridCell.RowIndex To dataLayout.Row(iRow).Cell(iCell).RowSpan + gridCell.RowIndex - 1
                    For iCol1 As Integer = gridCell.ColumnIndex To dataLayout.Row(iRow).Cell(iCell).CellSpan + gridCell.ColumnIndex - 1
                        If iRow1 <> gridCell.RowIndex OrElse iCol1 <> gridCell.ColumnIndex Then
                            thisGridCell = GetCell(iRow1, iCol1)
                            thisGridCell.SpannedBy = gridCell
                            cellsToReplace.Remove(thisGridCell)
                        End If
                    Next
                Next
            Next
        Next

        RaiseEvent RemoveFromGrid(New RemoveFromGridEventArgs(Nothing, idsToRemove))
    End Sub

    '-------------------------------------------------------------------------------
    ' Method:		InsertSectionHeader
    ' Purpose:		Add a row to the grid and designate it as the section header 
    '-------------------------------------------------------------------------------
    Private Sub InsertSectionHeader(ByVal headerName As String, ByVal rowSection As RowSectionType)
        'Add a row
        Rows.Add(New GridRow)
        'Set its properties
        GetRow(RowCount - 1).SetAsSectionHeader(headerName, rowSection)

        ' Header cells span themselves, so code that reads SpannedBy on every cell also works
        ' on header rows.
        For Each gridCell As GridCell In Rows(RowCount - 1).Cells
            gridCell.SpannedBy = gridCell
        Next
    End Sub

    Public Function GetFirstEmptyCellLocation() As Point
        For i As Integer = 0 To Rows.Count - 1
            For j As Integer = 0 To Rows(i).Cells.Count - 1
                If Rows(i).Cells(j).Value Is Nothing Then
                    ' Returns Point(column, row). A result of (0, 0) means either the top-left
                    ' cell is empty or no empty cell exists.
                    Return New Point(j, i)
                End If
            Next
        Next

        Return New Point
    End Function

    Public Function GetFirstCellInSection(ByVal sectionNum As Integer) As GridCell
        Dim curSectionIndex As Integer = 0

        ' With a single section the grid has no header rows, so the first grid cell is the
        ' section's first cell.
        If _layoutMgr.RowSections.Length > 1 Then
            For i As Integer = 0 To Rows.Count - 1
                If (Me.GetRow(i).IsSectionHeader) Then
                    If curSectionIndex = sectionNum Then
                        ' An empty section, where the header is the last row or is followed
                        ' directly by another header, returns Nothing. A sectionNum with no
                        ' matching header falls through to (0, 0).
                        If i + 1 = RowCount Then
                            Return Nothing
                        Else
                            If GetRow(i + 1).IsSectionHeader Then
                                Return Nothing
                            End If
                            Return GetCell(i + 1, 0)
                        End If
                    End If
                    curSectionIndex += 1
                End If
            Next
        End If

        Return GetCell(0, 0)
    End Function

    Public Function GetLastRowWithData() As GridRow
        For iRow As Integer = RowCount - 1 To 0 Step -1
            Dim thisGridRow As GridRow = GetRow(iRow)
            If Not thisGridRow.IsSectionHeader Then
                For Each thisGridCell As GridCell In thisGridRow.GetCells
                    ' Reads the owning cell's value, so a row covered by a span from above
                    ' counts as holding data.
                    If thisGridCell.SpannedBy.StringValue <> "" Then
                        Return thisGridRow
                    End If
                Next
            End If
        Next

        Return Nothing
    End Function

    Public Function GetLastColumnWithData() As GridColumn

        Dim thisColumn As GridColumn

        For iCol As Integer = ColumnCount - 1 To 0 Step -1
            thisColumn = GetColumn(iCol)

            For Each thisGridCell As GridCell In thisColumn.GetCells
                If thisGridCell.SpannedBy.StringValue <> "" Then
                    Return thisColumn
                End If
            Next
        Next

        Return Nothing
    End Function

    Public Function GetFirstNonHeaderCell() As GridCell
        For i As Integer = 0 To Rows.Count - 1
            If Me.GetRow(i).IsSectionHeader Then
                Continue For
            End If

            Return GetCell(i, 0)
        Next

        Return Nothing
    End Function

    Public Function GetSectionRowSize(ByVal sectionNum As Integer) As Integer
        Dim curSectionIndex As Integer = -1
        Dim rowOff As Integer = 0
        ' Without a leading header the grid holds one section, and its size is the whole row
        ' count.
        If GetCell(0, 0).IsSectionHeader Then
            ' curSectionIndex starts at -1 and each header raises it, so the loop stops on the
            ' row after the header of sectionNum. Example: sectionNum 0 with a header at row 0
            ' leaves rowOff at 1.
            While sectionNum > curSectionIndex
                If GetCell(rowOff, 0).IsSectionHeader Then
                    curSectionIndex += 1
                End If
                rowOff += 1
            End While

            Dim sectionRowCount As Integer = 0
            ' Counting ends at the next header, or when GetRow yields Nothing.
            While Me.GetRow(rowOff) IsNot Nothing AndAlso (Not GetCell(rowOff, 0).IsSectionHeader)
                rowOff += 1
                sectionRowCount += 1
            End While
            Return sectionRowCount
        Else
            Return Me.RowCount
        End If
    End Function

    Public Function GetRowSections() As RowSectionType()
        Return _layoutMgr.RowSections
    End Function

    Public Function GetCellSection(ByVal cell As GridCell) As RowSectionType
        Dim index As Integer = GetSectionIndex(cell.RowIndex)

        Return _layoutMgr.RowSections(index)
    End Function

    Public Function GetSectionHeaderRow(ByVal section As RowSectionType) As GridRow
        For Each row As GridRow In Me.Rows
            If row.IsSectionHeader Then
                If GetRowSection(row) = section Then
                    Return row
                End If
            End If
        Next

        Return Nothing
    End Function

    Public Function GetRowSection(ByVal row As GridRow) As RowSectionType
        Return GetCellSection(CType(row.Cells(0), GridCell))
    End Function

    Public Function GetSectionIndex(ByVal rowIndex As Integer) As Integer
        Dim currentIndex As Integer = -1

        If Me.Rows.Count = 0 OrElse Me.Columns.Count = 0 Then
            Throw New Exception("Unable to determine cell section")
        End If

        If _layoutMgr.RowSections.Length = 1 Then
            Return 0
        End If

        ' Header rows come before their sections and count toward them, so a header row
        ' returns its own section's index.
        For Each row As GridRow In Me.Rows
            If row.IsSectionHeader Then
                currentIndex += 1
            End If

            If rowIndex = row.Index Then
                Return currentIndex
            End If
        Next

        Throw New Exception("Unable to determine cell section")
    End Function

    Public Function GetFirstSelectedCellLocation() As Point
        For i As Integer = 0 To Rows.Count - 1
            For j As Integer = 0 To Rows(i).Cells.Count - 1
                If Rows(i).Cells(j).Selected Then
                    Return New Point(j, i)
                End If
            Next
        Next

        Return New Point
    End Function


    Public Function GetRowsInSection(ByVal section As RowSectionType) As ArrayList
        Dim sectionRows As New ArrayList

        For Each row As GridRow In Me.Rows
            ' Only the first contiguous run of matching rows is returned, and the section's
            ' header row is never included.
            If GetRowSection(row) = section AndAlso _
                    Not row.IsSectionHeader Then
                sectionRows.Add(row)
            ElseIf sectionRows.Count > 0 Then
                Exit For
            End If
        Next

        Return sectionRows
    End Function

    Public Function GetColumnInsertIndexUnderMouse(ByVal hit As System.Windows.Forms.DataGridView.HitTestInfo, ByVal mousePos As System.Drawing.Point) As Integer
        Dim col As GridColumn = GetColumn(hit.ColumnIndex)
        ' Returns -1 when GetColumn yields Nothing for the hit's column.
        If col Is Nothing Then
            Return -1
        End If

        Dim r As System.Drawing.Rectangle = GetCellDisplayRectangle(hit.ColumnIndex, _
            hit.RowIndex, False)
        Dim columnOffset As Integer = mousePos.X - r.Left
        ' A point in the right half of the cell means insert after it. Example: with left 100
        ' and width 80, a mouse X of 141 gives offset 41, which is more than 40, so the index
        ' plus one is returned. The division is floating point, so a width of 81 splits at
        ' 40.5.
        If columnOffset > r.Width / 2 Then
            Return hit.ColumnIndex + 1
        Else
            Return hit.ColumnIndex
        End If
    End Function

    Public Function GetRowInsertIndexUnderMouse(ByVal hit As System.Windows.Forms.DataGridView.HitTestInfo, ByVal mousePos As System.Drawing.Point) As Integer
        Dim row As GridRow = GetRow(hit.RowIndex)
        If row Is Nothing Then
            Return -1
        End If

        Dim r As System.Drawing.Rectangle = GetCellDisplayRectangle(hit.ColumnIndex, _
            hit.RowIndex, False)
        Dim rowOffset As Integer = mousePos.Y - r.Top
        ' Likewise, a point in the lower half of the cell means insert below the row.
        If rowOffset > r.Height / 2 Then
            Return hit.RowIndex + 1
        Else
            Return hit.RowIndex
        End If
    End Function

End Class
