' Turns the layout HTML text in _fileBuffer into a tree of items rooted at _HTML, and reads that
' tree back as ordered lists, a Hashtable by ID and rebuilt HTML text. Selection and collapsed
' groups are saved as semicolon-separated strings, so an edit's before and after states can be
' compared as plain text. Selecting a field value, filter or statistic also selects the tags that
' belong with it. BeginEdit and EndEdit must be called in pairs around every change: the outermost
' BeginEdit takes a snapshot, and the matching EndEdit compares against it to drop cached
' definitions and update the stored checksum.
Imports System.Web.HttpUtility
Imports GalvaVik.Logging
Imports GalvaVik.DesignerUI.Main
Imports System.Text
Imports System.Collections.Generic
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Globalization
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace DesignerUI.PageBuilder
Partial Friend Class HTMLEditor
    Implements HTMLUpdator
#Region "File Parse and Creation"

    ''' <summary>
    ''' Builds a selection string by walking the flattened item list in tree order. A selected GEN:
    ''' item is written by its NAME, or by its position if it has no name. Other selected items are
    ''' written by position only when includeAllItems is set. Positions count every item, not just
    ''' selected ones. For example, with [DIV, GEN:FIELDVALUE named Amount, P] and the first two
    ''' selected, the result is "0;Amount".
    ''' </summary>
    Private Function GetSelectedItems(Optional ByVal includeAllItems As Boolean = True) As String
        ' IDs are renumbered first so that positions and IDs match the current tree.
        RenumberIDs()
        Dim index As Integer
        Dim nextObject As BaseItem
        Dim nextHTMLObject As HTMLItem
        Dim itemList As ArrayList
        Dim result As String = ""

        itemList = LookupList()

        index = 0
        For Each nextObject In itemList
            If nextObject.Selected Then
                If nextObject.TagName.StartsWith("GEN:") Then
                    ' The separator is added only after the first entry, so the result has no
                    ' leading or trailing semicolon.
                    If result <> "" Then result &= ";"
                    nextHTMLObject = DirectCast(nextObject, HTMLItem)
                    Dim name As String = nextHTMLObject("NAME")
                    If name <> "" Then
                        result &= name
                    Else
                        result &= index
                    End If
                Else
                    If includeAllItems Then
                        If result <> "" Then result &= ";"
                        result &= index
                    End If
                End If
            End If
            index = index + 1
        Next

        Return result
    End Function

    ''' <summary>
    ''' Lists the NAME of each collapsed panel, joined by semicolons. Unnamed panels are left out,
    ''' because SetCollapsedGroups can only find groups again by name. Entries follow the
    ''' Hashtable's enumeration order, not document order.
    ''' </summary>
    Private Function GetCollapsedGroups() As String
        RenumberIDs()
        Dim result As String = ""
        Dim dictionaryEntry As DictionaryEntry

        For Each dictionaryEntry In _lookupTable
            Dim nextObject As BaseItem = DirectCast(dictionaryEntry.Value, BaseItem)
            If nextObject.IsAPanel Then
                If nextObject.IsTagCollapsed Then
                    Dim nextHTMLObject As HTMLItem = DirectCast(dictionaryEntry.Value, HTMLItem)
                    Dim name As String = nextHTMLObject("NAME")
                    If name <> "" Then
                        If result <> "" Then result &= ";"
                        result &= name
                    End If
                End If
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Restores a string made by GetCollapsedGroups. A group is toggled only when it is found and
    ''' not already collapsed, so this call can only collapse groups, never expand them. Unknown
    ''' names are skipped, and an empty string does nothing.
    ''' </summary>
    Private Sub SetCollapsedGroups(ByVal collapsedGroupsString As String, Optional ByVal addToUndoHistory As Boolean = True)
        If collapsedGroupsString = "" Then Return
        Dim nextName As String
        For Each nextName In collapsedGroupsString.Split(New Char() {";"c})
            Dim nextObject As BaseItem = FindGENItemByName(nextName)
            If Not IsNothing(nextObject) AndAlso Not nextObject.IsTagCollapsed Then
                ToggleGroup(nextObject, addToUndoHistory)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Makes a TextItem from the current position up to the next "&lt;", or up to the end of the
    ''' buffer if there is none. For example, with "ab&lt;p&gt;" at position 0, the text is "ab" and
    ''' the position moves to 2. The new item takes the caller's commented-out state.
    ''' </summary>
    Private Function ParseText(ByRef parentItem As NestedHTMLItem, ByRef item As BaseItem, ByRef tagIsCommentedOut As Boolean) As Boolean
        Dim nextTextTagPos As Integer
        Dim lengthOfText As Integer

        nextTextTagPos = _fileBuffer.IndexOf("<", _bufferPosition, StringComparison.InvariantCulture)
        If nextTextTagPos < 0 Then
            item = New TextItem(Me, parentItem, "LANRODEX" & NewID.ToString, _fileBuffer.Substring(_bufferPosition))
            item.TagIsCommentedOut = tagIsCommentedOut
            ' The position is left on the last character rather than past it, so ParseItem's
            ' bounds check returns False on the next call and the parse loop ends.
            _bufferPosition = _fileBuffer.Length - 1
            Return True
        Else
            If nextTextTagPos > _bufferPosition Then
                lengthOfText = nextTextTagPos - _bufferPosition
                item = New TextItem(Me, parentItem, "LANRODEX" & NewID.ToString, _fileBuffer.Substring(_bufferPosition, lengthOfText))
                item.TagIsCommentedOut = tagIsCommentedOut
                _bufferPosition = nextTextTagPos
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Sends the parse to ParseTag or ParseText depending on the current character. A False result,
    ''' or an exception (which is reported), ends the loop in ParseLayoutHTML. The character test
    ''' reads _fileBufferArray while ParseText searches _fileBuffer, and both use _bufferPosition,
    ''' so the two buffers must stay aligned.
    ''' </summary>
    Private Function ParseItem(ByRef parentItem As NestedHTMLItem, ByRef item As BaseItem, ByRef tagIsCommentedOut As Boolean) As Boolean
        Try
            If _bufferPosition + 1 >= _fileBufferArray.Length Then Return False

            If DirectCast(_fileBufferArray.GetValue(_bufferPosition), Char) = "<"c Then
                Return ParseTag(parentItem, item, tagIsCommentedOut)
            Else
                Return ParseText(parentItem, item, tagIsCommentedOut)
            End If
        Catch ex As Exception
            HandleException(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Rebuilds the whole item tree from _fileBuffer under a fresh TOP_LEVEL root, with marker
    ''' insertion turned off while parsing. The ByRef parent lets the parse routines replace the
    ''' current parent. A nested item becomes the new parent, and a parent that comes back Nothing
    ''' falls back to the root.
    ''' </summary>
    Private Sub ParseLayoutHTML()
        DoNotInsertMarkers = True

        Dim item As BaseItem = Nothing
        Dim parent As NestedHTMLItem
        Dim tagIsCommentedOut As Boolean = False

        ResetID()
        _forcePageInfoRebuild = True
        ' The initial capacity assumes about one item per 30 characters, so a 3000-character
        ' buffer starts with room for 100.
        _lookupTable = New Hashtable((_fileBuffer.Length) \ 30)
        _HTML = New NestedHTMLItem(Me, Nothing, "LANRODEX" & NewID(), "TOP_LEVEL", True, "")
        item = Nothing
        parent = _HTML
        _bufferPosition = 0

        While ParseItem(parent, item, tagIsCommentedOut)
            If Not IsNothing(item) Then
                If item.IsNested Then
                    parent = CType(item, NestedHTMLItem)
                End If
            End If
            If IsNothing(parent) Then
                parent = _HTML
            End If
        End While

        ' Once the tree is complete, a slow render is forced and IDs are renumbered, so the
        ' lookups work against the new items.
        ForceSlowRender()

        RenumberIDs()

        DoNotInsertMarkers = False
    End Sub

    ''' <summary>
    ''' Throws away the ID table and refills it from the current tree. Call it after structural
    ''' changes, because FindGroupFromItemID and MostRecentlySelectedItem read this table.
    ''' </summary>
    Private Sub UpdateLookupTable()
        _lookupTable = New Hashtable((_fileBuffer.Length) \ 30)
        _HTML.AddItemToLookupTable(_lookupTable)
    End Sub

    ''' <summary>
    ''' Returns a new flattened list of the tree in the order the tree adds its items. Positions in
    ''' this list are what selection strings and record ranges refer to.
    ''' </summary>
    Private Function LookupList() As ArrayList
        Dim result As New ArrayList(_fileBuffer.Length \ 30)
        _HTML.AddItemToLookupList(result)
        Return result
    End Function

    ''' <summary>
    ''' Does a linear search by ID and returns the zero-based position, or -1 when the ID is not in
    ''' the list.
    ''' </summary>
    Private Function FindItemIndexInLookupList(ByVal list As ArrayList, ByVal ID As String) As Integer
        Dim index As Integer = 0
        Dim nextObject As BaseItem
        For Each nextObject In list
            If nextObject.ID = ID Then Return index
            index = index + 1
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Serializes the whole tree back to HTML with no item overridden. If an exception occurs, it
    ''' is reported and the text form of False is returned instead of layout text.
    ''' </summary>
    Friend Function LayoutHTML() As String
        Try
            Dim tempLayoutHTMLBuilder As New System.Text.StringBuilder(DefaultLayoutBuilderSize)
            AppendLayoutHTML(tempLayoutHTMLBuilder, "", "")
            Return tempLayoutHTMLBuilder.ToString
        Catch ex As Exception
            HandleException(ex)
            Return CStr(False)
        End Try
    End Function

    ''' <summary>
    ''' Refreshes the source view for the cached selection. The BeginEdit/EndEdit bracket means
    ''' that, when this runs inside an open edit, the count only rises to 2 and drops back. This
    ''' stops BeginEdit and EndEdit, which call this method themselves, from recursing.
    ''' </summary>
    Friend Sub UpdateHTMLSnippetEditor()
        Try
            BeginEdit(False)

            If IsNothing(_mostRecentlySelectedItem) Then
                UpdateSourceText(Nothing)
            Else
                UpdateSourceText(_mostRecentlySelectedItem.ID)
            End If
        Catch ex As System.Exception
            '-- Ignore any exceptions
        Finally
            EndEdit()
        End Try
    End Sub

    ''' <summary>
    ''' The getter drops the cached item if it is no longer selected or no longer in the lookup
    ''' table, then asks the tree for a replacement. Setting the property with forseSelected also
    ''' marks the new item as selected.
    ''' </summary>
    Friend Property MostRecentlySelectedItem(Optional ByVal forseSelected As Boolean = False) As BaseItem
        Get
            If Not IsNothing(_mostRecentlySelectedItem) Then
                If Not _mostRecentlySelectedItem.Selected OrElse IsNothing(_lookupTable(_mostRecentlySelectedItem.ID)) Then
                    _mostRecentlySelectedItem = Nothing
                End If
            End If

            If IsNothing(_mostRecentlySelectedItem) Then
                _mostRecentlySelectedItem = _HTML.FindMostRecentlySelectedItem
            End If

            Return _mostRecentlySelectedItem
        End Get
        Set(ByVal value As BaseItem)
            _mostRecentlySelectedItem = value
            If forseSelected Then
                _mostRecentlySelectedItem.Selected = True
            End If
        End Set
    End Property

#End Region


#Region "Utilities"
    ''' <summary>
    ''' Finds the record whose range of item positions includes the item. The cached page info is
    ''' used if there is one, otherwise it is built. Ranges are inclusive, run from StartingID to
    ''' EndingID in the flattened list, and later records overwrite earlier matches. For example,
    ''' with the item at 12, record 0 spanning 5..20 and record 1 spanning 10..15, record 1 is
    ''' returned.
    ''' </summary>
    Private ReadOnly Property FindRecordFromItemID(ByVal ID As String) As RecordInfo
        Get
            Dim index As Integer
            Dim foundRecord As RecordInfo
            Dim currentPageInfo As Designer.PageBuilder.PageInfo = _pageinfo
            If IsNothing(currentPageInfo) Then
                currentPageInfo = GetPageInfo()
            End If
            If IsNothing(currentPageInfo) Then Return Nothing
            If currentPageInfo.NumberOfRecords < 1 Then Return Nothing
            Dim itemList As ArrayList = LookupList()
            Dim itemPosition As Integer = FindItemIndexInLookupList(itemList, ID)
            foundRecord = Nothing
            For index = 0 To currentPageInfo.NumberOfRecords - 1
                Dim nextRecordInfo As RecordInfo = currentPageInfo.GetRecord(CType(index, Long))
                Dim beginingPos As Integer = FindItemIndexInLookupList(itemList, nextRecordInfo.StartingID)
                Dim endingPos As Integer = FindItemIndexInLookupList(itemList, nextRecordInfo.EndingID)
                If itemPosition >= beginingPos AndAlso itemPosition <= endingPos Then
                    foundRecord = nextRecordInfo
                End If
            Next index

            Return foundRecord
        End Get
    End Property

    ''' <summary>
    ''' Goes from an ID to the item of the record panel it belongs to. It returns Nothing if the ID
    ''' is not in the lookup table or the item has no record panel.
    ''' </summary>
    Private ReadOnly Property FindGroupFromItemID(ByVal ID As String) As BaseItem
        Get
            Dim foundItem As BaseItem = DirectCast(_lookupTable(ID), BaseItem)
            If IsNothing(foundItem) Then Return Nothing
            Dim foundRecord As RecordInfo = foundItem.RecordPanel
            If IsNothing(foundRecord) Then Return Nothing
            Return foundRecord.Item
        End Get
    End Property
#End Region

#Region "Utilities"

    ''' <summary>
    ''' Spreads a field value's selection to its related tags: the two totals
    ''' (FindCorrespondingTotal is called once with True and once with False), the matching field
    ''' label, the filter field label above the column, and the filter. The result flag is set only
    ''' when something new is actually selected. Selecting the filter always sets it.
    ''' </summary>
    Private Sub SelectTheFieldValuesTags(ByVal FVItem As BaseItem, ByRef result As Boolean)
        ' Select the corresponding ([Total]) the same time
        Dim totalItem As BaseItem = FindCorrespondingTotal(FVItem.RecordPanel, DirectCast(FVItem, HTMLItem), True)
        SelectTheFieldStatisticTags(totalItem, result)
        Dim grandTotalItem As BaseItem = FindCorrespondingTotal(FVItem.RecordPanel, DirectCast(FVItem, HTMLItem), False)
        SelectTheFieldStatisticTags(grandTotalItem, result)

        Dim corrFVFLItem As BaseItem = FindCorrespondingFieldValueFieldLabel(FVItem.RecordPanel, DirectCast(FVItem, HTMLItem))
        If Not IsNothing(corrFVFLItem) Then
            If Not corrFVFLItem.Selected Then
                corrFVFLItem.Selected = True
                result = True
            End If
        End If

        ' Select the corresponding filterField
        Dim corrFilterField As BaseItem = FindCorrespondingFilterFieldLabel(FVItem.RecordPanel, DirectCast(FVItem, HTMLItem), FilterInfo.FilterFormatType.AboveColumn)
        If Not IsNothing(corrFilterField) Then
            If Not corrFilterField.Selected Then
                corrFilterField.Selected = True
                result = True
            End If
        End If

        Dim filterItem As BaseItem = Nothing
        ' Select the corresponding filter
        If Not IsNothing(corrFVFLItem) Then
            filterItem = FindCorrespondingFilter(FVItem.RecordPanel, DirectCast(FVItem, HTMLItem), corrFVFLItem, FilterInfo.FilterFormatType.AboveColumn)
        End If
        If IsNothing(filterItem) Then
            filterItem = FindCorrespondingFilter(FVItem.RecordPanel, DirectCast(FVItem, HTMLItem), Nothing, FilterInfo.FilterFormatType.AboveColumn)
        End If
        If Not IsNothing(filterItem) Then
            filterItem.Selected = True
            result = True
            ' The filter's own related tags (its label, buttons and padding) are selected as well.
            SelectTheFiltersTags(DirectCast(filterItem, HTMLItem), result)
        End If
    End Sub

    ''' <summary>
    ''' Selects a total and, when no other total of the same scope remains in the panel, also
    ''' selects the panel's GEN text label. That label is the localized Page Total text for SCOPE
    ''' CurrentPage and the Grand Total text otherwise. If the total has no record panel, it stays
    ''' selected but the result flag is not set.
    ''' </summary>
    Private Sub SelectTheFieldStatisticTags(ByVal totalItem As BaseItem, ByRef result As Boolean)
        If IsNothing(totalItem) Then Return
        totalItem.Selected = True
        Dim pageTotalLabel As String = G10NRoutines.GetLocalizedString("Txt:PageTotal", New Hashtable(), True)
        Dim grandTotalLabel As String = G10NRoutines.GetLocalizedString("Txt:GrandTotal", New Hashtable(), True)
        Dim foundRecord As RecordInfo = totalItem.RecordPanel
        If IsNothing(foundRecord) Then Return
        Dim pageOrGrandText As String
        Dim remainingCount As Integer = 0
        Dim htmlTotalItem As HTMLItem = DirectCast(totalItem, HTMLItem)
        If htmlTotalItem("SCOPE") = "CurrentPage" Then
            pageOrGrandText = pageTotalLabel
            ' The remaining-count checks are passed the opposite of _finishProcessingInProgress.
            remainingCount = totalItem.RecordPanel.HowManyPageTotalsRemain(Not _finishProcessingInProgress)
        Else
            pageOrGrandText = grandTotalLabel
            remainingCount = totalItem.RecordPanel.HowManyGrandTotalsRemain(Not _finishProcessingInProgress)
        End If
        If remainingCount = 0 Then
            Dim txtItem As BaseItem = FindGENTextInPanel(totalItem.RecordPanel, pageOrGrandText)
            If Not IsNothing(txtItem) Then
                txtItem.Selected = True
            End If
        End If
        result = True
    End Sub

    ''' <summary>
    ''' Selects a filter's field label and the supporting markup in that label's cell. The table and
    ''' field names are parsed from the filter's NAME. The display format comes from the FilterInfo
    ''' whose Item is this filter, and defaults to AboveTable when no rule matches.
    ''' </summary>
    Private Sub SelectTheFiltersTags(ByVal filterItem As HTMLItem, ByRef result As Boolean)
        ' Find the corresponding filter field label
        Dim tableName As String = ""
        Dim fieldName As String = ""
        Dim filterFormat As FilterInfo.FilterFormatType = FilterInfo.FilterFormatType.AboveTable
        GetTableName(filterItem("NAME"), tableName)
        GetFieldName(filterItem("NAME"), fieldName)
        Dim filterFieldItem As BaseItem = Nothing
        Dim corrFVFLItem As BaseItem = FindCorrespondingFieldValue(filterItem.RecordPanel, tableName, fieldName)
        If Not IsNothing(corrFVFLItem) Then
            Dim ruleFound As Boolean = False
            ' Records and rules are scanned until GetRecord or GetFilter returns Nothing, up to
            ' 10000 of each. The first rule that points at this filter decides the format.
            For index As Integer = 0 To 9999
                Dim nextRecordInfo As RecordInfo = _pageinfo.GetRecord(index)
                If IsNothing(nextRecordInfo) Then Exit For
                For ruleIndex As Integer = 0 To 9999
                    Dim nextFilterInfo As FilterInfo = nextRecordInfo.GetFilter(ruleIndex)
                    If IsNothing(nextFilterInfo) Then Exit For
                    If filterItem Is nextFilterInfo.Item Then
                        filterFormat = nextFilterInfo.Format
                        ruleFound = True
                        Exit For
                    End If
                Next
                If ruleFound Then Exit For
            Next
            filterFieldItem = FindCorrespondingFilterFieldLabel(filterItem.RecordPanel, DirectCast(corrFVFLItem, HTMLItem), filterFormat)
        End If
        ' With no matching field value, the label is looked up directly by table and field name.
        If IsNothing(corrFVFLItem) AndAlso IsNothing(filterFieldItem) Then
            filterFieldItem = FindCorrespondingFilterFieldLabel(filterItem.RecordPanel, filterItem, tableName, fieldName)
        End If
        If Not IsNothing(filterFieldItem) Then
            ' AboveTable selects the label only if it sits in the same nearest table as the filter
            ' and is not already selected. AboveColumn leaves the label alone but still selects
            ' the cell contents. Any other format stops here.
            Select Case filterFormat
                Case FilterInfo.FilterFormatType.AboveTable
                    If filterFieldItem.FindNearestTable IsNot filterItem.FindNearestTable OrElse filterFieldItem.Selected Then Exit Sub
                    filterFieldItem.Selected = True
                    result = True
                Case FilterInfo.FilterFormatType.AboveColumn
                Case Else
                    Exit Sub
            End Select

            Dim filtersDiv As NestedHTMLItem = filterFieldItem.FindNearestCell
            If Not IsNothing(filtersDiv) Then
                Dim corrItem As BaseItem
                Dim nextItemList As ArrayList = filtersDiv.ItemList
                Dim divEndItem As BaseItem = Nothing
                ' In the label's cell, this selects line breaks, script blocks that call
                ' .GenerateEnterKeyCapture, filter buttons, padding DIV start tags, and only the
                ' last DIV end tag found.
                For Each corrItem In nextItemList
                    Select Case corrItem.TagName
                        Case "BR"
                            corrItem.Selected = True
                        Case "%=", "%"
                            Dim corrHTMLItem As HTMLItem = DirectCast(corrItem, HTMLItem)
                            If corrHTMLItem.TagHTML.IndexOf(".GenerateEnterKeyCapture", StringComparison.InvariantCulture) >= 0 Then
                                corrItem.Selected = True
                            End If
                        Case "GEN:BUTTON"
                            Dim corrHTMLItem As HTMLItem = DirectCast(corrItem, HTMLItem)
                            If corrHTMLItem("NAME").IndexOf("FilterButton", StringComparison.InvariantCulture) >= 0 Then
                                corrItem.Selected = True
                            End If
                        Case "DIV"
                            If corrItem.IsStartTag Then
                                Dim corrHTMLItem As HTMLItem = DirectCast(corrItem, HTMLItem)
                                If corrHTMLItem("CLASS") = "columnHeaderFilterPadding" Then
                                    corrItem.Selected = True
                                End If
                            Else
                                divEndItem = corrItem
                            End If
                    End Select
                Next
                If Not IsNothing(divEndItem) Then divEndItem.Selected = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Spreads the current selection to its related tags and returns True if any related tag was
    ''' selected. The function's own return variable is passed ByRef as the flag. The list is taken
    ''' once, so items selected later in the list are handled in turn when the loop reaches them,
    ''' while items earlier in the list are not revisited.
    ''' </summary>
    Private Function SelectCorrespondingTags() As Boolean
        SelectCorrespondingTags = False
        Dim itemList As ArrayList = LookupList()

        For Each nextBaseItem As BaseItem In itemList
            Dim nextObject As BaseItem = nextBaseItem
            If nextObject.Selected Then
                If nextObject.TagName = "GEN:FIELDVALUE" Then
                    SelectTheFieldValuesTags(nextObject, SelectCorrespondingTags)
                ElseIf nextObject.TagName = "GEN:FIELDFILTER" Then
                    SelectTheFiltersTags(DirectCast(nextObject, HTMLItem), SelectCorrespondingTags)
                ElseIf nextObject.TagName = "GEN:FIELDSTATISTIC" Then
                    SelectTheFieldStatisticTags(nextObject, SelectCorrespondingTags)
                ElseIf nextObject.TagName = "TD" OrElse nextObject.TagName = "TH" Then
                    ' Selecting a TD or TH cell selects everything inside it, and then handles
                    ' each GEN:FIELDVALUE child the way a directly selected field value is
                    ' handled.
                    nextObject.SelectAllChildren()
                    Dim foundSubItem As BaseItem
                    Dim index As Integer = 0
                    While index <= nextObject.GetNumberOfChildren
                        foundSubItem = Nothing
                        If nextObject.FindItem(index, foundSubItem) AndAlso foundSubItem.TagName = "GEN:FIELDVALUE" Then
                            SelectTheFieldValuesTags(foundSubItem, SelectCorrespondingTags)
                        End If
                        index = index + 1
                    End While
                End If
                ' Every other GEN item that shares this item's NAME is marked dirty. This needs a
                ' full scan of the lookup table for each selected GEN item.
                If nextObject.TagName.StartsWith("GEN:") Then
                    Dim nextHTMLObject As HTMLItem = DirectCast(nextObject, HTMLItem)
                    Dim name As String = nextHTMLObject("NAME")
                    For Each nextEntry As DictionaryEntry In _lookupTable
                        Dim testObject As BaseItem = DirectCast(nextEntry.Value, BaseItem)
                        If testObject.TagName.StartsWith("GEN:") Then
                            Dim testHTMLObject As HTMLItem = DirectCast(testObject, HTMLItem)
                            If testHTMLObject.ID <> nextHTMLObject.ID AndAlso testHTMLObject("NAME") = name Then
                                testHTMLObject.IsDirty = True
                            End If
                        End If
                    Next
                End If
            End If
        Next
    End Function
#End Region


#Region "Exception Handline"
    ''' <summary>
    ''' Reports the exception through the shared handler and then gives focus back to the editor.
    ''' </summary>
    Private Sub HandleException(ByVal ex As System.Exception)
        SharedHandleException(ex)
        RestoreFocus()
    End Sub

    Private Shared Sub SharedHandleException(ByVal ex As System.Exception)
        PagePropertiesPageUtils.HandleException(ex)
    End Sub
#End Region

#Region "Undo/Redo Utilities"
    ''' <summary>
    ''' Opens an edit. Nested calls only raise _editsInProgress, and only the outermost call takes
    ''' the snapshot that EndEdit compares against. resetEditsInProgress forces a fresh snapshot. A
    ''' read-only editor returns without counting, and EndEdit returns the same way, so the count
    ''' stays balanced.
    ''' </summary>
    Private Sub BeginEdit(Optional ByVal resetEditsInProgress As Boolean = False)
        If Not IsEditable Then Return
        If resetEditsInProgress Then _editsInProgress = 0
        _editsInProgress = _editsInProgress + 1

        If _editsInProgress = 1 Then
            ' The cursor is saved here and put back by the outermost EndEdit.
            _currentCursor = Cursor.Current
            Cursor.Current = Cursors.WaitCursor

            ' Save scroll position in HTML
            If Not IsNothing(_browser) Then _browser.SaveScrollPosition()

            _doSlowRender = False
            _tempUndoLayout = LayoutHTML()
            _tempUndoSelection = GetSelectedItems()
            _tempCollapsedGroups = GetCollapsedGroups()
            _tempUndoCBF = ComponentBinding.ToStrXml()
            _tempUndoSourceCode = _sourceCode
            _tempUndoControlsCode = _controlsCode
            _tempUndoAspxFile = _aspxFile
            ' Scroll offsets are not recorded while a drag and drop is in progress.
            If Not _dragAndDropInProgress Then
                _tempScrollLeft = ScrollLeft.ToString
                _tempScrollTop = ScrollTop.ToString
            End If

            If Not _updatingSourceTextInProgress Then
                UpdateHTMLSnippetEditor()
            End If

            _renderDone = False
            ' Empty-item cleanup asks the user first when GEN items are selected, and otherwise
            ' deletes without asking.
            If HowManyGENItemsSelected() > 0 Then
                _autoDelete = DeleteEmptyStatus.DeleteWithPrompting
            Else
                _autoDelete = DeleteEmptyStatus.Delete
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows at most one tip on the status bar, chosen in this priority order, and clears the bar
    ''' when none applies. The cursor and move tips reset their own trigger flags, so each shows
    ''' only once per trigger. For example, with three selected cells and both click tips enabled,
    ''' only the Ctrl-click tip is shown.
    ''' </summary>
    Private Sub UpdateToolbarWithSmartTip(Optional ByVal selectionOperation As Boolean = False)
        If Not _isEditable Then Return

        If _showCursorHelpTip AndAlso _cursorJustDone Then
            _cursorJustDone = False
            UpdateStatusBar(MoveHelpTip)
        ElseIf _showDragAndDropHelpTip AndAlso _moveJustDone Then
            _moveJustDone = False
            UpdateStatusBar(DragAndDropHelpTip)
        ElseIf _showUndoHelpTip AndAlso Not selectionOperation Then
            UpdateStatusBar(UndoHelpTip)
        ElseIf _showCtrlClickHelpTip AndAlso _cellSelectionCount >= 3 Then
            UpdateStatusBar(CtrlClickHelpTip)
        ElseIf _showShiftClickHelpTip AndAlso _cellSelectionCount >= 3 Then
            UpdateStatusBar(ShiftClickHelpTip)
        ElseIf selectionOperation AndAlso _showRightClickHelpTip Then
            UpdateStatusBar(RightClickHelpTip)
        ElseIf Not _dragAndDropDone AndAlso _dragAndDropInProgress AndAlso _mouseDown Then
            UpdateStatusBar(DragAndDrop2HelpTip)
        Else
            ClearStatusBar()
        End If

    End Sub

    ''' <summary>
    ''' Stores a checksum of the layout HTML in the component binding. Paths containing \Shared\ or
    ''' \Menu Panels\ are skipped. Once the checksum has been set to CustomizedChecksum, it stays
    ''' that way. forceAsCustomized sets that marker instead of computing a checksum, and the
    ''' attribute is written only when its value changes.
    ''' </summary>
    Private Sub UpdateChecksum(ByVal HTML As String, Optional ByVal forceAsCustomized As Boolean = False)
        If Not IsEditable Then Return
        If _fullFilePath.IndexOf("\Shared\", StringComparison.InvariantCulture) >= 0 Then Return
        If _fullFilePath.IndexOf("\Menu Panels\", StringComparison.InvariantCulture) >= 0 Then Return
        Dim newCheckSum As String = ""
        Dim currentCheckSum As String = ""
        If _componentBinding.IsSelfAttributeExisting("CheckSum") Then
            currentCheckSum = _componentBinding.GetSelfAttribute("CheckSum", Nothing)
        End If

        If currentCheckSum = CustomizedChecksum Then
            '-- If the template is already marked as customized, leave it as so.
            newCheckSum = CustomizedChecksum
        ElseIf forceAsCustomized Then
            newCheckSum = CustomizedChecksum
        Else
            newCheckSum = PredefinedPageManger.GetCheckSum(HTML)
        End If

        If currentCheckSum <> newCheckSum Then
            _componentBinding.CreateOrUpdateSelfAttribute("CheckSum", newCheckSum)
        End If
    End Sub

    ''' <summary>
    ''' Checks the stored checksum against a fresh checksum of the given HTML. If they differ and
    ''' the template is not already marked, it is marked as customized, and the definition file is
    ''' written at once, but only if that file exists and writing it is allowed.
    ''' </summary>
    Private Sub DetectOutOfDateChecksum(ByVal HTML As String)
        If Not IsEditable Then Return
        '-- We should only do this to a Predefined page.
        If _fullFilePath.IndexOf("\Shared\", StringComparison.InvariantCulture) >= 0 OrElse _
           _fullFilePath.IndexOf("\Menu Panels\", StringComparison.InvariantCulture) >= 0 Then
            Return
        End If
        Dim newCheckSum As String = ""
        Dim currentCheckSum As String = ""
        If _componentBinding.IsSelfAttributeExisting("CheckSum") Then
            currentCheckSum = _componentBinding.GetSelfAttribute("CheckSum", Nothing)
        End If

        If currentCheckSum = CustomizedChecksum Then
            '-- If the template is already marked as customized, leave it as so.
            newCheckSum = CustomizedChecksum
        Else
            newCheckSum = PredefinedPageManger.GetCheckSum(HTML)
        End If

        If currentCheckSum <> newCheckSum AndAlso Not IsNothing(ComponentBinding) Then
            Dim nextCDFFileName As String = CommonUtils.GetCDFNameFromTemplateName(_fullFilePath)
            If System.IO.File.Exists(nextCDFFileName) Then

                If PageUtils.IsWriteAllowed(nextCDFFileName, False, True, "saved", False) Then
                    _componentBinding.CreateOrUpdateSelfAttribute("CheckSum", CustomizedChecksum)
                    ComponentBinding.PrintToFile(nextCDFFileName)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closes an edit. Focus is restored on every call, even when nothing else happens. Only the
    ''' outermost call, with the count at 1, checks for changes. Markers are fixed up before the
    ''' after-state is read, so marker fixes count as part of the edit.
    ''' </summary>
    Friend Sub EndEdit(Optional ByVal changesAreCustomChanges As Boolean = True, Optional ByVal saveStateFlg As Boolean = True)
        RestoreFocus()
        If Not IsEditable Then Return
        If _editsInProgress = 0 Then Return

        If _editsInProgress = 1 Then
            Dim anyChangesMade As Boolean = False

            FixupAllMarkers()

            Dim tempUndoLayout2 As String = LayoutHTML()
            Dim tempUndoCBF2 As String = ComponentBinding.ToStrXml()
            Dim tempCollapsedGroup As String = GetCollapsedGroups()
            Dim tempUndoSelection2 As String = GetSelectedItems()
            Dim tempUndoSourceCode2 As String = _sourceCode
            Dim tempUndoControlsCode2 As String = _controlsCode

            '-- Compare Before&After to see if any changes are made and if any are made, the purge the control.
            If _tempUndoLayout <> tempUndoLayout2 OrElse _
               _tempUndoSelection <> tempUndoSelection2 OrElse _
               _tempCollapsedGroups <> tempCollapsedGroup OrElse _
               _tempUndoSourceCode <> tempUndoSourceCode2 OrElse _
               _tempUndoControlsCode <> tempUndoControlsCode2 OrElse _
               _tempUndoCBF <> tempUndoCBF2 OrElse _
               _tempUndoAspxFile <> _aspxFile Then

                anyChangesMade = True

                If _tempUndoCBF <> tempUndoCBF2 Then
                    Dim myCDFfile As String = CommonUtils.GetCDFNameFromTemplateName(_fullFilePath)
                    If myCDFfile <> "" Then CacheUtils.RemoveComponentDefinition(myCDFfile)
                End If
            End If

            If anyChangesMade Then
                ' The checksum is updated only when the layout text changed.
                ' changesAreCustomChanges marks the template as customized instead of computing a
                ' checksum.
                If _tempUndoLayout <> tempUndoLayout2 Then
                    UpdateChecksum(tempUndoLayout2, changesAreCustomChanges)
                    tempUndoCBF2 = ComponentBinding.ToStrXml()
                End If

                ClearStatusBar()
            End If

            UpdateHTMLSnippetEditor()
            _doSlowRender = False
            Cursor.Current = _currentCursor
        End If

        ' The count is decremented after the outermost work, so nested calls made during that
        ' work, such as from UpdateHTMLSnippetEditor, see a count above 1 and skip it.
        _editsInProgress = _editsInProgress - 1
    End Sub
#End Region


    ' Main window status messaging utilities
#Region "StatusBar Message Utilities"
    ''' <summary>
    ''' Writes to the main window's status bar. Nothing is written while finish processing is
    ''' running, or when there is no main form instance.
    ''' </summary>
    Private Sub UpdateStatusBar(message As String)
        If _finishProcessingInProgress Then Return
        Dim mainform As GalvaVik.DesignerUI.Main.MainForm = GalvaVik.DesignerUI.Main.MainForm.Instance
        If Not IsNothing(mainform) Then
            mainform.objMainStatusBar.Text = message
        End If
    End Sub

    Private Sub ClearStatusBar()
        UpdateStatusBar("")
    End Sub
#End Region

    ''' <summary>
    ''' Hands serialization to the root item and passes the override ID and HTML through to it
    ''' unchanged. LayoutHTML passes empty strings for both.
    ''' </summary>
    Private Sub AppendLayoutHTML(ByRef builder As System.Text.StringBuilder, Optional ByVal IDToOverride As String = "", Optional ByRef HTMLToOverride As String = "")
        _HTML.AppendLayoutHTML(builder, IDToOverride, HTMLToOverride)
    End Sub

End Class

End Namespace
