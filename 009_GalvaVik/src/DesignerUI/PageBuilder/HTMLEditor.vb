Imports System.ComponentModel
Imports System.Text

Imports Khendys.Controls
Imports mshtml

Imports GalvaVik.DesignerUI.LayoutComponents
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer
Imports GalvaVik.Common
Imports GalvaVik.Designer.IML
Imports GalvaVik.Generator
Imports GalvaVik.LayoutComponents
Imports GalvaVik.Licensing
Imports GalvaVik.Logging
Imports GalvaVik.DeploymentInfo

Namespace DesignerUI.PageBuilder

    Partial Friend Class HTMLEditor
        Implements HTMLUpdator

        ''' <summary>
        ''' Name of the compositor property whose string value FindGENTextInPanel uses as a GEN:TEXT
        ''' item's label text.
        ''' </summary>
        Friend Const PrefixTextDateFilter As String = "Text"

        Private _browser As WebBrowserControl

        Private _HTML As NestedHTMLItem

        ''' <summary>
        ''' Keyed by item ID, since panel start and end tag IDs are looked up here directly. Every
        ''' value is cast to BaseItem when enumerated.
        ''' </summary>
        Private _lookupTable As Hashtable

        Private _mostRecentlySelectedItem As BaseItem

        Private _scrollIntoView As Boolean
        Private _scrollIntoViewFlag As Boolean

        Private _rightToLeft As Boolean

        ''' <summary>
        ''' ToggleGroup renders only when this is exactly 1. At any other value the render is left
        ''' undone by that call.
        ''' </summary>
        Private _editsInProgress As Integer

#Region "Deal with ID integers"

        ''' <summary>
        ''' Returns the index of the panel that directly encloses the given panel, or -1 if there is
        ''' none. Panel numbering here starts at 1 with the first counted panel start tag, so an
        ''' index of 0 matches nothing and gives -1. Hidden special panels are neither counted nor
        ''' nested.
        ''' </summary>
        Private Function GetParentPanelIndex(ByVal childPanelIndex As Integer) As Integer

            ' If no valid panel index passed in, return a value indicating failure (-1).
            If childPanelIndex < 0 Then
                Return -1
            End If

            Dim theList As ArrayList
            Dim theItem As BaseItem

            Dim panelIndex As Integer
            Dim tableLevel As Integer
            Dim enclosingPanelIndex As Integer
            Dim childPanelsLevel As Integer
            Dim aNestedHTMLItem As Object

            ' [Preparation]:
            ' Loop through all the items. 
            ' Keep track of the table nesting level and return the
            ' containing panel for the specified child panel index.

            panelIndex = 0
            tableLevel = 0
            enclosingPanelIndex = -1
            ' Only a panel opened at one level above the child can enclose it. For example, if the
            ' child's reported level is 3, the candidate is the last panel opened at level 2
            ' before the child's start tag. A top-level child gives 0 here, which the running
            ' level never equals at a start tag, so -1 comes back.
            childPanelsLevel = GetPanelNestingLevel(childPanelIndex) - 1
            theList = LookupList()

            For Each aNestedHTMLItem In theList

                theItem = CType(aNestedHTMLItem, BaseItem)

                If theItem.IsAPanel AndAlso Not theItem.IsGroupAHiddenSpecialOne Then
                    ' For each panel <table> that is encountered
                    ' increment the table nesting level and increment the running panel index.
                    If theItem.IsStartTag Then

                        ' A GEN:MENU start tag raises the level here and lowers it again in the
                        ' same pass, so it never counts as enclosing later panels.
                        tableLevel += 1
                        panelIndex += 1

                        ' Stop once the running panel index reaches the child panel.
                        If panelIndex = childPanelIndex Then
                            Return enclosingPanelIndex

                        ElseIf tableLevel = childPanelsLevel Then
                            ' If this tag marks the start of a table that contains the specified
                            ' child at the table nesting level, then remember this panel index.
                            ' It is a candidate for the enclosing panel.
                            enclosingPanelIndex = panelIndex
                        End If
                    End If

                    ' For all ending the </table> tags that are not marked with a panel
                    ' (i.e. a tag in our HTML that is hidden), decrement the table nesting level.
                    If Not theItem.IsStartTag OrElse theItem.TagName = "GEN:MENU" Then
                        ' Moving out of the nesting level unit, decrement the table nesting level.
                        tableLevel -= 1
                    End If
                End If

            Next

            ' Reached when childPanelIndex is 0 or greater than the number of counted panels.
            Return -1
        End Function

        ''' <summary>
        ''' Finds the start and end tag IDs of the panel with the given index. Numbering is the same
        ''' as in GetParentPanelIndex. Both ByRef outputs are reset to "" before the scan.
        ''' </summary>
        Private Function GetPanelTagIDRange(ByVal goalPanelIndex As Integer, ByRef panelStartTagID As String, ByRef panelEndTagID As String) As Boolean

            ' If no valid panel index passed in, return a value indicating failure.
            If goalPanelIndex < 0 Then
                Return False
            End If

            Dim theList As ArrayList
            Dim theItem As BaseItem

            Dim panelIndex As Integer
            Dim tableLevel As Integer
            Dim endTableLevel As Integer
            Dim foundStartTag As Boolean
            Dim aNestedHTMLItem As Object

            ' [Preparation]:
            ' Loop through all the items. 
            ' Keep track of the table nesting level and return the
            ' start and end tag IDs of the specified panel.
            panelIndex = 0
            tableLevel = 0
            endTableLevel = 0
            foundStartTag = False
            theList = LookupList()
            panelStartTagID = ""
            panelEndTagID = ""

            For Each aNestedHTMLItem In theList

                theItem = CType(aNestedHTMLItem, BaseItem)

                If theItem.IsAPanel AndAlso Not theItem.IsGroupAHiddenSpecialOne Then
                    ' For each panel <table> that is encountered
                    ' increment the table nesting level and increment the running panel index.
                    If theItem.IsStartTag Then

                        tableLevel += 1
                        panelIndex += 1

                        ' Remember the start tag once the running panel index reaches the goal.
                        If panelIndex = goalPanelIndex Then
                            panelStartTagID = theItem.ID
                            ' The matching close is the first closing item seen while the level is
                            ' back to this value.
                            endTableLevel = tableLevel
                            foundStartTag = True
                        End If
                    End If

                    ' For all ending the </table> tags that are not marked with a panel
                    ' (i.e. a tag in our HTML that is hidden), decrement the table nesting level.
                    If Not theItem.IsStartTag OrElse theItem.TagName = "GEN:MENU" Then
                        ' The end check runs before the level is decremented, so levels compare at
                        ' the same depth. For a GEN:MENU goal this matches on its own start tag,
                        ' which makes the start and end IDs equal.
                        If foundStartTag Then
                            If endTableLevel = tableLevel Then
                                panelEndTagID = theItem.ID

                                ' We found all that we were looking for.
                                Return True
                            End If
                        End If
                        ' Moving out of the nesting level unit, decrement the table nesting level.
                        tableLevel -= 1
                    End If
                End If

            Next

            ' No matching close was found. panelStartTagID may already be set while panelEndTagID
            ' is still "".
            Return False
        End Function


#End Region

#Region "DeselectAll related function"

        ''' <summary>
        ''' Clears Selected on every item and returns True only if at least one item changed. With
        ''' renderIt False nothing is rendered, and only the most recently selected item is
        ''' forgotten. Exceptions go to HandleException, which leaves the result False.
        ''' </summary>
        Friend Function DeselectAll(Optional ByVal renderIt As Boolean = False) As Boolean

            DeselectAll = False
            Try
                Dim itemChangedCount As Integer
                Dim thisItem As BaseItem
                Dim tempDictEntry As DictionaryEntry

                itemChangedCount = 0

                If Not IsNothing(_browser) Then
                    ' Capture the scroll position in the browser before deselecting so that
                    ' after the command is done the scroll position can be
                    ' restored the way user had.
                    _browser.SaveScrollPosition()
                End If

                ' Setting Selected changes the item, not the table's entries, so the enumeration
                ' stays valid.
                For Each tempHash As Object In _lookupTable
                    tempDictEntry = CType(tempHash, System.Collections.DictionaryEntry)
                    thisItem = CType(tempDictEntry.Value, BaseItem)

                    If thisItem.Selected Then
                        thisItem.Selected = False
                        itemChangedCount += 1
                    End If
                Next

                ' If we actually unselected something, then redo the HTML (to show the selection).
                If itemChangedCount > 0 Then
                    If renderIt Then
                        ' The call to render the html below should do the "ShowSelectedItems"
                        ' based on attributes on the items themselves.
                        MostRecentlySelectedItem(False) = Nothing
                    Else
                        ' Forget the most recently selected item without rendering.
                        _mostRecentlySelectedItem = Nothing
                    End If

                    If renderIt Then
                        ' Render runs before the result is set to True, so a failing render
                        ' returns False.
                        Render(True)
                    End If

                    DeselectAll = True
                End If

                ' Focus is restored even when nothing was deselected.
                Me.RestoreFocus()

            Catch ex As Exception
                HandleException(ex)
            Finally
            End Try
        End Function

#End Region

#Region "Scroll position determining functions"

        Private ReadOnly Property ScrollLeft() As Integer
            Get
                If IsNothing(_browser) Then
                    Return 0
                Else
                    ' Integer.Parse throws FormatException if the browser reports a non-integer
                    ' string. With no browser the result is 0.
                    Return Integer.Parse(_browser.ScrollLeft)
                End If
            End Get
        End Property

        Private ReadOnly Property ScrollTop() As Integer
            Get
                If IsNothing(_browser) Then
                    Return 0
                Else
                    Return Integer.Parse(_browser.ScrollTop)
                End If
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Returns the first GEN:TEXT item whose label text equals goalLabelText and whose
        ''' RecordPanelID matches the record's. Returns Nothing if the record has no primary table.
        ''' </summary>
        Friend Function FindGENTextInPanel(ByVal record As RecordInfo, ByVal goalLabelText As String) As BaseItem
            Dim theList As ArrayList
            Dim theItem As BaseItem
            Dim aNestedHTMLItem As Object
            Dim primaryTable As NestedHTMLItem

            primaryTable = Me.DeterminePrimaryHTMLTableForRecord(record)
            If IsNothing(primaryTable) Then
                Return Nothing
            End If

            theList = LookupList()

            For Each aNestedHTMLItem In theList

                theItem = CType(aNestedHTMLItem, BaseItem)

                If theItem.TagName = "GEN:TEXT" Then
                    Dim gt As HTMLItem
                    Dim labText As String

                    ' An item with no NAME, no compositor or no Text property keeps "" here, so an
                    ' empty goalLabelText matches such items.
                    labText = ""
                    gt = CType(theItem, HTMLItem)
                    Dim fieldLabel As String = gt("NAME")
                    If fieldLabel <> "" Then
                        Dim compositor As ComponentAttributeGroup = PagePropertiesPageUtils.GetCompositor(Me.ComponentBinding, fieldLabel)
                        If (Not IsNothing(compositor)) AndAlso compositor.IsPropertyExists(PrefixTextDateFilter, True) Then
                            labText = compositor.GetPropertyString(PrefixTextDateFilter, False, Nothing)
                        End If
                    End If
                    If labText = goalLabelText Then
                        If theItem.RecordPanelID = record.Item.RecordPanelID Then
                            ' Got a match!!!
                            Return theItem
                        End If
                    End If
                End If
            Next

            Return Nothing
        End Function

        Friend ReadOnly Property IsRightToLeft() As Boolean
            Get
                Return _rightToLeft
            End Get
        End Property

#Region "Methods to handle the context menus"

        ''' <summary>
        ''' True when enclosingPanelIndex encloses panelIndex at any nesting depth.
        ''' </summary>
        Private Function IsPanelEnclosedBy(ByVal panelIndex As Integer, ByVal enclosingPanelIndex As Integer) As Boolean
            Dim parentIndex As Integer = GetParentPanelIndex(panelIndex)

            While parentIndex <> -1
                If parentIndex = enclosingPanelIndex Then
                    Return True
                End If
                parentIndex = GetParentPanelIndex(parentIndex)
            End While

            Return False
        End Function

        ''' <summary>
        ''' Moves the panel with sourcePanelIndex into destCell by serializing it, deleting its
        ''' items and reinserting the markup. Moving a panel onto itself returns False with no
        ''' message. Moving it into one of its own children shows a warning.
        ''' </summary>
        Private Function MovePanelToCell(ByVal sourcePanelIndex As Integer, ByVal destCell As BaseItem) As Boolean
            Dim sourceParentPanelIndex As Integer
            Dim destPanelIndex As Integer
            Dim destParentPanelIndex As Integer
            Dim success As Boolean
            Dim panelStartTagID, panelEndTagID As String

            success = False

            ' Get the index of the panel enclosing the selected panel.
            sourceParentPanelIndex = GetParentPanelIndex(sourcePanelIndex)

            ' Get the index of the destination panel.
            destPanelIndex = GetPanelIndex(destCell)

            ' Get the index of the panel enclosing the destination panel.
            destParentPanelIndex = GetParentPanelIndex(destPanelIndex)

            ' Gee, if something is getting moved into itself, don't let it.
            ' This could actually lead to a loss of data.
            If sourcePanelIndex = destPanelIndex Then
                Return False

                ' Gee, if something is getting moved into something it encloses, don't let it.
                ' This can lead to an infinite loop.
            ElseIf destParentPanelIndex = sourcePanelIndex OrElse IsPanelEnclosedBy(destPanelIndex, sourcePanelIndex) Then
                MessageBox.Show("This panel cannot be moved into one of its children.", "Unable to Move Panel", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False

                ' Adjust the destination panel and parent panel index. If the
                ' destination panel is within the selected panel, then the insertion point is
                ' the parents insertion point.
            ElseIf destParentPanelIndex <> sourceParentPanelIndex AndAlso destParentPanelIndex <> -1 Then

                ' The destination moves up one level to its enclosing panel. The parent is then
                ' recomputed for the new destination.
                destPanelIndex = destParentPanelIndex
                destParentPanelIndex = GetParentPanelIndex(destPanelIndex)

            End If

            ' Can only do the moving if there is a selected panel 
            ' and a destination cell.
            If sourcePanelIndex >= 0 AndAlso Not IsNothing(destCell) Then

                ' Collect the start and end tag ID of the panel to be moved.
                If GetPanelTagIDRange(sourcePanelIndex, panelStartTagID, panelEndTagID) Then
                    ' Instantiate some variables that will be used to remove the 
                    ' existing panel and reinsert the panel in the cell.
                    Dim movePanelHTML As New StringBuilder()
                    Dim theItem As BaseItem
                    Dim startTagName As String
                    Dim startTag As HTMLItem
                    Dim theList As ArrayList
                    Dim idx As Integer
                    Dim goalIdxStart As Integer
                    Dim goalIdxEnd As Integer
                    Dim itemWasInCollapsedState As Boolean
                    Dim theObj As Object

                    ' The name and collapsed state are read before the items are deleted. After
                    ' the reload the panel is found again by NAME and its collapsed state is
                    ' reapplied.
                    startTag = CType(_lookupTable(panelStartTagID), HTMLItem)
                    startTagName = startTag("NAME")
                    itemWasInCollapsedState = startTag.IsTagCollapsed

                    ' Retrieve the list of items that needs to be removed.
                    theList = LookupList()

                    ' Determine the <table> and </table> tags that contain all the html
                    ' that will be moved.
                    goalIdxStart = FindItemIndexInLookupList(theList, panelStartTagID)
                    goalIdxEnd = FindItemIndexInLookupList(theList, panelEndTagID)

                    ' Loop through the items that are being moved to reset the
                    ' AppendedLayoutHTML markers in the HTML items.
                    For idx = goalIdxStart To goalIdxEnd
                        theObj = theList.Item(idx)
                        theItem = CType(theObj, BaseItem)
                        theItem.AppendedLayoutHTML = False
                    Next

                    ' Loop through the items that are being moved to build the panel
                    ' string that will be used to reconstruct things.
                    For idx = goalIdxStart To goalIdxEnd
                        theObj = theList.Item(idx)
                        theItem = CType(theObj, BaseItem)
                        If Not theItem.AppendedLayoutHTML Then
                            theItem.AppendLayoutHTML(movePanelHTML, "", "")
                        End If
                    Next

                    ' Loop through the list items from index equaling the <table> tag to the 
                    ' equivalent </table> tag index and remove all items in the list.
                    For idx = goalIdxStart To goalIdxEnd
                        theObj = theList.Item(idx)
                        theItem = CType(theObj, BaseItem)
                        theItem.Delete()
                    Next

                    ' Insert the moved panel into the destination cell.
                    success = InsertPanelIntoCell(movePanelHTML, destCell, startTagName, itemWasInCollapsedState)
                End If
            End If

            ' Display error message if one occurred.
            If Not success Then
                ' An index at or below 0, or at or above the panel count, gets the "cannot be
                ' moved any further" message. Any other index gets the enclosing-panel message.
                If destPanelIndex <= 0 OrElse destPanelIndex >= GetNumberOfPanels() Then
                    MessageBox.Show("This panel cannot be moved any further.", "Unable to Move Panel", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    MessageBox.Show("This panel cannot be moved outside of its enclosing panel.", "Unable to Move Panel", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If

            Return success
        End Function

        ''' <summary>
        ''' Adds a placeholder item to destCell and re-serializes the whole document from _HTML. The
        ''' placeholder's ID and the panel markup are passed to AppendLayoutHTML, and the result is
        ''' reloaded. Always returns True.
        ''' </summary>
        Private Function InsertPanelIntoCell(ByVal panelBuilder As System.Text.StringBuilder, _
                                             ByVal destCell As BaseItem, _
                                             ByVal groupStartTagName As String, _
                                             ByVal itemWasCollapsed As Boolean) As Boolean

            ' Declare variables that will be used in this function.
            Dim destTable As NestedHTMLItem
            Dim tableHTML As New System.Text.StringBuilder()

            ' Create a new nested item to contain the panel HTML and add the item to
            ' the destination table.
            Dim id As String = "LANRODEX" + Me.NewID.ToString()
            Dim newNestedItem As New HTMLItem(Me, Nothing, id, _
                                              "", True, "")
            destCell.AddItem(newNestedItem)

            ' Rebuild the destination table with the new, HTML table that contains
            ' the moved panel HTML.
            destTable = _HTML

            destTable.AppendLayoutHTML(tableHTML, newNestedItem.ID, panelBuilder.ToString())

            ' Reload the HTML and re-render it.
            ReloadHTML(tableHTML.ToString)

            ' Scroll to the new item.
            _scrollIntoView = True
            _scrollIntoViewFlag = True

            ' Select the panel that was formerly selected. 
            Dim theItem As BaseItem = FindGENItemByName(groupStartTagName)

            If Not IsNothing(theItem) Then
                theItem.Selected = True
                _mostRecentlySelectedItem = theItem

                ' ToggleGroup flips the collapsed state, so one call recollapses a panel that
                ' comes back expanded. ToggleGroup returns False without toggling when the editor
                ' is not selectable or the filename is invalid.
                If itemWasCollapsed Then
                    ToggleGroup(theItem, True)
                End If
            End If

            Return True
        End Function

#End Region

        ''' <summary>
        ''' Shows a warning and returns False when BindingWizard rejects FullFilePath.
        ''' </summary>
        Private Function CheckForValidFilename() As Boolean
            Dim validIfLayoutNameCheck As Boolean = BindingWizard.LayoutNameIsValid(Me.FullFilePath)
            Dim message As String

            If Not validIfLayoutNameCheck Then
                message = """" + FullFilePath + """ is an invalid layout file; layout file names must not contain reserved words, nor start with a digit, nor contain spaces nor special characters."
                MessageBox.Show(message, "Invalid Filename", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

            Return validIfLayoutNameCheck

        End Function

        ''' <summary>
        ''' Counts selected items whose tag name starts with "GEN:". The comparison is
        ''' case-sensitive.
        ''' </summary>
        Private Function HowManyGENItemsSelected() As Integer
            Dim theCount As Integer = 0

            For Each tempDictEntry As DictionaryEntry In Me._lookupTable
                Dim theItem As BaseItem = CType(tempDictEntry.Value, BaseItem)

                If theItem.Selected AndAlso theItem.TagName.StartsWith("GEN:") Then
                    theCount = theCount + 1
                End If
            Next

            Return theCount
        End Function


        ''' <summary>
        ''' Decides whether a neighbour is pulled into the selection regardless of what lies beyond
        ''' it. The walk passes acceptNonWhitespace as True until it has passed a BR on that side.
        ''' After that, a text item is bundled only if it holds text other than white space.
        ''' </summary>
        Private Function IsTagAlwaysBundled(ByVal item As BaseItem, ByVal startingItem As BaseItem, ByVal acceptNonWhitespace As Boolean) As Boolean

            Select Case item.TagName
                Case "BR", "HR", "MARKER", "IMG", "A"
                    Return True
                ' A TEXT item that is not bundled falls through to the letter check below. "TEXT"
                ' starts with a letter, so the result is False.
                Case "TEXT"
                    If startingItem.IsText Then
                        If startingItem Is item Then
                            ' Do this just so that this works even if we're building a layout from scratch.
                            ' In that case, the "TEXT" tag is all there is and it is "always bundled" if
                            ' you ask it if it is... Which we have to do in some circumstances.
                            Return True
                        Else
                            ' You've selected some text, only show new text bundled in as 'Always Bundled'
                            ' by default.
                            Dim theTexty As Boolean
                            Dim textTextItem As TextItem = CType(item, TextItem)
                            theTexty = Not textTextItem.IsWhiteSpace(True)
                            Return theTexty
                        End If
                    Else
                        ' OK. You have selected something other than text. Try bundling the whitespace 
                        ' that follows a string with that string, but if there's text, drop back to not
                        ' bundling.
                        If acceptNonWhitespace Then
                            Return True
                        Else
                            ' Regardless of which case it is, figure out if this thing is texty.
                            Dim textTextItem As TextItem = CType(item, TextItem)
                            If Not textTextItem.IsWhiteSpace(True) Then
                                Return True
                            End If
                        End If
                    End If
                ' This case must stay ahead of the letter check below. Substring(0, 1) throws
                ' ArgumentOutOfRangeException on an empty tag name.
                Case ""
                    Return True
                Case Else
                    ' Fall through.
            End Select

            ' Tags that don't start with a letter are always bundled.
            If Not Char.IsLetter(item.TagName.Substring(0, 1).ToCharArray()(0)) Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Widens item to the furthest run of neighbours in its nearest cell that belong with it.
        ''' The results are indexes into that cell's item list, and both are 0 when the item has no
        ''' cell. The backward walk stops on closing tags and the forward walk on opening tags.
        ''' Other tags end one walk for this round without marking it stopped.
        ''' </summary>
        Private Sub FindFurthestBundledTags(ByVal item As BaseItem, ByRef startIndex As Integer, ByRef endIndex As Integer)

            Dim thisNestedHTMLItem As NestedHTMLItem = item.FindNearestCell()

            If IsNothing(thisNestedHTMLItem) Then
                startIndex = 0
                endIndex = 0

                Return
            End If

            startIndex = item.ItemIndex()
            endIndex = item.ItemIndex()
            Dim walkerPrev As Integer = item.ItemIndex()
            Dim walkerNext As Integer = item.ItemIndex()
            Dim itemPrev As BaseItem = item
            Dim itemNext As BaseItem = item

            Dim isItemPrevStop As Boolean = False
            Dim isItemNextStop As Boolean = False

            Dim isItemPrevNoLineBreak As Boolean = True
            Dim isItemNextNoLineBreak As Boolean = True

            ' Each round either returns or widens both ends by a matching start and close pair, so
            ' the walkers only move outward. A walker at its bound leaves itemPrev or itemNext
            ' unchanged, and the pair test then fails.
            While Not isItemPrevStop OrElse Not isItemNextStop

                ' Slide backwards to find the next item that is a stopper.
                While Not isItemPrevStop AndAlso walkerPrev > 0
                    walkerPrev = walkerPrev - 1
                    thisNestedHTMLItem.FindItem(walkerPrev, itemPrev)

                    If itemPrev.TagName = "BR" Then
                        isItemPrevNoLineBreak = False
                    End If

                    If IsTagAlwaysBundled(itemPrev, item, isItemPrevNoLineBreak) Then
                        ' Bundle this item in with the selection.
                        startIndex = walkerPrev
                    Else
                        ' See what other tags stop the walk.
                        Select Case itemPrev.TagName
                            Case "TEXT"
                                ' Text going backwards marks the start of the block.
                                isItemPrevStop = True
                            Case "TD", "TH", "TR", "TABLE"
                                ' A cell, row or table boundary marks the start of the block.
                                isItemPrevStop = True
                            Case Else
                                If Not itemPrev.IsStartTag Then
                                    ' A closing tag such as </B> or </FONT> stops the walk.
                                    isItemPrevStop = True
                                ElseIf itemPrev.TagName.StartsWith("GEN:") Then
                                    ' The first GEN tag found while walking backwards stops the walk.
                                    isItemPrevStop = True
                                Else
                                    ' An ordinary start tag such as <B> ends this backward walk
                                    ' without a stop. The pair test below may then include it.
                                    Exit While
                                End If
                        End Select
                    End If
                End While

                ' Slide forward to find the first item in the table that is a stopper.
                While Not isItemNextStop AndAlso walkerNext < thisNestedHTMLItem.ItemList.Count - 1
                    walkerNext = walkerNext + 1
                    thisNestedHTMLItem.FindItem(walkerNext, itemNext)
                    If itemNext.TagName = "BR" Then
                        isItemNextNoLineBreak = False
                    End If

                    If IsTagAlwaysBundled(itemNext, item, isItemNextNoLineBreak) Then
                        ' Bundle this item in with the selection.
                        endIndex = walkerNext
                    Else
                        Select Case itemNext.TagName
                            Case "TEXT"
                                isItemNextStop = True
                            Case "TD", "TH", "TR", "TABLE"
                                isItemNextStop = True
                            Case Else
                                If itemNext.IsStartTag Then
                                    isItemNextStop = True
                                ElseIf itemNext.TagName.StartsWith("GEN:") Then
                                    isItemNextStop = True
                                Else
                                    ' An ordinary closing tag such as </B> ends this forward walk
                                    ' without a stop. This is the partner case for the pair test.
                                    Exit While
                                End If
                        End Select
                    End If
                End While

                ' There is a special case where the stoppers on both sides are the start and
                ' end tags of the same type of object; in that case include them and keep walking.
                If itemPrev.TagName = itemNext.TagName AndAlso _
                   itemPrev.IsStartTag AndAlso _
                   Not itemNext.IsStartTag Then
                    ' Example: for <B> x </B> with x selected, the walkers stop on <B> and </B>.
                    ' Both are included, and the walk continues outward from them.
                    startIndex = walkerPrev
                    endIndex = walkerNext

                    If walkerPrev = 0 Then
                        isItemPrevStop = True
                    End If
                    If walkerNext = thisNestedHTMLItem.GetNumberOfChildren() - 1 Then
                        isItemNextStop = True
                    End If
                Else
                    ' This returns without the clamp below, which only applies when the loop ends
                    ' through its stop flags.
                    Return
                End If

            End While

            ' Don't let the start index go past the end index.
            If startIndex > endIndex Then
                startIndex = endIndex
            End If

        End Sub

        ''' <summary>
        ''' Returns 0 when the item has no nearest cell.
        ''' </summary>
        Private Function FindFurthestBundledEndTag(ByVal item As BaseItem) As Integer
            Dim startIndex As Integer = 0
            Dim endIndex As Integer = 0

            FindFurthestBundledTags(item, startIndex, endIndex)

            Return endIndex
        End Function

        ''' <summary>
        ''' Strict test that walks ParentItem links up from item. An item is not its own descendant,
        ''' and either argument being Nothing gives False.
        ''' </summary>
        Private Function IsItemADescendent(ByVal possibleAncestor As BaseItem, _
                                            ByVal item As BaseItem) As Boolean

            ' Make certain items are valid.
            If IsNothing(possibleAncestor) OrElse IsNothing(item) Then
                Return False
            End If

            While IsNothing(item.ParentItem) = False
                If item.ParentItem Is possibleAncestor Then

                    Return True
                End If

                item = item.ParentItem
            End While

            Return False
        End Function


#Region "Methods to help toggle the group state"

        ''' <summary>
        ''' Collapses or expands the panel containing item, or the selected item when none is given.
        ''' Returns False when nothing is selectable, the filename is invalid, or the resolved item
        ''' is not a panel. Exceptions are handled here, and the method returns False.
        ''' </summary>
        Friend Function ToggleGroup(Optional ByVal item As BaseItem = Nothing, Optional ByVal addToUndoHistory As Boolean = True) As Boolean
            Dim groupWasToggled As Boolean
            Dim startTagID, endTagID As String

            If Not Me.IsSelectable Then
                Return False
            End If

            ' Check for filenames that violate the reserved word list...
            If Not Me.CheckForValidFilename() Then
                Return False
            End If

            ' Get the item (if no item is passed in, assume we want to toggle the selected item).
            If IsNothing(item) Then
                item = MostRecentlySelectedItem(False)
            End If

            ' Find the start tag of the panel containing the item.
            If IsNothing(item) Then
                Return False
            Else
                Dim panelIndex As Integer = GetPanelIndex(item)

                startTagID = ""
                endTagID = ""
                If panelIndex >= 0 Then
                    If GetPanelTagIDRange(panelIndex, startTagID, endTagID) Then
                        ' Any item inside a panel is replaced by that panel's start tag, so
                        ' callers may pass a cell or child.
                        item = CType(_lookupTable(startTagID), BaseItem)
                    End If
                End If

                If Not item.IsAPanel Then
                    Return False
                End If
            End If

            ' Toggle the open/close state of the panel.
            groupWasToggled = False
            Try
                ' Indicate to the Undo system that we're about to make an edit (to include in undo history).
                If addToUndoHistory Then
                    BeginEdit(False)
                End If

                Dim theList As ArrayList
                Dim startIndex As Integer
                Dim endIndex As Integer
                Dim theItem As BaseItem
                Dim ndx As Integer
                Dim startItem As BaseItem
                Dim endItem As BaseItem

                theList = LookupList()

                ' Determine the <table> and </table> tags that contain all the html
                ' that will be toggled.
                startItem = CType(_lookupTable(startTagID), BaseItem)
                endItem = CType(_lookupTable(endTagID), BaseItem)
                startIndex = theList.IndexOf(startItem)
                endIndex = theList.IndexOf(endItem)

                ' Toggle the state between open and closed.
                startItem.IsTagCollapsed = Not startItem.IsTagCollapsed


                ' Loop between the table indexes and collapse/expand the table
                ' by incrementing/decrementing its hidden count.
                For ndx = startIndex + 1 To endIndex
                    theItem = CType(theList(ndx), BaseItem)
                    If startItem.IsTagCollapsed Then
                        theItem.IncrementHiddenCount()
                    Else
                        theItem.DecrementHiddenCount()
                    End If
                Next

                ' Restore the focus to the editor.
                Me.RestoreFocus()

                If IsNothing(startItem) Then
                    groupWasToggled = False

                Else
                    groupWasToggled = True

                    ' The spanning items in a hidden part may change when toggling
                    ' so we may not be able to use the pre-compiled LANRODEX_VIS
                    ' divs in some cases - we do not know. Force the slower ops to keep things stable.
                    ForceSlowRender()

                    MarkEntirePageDirty()

                    If _editsInProgress = 1 Then
                        Render(True)
                    End If
                End If
            Catch ex As Exception
                HandleException(ex)
                groupWasToggled = False
            Finally
                ' EndEdit is in Finally so every BeginEdit made here is closed, even after an
                ' exception.
                If addToUndoHistory Then
                    ' Indicate to the Undo system that we're done making an edit (to include in undo history).
                    EndEdit(False, True)
                End If
            End Try

            ToggleGroup = groupWasToggled

        End Function


#End Region

#Region "PanelTag Helpers"

        ''' <summary>
        ''' Returns the quoted value after the first occurrence of attr in html, trimmed. The search
        ''' is a case-sensitive substring match, so attr can also match inside a longer name.
        ''' Returns "" if there is no "=" after the match, the value is not double-quoted, or the
        ''' quotes are adjacent. Example: attr NAME in NAME=" Foo " returns "Foo".
        ''' </summary>
        Private Function GetHtmlAttrib(ByVal attr As String, ByVal html As String) As String
            Dim temp As Integer
            Dim first As Integer
            Dim last As Integer

            ' InStr is 1-based and returns 0 when the string is not found.
            temp = InStr(html, attr, CompareMethod.Binary)

            If temp = 0 Then
                Return ""
            End If

            temp = InStr(temp + Len(attr), html, "=", CompareMethod.Binary)

            If temp = 0 Then
                Return ""
            End If

            first = InStr(temp + 1, html, """", CompareMethod.Binary)

            If first = 0 Then
                Return ""
            End If

            last = InStr(first + 1, html, """", CompareMethod.Binary)

            If last = 0 Then
                Return ""
            End If

            If first + 1 > last - 1 Then
                Return ""
            End If

            Return Trim(Mid(html, first + 1, last - first - 1))
        End Function

        ''' <summary>
        ''' Only GEN:CONTROL items are read. Nothing or any other tag returns "".
        ''' </summary>
        Friend Function PanelTagAttribute(ByVal atrname As String, ByVal item As BaseItem) As String
            If IsNothing(item) Then
                Return ""
            End If
            If item.TagName <> "GEN:CONTROL" Then
                Return ""
            End If

            Dim htemi As HTMLItem = CType(item, HTMLItem)
            Dim result As String
            result = GetHtmlAttrib(atrname, htemi.TagHTML)

            Return result
        End Function

#End Region

        ''' <summary>
        ''' True when every field value that has an item and a parent lies in the same nearest
        ''' table. A record with no such fields also gives True. The loop ends at the first index
        ''' with no field value, and 999999 only bounds it.
        ''' </summary>
        Private Function DetermineIfFieldValueReorderingSupported(ByRef record As RecordInfo) As Boolean
            Dim index As Integer
            Dim fieldValue As FieldValueInfo
            Dim primaryTable As NestedHTMLItem
            Dim item As BaseItem

            primaryTable = Nothing

            For index = 0 To 999999
                fieldValue = record.GetFieldValue(index)
                If IsNothing(fieldValue) Then
                    Exit For
                End If

                If IsNothing(fieldValue.Item) OrElse IsNothing(fieldValue.Item.ParentItem) Then
                    ' This case should never happen... but if it does, we obviously don't care about it.

                ElseIf IsNothing(primaryTable) Then
                    ' If this is the first time though the loop, acquire what the primary table is.
                    primaryTable = fieldValue.Item.FindNearestTable()

                Else
                    ' Make certain the primary table is the same for all fields.
                    item = fieldValue.Item.FindNearestTable()

                    If Not primaryTable Is item Then
                        ' If we have two fields in different tables then there is no way
                        ' reordering could be supported.
                        Return False
                    End If
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Returns the distinct column indexes of the parent cells of field values in primaryTable,
        ''' sorted ascending. IndexOf compares the boxed values with Equals, so repeated columns are
        ''' added once.
        ''' </summary>
        Private Function DetermineFieldValueColumnIndices(ByRef record As RecordInfo, ByVal primaryTable As NestedHTMLItem) As ArrayList
            Dim index As Integer
            Dim fieldValue As FieldValueInfo
            Dim cellIndexList As New ArrayList(100)

            For index = 0 To 999999
                fieldValue = record.GetFieldValue(index)
                If IsNothing(fieldValue) Then
                    Exit For
                End If

                If IsNothing(fieldValue.Item) OrElse _
                   IsNothing(fieldValue.Item.ParentItem) OrElse _
                   Not fieldValue.Item.FindNearestTable() Is primaryTable OrElse _
                   cellIndexList.IndexOf(fieldValue.Item.ParentItem.ColumnIndex()) >= 0 Then
                    ' Either the field is not in the primary table or its column is already counted.

                Else
                    ' The column is not accounted for - so add it to the list.
                    cellIndexList.Add(fieldValue.Item.ParentItem.ColumnIndex())
                End If
            Next

            cellIndexList.Sort()

            Return cellIndexList
        End Function

        Private Function DetermineNumberOfFieldValueColumns(ByRef record As RecordInfo, ByVal primaryTable As NestedHTMLItem) As Integer
            Return Me.DetermineFieldValueColumnIndices(record, primaryTable).Count
        End Function

        ''' <summary>
        ''' Sets HasAConnectedFieldLabel on each field value. Always returns True.
        ''' </summary>
        Private Function MatchupFieldValuesWithFieldLabels(ByRef record As RecordInfo) As Boolean
            Dim index As Integer
            Dim fieldValue As FieldValueInfo
            Dim fieldLabel As FieldLabelInfo

            For index = 0 To 999999
                fieldValue = record.GetFieldValue(index)
                If IsNothing(fieldValue) Then
                    Exit For
                End If

                ' Find something that looks like a label with the same field name.
                fieldLabel = record.GetFieldLabel(fieldValue.TableAlias, fieldValue.FieldName)

                If IsNothing(fieldLabel) Then
                    ' This is perfectly OK, everything doesn't have a label.
                    fieldValue.HasAConnectedFieldLabel = False

                Else
                    ' Reset first, so only the tests below can connect a label.
                    fieldValue.HasAConnectedFieldLabel = False

                    If IsNothing(fieldLabel.Item) OrElse IsNothing(fieldValue.Item) Then
                        ' This case should never happen... but if it does, we have to protect against it.
                        fieldValue.HasAConnectedFieldLabel = True

                    ElseIf fieldLabel.Item.FindNearestTable() Is fieldValue.Item.FindNearestTable() Then
                        ' For multi-record layouts a label counts as connected only in the same
                        ' column. For single records it must be in the same row.
                        If record.CanHaveMultipleRecords Then
                            ' See if the label is in the same column.
                            If fieldLabel.Item.ColumnIndex() = fieldValue.Item.ColumnIndex() Then
                                fieldValue.HasAConnectedFieldLabel = True
                            End If
                        Else
                            ' See if the label is in the same row.
                            If fieldLabel.Item.RowIndex() = fieldValue.Item.RowIndex() Then
                                fieldValue.HasAConnectedFieldLabel = True
                            End If
                        End If
                    Else
                        ' We're in different tables - so the above considerations aren't considered here.
                    End If
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Guesses the label and value layout from pairs in the primary table, restricted to the
        ''' selected item's table when one is given. Each matched pair adds the number of pairs
        ''' matched before it to its layout's score. The first pair adds 0, so a single pair leaves
        ''' all scores at 0 and the default applies. Example: side, above, side scores 0 + 2 = 2
        ''' against 1, giving SideBySide.
        ''' </summary>
        Private Function DetermineFieldValuesFieldLabelsFormat(ByRef record As RecordInfo, _
                                                               Optional ByVal selectedItem As BaseItem = Nothing) As RecordInfo.FieldValueOrientationType
            Dim fieldIndex As Integer
            Dim entryCounter As Integer
            Dim sideBySideTableScore As Integer
            Dim aboveAndBelowTableScore As Integer
            Dim sameBlockTableScore As Integer
            Dim desiredTable As NestedHTMLItem
            Dim fieldLabelItem As BaseItem
            Dim fieldValueItem As BaseItem
            Dim desiredScore As Integer
            Dim primaryTable As NestedHTMLItem

            sideBySideTableScore = 0
            aboveAndBelowTableScore = 0
            sameBlockTableScore = 0
            entryCounter = 0

            fieldLabelItem = Nothing
            fieldValueItem = Nothing

            primaryTable = Me.DeterminePrimaryHTMLTableForRecord(record)

            ' If the selected item is not nothing then extract the table I'm in.
            ' Use this to find out if I'm acting on something in the primary table
            ' or somewhere else.
            '
            ' Only support the case where both the field label and the value for that
            ' field are in the same table as the selected item.
            If Not IsNothing(selectedItem) Then
                desiredTable = selectedItem.FindNearestTable()

            Else
                desiredTable = Nothing
            End If

            For fieldIndex = 0 To 999999
                Dim fieldValue As FieldValueInfo
                Dim fieldLabel As FieldLabelInfo

                fieldValue = record.GetFieldValue(fieldIndex)
                If IsNothing(fieldValue) Then
                    Exit For
                End If

                fieldLabel = record.GetFieldLabel(fieldValue.TableAlias, fieldValue.FieldName)
                If IsNothing(fieldLabel) OrElse IsNothing(fieldLabel.Item) OrElse IsNothing(fieldValue.Item) Then
                    Continue For
                End If

                fieldLabelItem = fieldLabel.Item.FindNearestTable()
                fieldValueItem = fieldValue.Item.FindNearestTable()

                ' Only support the case where both the field label and field value are in the 
                ' same table and that table is the primary HTML table.
                If fieldLabelItem Is fieldValueItem AndAlso _
                   fieldValueItem Is primaryTable Then

                    ' If a table was specified then honor only the field label/value pairs
                    ' within that table.
                    If Not IsNothing(desiredTable) AndAlso fieldLabelItem IsNot desiredTable Then
                        Continue For
                    End If

                    ' Is the view filled with something like...
                    ' Label | Value | Label | Value | Label | Value
                    If fieldLabel.Item.RowIndex() = fieldValue.Item.RowIndex() AndAlso _
                       fieldLabel.Item.ColumnIndex() = fieldValue.Item.ColumnIndex() - 1 Then
                        ' This is a "side by side" view.
                        sideBySideTableScore = sideBySideTableScore + entryCounter

                        entryCounter = entryCounter + 1

                        ' Or with a label over the field...
                        ' Label | Label | Label 
                        ' ---------------------
                        ' Value | Value | Value 
                    ElseIf fieldLabel.Item.RowIndex() = fieldValue.Item.RowIndex() - 1 AndAlso _
                           fieldLabel.Item.ColumnIndex() = fieldValue.Item.ColumnIndex() Then
                        ' This is an "above and below" view.
                        aboveAndBelowTableScore = aboveAndBelowTableScore + entryCounter

                        entryCounter = entryCounter + 1
                    ElseIf fieldLabel.Item.RowIndex() = fieldValue.Item.RowIndex() AndAlso _
                           fieldLabel.Item.ColumnIndex() = fieldValue.Item.ColumnIndex() Then
                        ' The label and the value share a single cell.
                        sameBlockTableScore = sameBlockTableScore + entryCounter

                        entryCounter = entryCounter + 1
                    Else
                        ' This case should never happen... but if it does, we obviously don't care about it.
                    End If
                Else
                    ' This case should never happen... but if it does, we obviously don't care about it.
                End If
            Next

            ' Ties go to side-by-side first, then above-and-below, then single cell, because of
            ' the order of the tests below.
            desiredScore = Math.Max(Math.Max(sideBySideTableScore, aboveAndBelowTableScore), sameBlockTableScore)

            If sideBySideTableScore = 0 AndAlso aboveAndBelowTableScore = 0 AndAlso sameBlockTableScore = 0 Then
                ' If all the scores are zero, it is assumed that there is "nothing" in the page.
                ' If these multiple fields are shown then show them on top of each other... if you have to guess. 
                If record.CanHaveMultipleRecords Then
                    Return RecordInfo.FieldValueOrientationType.AboveAndBelowHorizontal
                Else
                    Return RecordInfo.FieldValueOrientationType.SideBySide
                End If

            ElseIf desiredScore = sideBySideTableScore Then
                Return RecordInfo.FieldValueOrientationType.SideBySide

            ElseIf desiredScore = aboveAndBelowTableScore Then
                If record.CanHaveMultipleRecords Then
                    Return RecordInfo.FieldValueOrientationType.AboveAndBelowHorizontal
                Else
                    Return RecordInfo.FieldValueOrientationType.AboveAndBelowVertical
                End If

            Else
                Return RecordInfo.FieldValueOrientationType.SingleCell
            End If
        End Function

        ''' <summary>
        ''' Picks the table holding most of the record's field values. Each field adds weight 1, or
        ''' 1000 when the table's RecordPanel is the record. The scan stops at the first field with
        ''' no item, so later fields are ignored. Returns Nothing when no field has a table.
        ''' </summary>
        Private Function DeterminePrimaryHTMLTableForRecord(ByRef record As RecordInfo) As NestedHTMLItem
            Dim index As Integer
            Dim primaryTables As New Hashtable(2)
            Dim items As IDictionaryEnumerator
            Dim largestItem As BaseItem

            For index = 0 To 999999
                Dim fieldValue As FieldValueInfo = record.GetFieldValue(index)
                If IsNothing(fieldValue) Then
                    Exit For

                ElseIf IsNothing(fieldValue.Item) Then
                    ' Should never happen... but exiting this function is probably the smartest
                    ' thing do to.
                    Exit For

                ElseIf Not IsNothing(fieldValue.Item) Then
                    Dim primaryTable As NestedHTMLItem = fieldValue.Item.FindNearestTable()

                    If Not IsNothing(primaryTable) Then
                        ' Normally the weight is equal to one. Adjust this weight (added below)
                        ' if the nested table is actually the record's panel itself.
                        Dim weight As Integer

                        weight = 1

                        If primaryTable.RecordPanel Is record Then
                            weight = 1000
                        End If

                        ' Look for all the tables and attempt to find the one with the most hits.
                        ' To determine which is the most likely table, put the most likely table
                        ' in the hash table along with its accumulated weight.
                        If primaryTables.Contains(primaryTable) Then
                            primaryTables(primaryTable) = DirectCast(primaryTables(primaryTable), Integer) + weight
                        Else
                            primaryTables.Add(primaryTable, weight)
                        End If
                    End If
                End If
            Next

            ' What we now have is a hashtable with the primary table and the number of hits.
            ' Use various criteria to resolve ties... but effectively pick the one 
            ' with the most hits.
            items = primaryTables.GetEnumerator()

            largestItem = Nothing

            While items.MoveNext()
                Dim largerItem As BaseItem
                Dim largerItemWeight As Integer

                largerItem = CType(items.Key, BaseItem)
                largerItemWeight = CType(items.Value, Integer)

                If IsNothing(largestItem) Then
                    ' If this is the first time though, just take the first item.
                    largestItem = largerItem

                ElseIf largerItem.RecordPanel Is record Then
                    ' This table is associated with the record: take it if it contains
                    ' the current candidate or if it has a higher weight.
                    If Me.IsItemADescendent(largerItem, largestItem) Then
                        largestItem = largerItem

                    ElseIf largerItemWeight > DirectCast(primaryTables(largestItem), Integer) Then
                        largestItem = largerItem
                    End If

                    ' The above code is to deal with the case where a "HeaderPanel" has a multi
                    ' value field label and value in the same table. The primary 
                    ' HTML table for a multi must not be contained in the HeaderPanel. Leaving it in 
                    ' there will cause the multis to move around when records are changed in the
                    ' single - a no good condition.

                Else
                    ' If this table is not connected to the record,
                    ' but the weight is higher, then we assume that this table contains the
                    ' record's data.
                    If largestItem.RecordPanel Is record Then
                        ' Don't switch the largestItem to something else if the largestItem
                        ' is connected to the record.
                    ElseIf largerItemWeight > DirectCast(primaryTables(largestItem), Integer) Then
                        largestItem = largerItem
                    End If
                End If
            End While

            Return CType(largestItem, NestedHTMLItem)

        End Function

    End Class

End Namespace
