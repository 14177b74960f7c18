' Keeps a tree of parsed HTML items for a page editor. BaseItem supplies default upward searches,
' and NestedHTMLItem holds the ordered children of container tags such as TABLE, TR, TD and TH.
' Adding, inserting or removing a child marks the item dirty and, unless the editor's
' DoNotInsertMarkers flag is set, places marker items that record the change. FixUpCell runs on a
' cell's start tag after a marker changes: it tidies whitespace, line breaks and placeholder text
' between GEN tags, then asks the enclosing table to drop a column and row left empty. UpdateCbf
' finds the enclosing GEN:TABLE or GEN:RECORD name and writes InsideControl and InsideItemTemplate
' into the component binding.
Imports System.Globalization
Imports GalvaVik.Editor
Imports GalvaVik.Designer
Imports GalvaVik.Team.Util
Imports GalvaVik.Designer.Cdf
Imports BaseClasses.Utils.StringUtils

Namespace DesignerUI.PageBuilder
    Partial Class HTMLEditor
        Implements HTMLUpdator

#Region "HTML Item Classes"
        Partial Friend MustInherit Class BaseItem
            ''' <summary>
            ''' Default for items that hold no children; container items keep their children in
            ''' ItemList instead.
            ''' </summary>
            Friend Overridable Function GetNumberOfChildren() As Integer
                Return 0
            End Function
            ''' <summary>
            ''' A plain item does no tag test of its own and defers to its parent. The search
            ''' therefore ends at the first NestedHTMLItem ancestor, whose override checks tags
            ''' starting from itself, or returns Nothing when the top of the tree is reached.
            ''' </summary>
            Friend Overridable Function FindNearestTable() As NestedHTMLItem
                If IsNothing(ParentItem) Then
                    Return Nothing
                End If
                Return ParentItem.FindNearestTable()
            End Function

            ''' <summary>
            ''' True when the item stands inside a box of its cell: a DIV opened before it among its
            ''' siblings and not yet closed. Only tables, rows and cells nest, so a DIV's start and
            ''' end tags are siblings of what they hold.
            ''' </summary>
            Friend Function IsInsideLayoutBox() As Boolean
                ' Only a NestedHTMLItem parent has a child list to scan, so any other parent, or
                ' no parent, means the item is not inside a box.
                Dim parent As NestedHTMLItem = TryCast(ParentItem, NestedHTMLItem)
                If IsNothing(parent) Then Return False
                Dim openBoxes As Integer = 0
                ' Running count of open DIVs: each DIV start tag before this item adds one and
                ' each DIV end tag subtracts one. For example, DIV start, DIV start, DIV end, then
                ' this item leaves a count of 1, so the result is True. The scan stops at this
                ' item, so later siblings never affect the answer.
                For Each sibling As BaseItem In parent.ItemList
                    If sibling Is Me Then Return openBoxes > 0
                    If sibling.TagName = "DIV" Then
                        openBoxes += If(sibling.IsStartTag, 1, -1)
                    End If
                Next
                ' Reached only when this item does not appear in its parent's child list.
                Return False
            End Function

            ''' <summary>
            ''' Same upward delegation as FindNearestTable, ending at the first NestedHTMLItem
            ''' ancestor, which tests for TR.
            ''' </summary>
            Friend Overridable Function FindNearestRow() As NestedHTMLItem
                If IsNothing(ParentItem) Then
                    Return Nothing
                End If
                Return ParentItem.FindNearestRow()
            End Function

            ''' <summary>
            ''' Same upward delegation, ending at the first NestedHTMLItem ancestor, which tests for
            ''' TD or TH.
            ''' </summary>
            Friend Overridable Function FindNearestCell() As NestedHTMLItem
                If IsNothing(ParentItem) Then
                    Return Nothing
                End If
                Return ParentItem.FindNearestCell()
            End Function
        End Class

        Partial Friend Class NestedHTMLItem
            Inherits HTMLItem
            ''' <summary>
            ''' Closing tag text, set in the constructor from the tag name; it is empty when the
            ''' start tag text was empty.
            ''' </summary>
            Dim _endTagHTML As String
            Dim _doNotAddGenControl As Boolean = False

            ''' <summary>
            ''' Every nested item starts with an empty, non-null child list, so the other methods
            ''' can enumerate _itemList right after construction. For example, tag name "TABLE" with
            ''' non-empty start HTML gives the end tag "&lt;/table&gt;". Each construction also asks
            ''' the editor for a slow render.
            ''' </summary>
            Friend Sub New(ByVal editor As HTMLEditor, ByVal parentItem As BaseItem, ByVal ID As String, ByVal tagName As String, ByVal isStartTag As Boolean, ByVal startTagHTML As String)
                MyBase.New(editor, parentItem, ID, tagName, isStartTag, startTagHTML)
                _itemList = New ArrayList
                If startTagHTML = "" Then
                    _endTagHTML = ""
                Else
                    _endTagHTML = "</" & tagName.ToLower(CultureInfo.InvariantCulture) & ">"
                End If
                Me.Editor.ForceSlowRender()
            End Sub

            Friend ReadOnly Property StartTagHTML() As String
                Get
                    Return TagHTML
                End Get
            End Property

            ''' <summary>
            ''' The getter lowercases on every read, so a value set in mixed case is returned in
            ''' lowercase while the stored field keeps its original case.
            ''' </summary>
            Public Property EndTagHTML() As String
                Get
                    Return _endTagHTML.ToLower(CultureInfo.InvariantCulture)
                End Get
                Set(ByVal Value As String)
                    _endTagHTML = Value
                End Set
            End Property

            ''' <summary>
            ''' Returns the live child list rather than a copy, so a caller that changes children
            ''' while looping must copy it first, as FixUpCell does.
            ''' </summary>
            Friend ReadOnly Property ItemList() As ArrayList
                Get
                    Return _itemList
                End Get
            End Property

            '   Utility to indicate if all GEN start tags inside this nested control are
            '   selected. Used to determine if right hand pane's action links should be
            '   deemed as Enabled or Disabled.
            Friend Overrides Function AreAllGENStartTagsSelected() As Boolean
                ' Recurses into every child and fails as soon as one child reports an unselected
                ' GEN start tag; an empty child list yields True.
                Dim item As BaseItem
                For Each item In _itemList
                    If Not item.AreAllGENStartTagsSelected() Then
                        Return False
                    End If
                Next
                Return True
            End Function

            ''' <summary>
            ''' Removing an existing key first lets this item replace a stale entry under the same
            ''' ID, where Hashtable.Add would throw on a duplicate key. Children are then added
            ''' depth-first through their own overrides.
            ''' </summary>
            Friend Overrides Sub AddItemToLookupTable(ByRef lookupTable As System.Collections.Hashtable)
                If lookupTable.Contains(Me.ID) Then
                    lookupTable.Remove(Me.ID)
                End If
                lookupTable.Add(Me.ID, Me)

                Dim item As BaseItem
                For Each item In _itemList
                    item.AddItemToLookupTable(lookupTable)
                Next
            End Sub

            ''' <summary>
            ''' Pre-order walk: each container is listed before all of its descendants.
            ''' </summary>
            Friend Overrides Sub AddItemToLookupList(ByRef lookupList As ArrayList)

                lookupList.Add(Me)
                Dim item As BaseItem
                For Each item In _itemList
                    item.AddItemToLookupList(lookupList)
                Next

            End Sub

            ''' <summary>
            ''' Removing and then adding moves an item that is already present to the end of the
            ''' list instead of listing it twice.
            ''' </summary>
            Friend Overrides Sub AddItem(ByVal item As BaseItem)
                MyBase.AddItem(item)
                If _itemList.Contains(item) Then
                    _itemList.Remove(item)
                End If
                _itemList.Add(item)
                IsDirty = True
                ' No marker is made while the editor is batching changes, or when the added item
                ' is itself a marker, so a marker never causes another marker.
                If Not Editor.DoNotInsertMarkers AndAlso Not item.IsMarker Then
                    Dim marker As MarkerItem
                    marker = New MarkerItem(Editor, Me, IDPrefix + Editor.NewID().ToString(), MarkerItem.MarkerType.Inserted)
                End If
            End Sub

            ''' <summary>
            ''' Moves or inserts a child at index. Asking for the position the item already holds
            ''' does nothing. Otherwise an existing child is removed first, which may itself place a
            ''' Deleted marker, and is then reinserted.
            ''' </summary>
            Friend Sub InsertItem(ByVal index As Integer, ByRef item As BaseItem)
                Dim oldLocation As Integer

                oldLocation = _itemList.IndexOf(item)
                If (oldLocation = index) Then
                    Exit Sub
                End If

                If oldLocation >= 0 Then
                    RemoveItem(item)
                End If

                MyBase.AddItem(item)

                ' Clamps an index past the end to an append so ArrayList.Insert does not throw.
                ' For example, index 9 on a four-item list inserts at 4. Callers must pass an
                ' index of zero or more.
                If index > _itemList.Count Then
                    index = _itemList.Count
                End If
                _itemList.Insert(index, item)
                If Not TagName = "TD" And Not TagName = "TH" Then
                    ' TD is changed only in DeleteAllMarkers to avoid the ObjectDisposedException bug
                    ' where the TD has already been removed from the parent TR, and HTMLEditor.aspx has
                    ' also done with the cell being selected.  In that case SetFocus on the cell will throw exception.
                    Editor.ForceSlowRender()
                End If
                IsDirty = True
                ' Unlike AddItem, only GEN: tags get an Inserted marker here. The marker goes
                ' directly after the item at index + 1, and the recursive InsertItem call sees a
                ' marker and adds no further one.
                If Not Editor.DoNotInsertMarkers AndAlso Not item.IsMarker AndAlso item.TagName.StartsWith("GEN:") Then
                    ' Don't print markers when we are doing something that generate bunch
                    ' of insertions, like PasteHTML and Undo etc.
                    Dim marker As MarkerItem
                    marker = New MarkerItem(Editor, Me, IDPrefix + Editor.NewID().ToString(), MarkerItem.MarkerType.Inserted)
                    InsertItem(index + 1, marker)
                End If
            End Sub

            '   Caller should define this function in BaseItem because the last table
            '   or last record tag is the parent control whether this item is a table
            '   or a record. Function also checks if this item has a Name attribute as
            '   well because that's considered a grid or sub form. A record (another
            '   table implementation) does not have a name attribute (i.e. subform or
            '   grid).
            Friend Function GetParentControlName(ByVal childItem As HTMLItem, ByRef nameStack As Stack) As Boolean

                ' Depth-first walk over the children in document order. nameStack holds the NAME
                ' values of GEN:TABLE and GEN:RECORD tags still open at each point. The walk
                ' returns True at the first item whose NAME matches childItem's NAME, leaving the
                ' innermost enclosing control on top of the stack.
                Dim item As BaseItem
                Dim nextItem As BaseItem
                Dim controlNameAttr As String = "NAME"

                If IsNothing(Me) OrElse IsNothing(_itemList) Then
                    Return False
                End If
                For Each nextItem In _itemList
                    item = nextItem
                    If TypeOf nextItem Is HTMLItem Then
                        Dim nextHTMLItem As HTMLItem = CType(nextItem, HTMLItem)
                        ' Items are matched by NAME, compared without regard to case, not by
                        ' reference, and both items must carry a NAME attribute. A match is tested
                        ' before the item's own push, so for a GEN:TABLE named X the stack top is
                        ' the control around it, not X itself.
                        If nextHTMLItem.IsAttributePresent(controlNameAttr) AndAlso childItem.IsAttributePresent(controlNameAttr) AndAlso InvariantUCase(nextHTMLItem(controlNameAttr)).Equals(InvariantUCase(childItem(controlNameAttr))) Then
                            Return True
                        End If
                    End If

                    ' Start tags push their NAME, or an empty string when there is none, and
                    ' matching end tags pop, so each end tag must close a start tag seen earlier
                    ' in the same walk.
                    If item.IsStartTag AndAlso InvariantUCase(item.TagName).Equals(InvariantUCase("GEN:TABLE")) Then
                        Dim itemHTML As HTMLItem = CType(item, HTMLItem)
                        Dim name1 As String = ""

                        If itemHTML.IsAttributePresent(controlNameAttr) Then
                            name1 = itemHTML(controlNameAttr)
                        End If
                        nameStack.Push(name1)
                    ElseIf item.IsStartTag AndAlso InvariantUCase(item.TagName).Equals(InvariantUCase("GEN:RECORD")) Then
                        Dim itemHTML As HTMLItem = CType(item, HTMLItem)
                        Dim name2 As String = ""

                        If itemHTML.IsAttributePresent(controlNameAttr) Then
                            name2 = itemHTML(controlNameAttr)
                        End If
                        nameStack.Push(name2)
                    ElseIf Not item.IsStartTag AndAlso InvariantUCase(item.TagName).Equals(InvariantUCase("GEN:TABLE")) Then

                        nameStack.Pop()
                    ElseIf Not item.IsStartTag AndAlso InvariantUCase(item.TagName).Equals(InvariantUCase("GEN:RECORD")) Then

                        nameStack.Pop()
                    End If
                    ' Children are searched with the same stack, so controls opened at an outer
                    ' level remain visible to matches deeper down.
                    If TypeOf nextItem Is NestedHTMLItem Then
                        Dim Nested As NestedHTMLItem = CType(nextItem, NestedHTMLItem)
                        If Nested.GetParentControlName(childItem, nameStack) Then
                            Return True
                        End If
                    End If

                Next
                Return False
            End Function

            ''' <summary>
            ''' Collects items whose tag starts with GEN from the given item's subtree into
            ''' itemList; it works on the argument, not on Me. A nested item whose own tag starts
            ''' with GEN is added without being searched, because the first branch also accepts
            ''' NestedHTMLItem. Nested items with other tags are searched recursively.
            ''' </summary>
            Friend Sub GetGenItemsInsideNestedItem(ByVal item As NestedHTMLItem, ByRef itemList As ArrayList)

                Dim nextItem As BaseItem
                Dim controlNameAttr As String = "NAME"

                If IsNothing(item) Then
                    Exit Sub
                End If
                If IsNothing(item.ItemList) Then
                    Exit Sub
                End If
                If item.ItemList.Count <= 0 Then
                    Exit Sub
                End If

                For Each nextItem In item.ItemList
                    If TypeOf nextItem Is HTMLItem AndAlso InvariantUCase(nextItem.TagName).StartsWith(InvariantUCase("GEN")) Then
                        itemList.Add(CType(nextItem, HTMLItem))
                    ElseIf TypeOf nextItem Is NestedHTMLItem Then
                        Dim Nested As NestedHTMLItem = CType(nextItem, NestedHTMLItem)
                        Nested.GetGenItemsInsideNestedItem(Nested, itemList)
                    End If
                Next
            End Sub

            ''' <summary>
            ''' Acts only on items whose tag starts with GEN. It finds the innermost enclosing
            ''' GEN:TABLE or GEN:RECORD name, obtains the item-template test result from
            ''' IsGenItemInsideItemTemplate, and passes both on to be written into the component
            ''' binding.
            ''' </summary>
            Friend Function UpdateCbf(ByVal item As BaseItem) As Boolean
                If TypeOf item Is HTMLItem AndAlso InvariantUCase(item.TagName).StartsWith(InvariantUCase("GEN")) Then

                    Dim itemHTML As HTMLItem = CType(item, HTMLItem)
                    Dim parentControl As String = ""
                    Dim insideItemTemplate As Boolean
                    Dim count As Integer
                    Dim controlNameStack As New Stack
                    GetParentControlName(itemHTML, controlNameStack)
                    ' The stack top is the innermost control open at the match. When the stack is
                    ' empty or its top is Nothing, parentControl stays empty, which later removes
                    ' the InsideControl attribute.
                    If controlNameStack.Count > 0 Then
                        Dim controlname As Object = controlNameStack.Pop()
                        If controlname Is Nothing Then
                            parentControl = ""
                        Else
                            parentControl = controlname.ToString()
                        End If

                    End If

                    count = 0
                    ' The count and stack are reset so that names left from the first walk do not
                    ' feed into the second search.
                    controlNameStack.Clear()
                    insideItemTemplate = Me.IsGenItemInsideItemTemplate(itemHTML, count, controlNameStack)

                    Me.UpdateCbFRecursively(itemHTML, parentControl, insideItemTemplate)

                End If
            End Function

            ''' <summary>
            ''' Does nothing unless the binding already has a compositor of that name. Otherwise it
            ''' sets each attribute when it applies and removes it when it does not, so an item
            ''' moved out of a control or template loses the old values.
            ''' </summary>
            Private Sub WriteToCbf(ByVal compositorName As String, ByVal parentControlName As String, ByVal isInsideItemTemplate As Boolean)
                If Editor.ComponentBinding.IsCompositorExisting(compositorName) Then
                    Dim compositor As ComponentAttributeGroup = Editor.ComponentBinding.GetCompositor(compositorName, False)
                    If Not parentControlName = "" Then
                        compositor.CreateOrUpdateAttribute("InsideControl", parentControlName)
                    Else
                        If compositor.IsAttributePresent("InsideControl") Then
                            compositor.RemoveAttribute("InsideControl")
                        End If
                    End If
                    If isInsideItemTemplate Then
                        ' The flag is stored as the lowercase form of Boolean.TrueString.
                        compositor.CreateOrUpdateAttribute("InsideItemTemplate", InvariantLCase([Boolean].TrueString))
                    Else
                        If compositor.IsAttributePresent("InsideItemTemplate") Then
                            compositor.RemoveAttribute("InsideItemTemplate")
                        End If
                    End If
                End If
            End Sub

            ''' <summary>
            ''' The compositor is named by the item's NAME attribute, and this makes a single write
            ''' for that one item.
            ''' </summary>
            Private Sub UpdateCbFRecursively(ByVal item As HTMLItem, ByVal parentControlName As String, ByVal isInsideItemTemplate As Boolean)
                Dim compositorName As String = ""
                Dim TableNameString As String = "NAME"
                If item.IsAttributePresent(TableNameString) Then
                    compositorName = item(TableNameString)
                End If
                WriteToCbf(compositorName, parentControlName, isInsideItemTemplate)
            End Sub

            ''' <summary>
            ''' Before the child leaves the list, a Deleted marker is inserted at the position
            ''' ItemIndex reports for it, pushing the child one place right. For example, with the
            ''' child at 2, the marker takes 2, the child moves to 3 and is then removed, so the
            ''' marker stands where the child was. The base removal runs before the local list
            ''' removal.
            ''' </summary>
            Friend Overrides Sub RemoveItem(ByVal item As BaseItem)
                If Not Editor.DoNotInsertMarkers AndAlso Not item.IsMarker Then
                    Dim marker As MarkerItem
                    marker = New MarkerItem(Editor, Me, IDPrefix + Editor.NewID().ToString(), MarkerItem.MarkerType.Deleted)
                    InsertItem(item.ItemIndex(), marker)
                End If
                MyBase.RemoveItem(item)
                _itemList.Remove(item)
                IsDirty = True
            End Sub

            ''' <summary>
            ''' Clears the dirty flag on direct children only; this item and deeper descendants keep
            ''' their flags.
            ''' </summary>
            Friend Overrides Sub CleanAllChildren()
                Dim item As BaseItem
                For Each item In _itemList
                    item.IsDirty = False
                Next
            End Sub

            ''' <summary>
            ''' Any item other than a cell passes the work to its enclosing cell, so markers are
            ''' cleared cell-wide. Only a cell, or an item with no enclosing cell, deletes its own
            ''' MARKER children. Markers inside deeper nested items are not touched by this call.
            ''' </summary>
            Friend Overrides Sub DeleteAllMarkers()
                Dim item As BaseItem
                If Not TagName = "TD" And Not TagName = "TH" Then ' TD is changed only in DeleteAllMarkers to avoid the ObjectDisposedException bug
                    ' where the TD has already been removed from the parent TR, and HTMLEditor.aspx has
                    ' also done with the cell being selected.  In that case SetFocus on the cell will throw exception.
                    Dim cell As BaseItem = FindNearestCell()
                    If Not IsNothing(cell) Then
                        cell.DeleteAllMarkers()
                        Exit Sub
                    End If
                End If
                ' Markers are gathered first so that deleting them does not change the list being
                ' enumerated.
                Dim markerList As New ArrayList(10)
                For Each item In _itemList
                    If item.TagName = "MARKER" Then
                        markerList.Add(item)
                    End If
                Next
                For Each item In markerList
                    item.Delete()
                Next
            End Sub

            ''' <summary>
            ''' Does nothing for nested items; calls that reach this override leave all IDs
            ''' unchanged.
            ''' </summary>
            Friend Overrides Sub RenumberIDs()
            End Sub

            ''' <summary>
            ''' Deselects only direct children whose tag starts with GEN:; deeper items and non-GEN
            ''' items keep their selection.
            ''' </summary>
            Friend Sub DeselectAllGENTags()
                If IsNothing(_itemList) Then
                    Exit Sub
                End If
                Dim index As Integer = 0
                For Each item As BaseItem In _itemList
                    If item.Selected AndAlso item.TagName.StartsWith("GEN:") Then
                        item.Selected = False
                    End If
                Next
            End Sub

            ' Only to be called by the bottom most elements in the add item chain.  When a text item or an html item is 
            ' added to a cell this needs to be called which will manipulate the text and the BR tag so that these are in 
            ' blocks or each other.
            Friend Overrides Sub FixUpCell(ByVal itemThatChanged As BaseItem)
                If IsNothing(itemThatChanged) Then
                    Exit Sub
                End If
                If Not itemThatChanged.TagName = "MARKER" Then
                    ' only marker changes after first insertion 
                    Exit Sub
                End If
                If Not CType(Me, HTMLItem).IsStartTag Then
                    ' Only call this function on the start nested tag.
                    Exit Sub
                End If

                ' Only cell start tags are tidied; markers changing anywhere else are ignored.
                If Not TagName = "TD" And Not TagName = "TH" Then
                    Exit Sub
                End If
                Dim item As HTMLItem
                Dim itemToChange As BaseItem
                Dim itemToChangeIndex As Integer
                Dim numberOfGENStartTags As Integer
                Dim marker As MarkerItem
                Dim recInfo As RecordInfo
                Dim isRecord As Boolean
                Dim temp As BaseItem

                ' The table is found before any child changes so that it can be asked at the end
                ' to remove a column and row left empty.
                Dim parentTable As NestedHTMLItem = FindNearestTable()
                marker = CType(itemThatChanged, MarkerItem)
                If marker.Type = MarkerItem.MarkerType.Bookmark Then
                    ' bookmark will be taken care of by the Add item, and ignored here.
                    Exit Sub
                End If
                ' The cell is treated as a record layout when the editor reports a table-panel
                ' record for this ID, or, as tested below, when any child is a BR. In record mode
                ' GEN tags are separated by BR plus a line break, and in table mode by a line
                ' break alone, with stray whitespace removed.
                recInfo = Editor.FindRecordFromItemID(Me.ID)
                isRecord = False
                If Not IsNothing(recInfo) Then
                    isRecord = recInfo.IsTablePanel()
                End If
                numberOfGENStartTags = GetNumberOfGENStartTags()
                ' Batched mode: the inserts and deletes below create no markers. The flag is
                ' restored after the tidy-up.
                Editor.DoNotInsertMarkers = True

                Dim text As TextItem
                Dim previousGEN As BaseItem = Nothing
                Dim spaceSeparator As BaseItem = Nothing
                Dim childItemList As ArrayList = New ArrayList(ItemList) ' copy of the item list is needed to avoid exception since this one will change in cycles
                If Not isRecord Then
                    For Each itemToChange In childItemList
                        If itemToChange.TagName = "BR" Then
                            isRecord = True
                            Exit For
                        End If
                    Next
                End If
                ' The walk uses previousGEN for the last GEN tag, or the BR that took its place,
                ' seen with no separator since, and spaceSeparator for whitespace text that
                ' follows a GEN. Two GEN tags in a row get a separator inserted. Whitespace text
                ' between GEN tags clears previousGEN and is kept as their separator. Items
                ' inserted during the loop are not visited because the loop runs over the copy.
                For Each itemToChange In childItemList
                    itemToChangeIndex = itemToChange.ItemIndex()
                    ' Markers are passed over unchanged.
                    If itemToChange.IsMarker() Then
                    ElseIf itemToChange.IsText() Then
                        text = CType(itemToChange, TextItem)
                        ' Text is tidied only in table mode; in record mode all text stays as it
                        ' is.
                        If Not isRecord Then

                            ' in Table mode, delete any space or newline that FP might have added
                            If Char.IsWhiteSpace(text.Text.Substring(0, 1).ToCharArray()(0)) OrElse Char.IsWhiteSpace(text.Text.Substring(text.Text.Length - 1, 1).ToCharArray()(0)) OrElse text.Text.IndexOf(SpecialNBSP, StringComparison.InvariantCulture) >= 0 Then
                                ' Whitespace text before any GEN tag is deleted when it is
                                ' entirely whitespace or exactly SpecialNBSP. Text after a GEN is
                                ' kept as a possible separator and resets previousGEN.
                                If IsNothing(previousGEN) Then
                                    Dim isTextWhiteSpace As Boolean = True
                                    Dim c As Char
                                    For Each c In text.Text
                                        If Not Char.IsWhiteSpace(c) Then
                                            isTextWhiteSpace = False
                                            Exit For ' exit the for loop
                                        End If
                                    Next

                                    If isTextWhiteSpace OrElse text.Text = SpecialNBSP Then
                                        text.Delete()
                                    End If

                                Else
                                    previousGEN = Nothing
                                    spaceSeparator = itemToChange
                                End If
                            End If
                        End If
                    ElseIf itemToChange.IsHTML() Then

                        item = CType(itemToChange, HTMLItem)
                        ' Button GEN tags are excluded, so action-link buttons neither need a
                        ' separator nor count as one.
                        If item.TagName.StartsWith("GEN:") AndAlso item.TagName.IndexOf("BUTTON", StringComparison.InvariantCulture) < 0 Then
                            ' row perspective.  Ignore button that has the action links
                            If IsNothing(previousGEN) Then
                                spaceSeparator = Nothing
                                previousGEN = itemToChange
                            Else
                                ' The separator goes after the index FindFurthestBundledEndTag
                                ' returns for the previous GEN. Both inserts use the same index,
                                ' so in record mode the BR lands before the line break: first the
                                ' line break at i, then the BR at i pushes the line break to i +
                                ' 1.
                                itemToChangeIndex = Editor.FindFurthestBundledEndTag(previousGEN)
                                itemToChangeIndex += 1
                                temp = New TextItem(Editor, Me, IDPrefix + Editor.NewID().ToString(), vbCrLf)
                                InsertItem(itemToChangeIndex, temp)
                                If isRecord Then
                                    temp = New HTMLItem(Editor, Me, IDPrefix + Editor.NewID().ToString(), "BR", True, SpecialBRTag)
                                    InsertItem(itemToChangeIndex, temp)
                                End If
                                spaceSeparator = Nothing
                                previousGEN = itemToChange
                            End If
                        ElseIf item.TagName = "BR" Then
                            ' table perspective of a record
                            If isRecord Then
                                If IsNothing(previousGEN) Then
                                    If item.TagHTML = SpecialBRTag Then
                                        item.Delete()
                                    End If
                                Else
                                    spaceSeparator = Nothing
                                    previousGEN = itemToChange
                                End If
                            End If
                        End If
                    End If
                Next
                ' numberOfGENStartTags was counted before the loop, so GEN tags inserted or
                ' deleted during the tidy-up do not change this test.
                If Not IsThereNonWhitespaceText() AndAlso numberOfGENStartTags = 0 Then
                    ' newly inserted cell, which should have at least "&pnbsp;"
                    Dim txt As TextItem = New TextItem(Editor, Me, IDPrefix + Editor.NewID().ToString(), SpecialNBSP)
                End If
                ' A cell holding one GEN tag and some text no longer needs its placeholder, so a
                ' SpecialNBSP text in first position is deleted.
                If IsThereNonWhitespaceText() AndAlso numberOfGENStartTags = 1 Then
                    Dim tempItem As BaseItem
                    tempItem = CType(_itemList(0), BaseItem)
                    If Not IsNothing(tempItem) AndAlso tempItem.IsText Then
                        Dim nbspText As TextItem = CType(tempItem, TextItem)
                        If nbspText.Text = SpecialNBSP Then
                            nbspText.Delete()
                        End If
                    End If
                End If
                ' Whitespace text still recorded here followed the last GEN tag with no GEN after
                ' it, so it is trailing whitespace and is removed.
                If Not IsNothing(spaceSeparator) Then
                    spaceSeparator.Delete()
                End If
                Editor.DoNotInsertMarkers = False
                ' This cell is the reference for finding which column and row to check in the
                ' enclosing table.
                If Not IsNothing(parentTable) Then
                    parentTable.DeleteRowAndColumnIfEmpty(Me)
                End If
            End Sub

            '   This will delete all Rows (TRs) if they are found to be empty in the table
            '   containing this parent. Once the table is found we check for the correct
            '   row using the provided item (child of this deleted cell) and delete all of
            '   the cells in that row. If a cell is not found with the column number we
            '   still continue with the operation. Next we'll initiate the operation for
            '   deleting columns of empty cells.
            Friend Overrides Sub DeleteRowAndColumnIfEmpty(ByVal item As BaseItem)
                ' Delete the columns.
                DeleteColumnIfEmpty(item)
                ' Delete any emptied rows. ( ex. 1 row, 1+ columns)
                DeleteRowIfEmpty(item)
            End Sub

            '   This will check for a Row (TR) to be empty in the table containing this
            '   parent. If found to all be empty then it will delete the row. (and cells)
            Friend Overrides Sub DeleteRowIfEmpty(ByVal item As BaseItem)
                ' The editor's IDs are renumbered before the row index is read from the item.
                Me.Editor.RenumberIDs()

                Dim row As BaseItem = Nothing
                Dim rowIndex As Integer = item.RowIndex()
                ' The search starts at this item when it is a TABLE, otherwise at the nearest
                ' table above it.
                Dim headerTableName As NestedHTMLItem = Me
                If TagName <> "TABLE" Then
                    headerTableName = FindNearestTable()
                End If

                If IsNothing(headerTableName) Then
                    Exit Sub
                End If

                ' When the table has no row at that index, nothing is deleted.
                If Not headerTableName.FindRowByIndex(rowIndex, row, True) Then
                    Exit Sub
                End If
                Dim i As Integer = 0
                ' Any cell in the row with non-empty children stops the method without deleting
                ' anything. Column positions the row lacks are skipped, so a row with fewer cells
                ' than the table's column count still counts as empty when the cells it has are
                ' empty.
                For i = 0 To headerTableName.GetNumberOfColumns() - 1
                    Dim columnCell As NestedHTMLItem = Nothing
                    Dim resultItem As BaseItem = Nothing
                    If row.FindColumnByIndex(i, resultItem, True) Then
                        columnCell = CType(resultItem, NestedHTMLItem)
                        If columnCell IsNot Nothing AndAlso Not columnCell.AreAllChildrenEmpty(False) Then
                            Exit Sub
                        End If

                    End If
                Next i
                ' The row is deleted only while the editor permits removal of empty content.
                If Editor.OkayToDeleteEmptyStuff Then
                    row.Delete()
                End If
            End Sub


            '   This will check for a Column (in TDs) to be empty across the table rows
            '   containing this cell. If the column is found to be empty in all rows then
            '   that TD will be deleted. We are assuming not all <TR>'s will have same
            '   number of TD's in each.
            Friend Overrides Sub DeleteColumnIfEmpty(ByVal item As BaseItem)
                ' Two passes over the rows. The first checks the cell at this column index in
                ' every row and stops before any change if one is not empty. The second removes or
                ' narrows each of those cells, skipping rows that have no cell at that index.
                Me.Editor.RenumberIDs()

                Dim columnIndex As Integer = item.ColumnIndex()

                Dim headerTableName As NestedHTMLItem = Me
                If TagName <> "TABLE" Then
                    headerTableName = FindNearestTable()
                End If

                If IsNothing(headerTableName) Then
                    Exit Sub
                End If

                Dim req As Integer
                ' The row count is read afresh on each pass and each iteration through the table's
                ' own GetNumberOfRows.
                For req = 0 To headerTableName.GetNumberOfRows() - 1
                    Dim row As BaseItem = Nothing
                    If headerTableName.FindRowByIndex(req, row, True) Then
                        Dim columnCell As NestedHTMLItem = Nothing
                        Dim resultItem As BaseItem = Nothing
                        If row.FindColumnByIndex(columnIndex, resultItem, True) Then
                            If resultItem IsNot Nothing AndAlso Not CType(resultItem, NestedHTMLItem).AreAllChildrenEmpty(False) Then
                                Exit Sub
                            End If
                        End If
                    End If
                Next req

                For req = 0 To headerTableName.GetNumberOfRows() - 1
                    Dim row As BaseItem = Nothing
                    If headerTableName.FindRowByIndex(req, row, True) Then
                        Dim columnCell As NestedHTMLItem = Nothing
                        Dim resultItem As BaseItem = Nothing
                        If row.FindColumnByIndex(columnIndex, resultItem, True) Then
                            columnCell = CType(resultItem, NestedHTMLItem)

                            If Editor.OkayToDeleteEmptyStuff Then
                                ' A cell spanning several columns is narrowed instead of deleted.
                                ' For example, COLSPAN "3" becomes "2". A missing, unparseable,
                                ' zero or negative COLSPAN counts as 1, so that cell is deleted.
                                Dim numcols As String = columnCell("COLSPAN")
                                Dim numofcols As Integer = 1
                                If numcols <> "" Then
                                    Try
                                        numofcols = Integer.Parse(numcols)
                                    Catch ex As Exception
                                        Dim mismatch As String = ""
                                    End Try
                                    If numofcols <= 0 Then
                                        numofcols = 1
                                    End If
                                End If

                                If numofcols > 1 Then
                                    numofcols -= 1
                                    columnCell.ReplaceAttribute("COLSPAN", numofcols.ToString())
                                Else
                                    columnCell.Delete()
                                End If
                            End If

                        End If
                    End If
                Next req
            End Sub

            ''' <summary>
            ''' Returns the first selectable GEN: start tag among direct children in list order, or
            ''' Nothing when there is none.
            ''' </summary>
            Friend Function FindFirstGENStartTag() As BaseItem
                If IsNothing(_itemList) Then
                    Return Nothing
                End If
                Dim item As BaseItem
                For Each item In _itemList
                    If item.IsStartTag AndAlso item.TagName.StartsWith("GEN:") AndAlso item.IsSelectable Then
                        Return item
                    End If
                Next
                Return Nothing
            End Function

            ''' <summary>
            ''' Counts only direct children that are selectable GEN: start tags; GEN tags nested
            ''' deeper are not counted.
            ''' </summary>
            Friend Overrides Function GetNumberOfGENStartTags() As Integer
                If IsNothing(_itemList) OrElse _itemList.Count = 0 Then
                    Return 0
                End If
                Dim item As BaseItem
                Dim count As Integer = 0
                For Each item In _itemList
                    If item.IsStartTag AndAlso item.IsSelectable AndAlso item.TagName.StartsWith("GEN:") Then
                        count += 1
                    End If
                Next
                Return count
            End Function

            '   Can be used to obtain the number of GEN Tags (Start tags) such as
            '   GEN:FIELDVALUE.
            Private Function GetNumberOfAGENStartTags(ByVal tagName As String) As Integer
                ' Counts selectable start tags among direct children whose tag name equals tagName
                ' exactly as given.
                If IsNothing(_itemList) Then
                    Return 0
                End If
                Dim item As BaseItem
                Dim count As Integer = 0
                For Each item In _itemList
                    If item.IsStartTag AndAlso item.IsSelectable Then
                        Select Case item.TagName
                            Case tagName
                                count += 1
                        End Select
                    End If
                Next
                Return count
            End Function

            '   Can be used to obtain the number of GEN Tags (Start tags) such as
            '   GEN:FIELDVALUE.
            Friend Overrides Function GetNumberOfGENFieldValueStartTags() As Integer
                Return GetNumberOfAGENStartTags("GEN:FIELDVALUE")
            End Function

            '   Can be used to obtain the number of Label Tags (Start tags) such as
            '   GEN:FIELDLABEL.
            Friend Overrides Function GetNumberOfGENFieldLabelStartTags() As Integer
                Return GetNumberOfAGENStartTags("GEN:FIELDLABEL")
            End Function

            '   Can be used to obtain the number of Filter Tags (Start tags) such as
            '   GEN:FIELDFILTER.
            Friend Overrides Function GetNumberOfGENFieldFilterStartTags() As Integer
                Return GetNumberOfAGENStartTags("GEN:FIELDFILTER")
            End Function


            ''' <summary>
            ''' Climbs from this item itself, so a TABLE returns itself. Each step casts ParentItem
            ''' with CType, which requires every ancestor up to the match to be a NestedHTMLItem;
            ''' the loop ends with Nothing at the top of the tree.
            ''' </summary>
            Friend Overrides Function FindNearestTable() As NestedHTMLItem
                Dim item As NestedHTMLItem = Me
                While Not IsNothing(item)
                    If item.TagName = "TABLE" Then
                        Return item
                    End If
                    item = CType(item.ParentItem, NestedHTMLItem)
                End While
                Return Nothing
            End Function

            ''' <summary>
            ''' Same climb as FindNearestTable, stopping at the first TR, which may be this item.
            ''' </summary>
            Friend Overrides Function FindNearestRow() As NestedHTMLItem
                Dim item As NestedHTMLItem = Me
                While Not IsNothing(item)
                    If item.TagName = "TR" Then
                        Return item
                    End If
                    item = CType(item.ParentItem, NestedHTMLItem)
                End While
                Return Nothing
            End Function


            ''' <summary>
            ''' Same climb, stopping at the first TD or TH, which may be this item.
            ''' </summary>
            Friend Overrides Function FindNearestCell() As NestedHTMLItem
                Dim item As NestedHTMLItem = Me
                While Not IsNothing(item)
                    If item.TagName = "TD" OrElse item.TagName = "TH" Then
                        Return item
                    End If
                    item = CType(item.ParentItem, NestedHTMLItem)
                End While
                Return Nothing
            End Function


            ''' <summary>
            ''' Scans direct children for itemID. rowIndex is the number of rows before the match,
            ''' where each earlier TR adds its ROWSPAN. For example, two TRs with ROWSPAN 2 and no
            ''' ROWSPAN before the target give rowIndex 3. The match is tested before counting, so a
            ''' matched TR's own span is not added. When no child matches, row becomes Nothing,
            ''' rowIndex 0 and the result False.
            ''' </summary>
            Friend Overrides Function FindRowByID(ByVal itemID As String, ByRef row As BaseItem, ByRef rowIndex As Integer) As Boolean
                If IsNothing(_itemList) Then
                    Return False
                End If
                Dim item As BaseItem
                Dim currentIndex As Integer = 0
                Dim currentRowIndex As Integer = 0
                Dim rowCount As Integer = 1
                For Each item In _itemList
                    If item.ID = itemID Then
                        row = item
                        rowIndex = currentRowIndex
                        Return True
                    End If
                    If item.TagName = "TR" Then
                        Dim tr As NestedHTMLItem = CType(item, NestedHTMLItem)
                        Dim rowspan As String = tr("ROWSPAN")
                        rowCount = 1
                        ' A missing, unparseable, zero or negative ROWSPAN counts as one row.
                        If rowspan <> "" Then
                            Try
                                rowCount = Integer.Parse(rowspan)
                            Catch ex As Exception
                                Dim mismatch As String = ""
                            End Try
                            If rowCount <= 0 Then
                                rowCount = 1
                            End If
                        End If
                        currentRowIndex += rowCount
                    End If
                    currentIndex += 1
                Next
                row = Nothing
                rowIndex = 0
                Return False
            End Function
        End Class
#End Region

    End Class

End Namespace
