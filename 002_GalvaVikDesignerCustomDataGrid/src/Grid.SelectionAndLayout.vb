' Implements the grid's selection model (rows, columns, spanned cells and tags inside cells),
' tells listeners when the tag in focus changes, removes rows and columns while keeping cell spans
' consistent, and exports the grid as a DataLayout. Selection changes go through ClearAllSelection
' and then set flags on rows, columns or span owners; SetTagSelected ends by calling
' RaiseCurrentTagChangedIfNecessary, which keeps _currentTagtId in step with what is shown. Row
' and column removal first stages every span and value change in a two-level Hashtable through
' UpdateNewValueHashtable, applies it with ProcessNewValueHT, and only then removes the row or
' column. GetDataLayout trims empty trailing rows and columns, widens the bounds to whole spans,
' and groups rows by section header rows.
Imports System.ComponentModel

Imports GalvaVik.Designer.Support
Imports GalvaVik.CSharpUtilities.MenuManagers

Partial Public Class Grid
    Inherits DataGridView
    Implements ISupportsEdit
#Region "Members"

    '''<summary>Stores graphic object of this drawing</summary>
    Private _graphics As Graphics

#End Region
#Region "Events"
    ''' <summary>
    ''' Raised by RaiseCurrentTagChangedIfNecessary with the newly focused tag, or with Nothing when
    ''' focus leaves all tags.
    ''' </summary>
    Public Event CurrentTagChanged As CurrentTagChangedEventHandler
#End Region
#Region "Mehtods"
    ''' <summary>
    ''' Checks only the column-0 cell of each row from fromRow to fromRow+numOfRow-1; a numOfRow of
    ''' zero or less returns False without reading any cell.
    ''' </summary>
    Public Function HasSectionHeader(ByVal fromRow As Integer, ByVal numOfRow As Integer) As Boolean
        For i As Integer = 0 To numOfRow - 1
            If Me.GetCell(fromRow + i, 0).IsSectionHeader = True Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function HasTag(ByVal id As String) As Boolean
        ' Scans every cell in the grid and returns True at the first cell whose GetTagByName finds
        ' the id, so the cost grows with the cell count.
        Dim cells As ArrayList = Me.GetCells(0, 0, Me.RowCount, Me.ColumnCount)
        For Each cell As GridCell In cells
            Dim cellTag As Parser.Tag = cell.GetTagByName(id)
            If Not cellTag Is Nothing Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Clear all existing selection
    ''' </summary>
    Public Sub ClearAllSelection()
        ' Row and column flags are cleared first, and then every cell in the grid, so no selection
        ' of any kind survives.
        For Each r As GridRow In Me.Rows
            r.Selected = False
        Next
        For Each c As GridColumn In Me.Columns
            c.Selected = False
        Next
        ' GetSpannedCells takes column arguments before row arguments, unlike GetCells, so
        ' ColumnCount comes before RowCount here.
        Dim spannedCells As ArrayList = Me.GetSpannedCells(0, 0, Me.ColumnCount, Me.RowCount)
        For Each sc As GridCell In spannedCells
            sc.Selected = False
            sc.ClearSelectedTag()
        Next
    End Sub
    ''' <summary>
    ''' Set all cells in spanned cells to be selected
    ''' </summary>
    Public Overloads Sub SetSpannedCellSelected(ByVal fromCol As Integer, ByVal fromRow As Integer, ByVal numOfCol As Integer, ByVal numOfRow As Integer)
        ' When the current selection already matches the requested cells exactly (same count,
        ' every selected cell requested), nothing changes, so a selected tag inside those cells
        ' survives a repeated click on the same cell.
        Dim cells As ArrayList = Me.GetSpannedCells(fromCol, fromRow, numOfCol, numOfRow)
        Dim selectedCells As ArrayList = Me.GetSelectedCells()
        Dim shouldClear As Boolean = False
        If cells.Count = selectedCells.Count Then
            For Each selectedCell As GridCell In selectedCells
                If Not cells.Contains(selectedCell) Then
                    shouldClear = True
                    Exit For
                End If
            Next
        Else
            shouldClear = True
        End If
        ' In every other case the whole selection is replaced, and each newly selected cell loses
        ' its selected tag.
        If shouldClear Then
            Me.ClearAllSelection()

            ' Set the selection flag to be true
            For Each sCell As GridCell In cells
                sCell.Selected = True
                sCell.ClearSelectedTag()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Selects the first cell, in GetCells order, that holds a tag with this id, marks that tag and
    ''' scrolls the cell into view; when no cell has it and removeTagMissing is True, all selection
    ''' and the current cell are cleared.
    ''' </summary>
    Public Overloads Sub SetTagSelected(ByVal id As String, ByVal removeTagMissing As Boolean)
        Try
            Dim cells As ArrayList = Me.GetCells(0, 0, Me.RowCount, Me.ColumnCount)
            For Each c As GridCell In cells
                Dim foundTag As Parser.Tag = c.GetTagByName(id)
                If Not foundTag Is Nothing Then
                    Dim index As Integer = c.GetTagIndex(foundTag)
                    Me.ClearAllSelection()
                    ' ClearAllSelection has just emptied the selection, so the count check in
                    ' SetSpannedCellSelected fails and the cell is always selected here.
                    Me.SetSpannedCellSelected(c.ColumnIndex, c.RowIndex, 1, 1)
                    Me.CurrentCell = c
                    ' This has to come after SetSpannedCellSelected, because that call runs
                    ' ClearSelectedTag on the cell and would otherwise unset the tag chosen here.
                    c.SetSelectedTag(index)
                    ' Records a hit test at the top-left corner of the cell's visible rectangle as
                    ' the anchor for later range selection.
                    Me._selectStartInfo = Me.HitTest(Me.GetCellDisplayRectangle(c.ColumnIndex, c.RowIndex, True).X, Me.GetCellDisplayRectangle(c.ColumnIndex, c.RowIndex, True).Y)
                    If c.Displayed = False Then
                        Try
                            ' Any exception raised while scrolling the cell to the top-left is
                            ' ignored, so the selection made above still stands.
                            Me.FirstDisplayedCell = c
                        Catch
                        End Try
                    End If
                    ' Leaving here still runs the Finally block, so the tag-changed check and the
                    ' repaint happen on every path, including when an exception is rethrown.
                    Exit Sub
                End If
            Next
            If removeTagMissing Then
                Me.ClearAllSelection()
                Me.CurrentCell = Nothing
                ' A hit test at (-1,-1) lies outside the grid, so the selection anchor points at
                ' nothing.
                Me._selectStartInfo = Me.HitTest(-1, -1)
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.RaiseCurrentTagChangedIfNecessary()
            Me.Refresh()
        End Try
    End Sub


    ''' <summary>
    ''' Replaces any selection with numOfCol whole columns starting at fromCol; an index past the
    ''' last column throws from the Columns indexer.
    ''' </summary>
    Public Overloads Sub SetColumnSelected(ByVal fromCol As Integer, ByVal numOfCol As Integer)
        Me.ClearAllSelection()

        For i As Integer = 0 To numOfCol - 1
            Dim c As GridColumn = CType(Me.Columns(i + fromCol), GridColumn)
            c.Selected = True
        Next
    End Sub

    ''' <summary>
    ''' Replaces any selection with numOfRow whole rows starting at fromRow; it throws the same way
    ''' as the column version when the range runs past the last row.
    ''' </summary>
    Public Overloads Sub SetRowSelected(ByVal fromRow As Integer, ByVal numOfRow As Integer)
        Me.ClearAllSelection()

        For i As Integer = 0 To numOfRow - 1
            Dim r As GridRow = CType(Me.Rows(i + fromRow), GridRow)
            r.Selected = True
        Next
    End Sub

    ''' <summary>
    ''' When no list is passed, every cell in the grid is searched; the result is True as soon as
    ''' one cell reports a selected tag.
    ''' </summary>
    Public Overloads Function HasSelectedTag(Optional ByVal cells As ArrayList = Nothing) As Boolean
        If cells Is Nothing Then
            cells = Me.GetCells(0, 0, Me.RowCount, Me.ColumnCount)
        End If

        For Each cell As GridCell In cells
            If cell.HasSelectedTags = True Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Maps a mouse position over a cell to the line index in its owner's formatted text where an
    ''' insert should go; a cell covered by another cell gets the line count, meaning append at the
    ''' end, and an owner with no lines gets 0.
    ''' </summary>
    Private Function GetInsertIndex(ByVal hit As HitTestInfo, ByVal mousePos As Point) As Integer
        Dim stringValue As String = ""
        Dim cellDisplayRect As System.Drawing.Rectangle = Me.GetCellDisplayRectangle(hit.ColumnIndex, hit.RowIndex, False)

        Dim contentBound As Rectangle = Me.Rows(hit.RowIndex).Cells(hit.ColumnIndex).ContentBounds()
        Dim mouseCell As GridCell = Me.GetCell(hit)
        Dim mouseDot As Drawing.Point
        Dim sidePosistion As Single
        Dim vetTable As String()
        Dim fontHeight As Integer

        Dim totalLines As Integer

        stringValue = mouseCell.StringValue
        vetTable = mouseCell.SpannedBy.FormattedValueArray()
        If vetTable.Length = 0 Then
            Return 0
        Else
            fontHeight = Me._fontHeight + Me._cellTextSpace
        End If
        ' Only a cell that owns its span is measured; the position is made relative to the text
        ' origin, 7 pixels in from the left and 10 down from the top.
        If mouseCell.SpannedBy Is mouseCell Then
            mouseDot = mousePos
            mouseDot.Y = mouseDot.Y - (cellDisplayRect.Top + 10)
            mouseDot.X = mouseDot.X - (cellDisplayRect.Left + 7)

            totalLines = Convert.ToInt32((mouseDot.Y) / (fontHeight))

            ' Clamped to the range 0 to the line count, so a click below the text gives the line
            ' count and a click above the origin gives 0.
            If totalLines > vetTable.Length Then
                totalLines = vetTable.Length
            End If
            If totalLines < 0 Then
                totalLines = 0
            End If

            'Try to move to previous element
            If totalLines > 0 Then
                ' When the mouse is right of the previous line's measured width plus a 14-pixel
                ' margin, the insert goes at the end.
                sidePosistion = SharedUtils.MeasureDisplayStringWidth(_graphics, vetTable(totalLines - 1), mouseCell.Style.Font) + 14
                If mouseDot.X > sidePosistion Then
                    Return vetTable.Length
                End If
            End If

            If vetTable.Length > totalLines Then
                ' The same end-of-text test is made against the line at the computed index, when
                ' that line exists.
                sidePosistion = SharedUtils.MeasureDisplayStringWidth(_graphics, vetTable(totalLines), mouseCell.Style.Font) + 14
                If mouseDot.X > sidePosistion Then
                    Return vetTable.Length
                End If
            End If

            Return totalLines

        Else
            Return vetTable.Length
        End If
    End Function

    ''' <summary>
    ''' Graphic
    ''' </summary>
    Public ReadOnly Property Graphic() As Graphics
        Get
            Return Me._graphics
        End Get
    End Property
    ''' <summary>
    ''' Exposes _layoutMgr; GetDataLayout and Position read the current DataLayout through it.
    ''' </summary>
    Public ReadOnly Property LayoutManager() As BaseLayout
        Get
            Return Me._layoutMgr
        End Get
    End Property
    Public Function IsShiftKeyDown() As Boolean
        ' Read through Windows Forms: user32's GetKeyState is not to be had under Mono.
        Return (Control.ModifierKeys And Keys.Shift) = Keys.Shift
    End Function
    ''' <summary>
    ''' Reads the Control modifier from Control.ModifierKeys, the same way as the Shift check.
    ''' </summary>
    Public Function IsCtrlKeyDown() As Boolean
        Return (Control.ModifierKeys And Keys.Control) = Keys.Control
    End Function

    ''' <summary>
    ''' Stages a change as cell, then property key, then value; writing the same cell and key again
    ''' overwrites the earlier value, so the last write wins.
    ''' </summary>
    Public Sub UpdateNewValueHashtable(ByVal ht As Hashtable, ByVal cell As GridCell, ByVal key As String, ByVal val As Object)
        If Not ht.Contains(cell) Then
            ht.Add(cell, New Hashtable)
        End If

        Dim cellHT As Hashtable = ht(cell)
        If cellHT.Contains(key) = True Then
            cellHT(key) = val
        Else
            cellHT.Add(key, val)
        End If
    End Sub

    ''' <summary>
    ''' Applies staged changes per cell in this order: spannedby, value, spannedby again, rowspan,
    ''' cellspan. Cells are visited in Hashtable order, which has no defined sequence, and keys
    ''' other than these four are ignored.
    ''' </summary>
    Public Sub ProcessNewValueHT(ByVal ht As Hashtable)
        Dim htEm As IDictionaryEnumerator = ht.GetEnumerator()
        While htEm.MoveNext()
            Dim cellHT As Hashtable = htEm.Value
            Dim cell As GridCell = htEm.Key

            If cellHT.Contains("spannedby") Then
                cell.SpannedBy = cellHT("spannedby")
            End If

            If cellHT.Contains("value") Then
                cell.Value = cellHT("value")
            End If

            If cellHT.Contains("spannedby") Then
                cell.SpannedBy = cellHT("spannedby")
            End If

            If cellHT.Contains("rowspan") Then
                cell.RowSpan = cellHT("rowspan")
            End If

            If cellHT.Contains("cellspan") Then
                cell.CellSpan = cellHT("cellspan")
            End If

        End While
    End Sub
    ''' <param name="raiseTagRemoveEvent">determines whether or not to raise remove command for tag removed</param>
    Public Sub RemoveRows(ByVal rowsToRemoved As ArrayList, ByVal raiseTagRemoveEvent As Boolean, ByVal deleteCells As Boolean)
        If deleteCells = False Then
            Dim cellsToBeRemoved As New ArrayList
            For Each row As GridRow In rowsToRemoved
                cellsToBeRemoved.AddRange(row.Cells)
            Next
            Me.RemoveCells(cellsToBeRemoved, raiseTagRemoveEvent)
        Else
            Dim tagsHT As New Hashtable
            Dim idList As New ArrayList

            For Each row As GridRow In rowsToRemoved
                For Each c As GridCell In (row.Cells)
                    ' Tags and ids are taken only from cells that own their span and have both
                    ' their top and bottom border flags set.
                    If c.SpannedBy Is c AndAlso c.Border.Top AndAlso c.Border.Bottom Then
                        If c.StringValue <> "" Then
                            Dim list As ArrayList = c.GetGenAndASPXTagsInAllDomLevel()
                            For Each genTag As Parser.Tag In list
                                If (genTag.HasIdentifier) Then
                                    ' Hashtable.Add throws ArgumentException if two removed cells
                                    ' hold tags with the same identifier.
                                    tagsHT.Add(genTag.Identifier, genTag)
                                End If
                            Next
                        End If
                        If AttributeType.HasAttribute(c.Attributes, "id") Then
                            idList.Add(AttributeType.GetAttributeValue(c.Attributes, "id"))
                        End If
                    End If
                Next

                Dim changeHT As New Hashtable

                For Each c As GridCell In (row.Cells)  'Set spannedby and value
                    ' An owner that spans down past this row hands ownership to the cell directly
                    ' below. Example: an owner at row 2 with rowspan 3 and cellspan 2 makes the
                    ' row-3 cell the owner with rowspan 2, cellspan 2 and the old text.
                    If c.SpannedBy Is c AndAlso c.RowSpan > 1 Then
                        Dim spannedCells As ArrayList = Me.GetSpannedCells(c.ColumnIndex, c.RowIndex, 1, 1)
                        Dim nextCell As GridCell = Me.GetCell(c.RowIndex + 1, c.ColumnIndex)
                        For Each sc As GridCell In spannedCells
                            Me.UpdateNewValueHashtable(changeHT, sc, "spannedby", nextCell)
                            Me.UpdateNewValueHashtable(changeHT, nextCell, "value", c.StringValue)
                        Next
                        Me.UpdateNewValueHashtable(changeHT, nextCell, "rowspan", c.RowSpan - 1)
                        Me.UpdateNewValueHashtable(changeHT, nextCell, "cellspan", c.CellSpan)
                        ' Changes are not applied yet, so nextCell.SpannedBy still refers to the
                        ' old owner c here.
                        Me.UpdateNewValueHashtable(changeHT, nextCell.SpannedBy, "rowspan", nextCell.SpannedBy.RowSpan - 1)

                    Else
                        ' Covered cells and single-row owners shorten their owner's span by one.
                        ' The value is read before any change is applied, so several covered cells
                        ' in the same row stage the same number: removing row 2 under an owner
                        ' with rowspan 3 and two columns yields 2, not 1.
                        Me.UpdateNewValueHashtable(changeHT, c.SpannedBy, "rowspan", c.SpannedBy.RowSpan - 1)
                    End If

                Next
                ' Staged values must be applied while the row still exists; after that the next
                ' row in the list is found by reference, because removal shifts row indices.
                Me.ProcessNewValueHT(changeHT)

                Me.Rows.Remove(row)

                If AttributeType.HasAttribute(row.Attributes, "id") Then
                    idList.Add(AttributeType.GetAttributeValue(row.Attributes, "id"))
                End If
            Next
            ' A single event is raised after all rows are gone; the tag list is built from
            ' tagsHT.Values, so it holds one tag per identifier.
            If raiseTagRemoveEvent Then
                RaiseEvent RemoveFromGrid(New RemoveFromGridEventArgs(New ArrayList(tagsHT.Values), idList))
            End If

        End If
    End Sub
    ''' <summary>
    ''' This method will remove columns from grid
    ''' </summary>
    ''' <param name="raiseTagRemoveEvent">determines wheter or not to raise gen:remove tag command</param>
    Public Sub RemoveColumns(ByVal colsToRemoved As ArrayList, ByVal raiseTagRemoveEvent As Boolean, ByVal deleteCells As Boolean)
        If Not deleteCells Then
            Dim cellsToBeRemoved As New ArrayList
            For Each col As GridColumn In colsToRemoved
                cellsToBeRemoved.AddRange(col.GetCells)
            Next
            Me.RemoveCells(cellsToBeRemoved, raiseTagRemoveEvent)
        Else
            Dim tagsHT As New Hashtable
            Dim idList As New ArrayList

            For Each col As GridColumn In colsToRemoved
                For Each row As GridRow In Rows
                    Dim c As GridCell = DirectCast(row.Cells(col.Index), GridCell)
                    If c.SpannedBy Is c AndAlso c.Border.Left AndAlso c.Border.Right AndAlso c.IsSectionHeader = False Then
                        If c.StringValue <> "" Then
                            Dim list As ArrayList = c.GetGenAndASPXTagsInAllDomLevel()
                            For Each genTag As Parser.Tag In list
                                If (genTag.HasIdentifier) Then
                                    tagsHT.Add(genTag.Identifier, genTag)
                                End If
                            Next
                        End If

                        If AttributeType.HasAttribute(c.Attributes, "id") Then
                            idList.Add(AttributeType.GetAttributeValue(c.Attributes, "id"))
                        End If
                    End If
                Next

                Dim changeHT As New Hashtable
                For Each row As GridRow In Rows
                    Dim c As GridCell = DirectCast(row.Cells(col.Index), GridCell)
                    ' An owner whose right border flag is False hands ownership to its right
                    ' neighbour, which keeps the rowspan and gets the cellspan reduced by one.
                    If c.Border.Right = False AndAlso c.SpannedBy Is c Then  'setProperty  cellspan, value, spannedby
                        Dim spannedCells As ArrayList = Me.GetSpannedCells(c.ColumnIndex, c.RowIndex, 1, 1)
                        Dim nextCell As GridCell = Me.GetCell(c.RowIndex, c.ColumnIndex + 1)
                        For Each sc As GridCell In spannedCells

                            Me.UpdateNewValueHashtable(changeHT, sc, "spannedby", nextCell)
                            Me.UpdateNewValueHashtable(changeHT, nextCell, "value", c.StringValue)
                        Next

                        Me.UpdateNewValueHashtable(changeHT, nextCell, "rowspan", c.RowSpan)
                        Me.UpdateNewValueHashtable(changeHT, nextCell, "cellspan", c.CellSpan - 1)
                        Me.UpdateNewValueHashtable(changeHT, nextCell.SpannedBy, "cellspan", nextCell.SpannedBy.CellSpan - 1)
                    Else
                        ' Every other cell shortens its owner's cellspan by one; repeated staging
                        ' from several covered cells collapses into one decrement, as in
                        ' RemoveRows.
                        Me.UpdateNewValueHashtable(changeHT, c.SpannedBy, "cellspan", c.SpannedBy.CellSpan - 1)
                    End If

                Next
                Me.ProcessNewValueHT(changeHT)

                ' The column is removed only after the staged span changes are applied, so
                ' col.Index stays valid for every row visited above.
                Me.Columns.Remove(col)
            Next

            If raiseTagRemoveEvent Then
                RaiseEvent RemoveFromGrid(New RemoveFromGridEventArgs(New ArrayList(tagsHT.Values), idList))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the same field as CurrentTagID; RaiseCurrentTagChangedIfNecessary is the only code
    ''' here that changes it.
    ''' </summary>
    Public ReadOnly Property CurrentTagName() As String
        Get
            Return Me._currentTagtId
        End Get
    End Property

    ''' <summary>
    ''' Chooses the focused tag: the explicitly selected tag if there is one. Failing that, it takes
    ''' the one tag shown across all selected span owners, but only when the current cell also shows
    ''' exactly one. Example: two selected cells each showing a tag give two visible tags, so no tag
    ''' is chosen.
    ''' </summary>
    Public Sub RaiseCurrentTagChangedIfNecessary(Optional ByVal enforced As Boolean = False)
        Dim selectedTag As Parser.Tag = Me.GetSelectedTag()
        Dim validTag As Parser.Tag = Nothing
        If selectedTag IsNot Nothing Then
            validTag = selectedTag
        ElseIf Me.CurrentCell IsNot Nothing Then
            Dim cells As ArrayList = Me.GetSelectedSpannedCells()
            Dim visibleTags As New ArrayList
            For Each c As GridCell In cells
                visibleTags.AddRange(c.GetDisplayedTag())
            Next
            If visibleTags.Count = 1 Then
                If CType(Me.CurrentCell, GridCell).GetDisplayedTag().Length = 1 Then
                    validTag = visibleTags(0)
                End If
            End If
        End If

        ' The event fires only when the identifier actually changes, to "" with Nothing or to a
        ' new identifier; enforced makes it fire with the current choice, which may be Nothing,
        ' even without a change.
        If validTag Is Nothing AndAlso Me._currentTagtId <> "" Then
            Me._currentTagtId = ""
            RaiseEvent CurrentTagChanged(Nothing)
        ElseIf validTag IsNot Nothing AndAlso validTag.Identifier <> Me._currentTagtId Then
            Me._currentTagtId = validTag.Identifier
            RaiseEvent CurrentTagChanged(validTag)
        ElseIf enforced = True Then
            RaiseEvent CurrentTagChanged(validTag)
        End If

    End Sub
    ''' <summary>
    ''' Sends an UpdateCBF command with InsideItemTemplate=false only for a tag whose name contains
    ''' GEN:FIELDLABEL, compared without regard to case, and only in a HEADER-section row; every
    ''' other case does nothing.
    ''' </summary>
    Public Sub RaiseUpdateCBFEventIfNecessary(ByVal tag As Parser.Tag, ByVal row As GridRow)
        Dim section As RowSectionType = GetRowSection(row)
        If section = RowSectionType.HEADER Then
            Dim isFieldLabel As Boolean = tag.Name.ToUpperInvariant.Contains("GEN:FIELDLABEL".ToUpperInvariant)
            If isFieldLabel Then
                Dim atts As New AttributeSet("InsideItemTemplate", "false")
                Dim myatts As New ArrayList
                myatts.Add(atts)

                RaiseSendCommand(New DataGridCommand(CommandType.UpdateCBF, tag, myatts))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds a new snapshot on each read. -1 marks a missing current cell or first displayed cell,
    ''' an empty name marks a missing layout or selected tag, and RightColumn and BottomRow are
    ''' always -1.
    ''' </summary>
    Public ReadOnly Property Position() As Position
        Get
            Dim pos As New Position(Nothing)
            If Me.CurrentCell Is Nothing Then
                pos.SelectedColumn = -1
                pos.SelectedRow = -1
            Else
                pos.SelectedColumn = Me.CurrentCell.ColumnIndex
                pos.SelectedRow = Me.CurrentCell.RowIndex
            End If

            If Me.FirstDisplayedCell Is Nothing Then
                pos.LeftColumn = -1
                pos.UpperRow = -1
            Else
                pos.LeftColumn = Me.FirstDisplayedCell.ColumnIndex
                pos.UpperRow = Me.FirstDisplayedCell.RowIndex
            End If

            If Me.LayoutManager Is Nothing OrElse Me.LayoutManager.DataLayout Is Nothing Then
                pos.LayoutName = ""
            Else
                pos.LayoutName = Me.LayoutManager.DataLayout.Name
            End If

            pos.RightColumn = -1
            pos.BottomRow = -1

            Dim selectedTag As Parser.Tag = Me.GetSelectedTag()
            If selectedTag Is Nothing Then
                pos.SelectedControlName = ""
            Else
                pos.SelectedControlName = selectedTag.Identifier
            End If

            Return pos
        End Get
    End Property

    Public ReadOnly Property CurrentTagID() As String
        Get
            Return Me._currentTagtId
        End Get
    End Property

    ''' <summary>
    ''' Builds a DataLayout from the grid's span owners. Unless includeEmptyRowsAndCols is set,
    ''' empty trailing rows and columns are trimmed; getSelectedOnly keeps only selected cells;
    ''' cmdForGallery turns off trimming of gallery body rows.
    ''' </summary>
    Public Function GetDataLayout(Optional ByVal includeEmptyRowsAndCols As Boolean = False, Optional ByVal getSelectedOnly As Boolean = False, Optional ByVal cmdForGallery As Boolean = False) As DataLayout
        Dim rowList As New ArrayList
        Dim row As New ArrayList
        Dim empty As Boolean = True
        Dim maxColIndex As Integer = 0
        Dim maxRowIndex As Integer = 0
        If includeEmptyRowsAndCols Then ' set the max and min col and row to min and max posible
            maxColIndex = Me.ColumnCount - 1
            maxRowIndex = Me.RowCount - 1
        Else  ' adjust maxColIndex and maxRowIndex depends on empty or not empty from bottom to top and left to right, stop at not empty
            ' Find maxRowIndex
            For r As Integer = Me.RowCount - 1 To 0 Step -1
                ' Scans upward from the last row and stops at the first row with text, or at any
                ' HEADER or BODY row even when empty, so those sections are never trimmed.
                Dim currgrow As GridRow = Me.GetRow(r)
                Dim cells As ArrayList = currgrow.GetCells()
                empty = Not Me.HasNonEmptyCell(cells)
                maxRowIndex = r
                If Me.GetRowSection(currgrow) = RowSectionType.HEADER OrElse Me.GetRowSection(currgrow) = RowSectionType.BODY Then
                    Exit For
                ElseIf empty = False Then
                    Exit For
                End If
            Next

            ' Find maxColIndex
            For col As Integer = Me.ColumnCount - 1 To 0 Step -1
                ' Scans leftward and stops at the first column holding text; when every column is
                ' empty, the bound ends at column 0.
                Dim curgcol As GridColumn = Me.GetColumn(col)
                Dim cells As ArrayList = curgcol.GetCells()
                empty = Not Me.HasNonEmptyCell(cells)
                maxColIndex = col
                If empty = False Then
                    Exit For
                End If
            Next

            ' Grows the bounds one step per pass while a span crosses them. Example: maxRowIndex 4
            ' and cell (4,1) owned by (3,1) with rowspan 3 (rows 3 to 5) gives 5; the next pass
            ' finds nothing crossing and stops.
            Do
                Dim rowSpanGridBound As Boolean = False
                Dim cellSpanGridBound As Boolean = False
                For r As Integer = 0 To maxRowIndex
                    For c As Integer = 0 To maxColIndex
                        Dim cell As GridCell = Me.GetCell(r, c)
                        Dim spannedByCell As GridCell = cell.SpannedBy
                        If cell.RowIndex = maxRowIndex AndAlso spannedByCell.RowIndex + spannedByCell.RowSpan - 1 > maxRowIndex Then
                            rowSpanGridBound = True
                        End If
                        If cell.ColumnIndex = maxColIndex AndAlso spannedByCell.ColumnIndex + spannedByCell.CellSpan - 1 > maxColIndex Then
                            cellSpanGridBound = True
                        End If
                    Next
                Next
                If rowSpanGridBound Then
                    maxRowIndex += 1
                End If
                If cellSpanGridBound Then
                    maxColIndex += 1
                End If
                If Not rowSpanGridBound AndAlso Not cellSpanGridBound Then
                    Exit Do
                End If
            Loop
        End If

        ' This is the loop to create datalayout RetVal
        For i As Integer = 0 To maxRowIndex
            Dim currgrow As GridRow = Me.GetRow(i)
            ' A section header row closes the rows gathered since the previous header. They are
            ' kept when that section had text, when empty rows are included, or when the header
            ' row is itself in the HEADER or BODY section.
            If currgrow.IsSectionHeader() Then
                If empty = False OrElse includeEmptyRowsAndCols = True Then
                    rowList.AddRange(DirectCast(row.ToArray(GetType(RowControl)), RowControl()))
                Else
                    If (Me.GetRowSection(currgrow) = RowSectionType.HEADER OrElse Me.GetRowSection(currgrow) = RowSectionType.BODY) Then
                        rowList.AddRange(DirectCast(row.ToArray(GetType(RowControl)), RowControl()))
                    End If
                End If
                row = New ArrayList
                empty = True
            End If

            If currgrow.IsSectionHeader() = False Then
                Dim arrayOfCells As New ArrayList


                For j As Integer = 0 To maxColIndex

                    Dim currCell As GridCell = Me.GetCell(i, j)

                    ' Only span owners emit a ColumnControl; covered cells add nothing, so a row's
                    ' control count can be below maxColIndex+1.
                    If currCell.SpannedBy Is currCell Then
                        ' With getSelectedOnly, an owner is kept when the cell, its row or its
                        ' column is selected; otherwise the GoTo skips adding it.
                        If getSelectedOnly Then
                            If currCell.Selected Then
                                GoTo SELECTED
                            End If

                            If currCell.Row.Selected Then
                                GoTo SELECTED
                            End If

                            If Not currCell.Column.Selected Then
                                GoTo NOTSELECTED
                            End If

SELECTED:
                            arrayOfCells.Add(currCell.GetColumnControl())
                        Else
                            arrayOfCells.Add(currCell.GetColumnControl())
                        End If
                    End If
NOTSELECTED:
                    ' Emptiness uses each cell's own text, covered and unselected cells included,
                    ' so a section counts as having text even when none of its text is exported.
                    If currCell.StringValue <> "" Then
                        empty = False
                    End If
                Next
                ' A row that emitted no controls is left out of the layout entirely.
                If arrayOfCells.Count > 0 Then   ' Trim empty columns only from right
                    Dim r As RowControl = currgrow.GetRowControl()

                    ' In BADGEC and GALLERY layouts, BODY rows lose trailing controls with empty
                    ' values. A row whose controls are all empty is still added, with an empty
                    ' Cell array.
                    If (LayoutManager.DataLayout.Type = LayoutType.BADGEC) OrElse (LayoutManager.DataLayout.Type = LayoutType.GALLERY) Then
                        If (Not cmdForGallery) AndAlso (Me.GetRowSection(currgrow) = RowSectionType.BODY) Then
                            Dim col As ColumnControl
                            Do While arrayOfCells.Count > 0
                                col = CType(arrayOfCells(arrayOfCells.Count - 1), ColumnControl)
                                If col.Value <> "" Then
                                    Exit Do
                                Else
                                    Dim removeObj As New Object()
                                    removeObj = arrayOfCells(arrayOfCells.Count - 1)
                                    arrayOfCells.Remove(removeObj)
                                End If
                            Loop
                        End If
                    End If

                    r.Cell = DirectCast(arrayOfCells.ToArray(GetType(ColumnControl)), ColumnControl())
                    row.Add(r)
                End If
            End If
        Next

        ' Flushes the section after the last row, since no header row follows it to close it.
        If empty = False OrElse includeEmptyRowsAndCols = True Then
            rowList.AddRange(DirectCast(row.ToArray(GetType(RowControl)), RowControl()))
        End If
        ' Requires LayoutManager and its DataLayout to be set; the result starts from its Clone,
        ' and Row and TableAttributes are then replaced.
        Dim resultLayout As DataLayout = Me.LayoutManager.DataLayout.Clone
        resultLayout.Row = DirectCast(rowList.ToArray(GetType(RowControl)), RowControl())
        resultLayout.TableAttributes = AttributeType.Clone(Me._tableAttributes)

        Return resultLayout
    End Function

    Private Sub UpdateColumnHeaderText()
        For Each col As GridColumn In Me.Columns
            col.HeaderText = Me.GetColumnName(col.Index)
        Next
    End Sub

    ''' <summary>
    ''' Numbers data rows from 1 and gives section header rows no text. Example: header, data, data,
    ''' header, data becomes blank, 1, 2, blank, 3.
    ''' </summary>
    Private Sub UpdateRowHeaderText()
        Dim j As Integer = 1
        For Each r As GridRow In Me.Rows
            If Me.GetCell(r.Index, 0).IsSectionHeader() Then
                DirectCast(r.HeaderCell, RowHeaderCell).HeaderText = Nothing
            Else
                DirectCast(r.HeaderCell, RowHeaderCell).HeaderText = Convert.ToString(j)
                j = j + 1
            End If
        Next
    End Sub

    ' Check whether there is a non-empty cell in a list of grid cells
    Public Function HasNonEmptyCell(ByVal cells As ArrayList) As Boolean
        For Each cell As GridCell In cells
            If (cell.SpannedBy.StringValue <> "") Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns False as soon as any row section has a first cell according to
    ''' GetFirstCellInSection; with no sections the result is True.
    ''' </summary>
    Public Function IsAllSectionEmpty() As Boolean
        For i As Integer = 0 To _layoutMgr.RowSections.Length - 1
            Dim size As Integer = Me.GetSectionRowSize(i)
            Dim cell As GridCell = Me.GetFirstCellInSection(i)
            If cell IsNot Nothing Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Keeps only cells that own their span, in input order; a Nothing list gives an empty list,
    ''' not Nothing.
    ''' </summary>
    Public Shared Function FilterNonSpannedCell(ByVal cells As ArrayList) As ArrayList
        Dim retVal As New ArrayList
        If Not cells Is Nothing Then
            For Each c As GridCell In cells
                If c.SpannedBy Is c Then
                    retVal.Add(c)
                End If
            Next
        End If
        Return retVal
    End Function

#End Region
End Class
