' Lets a nested editor item, which has a start tag, an end tag and child items held in _itemList,
' act as an HTML table, row or cell. It maps logical row and column numbers to TR, TD and TH
' children by adding up ROWSPAN and COLSPAN values, counts rows and columns, and inserts, moves
' and deletes rows and cells. InsertRow, InsertColumn and the MoveItem methods build on the
' lookups FindRowByIndex, FindColumnByIndex and GetNumberOfColumns. The moves may first call
' InsertRow or InsertColumn to create a missing neighbour. Recursive walks share ByRef state or a
' caller's list to find selected items in item order, and structural changes set IsDirty and
' sometimes call Editor.ForceSlowRender.
Imports GalvaVik.Design.PageElements
Imports System.ComponentModel.Design

Namespace DesignerUI.PageBuilder

    Partial Friend Class HTMLEditor
        Implements HTMLUpdator

        '*****************************************************************************
        ' 
        ' Inner classes and methods used in the Editor are defined below
        '
        '*****************************************************************************
#Region "NestedHTMLItem"
        Partial Friend Class NestedHTMLItem
            Inherits HTMLItem

            'Nested items are ones that have a start tag
            'and an end tag.  All items inside the start
            'and end tag are child items and the start
            'and end tags plus all child tags are our 
            'starting range

            Private _itemList As System.Collections.ArrayList

            ''' <summary>
            ''' Returns the TR child that covers logical row rowIndex by adding each TR's ROWSPAN to
            ''' a running total until the total passes rowIndex. A missing, unparsable or
            ''' non-positive ROWSPAN counts as 1, and non-TR children are skipped. Example: rows
            ''' with ROWSPAN 1, 2 and 1 give totals 1, 3 and 4, so rowIndex 1 or 2 returns the
            ''' second row, and rowIndex 4 leaves row Nothing and returns False. A missing list or a
            ''' negative index returns False without touching row.
            ''' </summary>
            Friend Overrides Function FindRowByIndex(ByVal rowIndex As Integer, ByRef row As BaseItem, Optional ByVal ignoreSpan As Boolean = False) As Boolean
                If IsNothing(_itemList) Then Return False
                If rowIndex < 0 Then Return False

                Dim childItem As BaseItem
                Dim childEnum As System.Collections.IEnumerator
                Dim currentIndex As Integer = 0
                childEnum = _itemList.GetEnumerator()

                Do While childEnum.MoveNext()
                    childItem = CType(childEnum.Current, BaseItem)
                    If childItem.TagName = "TR" Then
                        row = childItem
                        Dim childRow As NestedHTMLItem
                        ' The same child is cast again so its attributes can be read through the
                        ' default indexer; TR children are expected to be NestedHTMLItem
                        ' instances.
                        childRow = CType(childEnum.Current, NestedHTMLItem)
                        Dim rowSpan As Integer = 1
                        Dim rowSpanString As String = childRow("ROWSPAN")
                        If rowSpanString <> "" Then
                            Try
                                rowSpan = Integer.Parse(rowSpanString)
                            Catch ex As Exception
                                Dim junk As String = ""
                            End Try
                            If rowSpan <= 0 Then rowSpan = 1
                        End If
                        ' The running total counts logical rows, so after adding this TR's span it
                        ' is the exclusive upper bound of the rows this TR covers.
                        currentIndex += rowSpan
                        If currentIndex > rowIndex Then
                            row = childItem
                            Return True
                        Else
                            If Not ignoreSpan Then
                                If rowSpan > 1 Then
                                    If currentIndex - 1 >= rowIndex Then
                                        row = childItem
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                    End If
                Loop
                row = Nothing
                Return False
            End Function

            ''' <summary>
            ''' Only a TABLE counts rows itself; any other nested item asks its parent, so a call on
            ''' a cell climbs through its row to the table, and falls back to the base class when
            ''' there is no parent. The table counts its direct TR children once each, whatever
            ''' their ROWSPAN, so this count can differ from the logical row numbers used by
            ''' FindRowByIndex.
            ''' </summary>
            Friend Overrides Function GetNumberOfRows() As Integer
                ' An item with no child list returns 0 here, before any delegation to its parent.
                If IsNothing(Me._itemList) Then Return 0

                If Me.TagName <> "TABLE" Then
                    If Not IsNothing(Me.ParentItem) Then
                        Return Me.ParentItem.GetNumberOfRows()
                    End If
                    Return MyBase.GetNumberOfRows()
                End If

                Dim childItem As BaseItem
                Dim childEnum As System.Collections.IEnumerator
                Dim rowCount As Integer = 0

                childEnum = _itemList.GetEnumerator()

                Do While childEnum.MoveNext()
                    childItem = CType(childEnum.Current, BaseItem)
                    If childItem.TagName = "TR" Then
                        rowCount += 1
                    End If
                Loop

                Return rowCount
            End Function

            ''' <summary>
            ''' For a TABLE the result is the widest row, using each TR's own count; for a TR it is
            ''' the sum of COLSPAN over its TD and TH children; other tags defer to the base class.
            ''' Example: a row holding TD, TD COLSPAN="3" and TH gives 1 + 3 + 1 = 5, and a table
            ''' with rows of 5 and 2 columns reports 5.
            ''' </summary>
            Friend Overrides Function GetNumberOfColumns() As Integer
                If IsNothing(Me._itemList) Then Return 0

                Dim colSpan As Integer

                Dim largestColumns As Integer = 0
                colSpan = 0

                If Me.TagName = "TABLE" Then
                    Dim childItem As BaseItem
                    Dim childEnum As System.Collections.IEnumerator

                    childEnum = _itemList.GetEnumerator()

                    Do While childEnum.MoveNext()
                        childItem = CType(childEnum.Current, BaseItem)
                        If childItem.TagName = "TR" Then
                            ' Each row computes its own width by calling this same method, which
                            ' takes the TR branch below.
                            colSpan = childItem.GetNumberOfColumns()
                            If colSpan > largestColumns Then largestColumns = colSpan
                        End If
                    Loop
                ElseIf Me.TagName = "TR" Then
                    Dim childItem As BaseItem
                    Dim childEnum As System.Collections.IEnumerator

                    childEnum = _itemList.GetEnumerator()

                    Do While childEnum.MoveNext()
                        childItem = CType(childEnum.Current, BaseItem)
                        If childItem.TagName = "TD" OrElse childItem.TagName = "TH" Then
                            Dim childCell As NestedHTMLItem
                            childCell = CType(childEnum.Current, NestedHTMLItem)
                            Dim colSpanString As String = childCell("COLSPAN")
                            colSpan = 1
                            If colSpanString <> "" Then
                                Try
                                    colSpan = Integer.Parse(colSpanString)
                                Catch ex As Exception
                                    Dim junk As String = ""
                                End Try
                                If colSpan <= 0 Then colSpan = 1
                            End If
                            largestColumns += colSpan
                        End If
                    Loop
                Else
                    largestColumns = MyBase.GetNumberOfColumns()
                End If

                Return largestColumns
            End Function

            ''' <summary>
            ''' Mirrors GetNumberOfColumns but takes the narrowest row of a TABLE. For a TR the
            ''' result equals GetNumberOfColumns, and any other tag returns the base class's
            ''' GetNumberOfColumns.
            ''' </summary>
            Friend Overrides Function GetMinimumNumberOfColumns() As Integer
                If IsNothing(Me._itemList) Then Return 0

                ' Integer.MaxValue marks that no TR has been seen yet; a table with no rows turns
                ' this marker back into 0 at the end.
                Dim smallestColumns As Integer = Integer.MaxValue
                If Me.TagName = "TABLE" Then
                    Dim childItem As BaseItem
                    Dim childEnum As System.Collections.IEnumerator

                    childEnum = _itemList.GetEnumerator()

                    Do While childEnum.MoveNext()
                        childItem = CType(childEnum.Current, BaseItem)
                        If childItem.TagName = "TR" Then
                            Dim colSpan As Integer = childItem.GetNumberOfColumns()
                            If colSpan < smallestColumns Then smallestColumns = colSpan
                        End If
                    Loop
                ElseIf Me.TagName = "TR" Then
                    ' A row sums spans, so its total must start from 0 and not from the MaxValue
                    ' marker.
                    smallestColumns = 0
                    Dim childItem As BaseItem
                    Dim childEnum As System.Collections.IEnumerator

                    childEnum = _itemList.GetEnumerator()

                    Do While childEnum.MoveNext()
                        childItem = CType(childEnum.Current, BaseItem)
                        If childItem.TagName = "TD" OrElse childItem.TagName = "TH" Then
                            Dim childCell As NestedHTMLItem
                            childCell = CType(childEnum.Current, NestedHTMLItem)
                            Dim colSpanString As String = childCell("COLSPAN")
                            Dim colSpan As Integer = 1
                            If colSpanString <> "" Then
                                Try
                                    colSpan = Integer.Parse(colSpanString)
                                Catch ex As Exception
                                    Dim junk As String = ""
                                End Try
                                If colSpan <= 0 Then colSpan = 1
                            End If
                            smallestColumns += colSpan
                        End If
                    Loop
                Else
                    smallestColumns = MyBase.GetNumberOfColumns()
                End If

                ' Example: a table with rows of 4, 2 and 3 columns yields 2, while a table with no
                ' TR children keeps the marker and yields 0.
                If smallestColumns = Integer.MaxValue Then smallestColumns = 0

                Return smallestColumns
            End Function

            ''' <summary>
            ''' Creates a new item with a fresh ID (IDPrefix plus Editor.NewID) and destinationRow
            ''' as its parent, copying only the model's own tag or text; the children of a nested
            ''' model are not copied. A nested TD or TH copy gets a single TextItem holding
            ''' SpecialNBSP in place of the model's content. The result is Nothing for non-nested
            ''' HTML tags starting with GEN: and for any item that is not nested, HTML, text or a
            ''' marker, so callers must check it.
            ''' </summary>
            Friend Function CloneItem(ByRef destinationRow As NestedHTMLItem, ByRef modelCell As BaseItem) As BaseItem
                Dim newCell As BaseItem
                newCell = Nothing
                If modelCell.IsNested Then
                    Dim modelNestedCell As NestedHTMLItem = CType(modelCell, NestedHTMLItem)
                    Dim tagHTML As String = modelNestedCell.StartTagHTML
                    Dim modelHTMLCell As HTMLItem
                    ' The model's StartTagHTML carries its start tag and attributes over to the
                    ' copy; InsertRow and InsertColumn remove ROWSPAN or COLSPAN from the result
                    ' afterwards.
                    modelHTMLCell = New NestedHTMLItem(Me.Editor, destinationRow, IDPrefix & Me.Editor.NewID().ToString, modelNestedCell.TagName, modelNestedCell.IsStartTag, tagHTML)
                    newCell = modelHTMLCell

                    If modelCell.TagName = "TD" OrElse modelCell.TagName = "TH" Then
                        Dim newNestedCell As NestedHTMLItem
                        newNestedCell = CType(newCell, NestedHTMLItem)
                        Dim newTextItem As TextItem
                        newTextItem = New TextItem(Me.Editor, newNestedCell, IDPrefix & Me.Editor.NewID().ToString, SpecialNBSP)
                    End If
                ElseIf modelCell.IsHTML Then
                    If Not modelCell.TagName.StartsWith("GEN:") Then
                        Dim modelHTMLCell As HTMLItem = CType(modelCell, HTMLItem)
                        newCell = New HTMLItem(Me.Editor, destinationRow, IDPrefix & Me.Editor.NewID().ToString, modelHTMLCell.TagName, modelHTMLCell.IsStartTag, modelHTMLCell.TagHTML)
                    End If
                ElseIf modelCell.IsText Then
                    Dim modelTextItem As TextItem = CType(modelCell, TextItem)
                    newCell = New TextItem(Me.Editor, destinationRow, IDPrefix & Me.Editor.NewID().ToString, modelTextItem.Text)
                ElseIf modelCell.IsMarker Then
                    Dim modelMarkerItem As MarkerItem = CType(modelCell, MarkerItem)
                    newCell = New MarkerItem(Me.Editor, destinationRow, IDPrefix & Me.Editor.NewID().ToString, modelMarkerItem.Type)
                End If
                Return newCell
            End Function

            ''' <summary>
            ''' itemIndex is a position in _itemList, not a logical row number, and must point at a
            ''' TR child. The new row copies that row's start tag and gets one clone per child of
            ''' the model row, so its cells hold only SpecialNBSP and have no ROWSPAN. The new row
            ''' is placed before the model row, or after it when insertBelow is True, and is
            ''' returned. A non-TABLE or an index past the end returns Nothing.
            ''' </summary>
            Friend Function InsertRow(ByVal itemIndex As Integer, Optional ByVal insertBelow As Boolean = False, Optional ByVal preserveSelection As Boolean = False) As NestedHTMLItem
                If Me.TagName <> "TABLE" Then Return Nothing
                If itemIndex >= _itemList.Count Then Return Nothing
                Dim modelRow As NestedHTMLItem
                modelRow = CType(_itemList(itemIndex), NestedHTMLItem)
                If IsNothing(modelRow) Then Return Nothing

                Dim newNestedRow As New NestedHTMLItem(Me.Editor, Me, IDPrefix & Me.Editor.NewID().ToString, "TR", True, modelRow.StartTagHTML)

                Dim childItem As BaseItem
                Dim newCell As BaseItem
                Dim modelCell As BaseItem
                For Each modelCell In modelRow.ItemList
                    newCell = CloneItem(newNestedRow, modelCell)
                    ' Unless preserveSelection is set, each new nested clone is selected. The
                    ' first one becomes the editor's most recently selected item only when no item
                    ' is recorded yet.
                    If Not IsNothing(newCell) AndAlso newCell.IsNested Then
                        If Not preserveSelection Then newCell.Selected = True
                        If IsNothing(Editor.MostRecentlySelectedItem(False)) Then Editor.MostRecentlySelectedItem(False) = newCell
                        Dim newNestedCell As NestedHTMLItem
                        newNestedCell = CType(newCell, NestedHTMLItem)
                        ' If ROWSPAN were kept, a clone of a spanning cell would again cover
                        ' several logical rows and shift the row numbers FindRowByIndex gives to
                        ' later rows.
                        newNestedCell.RemoveAttribute("ROWSPAN")
                    End If
                Next

                childItem = newNestedRow
                If insertBelow Then
                    ' Example: with the model row at position 2 and insertBelow True, the new row
                    ' goes to position 3; inserting at position 2 instead pushes the model row
                    ' down.
                    Dim nextIndex As Integer = itemIndex + 1
                    If nextIndex > _itemList.Count Then
                        nextIndex = nextIndex - 1
                    End If
                    InsertItem(nextIndex, childItem)
                Else
                    InsertItem(itemIndex, childItem)
                End If
                newNestedRow = CType(childItem, NestedHTMLItem)
                IsDirty = True
                Return newNestedRow
            End Function

            ''' <summary>
            ''' Adds one cell to each table row, next to the cell that covers logical column
            ''' columnIndex. It clones that cell's start tag and removes COLSPAN, so the new cell is
            ''' one column wide. Rows are visited by logical row number through FindRowByIndex until
            ''' the lookup fails, and rows with no cell covering the column get nothing.
            ''' insertToRight places the clone after the model cell instead of before it, and any
            ''' TABLE returns True whether or not a cell was added.
            ''' </summary>
            Friend Function InsertColumn(ByVal columnIndex As Integer, Optional ByVal insertToRight As Boolean = False, Optional ByVal preserveSelection As Boolean = False) As Boolean
                If Me.TagName <> "TABLE" Then Return False

                Dim numberOfColumns As Integer
                numberOfColumns = Me.GetNumberOfColumns()

                Dim numberOfRows As Integer
                numberOfRows = Me.GetNumberOfColumns()

                Dim currentRowIndex As Integer = 0
                Dim currentColumn As Integer = columnIndex
                Dim currentRow As NestedHTMLItem = Nothing
                Dim nextRow As BaseItem
                Dim modelCell As BaseItem
                nextRow = Nothing
                Dim lastRow As NestedHTMLItem = Nothing
                Do While Me.FindRowByIndex(currentRowIndex, nextRow)
                    currentRow = CType(nextRow, NestedHTMLItem)
                    modelCell = Nothing
                    Dim modelItem As NestedHTMLItem
                    Dim newItem As NestedHTMLItem
                    modelItem = Nothing
                    newItem = Nothing
                    ' A row with ROWSPAN above 1 is returned for several consecutive row numbers,
                    ' and comparing it with lastRow keeps it from receiving a second cell.
                    ' Example: a first row with ROWSPAN="2" is found for row numbers 0 and 1, so
                    ' only the pass for 0 inserts into it.
                    If currentRow IsNot lastRow AndAlso currentRow.FindColumnByIndex(currentColumn, modelCell) Then
                        'we use the item that is directly before where
                        'we want to insert
                        modelItem = CType(modelCell, NestedHTMLItem)
                        Dim insertIndex As Integer
                        ' The insert position is the model cell's position in the row's item list,
                        ' plus one when inserting to the right, so the clone lands directly beside
                        ' its model.
                        insertIndex = modelItem.ItemIndex()
                        If insertToRight Then insertIndex = insertIndex + 1

                        modelCell = modelItem
                        newItem = CType(CloneItem(currentRow, modelCell), NestedHTMLItem)
                        modelItem = CType(modelCell, NestedHTMLItem)
                        If Not IsNothing(newItem) AndAlso newItem.IsNested Then
                            If Not preserveSelection Then newItem.Selected = True
                            If IsNothing(Me.Editor.MostRecentlySelectedItem(False)) Then
                                Me.Editor.MostRecentlySelectedItem(False) = newItem
                            End If
                            ' If COLSPAN were kept, a clone of a wide cell would widen its row by
                            ' the model's whole span instead of by one column.
                            newItem.RemoveAttribute("COLSPAN")
                        End If
                        If Not IsNothing(newItem) Then
                            Dim modelHTMLItem As BaseItem
                            modelHTMLItem = CType(newItem, BaseItem)
                            currentRow.InsertItem(insertIndex, modelHTMLItem)
                            newItem = CType(modelHTMLItem, NestedHTMLItem)
                        End If
                    End If
                    lastRow = currentRow
                    currentRowIndex = currentRowIndex + 1
                Loop

                currentRow = CType(nextRow, NestedHTMLItem)
                IsDirty = True
                Return True
            End Function

            ''' <summary>
            ''' Finds a direct child by ID and reports its logical column, which is the sum of
            ''' COLSPAN values of the TD and TH children before it. The item's own span is not added
            ''' because the ID test runs first. Example: children TD COLSPAN="2" and TD followed by
            ''' the target give cellIndex 3. Any child can match, not only cells, and on a miss cell
            ''' is Nothing and cellIndex is 0.
            ''' </summary>
            Friend Overrides Function FindColumnByID(ByVal itemID As String, ByRef cell As BaseItem, ByRef cellIndex As Integer) As Boolean
                If IsNothing(_itemList) Then Return False

                Dim childItem As BaseItem
                Dim childEnum As System.Collections.IEnumerator
                Dim currentIndex As Integer = 0
                Dim cellCount As Integer = 0
                Dim colSpan As Integer = 1
                childEnum = _itemList.GetEnumerator()

                Do While childEnum.MoveNext()
                    childItem = CType(childEnum.Current, BaseItem)
                    If childItem.ID = itemID Then
                        cell = childItem
                        cellIndex = cellCount
                        Return True
                    End If

                    If childItem.TagName = "TD" OrElse childItem.TagName = "TH" Then
                        Dim childCell As NestedHTMLItem
                        childCell = CType(childEnum.Current, NestedHTMLItem)
                        Dim colSpanString As String = childCell("COLSPAN")
                        colSpan = 1
                        If colSpanString <> "" Then
                            Try
                                colSpan = Integer.Parse(colSpanString)
                            Catch ex As Exception
                                Dim junk As String = ""
                            End Try
                            If colSpan <= 0 Then colSpan = 1
                        End If
                        cellCount += colSpan
                    End If
                    currentIndex += 1

                Loop
                cell = Nothing
                cellIndex = 0
                Return False

            End Function

            ''' <summary>
            ''' Column counterpart of FindRowByIndex: it adds each TD's or TH's COLSPAN to a running
            ''' total and returns the first cell whose total passes cellIndex. A missing, unparsable
            ''' or non-positive COLSPAN counts as 1, and non-cell children are skipped. Example: TD,
            ''' TD COLSPAN="3" and TD give totals 1, 4 and 5, so cellIndex 1 through 3 return the
            ''' second cell, and cellIndex 5 returns False with cell Nothing.
            ''' </summary>
            Friend Overrides Function FindColumnByIndex(ByVal cellIndex As Integer, ByRef cell As BaseItem, Optional ByVal ignoreSpan As Boolean = False) As Boolean
                If IsNothing(_itemList) Then Return False
                If cellIndex < 0 Then Return False

                Dim childItem As BaseItem
                Dim childEnum As System.Collections.IEnumerator
                Dim cellCount As Integer = 0
                childEnum = _itemList.GetEnumerator()

                Do While childEnum.MoveNext()
                    childItem = CType(childEnum.Current, BaseItem)
                    If childItem.TagName = "TD" OrElse childItem.TagName = "TH" Then
                        Dim childCell As NestedHTMLItem
                        childCell = CType(childEnum.Current, NestedHTMLItem)
                        Dim colSpanString As String = childCell("COLSPAN")
                        Dim colSpan As Integer = 1
                        If colSpanString <> "" Then
                            Try
                                colSpan = Integer.Parse(colSpanString)
                            Catch ex As Exception
                                Dim junk As String = ""
                            End Try
                            If colSpan <= 0 Then colSpan = 1
                        End If
                        cellCount += colSpan
                        If cellCount > cellIndex Then
                            cell = childItem
                            Return True
                        Else
                            cell = childItem
                            If Not ignoreSpan Then
                                If colSpan > 1 Then
                                    If cellCount - 1 >= cellIndex Then
                                        cell = childItem
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                    End If
                Loop
                cell = Nothing
                Return False
            End Function

            ''' <summary>
            ''' Looks up the row covering logical row rowIndex in this item, then the cell covering
            ''' columnIndex in that row, so spans in both directions are honoured. cell is cleared
            ''' first, so it is Nothing after any failure.
            ''' </summary>
            Friend Overrides Function FindColumnByRowAndColumn(ByVal rowIndex As Integer, ByVal columnIndex As Integer, ByRef cell As NestedHTMLItem) As Boolean
                cell = Nothing
                Dim foundRow As HTMLItem = Nothing
                Dim nextRow As BaseItem
                nextRow = Nothing
                If Me.FindRowByIndex(rowIndex, nextRow) Then
                    foundRow = CType(nextRow, HTMLItem)
                    Return foundRow.FindColumnByIndex(columnIndex, cell)
                End If
                Return False
            End Function

            ''' <summary>
            ''' Matches IDs among direct children only and reports the plain list position, not a
            ''' logical column; a miss gives Nothing and -1.
            ''' </summary>
            Friend Overrides Function FindItem(ByVal itemID As String, ByRef item As BaseItem, ByRef index As Integer) As Boolean
                If IsNothing(_itemList) Then Return False

                Dim childItem As BaseItem
                Dim childEnum As System.Collections.IEnumerator
                Dim tempIndex As Integer = 0
                childEnum = _itemList.GetEnumerator()

                Do While childEnum.MoveNext()
                    childItem = CType(childEnum.Current, BaseItem)

                    If childItem.ID = itemID Then
                        item = childItem
                        index = tempIndex
                        Return True
                    End If
                    tempIndex += 1
                Loop

                item = Nothing
                index = -1
                Return False
            End Function

            ''' <summary>
            ''' When the index is out of range, item is left as the caller passed it and False is
            ''' returned.
            ''' </summary>
            Friend Overrides Function FindItem(ByVal itemIndex As Integer, ByRef item As BaseItem) As Boolean
                If itemIndex >= 0 AndAlso itemIndex < _itemList.Count Then
                    item = CType(_itemList(itemIndex), BaseItem)
                    Return True
                End If
                Return False
            End Function

            ''' <summary>
            ''' Appends to list depth first and does not clear it. A selected TABLE or TR is added
            ''' as a whole and its descendants are not visited, so its cells never appear
            ''' separately. Any other selected item is added and its nested children are still
            ''' searched. Only nested children are visited, so selected text or marker items are
            ''' never collected here.
            ''' </summary>
            Private Sub GetSelectedItems(ByRef list As System.Collections.ArrayList)
                If Me.Selected Then
                    list.Add(Me)
                    Select Case Me.TagName
                        Case "TABLE"
                            Return
                        Case "TR"
                            Return
                    End Select
                End If

                Dim item As BaseItem
                Dim nestedItem As NestedHTMLItem
                For Each item In _itemList
                    If item.IsNested Then
                        nestedItem = CType(item, NestedHTMLItem)
                        nestedItem.GetSelectedItems(list)
                    End If
                Next item
            End Sub

            ''' <summary>
            ''' Gathers the selection as above and orders it with TableItemComparer. The caller
            ''' supplies the list, so any items already in it are sorted together with the new ones.
            ''' </summary>
            Friend Sub GetSortedSelectedItems(ByRef list As System.Collections.ArrayList)
                GetSelectedItems(list)
                list.Sort(New TableItemComparer)
            End Sub

            ''' <summary>
            ''' Searches the children from last to first and returns the first hit. Among several
            ''' selected cells, the one latest in item order wins, and a hit inside a child is
            ''' preferred over this item. Only when no child reports a cell does a selected TD or TH
            ''' return itself.
            ''' </summary>
            Friend Overrides Function FindMostRecentlySelectedCell() As BaseItem
                Dim tempLoc As Integer
                Dim foundItem As BaseItem
                Dim item As BaseItem

                foundItem = Nothing

                For tempLoc = _itemList.Count - 1 To 0 Step -1
                    item = CType(_itemList(tempLoc), BaseItem)
                    foundItem = item.FindMostRecentlySelectedCell()
                    If Not IsNothing(foundItem) Then Exit For
                Next

                If IsNothing(foundItem) Then
                    If Me.Selected Then
                        If Me.TagName = "TD" OrElse Me.TagName = "TH" Then
                            foundItem = Me
                        End If
                    End If
                End If

                Return foundItem
            End Function

            ''' <summary>
            ''' Scans the children from last to first in the same way, asking each child for its
            ''' most recently selected cell. When none is found, this item returns itself if it is
            ''' selected, whatever its tag.
            ''' </summary>
            Friend Overrides Function FindMostRecentlySelectedTag() As BaseItem
                Dim tempLoc As Integer
                Dim foundItem As BaseItem
                Dim item As BaseItem

                foundItem = Nothing

                For tempLoc = _itemList.Count - 1 To 0 Step -1
                    item = CType(_itemList(tempLoc), BaseItem)
                    foundItem = item.FindMostRecentlySelectedCell()
                    If Not IsNothing(foundItem) Then Exit For
                Next

                If IsNothing(foundItem) Then
                    If Me.Selected Then
                        foundItem = Me
                    End If
                End If

                Return foundItem
            End Function

            ''' <summary>
            ''' Pre-order search: a selected item returns itself before its children are examined,
            ''' and the children are tried in order until one reports a selected tag.
            ''' </summary>
            Friend Overrides Function FindFirstSelectedTag() As BaseItem
                If IsNothing(_itemList) Then Return Nothing

                Dim item As BaseItem
                Dim tempEnumerator As System.Collections.IEnumerator
                Dim foundItem As BaseItem

                If Me.Selected Then Return Me

                tempEnumerator = _itemList.GetEnumerator()
                foundItem = Nothing
                While tempEnumerator.MoveNext() AndAlso IsNothing(foundItem)
                    item = CType(tempEnumerator.Current, BaseItem)
                    foundItem = item.FindFirstSelectedTag()
                End While

                Return foundItem
            End Function

            ''' <summary>
            ''' Works like FindFirstSelectedTag, but a selected item only counts when it is a TD or
            ''' TH; a selected row or table still passes the search on to its children.
            ''' </summary>
            Friend Overrides Function FindFirstSelectedCell() As BaseItem
                If IsNothing(_itemList) Then Return Nothing

                Dim item As BaseItem
                Dim tempEnumerator As System.Collections.IEnumerator
                Dim foundItem As BaseItem

                If Me.Selected Then
                    If Me.TagName = "TD" OrElse Me.TagName = "TH" Then
                        Return Me
                    End If
                End If

                tempEnumerator = _itemList.GetEnumerator()
                foundItem = Nothing
                While tempEnumerator.MoveNext() AndAlso IsNothing(foundItem)
                    item = CType(tempEnumerator.Current, BaseItem)
                    foundItem = item.FindFirstSelectedCell()
                End While

                Return foundItem
            End Function

            ''' <summary>
            ''' Walks the tree in document order, sharing state through ByRef arguments, to find the
            ''' unselected items on either side of the selection. A selected item whose tag equals
            ''' desiredTagName, or where both tags start with GEN:, sets foundSelectedItem. Before
            ''' that flag is set, each matching, selectable, unselected start tag overwrites
            ''' previousItem, so it ends as the closest one before the selection. After the flag is
            ''' set, the first such item becomes nextItem and the walk stops.
            ''' </summary>
            Friend Overrides Sub FindNearestUnselectedItem(ByVal desiredTagName As String, ByRef foundSelectedItem As Boolean, ByRef previousItem As BaseItem, ByRef nextItem As BaseItem)
                If Me.Selected Then
                    If Not foundSelectedItem Then
                        If desiredTagName <> Me.TagName Then
                            If desiredTagName.StartsWith("GEN:") AndAlso Me.TagName.StartsWith("GEN:") Then
                                foundSelectedItem = True
                            End If
                        Else
                            foundSelectedItem = True
                        End If
                    End If
                Else
                    ' An unselected item that is not a start tag returns here, so its children are
                    ' never searched.
                    If Not Me.IsStartTag Then Return

                    Dim linkError As Boolean = False
                    If desiredTagName <> Me.TagName Then
                        If Not desiredTagName.StartsWith("GEN:") OrElse Not Me.TagName.StartsWith("GEN:") Then
                            linkError = True
                        End If
                    End If

                    If Not linkError AndAlso Me.IsSelectable Then
                        If foundSelectedItem Then
                            If IsNothing(nextItem) Then
                                nextItem = Me
                                ' Returning at once also skips this item's children, so nextItem
                                ' stays at the outermost match.
                                Return
                            End If
                        Else
                            previousItem = Me
                        End If
                    End If
                End If

                If IsNothing(_itemList) Then Return
                Dim item As BaseItem
                Dim tempEnumerator As System.Collections.IEnumerator

                tempEnumerator = _itemList.GetEnumerator()
                ' The test on nextItem in the loop condition stops the walk as soon as any
                ' descendant fills it, so later siblings cannot overwrite it.
                Do While tempEnumerator.MoveNext() AndAlso IsNothing(nextItem)
                    item = CType(tempEnumerator.Current, BaseItem)
                    item.FindNearestUnselectedItem(desiredTagName, foundSelectedItem, previousItem, nextItem)
                Loop

            End Sub


            ''' <summary>
            ''' Deletes every child through DeleteChild and then this item through the base class.
            ''' The slow render is forced first, even when there is no child list and the method
            ''' returns False.
            ''' </summary>
            Friend Overrides Function Delete() As Boolean
                Editor.ForceSlowRender()
                If IsNothing(_itemList) Then Return False

                Dim item As BaseItem
                ' Iterating over a copy keeps the loop valid if DeleteChild removes entries from
                ' _itemList, because an ArrayList enumerator fails once its list changes.
                Dim deleteList As New System.Collections.ArrayList(_itemList)

                For Each item In deleteList
                    DeleteChild(item)
                Next item

                MyBase.Delete()
                Return True

            End Function
            ''' <summary>
            ''' Swaps this cell by ID, through the parent's SwapItems, with the cell covering the
            ''' logical column just to its left in the same row, then renumbers IDs. If no such cell
            ''' exists, a column is first inserted at this cell's column in the nearest table
            ''' without changing the selection, and the lookup is repeated. This insertion also
            ''' happens when doIt is False; otherwise doIt False only reports whether the move can
            ''' be made.
            ''' </summary>
            Friend Overrides Function MoveItemLeft(Optional ByVal doIt As Boolean = True) As Boolean
                Dim thisItem As BaseItem
                Dim columnToMoveToIndex As Integer
                Dim columnToMoveTo As BaseItem
                Dim newItem As NestedHTMLItem
                thisItem = Me

                Dim thisIndex As Integer = Me.ColumnIndex()
                columnToMoveTo = Nothing
                columnToMoveToIndex = thisIndex - 1
                If Not Me.ParentItem.FindColumnByIndex(columnToMoveToIndex, columnToMoveTo) Then
                    ' Example: a cell in column 0 looks for column -1, which FindColumnByIndex
                    ' rejects. The target becomes 0, and a new column is inserted before column 0.
                    ' This cell, now in column 1, then swaps with the new cell.
                    If columnToMoveToIndex < 0 Then columnToMoveToIndex = 0
                    Dim targetTable As NestedHTMLItem
                    targetTable = Me.FindNearestTable()
                    If IsNothing(targetTable) Then Return False
                    If Not targetTable.InsertColumn(thisIndex, False, True) Then
                        Return False
                    End If
                    If Not Me.ParentItem.FindColumnByIndex(columnToMoveToIndex, columnToMoveTo) Then
                        Return False
                    End If
                End If

                If Not doIt Then Return True

                newItem = CType(Me.ParentItem, NestedHTMLItem)
                newItem.SwapItems(columnToMoveTo.ID, thisItem.ID)

                RenumberIDs()
                IsDirty = True
                Return True
            End Function

            ''' <summary>
            ''' Mirror of MoveItemLeft toward column thisIndex + 1. When no cell is there, a column
            ''' is inserted to the right of this cell's column and the lookup is retried. Example:
            ''' the last cell of a 3-column row, in column 2, gets a new column 3 beside it and then
            ''' swaps with the new cell.
            ''' </summary>
            Friend Overrides Function MoveItemRight(Optional ByVal doIt As Boolean = True) As Boolean
                Dim thisItem As BaseItem
                Dim columnToMoveToIndex As Integer
                Dim columnToMoveTo As BaseItem
                Dim newItem As NestedHTMLItem
                thisItem = Me

                Dim thisIndex As Integer = Me.ColumnIndex()
                columnToMoveTo = Nothing
                columnToMoveToIndex = thisIndex + 1
                If Not Me.ParentItem.FindColumnByIndex(columnToMoveToIndex, columnToMoveTo) Then
                    Dim targetTable As NestedHTMLItem
                    targetTable = Me.FindNearestTable()
                    If IsNothing(targetTable) Then Return False
                    targetTable.InsertColumn(thisIndex, True, True)

                    If Not Me.ParentItem.FindColumnByIndex(columnToMoveToIndex, columnToMoveTo) Then
                        Return False
                    End If
                End If

                If Not doIt Then Return True

                newItem = CType(Me.ParentItem, NestedHTMLItem)
                newItem.SwapItems(columnToMoveTo.ID, thisItem.ID)

                RenumberIDs()
                IsDirty = True
                Return True
            End Function

            Friend Function MoveItemUp(Optional ByVal doIt As Boolean = True) As Boolean
                ' Only tags listed in IDableTags can move. Searching for the name wrapped in
                ' semicolons matches only an entry bounded by semicolons, not a longer name that
                ' contains it.
                If Not Me.IDableTags.IndexOf(";" & Me.TagName & ";", StringComparison.InvariantCulture) >= 0 Then Return False
                Dim itemToSwapWithIndex As Integer

                ' A TR moves up one logical row within its parent; any other item is handled as a
                ' cell further down. In both cases doIt False stops after the target is found and
                ' reports True.
                If Me.TagName = "TR" Then
                    Dim thisRow As NestedHTMLItem
                    Dim previousRow As NestedHTMLItem
                    If IsNothing(Me.ParentItem) Then Return False
                    Dim rowToMoveTo As BaseItem
                    Dim previousRowIndex As Integer
                    Dim thisRowIndex As Integer
                    Dim myIndex As Integer
                    Dim parentNestedItem As NestedHTMLItem

                    parentNestedItem = CType(Me.ParentItem, NestedHTMLItem)
                    thisRow = Me
                    ' RowIndex is the logical row number used with FindRowByIndex, while ItemIndex
                    ' is the position in the parent's list that the swap below rearranges.
                    thisRowIndex = thisRow.RowIndex
                    myIndex = thisRow.ItemIndex

                    previousRow = Nothing
                    previousRowIndex = thisRowIndex - 1
                    itemToSwapWithIndex = 0
                    rowToMoveTo = Nothing
                    If previousRowIndex < 0 Then Return False
                    If Not parentNestedItem.FindRowByIndex(previousRowIndex, rowToMoveTo) Then
                        parentNestedItem.InsertRow(thisRowIndex, False, True)
                        If Not FindRowByIndex(previousRowIndex, rowToMoveTo) Then
                            Return False
                        End If
                        Return False
                    End If

                    previousRow = CType(rowToMoveTo, NestedHTMLItem)
                    If Not doIt Then Return True
                    itemToSwapWithIndex = previousRow.ItemIndex
                    ' Both rows are removed and reinserted at each other's old positions, lower
                    ' position first, so the second insert lands where intended. Example: in [a,
                    ' P, b, T, c] the previous row P is at 1 and this row T is at 3; removing both
                    ' leaves [a, b, c], then T goes in at 1 and P at 3, giving [a, T, b, P, c].
                    parentNestedItem._itemList.Remove(thisRow)
                    parentNestedItem._itemList.Remove(previousRow)
                    If myIndex < itemToSwapWithIndex Then
                        parentNestedItem._itemList.Insert(myIndex, previousRow)
                        parentNestedItem._itemList.Insert(itemToSwapWithIndex, thisRow)
                    Else
                        parentNestedItem._itemList.Insert(itemToSwapWithIndex, thisRow)
                        parentNestedItem._itemList.Insert(myIndex, previousRow)
                    End If
                    Me.Editor.ForceSlowRender()
                    IsDirty = True
                    Return True
                End If

                ' From here the item is treated as a cell, which needs a parent row and a
                ' grandparent. parentParentItem is assigned this item's parent row, and the row
                ' above is looked up in that row's own parent by logical row number.
                If IsNothing(Me.ParentItem) OrElse IsNothing(Me.ParentItem.ParentItem) Then Return False

                Dim thisItem As BaseItem
                Dim columnToMoveToIndex As Integer
                Dim columnToMoveTo As BaseItem

                Dim targetRowIndex As Integer
                Dim thisIndex As Integer
                thisItem = Me
                Dim parentParentItem As NestedHTMLItem
                parentParentItem = CType(Me.ParentItem, NestedHTMLItem)

                Dim thisColumnIndex As Integer = ColumnIndex()
                Dim currentRowIndex As Integer = RowIndex()
                thisIndex = thisItem.ItemIndex

                columnToMoveTo = Nothing
                Dim targetRow As BaseItem
                Dim foundRow As NestedHTMLItem
                foundRow = Nothing
                columnToMoveToIndex = thisColumnIndex
                targetRowIndex = currentRowIndex - 1
                itemToSwapWithIndex = 0
                If targetRowIndex < 0 Then Return False

                Dim targetTable As NestedHTMLItem
                targetTable = Me.FindNearestTable()
                If IsNothing(targetTable) Then Return False
                targetRow = Nothing
                If Not parentParentItem.ParentItem.FindRowByIndex(targetRowIndex, targetRow) Then
                    If targetRowIndex < 0 Then targetRowIndex = 0
                    ' When no row covers the row number above, InsertRow on the nearest table is
                    ' given this row's list position, with insertBelow and selection changes
                    ' turned off, and the lookup is repeated once.
                    targetTable.InsertRow(parentParentItem.ItemIndex(), False, True)
                    If Not parentParentItem.ParentItem.FindRowByIndex(targetRowIndex, targetRow) Then Return False
                End If

                foundRow = CType(targetRow, NestedHTMLItem)
                ' The swap partner is the cell covering the same logical column in the row above,
                ' so the spans in that row decide which cell moves.
                If Not foundRow.FindColumnByIndex(columnToMoveToIndex, columnToMoveTo) Then Return False
                If Not doIt Then Return True
                itemToSwapWithIndex = columnToMoveTo.ItemIndex
                ' The cell and its partner sit in two different lists. Each is removed from its
                ' own row and inserted into the other row at the partner's old position, so the
                ' order of the two inserts does not change the result.
                parentParentItem._itemList.Remove(thisItem)
                foundRow._itemList.Remove(columnToMoveTo)
                If thisIndex < itemToSwapWithIndex Then
                    parentParentItem._itemList.Insert(thisIndex, columnToMoveTo)
                    foundRow._itemList.Insert(itemToSwapWithIndex, thisItem)
                Else
                    foundRow._itemList.Insert(itemToSwapWithIndex, thisItem)
                    parentParentItem._itemList.Insert(thisIndex, columnToMoveTo)
                End If

                'if we got to here we successfully
                'found a cell to swap with thisItem.
                'we will now remove the two items, and
                'insert them back into their opposite
                'parents.  The thisItem item will go
                'into the found columnToMoveTo item's
                'old parentItem and itemToSwapWithIndex
                'will go into thisItem's old parentItem
                'and itemToSwapWithIndex.
                Me.Editor.ForceSlowRender()

                ' Moving items between lists does not change the parent each item records, so
                ' ParentItem is reset on both cells. This lets later walks up from either cell
                ' reach its new row.
                thisItem.ParentItem = foundRow
                columnToMoveTo.ParentItem = parentParentItem

                IsDirty = True
                Return True
            End Function

        End Class
#End Region
    End Class
End Namespace
