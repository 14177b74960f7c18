Imports System.Text
Imports System.Web

Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Configuration

Namespace DesignerUI.PageBuilder

    Partial Friend Class HTMLEditor
        Implements HTMLUpdator

        '''
        ''' Nested HTML Item
        Partial Friend Class NestedHTMLItem
            Inherits HTMLItem

            ''' <summary>
            ''' Swaps a TR with the next row of the same parent, or a TD/TH with the cell at the
            ''' same column index in the next row. The tag name is wrapped in semicolons so only a
            ''' whole entry of IDableTags matches. doIt = False only reports whether the move is
            ''' possible.
            ''' </summary>
            Friend Function MoveItemDown(Optional ByVal doIt As Boolean = True) As Boolean
                'Don't do unless = table or tr or td or th
                If IDableTags.IndexOf(";" & TagName & ";", StringComparison.InvariantCulture) < 0 Then
                    Return False
                End If

                If TagName = "TR" Then
                    'move this<tr> row below next tr row in prev table
                    'If no next row then create a new one

                    'Get this
                    Dim thisObj As NestedHTMLItem = Me

                    'Get parent (table)
                    If IsNothing(ParentItem) Then
                        Return False
                    End If
                    Dim parent As NestedHTMLItem = ParentItem

                    'Get this row index
                    Dim thisRowIndex As Integer = RowIndex()

                    'Get this item index
                    Dim thisItemIndex As Integer = thisObj.ItemIndex()

                    'New row:
                    Dim nextRow As NestedHTMLItem = Nothing

                    'Next row
                    Dim nextRowIndex As Integer = thisRowIndex + 1

                    'Next row item index
                    Dim nextRowItemIndex As Integer = 0

                    Dim foundItem As BaseItem = Nothing
                    'Find next row
                    If parent.FindRowByIndex(nextRowIndex, foundItem, False) = False Then
                        If doIt = False Then
                            'Just checking if this is allowed or not.
                            Return True
                        End If
                        'Did not find - insert row
                        parent.InsertRow(thisRowIndex, True, True)
                        If (parent.FindRowByIndex(nextRowIndex, foundItem, False) = False) Then
                            Return False
                        End If

                        thisItemIndex = thisObj.ItemIndex()
                    End If

                    'Get the found row:
                    nextRow = CType(foundItem, NestedHTMLItem)

                    ' doIt = False is a dry run and returns before any list is touched. Past here
                    ' the two rows trade places in parent._itemList. Both ItemIndex values are
                    ' read before either Remove, and the lower index is inserted first. Example:
                    ' this at 1, next at 3. Remove both, insert nextRow at 1, then this at 3.
                    If doIt = False Then
                        'Just checking if this is allowed or not.
                        Return True
                    End If

                    'Move this row down:

                    'Get next row item index
                    nextRowItemIndex = nextRow.ItemIndex()

                    'Remove this
                    parent._itemList.Remove(thisObj)

                    'Remove next row
                    parent._itemList.Remove(nextRow)

                    'If (this < next) then
                    If thisItemIndex < nextRowItemIndex Then
                        'Insert next row at this's index
                        parent._itemList.Insert(thisItemIndex, nextRow)

                        'Insert this where next row was (next index)
                        parent._itemList.Insert(nextRowItemIndex, thisObj)
                    Else
                        'Insert this where next row is
                        parent._itemList.Insert(nextRowItemIndex, thisObj)

                        'Move next row to where this was
                        parent._itemList.Insert(thisItemIndex, nextRow)

                    End If

                    'Rerender
                    Editor.ForceSlowRender()
                    ' IsDirty makes this item's next AppendPreviewHTML call UpdateIDAttributes
                    ' before emitting output.
                    IsDirty = True

                    'Return OK
                    Return True

                Else
                    'This script is for TD and TH
                    '   Does not handle TABLE or TR

                    'Cannot move down if none
                    If IsNothing(ParentItem) OrElse IsNothing(ParentItem.ParentItem) Then
                        Return False
                    End If

                    'Get this
                    Dim thisObj As NestedHTMLItem = Me

                    'Get this column index
                    Dim thisColumnIndex As Integer = ColumnIndex()

                    'Get this row
                    Dim thisRowIndex As Integer = RowIndex()

                    'Get this item index
                    Dim thisItemIndex As Integer = thisObj.ItemIndex()

                    'Column found below
                    Dim findColumn As BaseItem = Nothing

                    'Get parentRow
                    Dim parentRow As NestedHTMLItem = ParentItem

                    'Get next row
                    Dim nextRow As NestedHTMLItem = Nothing

                    'This column index
                    Dim nextColumnIndex As Integer = thisColumnIndex

                    'Get next row
                    Dim nextRowIndex As Integer = thisRowIndex + 1

                    'Item index
                    Dim nextItemIndex As Integer = 0

                    'Get parent table 
                    Dim parentTable As NestedHTMLItem = FindNearestTable()

                    If IsNothing(parentTable) Then
                        Return False
                    End If

                    'If no more rows then return.
                    If nextRowIndex >= parentTable.GetNumberOfRows() Then
                        ' The nearest table's row count bounds the move, so a cell on the last row
                        ' cannot move down.
                        Return False
                    End If

                    'Find next row
                    Dim foundItem As BaseItem = Nothing
                    If parentRow.ParentItem.FindRowByIndex(nextRowIndex, foundItem, False) = False Then
                        'Did not find - insert row
                        parentTable.InsertRow(parentRow.ItemIndex(), True, True)
                        If (parentRow.ParentItem.FindRowByIndex(nextRowIndex, foundItem, False) = False) Then
                            Return False
                        End If

                    End If

                    'Found a new next row or did find one
                    nextRow = CType(foundItem, NestedHTMLItem)

                    'Find column below but not allowing adding anything
                    If nextRow.FindColumnByIndex(nextColumnIndex, findColumn, False) = False Then
                        ' A next row with no cell at this column index makes the move fail. No
                        ' cell is created for it.
                        Return False
                    End If

                    'Do below if doIt is true:
                    If doIt = False Then
                        ' Dry run ends here. Below, the two cells are removed from their own rows
                        ' and each row gets the other cell back at the same position. The
                        ' ItemIndex values are taken before either removal.
                        Return True
                    End If

                    'Get column find index
                    nextItemIndex = findColumn.ItemIndex()

                    'Remove this
                    parentRow._itemList.Remove(thisObj)

                    'Remove next column (findColumn)
                    nextRow._itemList.Remove(findColumn)

                    'If (this < next) then
                    If thisItemIndex < nextItemIndex Then
                        'Insert next column where this was
                        parentRow._itemList.Insert(thisItemIndex, findColumn)

                        'Insert where next column was
                        nextRow._itemList.Insert(nextItemIndex, thisObj)
                    Else
                        'Insert where next column was
                        nextRow._itemList.Insert(nextItemIndex, thisObj)

                        'Insert next column where this was
                        parentRow._itemList.Insert(thisItemIndex, findColumn)

                    End If

                    'Change the parents
                    thisObj.ParentItem = nextRow
                    ' Both cells changed rows, so both ParentItem links must follow. Otherwise
                    ' ColumnIndex and RowIndex would search the old row.
                    findColumn.ParentItem = parentRow

                    'Rerender
                    Editor.ForceSlowRender()
                    IsDirty = True

                    'Return result
                    Return True
                End If

            End Function

            Friend Function SwapItems(ByVal item1ID As String, ByVal item2ID As String) As Boolean
                '
                'Purpose: Swap two child items given their unique IDs only.
                'Parameters: The two unique IDs of child items.
                'Returns: If their indexes were found and switched then
                '         TRUE else FALSE
                '
                'Strategy: Find their indexes and then switch them
                '

                Dim item1 As BaseItem = Nothing
                Dim item2 As BaseItem = Nothing
                Dim item1Index As Integer = 0
                Dim item2Index As Integer = 0

                'Find their parent indexes and their items
                If FindItem(item1ID, item1, item1Index) AndAlso _
                    FindItem(item2ID, item2, item2Index) Then

                    'If they were found then swap them and render.

                    'Remove both
                    _itemList.Remove(item1)
                    ' Remove matches by reference, so removing item1 first does not break this
                    ' second Remove even though the positions have shifted.
                    _itemList.Remove(item2)

                    'Insert them in switched order
                    If item2Index < item1Index Then
                        ' Both indexes were read before the removals, and the lower index is
                        ' inserted first, so the second Insert lands in its original slot.
                        ' Example: item1 at 2, item2 at 5. After both removals, item2 goes in at 2
                        ' and item1 at 5, which leaves the list length unchanged.
                        _itemList.Insert(item2Index, item1)
                        _itemList.Insert(item1Index, item2)
                    Else
                        _itemList.Insert(item1Index, item2)
                        _itemList.Insert(item2Index, item1)
                    End If

                    'IsDirty = True only when TD or TH or FORM (just do for all to be safe)
                    IsDirty = True
                    ' Every swap marks the item dirty. Only swaps that involve a TD or TH also
                    ' force the slow render.
                    If item1.TagName = "TD" OrElse item1.TagName = "TH" OrElse item2.TagName = "TD" OrElse item2.TagName = "TH" Then

                        'Rerender
                        Editor.ForceSlowRender()

                    End If

                    Return True

                End If

                'Return did not work
                Return False

            End Function

            'Overrides:
            Protected Overrides Function DeleteChild(ByVal item As BaseItem) As Boolean
                If item.TagName = "TD" OrElse item.TagName = "TH" Then
                    item.DeleteAllChildren()
                End If
                RemoveItem(item)
                IsDirty = True
            End Function

            Friend Overrides Function DeleteAllChildren() As Boolean
                ' Always takes index 0 because DeleteChild removes the item. DeleteChild must
                ' shrink _itemList, or this loop never ends.
                Do While _itemList.Count > 0
                    DeleteChild(CType(_itemList.Item(0), BaseItem))
                Loop

                'Cause a >= 1 loop in events below due to marker being added:
                Dim marker As New MarkerItem(Editor, Me, IDPrefix & Editor.NewID().ToString(), MarkerItem.MarkerType.Deleted)
            End Function

            ''' <summary>
            ''' AreAllNestableChildrenSelected and AreAnyNestableChildrenSelected cast any child
            ''' reporting IsNested to NestedHTMLItem. Only this type may return True.
            ''' </summary>
            Friend Overrides ReadOnly Property IsNested() As Boolean
                Get
                    Return True
                End Get
            End Property

            ''' AppendLayoutHTML
            '''Description: Overrides Appends the entire HTML including all attributes of the entire
            '''             tag.  The tag is from the first character past the current reading
            '''             position (incrementalChars) ending right before the nextItem.StartPos
            Friend Overrides Sub AppendLayoutHTML(ByRef builder As StringBuilder, Optional ByVal IDToOverride As String = "", Optional ByRef HTMLToOverride As String = "")
                ' Without a child list nothing is written, not even the start tag.
                If IsNothing(Me._itemList) Then
                    Return
                End If

                ' Set before the override check, so an element replaced by HTMLToOverride still
                ' counts as appended.
                AppendedLayoutHTML = True

                ' A matching ID replaces the whole element, including children and end tag. Both
                ' override values are passed down so a match at any depth is replaced.
                If Me.ID = IDToOverride Then
                    builder.Append(HTMLToOverride)
                    Return
                End If

                builder.Append(Me.StartTagHTML)

                'Add all my children
                For Each child As BaseItem In Me._itemList
                    child.AppendLayoutHTML(builder, IDToOverride, HTMLToOverride)
                Next child

                builder.Append(Me._endTagHTML)

            End Sub

            Private Property DoNotAddGenControl() As Boolean
                Get
                    Return _doNotAddGenControl
                End Get
                Set(ByVal Value As Boolean)
                    _doNotAddGenControl = Value
                End Set
            End Property

            ''' <summary>
            ''' Keeps state between calls through DoNotAddGenControl, so it must be called once per
            ''' child in document order. A GEN:CONTROL whose IsVisible is "false" is hidden, and so
            ''' is every later child, until the next GEN:CONTROL. That one is hidden too and clears
            ''' the flag. Example: [GEN:CONTROL IsVisible=false, SPAN, GEN:CONTROL, P] gives False,
            ''' False, False, True.
            ''' </summary>
            Private Function IsTagHtmlAddable(ByVal hItem As HTMLItem) As Boolean
                Dim tagItem As HTMLEditor.HTMLItem = hItem
                Dim strTagHtml As String
                Dim isTagAddable As Boolean = True

                strTagHtml = StringUtils.InvariantUCase(tagItem.TagName)
                If strTagHtml.Equals(StringUtils.InvariantUCase("GEN:CONTROL")) Then
                    'This Check is to avoid showing the gen:control which comes under any particular Hidden gen:Control
                    If DoNotAddGenControl = True Then
                        isTagAddable = False
                        DoNotAddGenControl = False
                    Else
                        Try
                            'This Check is to see If the GEN tag has Visible propert false which indicates show code TagWithin Hides The tag
                            If StringUtils.InvariantUCase(tagItem("IsVisible")).Equals(StringUtils.InvariantUCase("false")) Then
                                DoNotAddGenControl = True
                                isTagAddable = False
                                Exit Try
                            Else
                                isTagAddable = True
                            End If
                        Catch ex As Exception
                            ' A failed IsVisible lookup counts as visible, so the tag is shown.
                            isTagAddable = True
                        End Try
                    End If
                Else
                    'This is to the controls which are to be hidden inside a hidden gen control
                    If DoNotAddGenControl Then
                        isTagAddable = False
                    Else
                        isTagAddable = True
                    End If
                End If
                Return isTagAddable
            End Function

            Friend Function GetFormItem() As BaseItem
                If IsNothing(Me) OrElse IsNothing(Me._itemList) Then
                    Return Nothing
                End If

                For Each child As BaseItem In Me._itemList
                    If StringUtils.InvariantUCase(child.TagName).Equals(StringUtils.InvariantUCase("FORM")) Then
                        Return child
                    ElseIf TypeOf child Is NestedHTMLItem Then
                        ' Returns the first nested child's result that is not Nothing. Later
                        ' siblings are searched otherwise.
                        Dim found As BaseItem = CType(child, NestedHTMLItem).GetFormItem()
                        If Not IsNothing(found) Then
                            Return found
                        End If
                    End If
                Next

                Return Nothing
            End Function

            ''' <summary>
            ''' formEncountered is shared across the recursion and flips on every FORM item. FORM
            ''' items themselves are always added. Example with False at the start: [DIV, FORM,
            ''' INPUT, FORM, P] adds DIV, FORM, FORM, P. Children are visited with the flag as it
            ''' stands after their parent.
            ''' </summary>
            Friend Sub GetItemsOutsideForm(ByRef formEncountered As Boolean, ByRef itemList As ArrayList)
                If Not IsNothing(Me) Then
                    If IsNothing(Me._itemList) Then
                        Return
                    End If

                    For Each child As BaseItem In Me._itemList
                        Dim gotoNext As Boolean = False
                        If StringUtils.InvariantUCase(child.TagName).Equals(StringUtils.InvariantUCase("FORM")) Then
                            formEncountered = Not formEncountered
                            gotoNext = True
                        End If

                        If gotoNext OrElse Not formEncountered Then
                            itemList.Add(child)
                        End If

                        If TypeOf child Is NestedHTMLItem Then
                            CType(child, NestedHTMLItem).GetItemsOutsideForm(formEncountered, itemList)
                        End If

                    Next
                End If
            End Sub

            ''' <summary>
            ''' The ID test runs before the FORM flip, so a FORM item is only reported inside when
            ''' an earlier FORM left the flag True. Callers pass False to start outside any form.
            ''' </summary>
            Friend Function IsItemInsideForm(ByVal itemID As String, ByRef formEncountered As Boolean) As Boolean
                If IsNothing(Me) OrElse IsNothing(Me._itemList) Then
                    Return False
                End If


                For Each child As BaseItem In Me._itemList

                    If StringUtils.InvariantUCase(child.ID).Equals(StringUtils.InvariantUCase(itemID)) Then
                        If formEncountered = True Then
                            Return True
                        End If
                    End If

                    If StringUtils.InvariantUCase(child.TagName).Equals(StringUtils.InvariantUCase("FORM")) Then
                        formEncountered = Not formEncountered
                    End If

                    ' A True result always returns at once. The value a VB loop-local keeps from
                    ' the previous pass is therefore always False here.
                    Dim isFound As Boolean
                    If TypeOf child Is NestedHTMLItem Then
                        isFound = CType(child, NestedHTMLItem).IsItemInsideForm(itemID, formEncountered)
                    End If

                    If isFound Then
                        Return True
                    End If

                Next

                Return False
            End Function

            ''' <summary>
            ''' Items are matched by their NAME attribute, case-insensitively. An item without NAME
            ''' is never found. parentStack holds the GEN:ITEMTEMPLATE, GEN:TABLE and GEN:RECORD
            ''' blocks open at the current point of the walk.
            ''' </summary>
            Friend Function IsGenItemInsideItemTemplate(ByVal item As HTMLItem, ByRef itemTemplateEncountered As Integer, ByRef parentStack As Stack) As Boolean
                Dim hItem As HTMLEditor.HTMLItem
                Const itemTemplate_ = "GEN:ITEMTEMPLATE"

                Dim strTagID As String = "NAME"
                If Not item.IsAttributePresent(strTagID) Then  'Changes for design time validation
                    Return False
                End If
                If IsNothing(Me) OrElse IsNothing(Me._itemList) Then
                    Return False
                End If
                For Each child As BaseItem In Me._itemList

                    If TypeOf child Is HTMLItem Then
                        hItem = CType(child, HTMLItem)
                        If hItem.IsAttributePresent(strTagID) Then  'Changes for design time validation
                            If StringUtils.InvariantUCase(hItem(strTagID)).Equals(StringUtils.InvariantUCase(item(strTagID))) Then
                                ' An empty stack means no GEN block surrounds the match.
                                If parentStack.Count <= 0 Then
                                    Return False
                                End If

                                ' Only the innermost open block decides. An ITEMTEMPLATE holding a
                                ' GEN:TABLE that holds the item gives False.
                                Dim itemToCheck As Object = parentStack.Pop()

                                Dim itemToCheckString As String
                                If itemToCheck Is Nothing Then
                                    itemToCheckString = ""
                                Else
                                    itemToCheckString = itemToCheck.ToString
                                End If

                                If StringUtils.InvariantUCase(itemToCheckString).Equals(StringUtils.InvariantUCase(itemTemplate_)) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            End If
                        End If
                    End If

                    If Not StringUtils.InvariantUCase(child.TagName).Equals(StringUtils.InvariantUCase(itemTemplate_)) AndAlso _
                        Not StringUtils.InvariantUCase(child.TagName).Equals(StringUtils.InvariantUCase("GEN:TABLE")) AndAlso _
                        Not StringUtils.InvariantUCase(child.TagName).Equals(StringUtils.InvariantUCase("GEN:RECORD")) Then
                        ' Other tags leave the stack unchanged but their children are still
                        ' searched.
                        GoTo ignoreThis
                    End If

                    Dim itemTag As String = ""
                    If StringUtils.InvariantUCase(child.TagName).Equals(StringUtils.InvariantUCase(itemTemplate_)) Then
                        itemTag = itemTemplate_
                    ElseIf StringUtils.InvariantUCase(child.TagName).Equals(StringUtils.InvariantUCase("GEN:TABLE")) Then
                        itemTag = "GEN:TABLE"
                    Else
                        itemTag = "GEN:RECORD"
                    End If
                    Dim hItemGen As String = CType(child, HTMLItem).TagHTML
                    ' Only a start tag whose markup has no "/>" opens a block. Any other item with
                    ' one of these tag names pops the top entry when the stack is not empty.
                    If child.IsStartTag AndAlso StringUtils.InvariantUCase(hItemGen).IndexOf(StringUtils.InvariantUCase("/>"), StringComparison.InvariantCulture) < 0 Then
                        parentStack.Push(itemTag)

                    ElseIf parentStack.Count > 0 Then        'Do not pop if the Stack is empty
                        '(If equal try, not applicable, but if not then enteries in ostack>cstack)
                        parentStack.Pop()
                    End If

ignoreThis:
                    Dim isFound As Boolean
                    If TypeOf child Is NestedHTMLItem Then
                        isFound = CType(child, NestedHTMLItem).IsGenItemInsideItemTemplate(item, itemTemplateEncountered, parentStack)
                    End If

                    If isFound Then
                        Return True
                    End If
                Next
                Return False
            End Function
            ''' <summary>
            ''' itemTemplateEncountered is a depth counter shared across the recursion. Start tags
            ''' add one and end tags subtract one, so callers start at 0. The ID test runs before
            ''' the update, so the opening tag itself does not count as inside.
            ''' </summary>
            Friend Function IsItemInsideItemTemplate(ByVal itemID As String, ByRef itemTemplateEncountered As Integer) As Boolean
                If IsNothing(Me) OrElse IsNothing(Me._itemList) Then
                    Return False
                End If

                For Each child As BaseItem In Me._itemList

                    If StringUtils.InvariantUCase(child.ID).Equals(StringUtils.InvariantUCase(itemID)) Then
                        If itemTemplateEncountered > 0 Then
                            Return True
                        End If
                    End If

                    If StringUtils.InvariantUCase(child.TagName).Equals(StringUtils.InvariantUCase("GEN:ITEMTEMPLATE")) Then
                        If child.IsStartTag = True Then
                            itemTemplateEncountered = itemTemplateEncountered + 1
                        Else
                            itemTemplateEncountered = itemTemplateEncountered - 1
                        End If
                    End If

                    Dim isFound As Boolean
                    If TypeOf child Is NestedHTMLItem Then
                        isFound = CType(child, NestedHTMLItem).IsItemInsideItemTemplate(itemID, itemTemplateEncountered)
                    End If

                    If isFound Then
                        Return True
                    End If
                Next

                Return False
            End Function

            ''' <summary>
            ''' Same depth counting as IsItemInsideItemTemplate, for GEN:TABLE. Example: start,
            ''' start, end leaves depth 1, so later items still count as inside.
            ''' </summary>
            Friend Function IsItemInsideTable(ByVal itemID As String, ByRef tableEncountered As Integer) As Boolean
                If IsNothing(Me) OrElse IsNothing(Me._itemList) Then
                    Return False
                End If

                For Each child As BaseItem In Me._itemList

                    If StringUtils.InvariantUCase(child.ID).Equals(StringUtils.InvariantUCase(itemID)) Then
                        If tableEncountered > 0 Then
                            Return True
                        End If
                    End If

                    If StringUtils.InvariantUCase(child.TagName).Equals(StringUtils.InvariantUCase("GEN:TABLE")) Then
                        If child.IsStartTag = True Then
                            tableEncountered = tableEncountered + 1
                        Else
                            tableEncountered = tableEncountered - 1
                        End If
                    End If

                    Dim isFound As Boolean
                    If TypeOf child Is NestedHTMLItem Then
                        isFound = CType(child, NestedHTMLItem).IsItemInsideTable(itemID, tableEncountered)
                    End If

                    If isFound Then
                        Return True
                    End If
                Next

                Return False
            End Function

            ''' <summary>
            ''' Same depth counting as IsItemInsideItemTemplate, for GEN:RECORD.
            ''' </summary>
            Friend Function IsItemInsideRecord(ByVal itemID As String, ByRef recordEncountered As Integer) As Boolean
                If IsNothing(Me) OrElse IsNothing(Me._itemList) Then
                    Return False
                End If

                For Each child As BaseItem In Me._itemList

                    If StringUtils.InvariantUCase(child.ID).Equals(StringUtils.InvariantUCase(itemID)) Then
                        If recordEncountered > 0 Then
                            Return True
                        End If
                    End If

                    If StringUtils.InvariantUCase(child.TagName).Equals(StringUtils.InvariantUCase("GEN:RECORD")) Then
                        If child.IsStartTag = True Then
                            recordEncountered = recordEncountered + 1
                        Else
                            recordEncountered = recordEncountered - 1
                        End If
                    End If

                    Dim isFound As Boolean
                    If TypeOf child Is NestedHTMLItem Then
                        isFound = CType(child, NestedHTMLItem).IsItemInsideRecord(itemID, recordEncountered)
                    End If

                    If isFound Then
                        Return True
                    End If
                Next

                Return False
            End Function

            Friend Overrides Sub AppendPreviewHTML(ByRef builder As StringBuilder)
                Try
                    If IsTagHidden Then
                        Exit Sub
                    End If

                    If IsDirty Then
                        UpdateIDAttributes()
                    End If

                    'Remove if class selected
                    If TagName = "TD" OrElse TagName = "TH" Then
                        Dim isDisabled As Boolean = False
                        Dim isSelectable As Boolean = Me.Editor.IsSelectable
                        Dim useThisID As String = ""


                        If isSelectable = True Then
                            Dim findRecord As RecordInfo = MyBase.Editor.FindRecordFromItemID(ID)
                            ' The panel test comes first, so a panel outside a hidden special
                            ' group stays selectable even in a placeholder record.
                            If IsAPanel AndAlso Not IsGroupAHiddenSpecialOne Then
                                isSelectable = True
                            ElseIf Not IsNothing(findRecord) AndAlso findRecord.IsPlaceHolder Then
                                isSelectable = False
                                isDisabled = True

                                Dim groupItem As BaseItem = MyBase.Editor.FindGroupFromItemID(ID)
                                If Not IsNothing(groupItem) Then
                                    useThisID = groupItem.ID

                                End If
                            Else
                                isSelectable = True
                            End If
                        End If

                        If isSelectable = False Then
                            If isDisabled Then
                                ' Placeholder cells send their script calls to the group element
                                ' found by ID and use DoubleClick2 instead of DoubleClick.
                                TagPreviewHTML = TagPreviewHTML.Replace("this", "document.all['" & useThisID & "']")
                                TagPreviewHTML = TagPreviewHTML.Replace("DoubleClick(", "DoubleClick2(")

                            Else
                                ' Reached only when Editor.IsSelectable was False, since the
                                ' placeholder path above always sets isDisabled.
                                TagPreviewHTML = TagPreviewHTML.Replace("ShowContextMenu(this);", "DeselectAll(this);")
                                TagPreviewHTML = TagPreviewHTML.Replace("ToggleBackground(this);", "DeselectAll(this);")
                                TagPreviewHTML = TagPreviewHTML.Replace("DoubleClick(this);", "DeselectAll(this);")
                                TagPreviewHTML = TagPreviewHTML.Replace("disabled=true", "disabled=false;")
                            End If
                        End If
                    End If

                    builder.Append(TagPreviewHTML)
                    ' Boolean.Parse accepts only "True" or "False" (case-insensitive). Any other
                    ' value of ShowHTML throws and is handled below.
                    If Boolean.Parse(Editor.ShowHTML) Then
                        builder.Append(HttpUtility.HtmlEncode(Me.TagHTML))
                    End If

                    If IsNothing(Me._itemList) Then
                        Return
                    End If

                    'Add all my children
                    For Each child As BaseItem In Me._itemList
                        Dim isGenControlTag As Boolean = False
                        If StringUtils.InvariantUCase(child.TagName).Equals(StringUtils.InvariantUCase("GEN:CONTROL")) Then
                            GEN_Control_Tag_Encountered()
                            isGenControlTag = True
                        End If


                        ' _skipAppendingHTML is editor-wide and flips on every GEN:CONTROL child,
                        ' so it carries across nesting levels and siblings. GEN:CONTROL tags
                        ' themselves are always appended. Other children are skipped while the
                        ' flag is set.
                        If (Editor._skipAppendingHTML And Not isGenControlTag) = False Then

                            'TagHidden Functionality
                            If TypeOf child Is HTMLItem Then
                                If IsTagHtmlAddable(CType(child, HTMLItem)) Then
                                    child.AppendPreviewHTML(builder)
                                End If
                            Else
                                child.AppendPreviewHTML(builder)
                            End If
                        End If
                    Next child

                    If Boolean.Parse(Editor.ShowHTML) Then
                        builder.Append(HttpUtility.HtmlEncode(Me._endTagHTML))
                    End If
                    builder.Append(Me._endTagHTML)

                Catch ex As Exception
                    ' Any exception here or in a child ends this element's output. Text already
                    ' appended stays in builder, including a start tag without its end tag.
                    Editor.HandleException(ex)
                End Try

            End Sub
            ''' <summary>
            ''' Flipping rather than setting pairs an opening and a closing GEN:CONTROL. An odd
            ''' number of them leaves the flag set for whatever renders next.
            ''' </summary>
            Private Sub GEN_Control_Tag_Encountered()
                Editor._skipAppendingHTML = Not Editor._skipAppendingHTML
            End Sub

            ''' <summary>
            ''' Returns the live list. Changes made by callers change the tree directly.
            ''' </summary>
            Friend Function GetItemList() As ArrayList
                Return _itemList
            End Function

            ''' <summary>
            ''' Unlike AppendPreviewHTML, children are appended without the GEN:CONTROL toggling or
            ''' the IsTagHtmlAddable check.
            ''' </summary>
            Friend Overrides Sub AppendChildrenPreviewHTML(ByRef builder As StringBuilder)
                Try
                    If IsTagHidden Then
                        Exit Sub
                    End If

                    If IsNothing(Me._itemList) OrElse Me._itemList.Count = 0 Then
                        Exit Sub
                    Else
                        'Add all my children
                        For Each child As BaseItem In Me._itemList
                            child.AppendPreviewHTML(builder)
                        Next child
                    End If
                Catch ex As Exception
                    Editor.HandleException(ex)
                End Try
            End Sub

            Friend Overrides Sub DeselectAll()
                If IsNothing(Me._itemList) Then
                    Return
                End If

                For Each child As BaseItem In Me._itemList
                    child.DeselectAll()
                Next child
            End Sub
            ''' <summary>
            ''' Sets Selected on direct children only, while DeselectAll recurses through every
            ''' level.
            ''' </summary>
            Friend Overrides Sub SelectAllChildren()
                If IsNothing(Me._itemList) Then
                    Return
                End If

                For Each child As BaseItem In Me._itemList
                    child.Selected = True
                Next child
            End Sub

            'Finds the column index of this nested tag.
            Friend Overrides Function ColumnIndex() As Integer
                If Me.TagName = "TD" OrElse Me.TagName = "TH" Then
                    'Used to get the parent's, which is a NestedHTMLItem of type TR, column index in which it is present
                    If Not IsNothing(ParentItem) Then
                        Dim tmpItem As BaseItem = Nothing
                        Dim tmpItemIndex As Integer = 0
                        If ParentItem.FindColumnByID(Me.ID, tmpItem, tmpItemIndex) Then
                            Return tmpItemIndex
                        End If
                        ' Not found gives 0, the same value as the first column.
                        Return 0
                    End If
                End If
                Return MyBase.ColumnIndex()
            End Function


            'Finds the Row Index of this nested tag
            'as RowIndex() is overriden only in the HTMLItem class and hence returning 0
            Friend Overrides Function RowIndex() As Integer
                Dim tmpItem As BaseItem = Nothing
                Dim tmpItemIndex As Integer = 0
                Dim thisObj As NestedHTMLItem

                'Called only if it is a nested item and the current tag is a TR, it's parents will always be a NestedHTMLITem of Table type
                If IsNothing(Me.ParentItem) Then
                    Return MyBase.RowIndex
                End If

                'If its a TR tag, set thisObj to Me
                If Me.TagName = "TR" Then
                    thisObj = Me
                ElseIf Me.TagName = "TD" OrElse Me.TagName = "TH" Then
                    'Used to get the parent's, which is a NestedHTMLItem of type TR row index in which it is present
                    thisObj = CType(Me.ParentItem, NestedHTMLItem)
                Else
                    'else for all other nested html items return the default RowIndex() of the HTMLItem base class
                    Return MyBase.RowIndex()
                End If

                If Not IsNothing(thisObj) AndAlso thisObj.ParentItem.FindRowByID(thisObj.ID, tmpItem, tmpItemIndex) Then
                    Return tmpItemIndex
                End If
                ' A row not found in its table gives 0, the same value as the first row.
                Return 0
            End Function

            'Changes for the WBC-356: Understand why the CRAF calendar sample's Drop-Down of the CalendarX control is not rendering WYSIWYG
            'In WYSIWYG, We want to undo the denormalized situation of table and table head, and then in normalize it and add THEAD and TBODY tags.
            Friend Overrides Function GENStartTagIndex(ByVal item As BaseItem) As Integer
                ' Counts GEN start tags among direct children before item, comparing references.
                ' Example: [GEN:TABLE, DIV, GEN:RECORD, item] gives 2. An item that is not a child
                ' gets the count of all of them. StartsWith here is case-sensitive.
                If IsNothing(Me._itemList) Then
                    Return 0
                End If
                Dim iCount As Integer = 0
                For Each child As BaseItem In Me._itemList

                    If child Is item Then
                        Exit For
                    End If

                    If child.IsStartTag AndAlso child.TagName.StartsWith("GEN:") Then
                        iCount = iCount + 1
                    End If
                Next
                Return iCount
            End Function

            'Changes for the WBC-356: Understand why the CRAF calendar sample's Drop-Down of the CalendarX control is not rendering WYSIWYG
            'In WYSIWYG, We want to undo the denormalized situation of table and table head, and then in normalize it and add THEAD and TBODY tags.
            'When we are rendering the fragment of the item and one of its parent is of type gen table then we save the gen table item index of nested html item here
            Friend Overrides Function FindItemByGENStartTagIndex(ByVal GENStartTagIndex As Integer, ByRef item As BaseItem) As Boolean
                ' Inverse of GENStartTagIndex with the same counting rule. Index 2 returns the
                ' third GEN start tag among direct children.
                If IsNothing(Me._itemList) Then
                    Return False
                End If
                Dim iCount As Integer = 0
                item = Nothing
                For Each child As BaseItem In Me._itemList
                    If child.IsStartTag AndAlso child.TagName.StartsWith("GEN:") Then
                        If iCount = GENStartTagIndex Then
                            item = child
                            Return True
                        End If
                        iCount = iCount + 1
                    End If
                Next
                Return False
            End Function

            ''' <summary>
            ''' For TABLE only TR children count and for TR only TD/TH children count. Other nested
            ''' children are then ignored. MARKER items never count. Every non-nested child must be
            ''' selected. An empty list gives True.
            ''' </summary>
            Friend Overrides Function AreAllNestableChildrenSelected() As Boolean
                If IsNothing(Me._itemList) Then
                    Return False
                End If

                'If this is a table then you search only for TR's inside.
                'If this is a TR then you search only for TDs or THs (also span?) inside.
                'If the above assumption fails then you search for all.
                Dim limitTo As String = ""
                If TagName = "TABLE" Then
                    limitTo = "TR"
                ElseIf TagName = "TR" Then
                    limitTo = "[TD][TH]"
                End If

                For Each child As BaseItem In Me._itemList
                    If child.IsNested Then
                        If limitTo <> "" Then
                            If child.TagName = limitTo OrElse StringUtils.InvariantUCase(limitTo).IndexOf(StringUtils.InvariantUCase("[" & child.TagName & "]"), StringComparison.InvariantCulture) >= 0 Then
                                Dim nestedItem As NestedHTMLItem = CType(child, NestedHTMLItem)
                                If nestedItem.TagName <> "MARKER" AndAlso nestedItem.Selected = False Then
                                    Return False
                                End If
                            End If
                        Else
                            Dim nestedItem As NestedHTMLItem = CType(child, NestedHTMLItem)
                            If nestedItem.TagName <> "MARKER" AndAlso nestedItem.Selected = False Then
                                Return False
                            End If
                        End If
                    ElseIf child.Selected = False Then
                        Return False
                    End If
                Next

                Return True
            End Function


            ''' <summary>
            ''' Same filters as AreAllNestableChildrenSelected, but non-nested children are ignored.
            ''' An empty list gives False.
            ''' </summary>
            Friend Overrides Function AreAnyNestableChildrenSelected() As Boolean
                If IsNothing(Me._itemList) Then
                    Return False
                End If

                'If this is a table then you search only for TR's inside.
                'If this is a TR then you search only for TDs or THs (also span?) inside.
                'If the above assumption fails then you search for all.
                Dim limitTo As String = ""
                If TagName = "TABLE" Then
                    limitTo = "TR"
                ElseIf TagName = "TR" Then
                    limitTo = "[TD][TH]"
                End If

                For Each child As BaseItem In Me._itemList
                    If child.IsNested Then
                        If limitTo <> "" Then
                            If child.TagName = limitTo OrElse StringUtils.InvariantUCase(limitTo).IndexOf(StringUtils.InvariantUCase("[" & child.TagName & "]"), StringComparison.InvariantCulture) >= 0 Then
                                Dim nestedItem As NestedHTMLItem = CType(child, NestedHTMLItem)
                                If nestedItem.TagName <> "MARKER" AndAlso nestedItem.Selected Then
                                    Return True
                                End If
                            End If
                        Else
                            Dim nestedItem As NestedHTMLItem = CType(child, NestedHTMLItem)
                            If nestedItem.TagName <> "MARKER" AndAlso nestedItem.Selected Then
                                Return True
                            End If
                        End If
                    End If
                Next

                Return False
            End Function

            ''' <summary>
            ''' Looks at direct children only. Text inside nested elements is not seen.
            ''' </summary>
            Friend Overrides Function IsThereNonWhitespaceText() As Boolean
                If IsNothing(Me._itemList) Then
                    Return False
                End If

                For Each child As BaseItem In Me._itemList
                    If child.IsText AndAlso child.IsWhiteSpace = False Then
                        Return True
                    End If
                Next
                Return False
            End Function

            Friend Overrides Function GetNumberOfChildren() As Integer
                ' _itemList must be set here, unlike most members of this class, which check it
                ' first.
                Return Me._itemList.Count
            End Function

            Friend Overrides Function FindFirstSelectableTag() As BaseItem
                ' Returns the first selectable direct child in list order, or Nothing. _itemList
                ' must be set.
                For itemIndex As Integer = 0 To Me._itemList.Count - 1
                    Dim aTagItem As BaseItem = CType(Me._itemList(itemIndex), BaseItem)
                    If aTagItem.IsSelectable Then
                        Return aTagItem
                    End If
                Next
                Return Nothing
            End Function

        End Class


    End Class

End Namespace
