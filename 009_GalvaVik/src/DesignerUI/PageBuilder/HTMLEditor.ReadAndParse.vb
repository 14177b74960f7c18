' Loads a page layout file into a character buffer, cleans it for read-only viewing, and turns it
' tag by tag into a tree of editor items, then renders that tree and keeps the editor's state in
' step. Inititalize clears all per-document state, restarts the ID counter and creates the root
' item, so it must run before ReadLayoutFile fills _fileBuffer and _fileBufferArray. ParseTag then
' reads both buffer forms from _bufferPosition, advances that position past one tag, and hands
' back the new item and the current parent through ByRef arguments. Table tags get implicit closes
' and, where needed, synthesized rows and tables, while every created item takes a "LANRODEX" ID
' from NewID. Render later renumbers, resolves MARKER items, rebuilds the lookup table and source
' text, and restores the thread culture afterwards.
Imports System.Globalization
Imports System.ComponentModel
Imports System.Threading
Imports System.IO
Imports System.Runtime.InteropServices
Imports GalvaVik.DesignerUI.Dialogs
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Generator
Imports GalvaVik.Designer.SharedUtils
Imports GalvaVik.Logging

Namespace DesignerUI.PageBuilder
    Partial Friend Class HTMLEditor
        Implements HTMLUpdator
        ''' <summary>
        ''' Returns the "Prefix" value held under "RightQueryContent" in the first query that
        ''' compositor.GetQuerys() returns. It returns "" when the list is Nothing or empty, when
        ''' either key is missing, or when any step throws, for example when an entry is not a
        ''' Hashtable and the CType cast fails.
        ''' </summary>
        Private Function GetQueryRightControlName(ByVal compositor As ComponentAttributeGroup) As String
            Try
                Dim listOfQueriesHash As ArrayList = compositor.GetQuerys()
                If Not IsNothing(listOfQueriesHash) AndAlso listOfQueriesHash.Count > 0 Then
                    ' Only the first query is consulted, and any later entries in the list are
                    ' ignored.
                    Dim afirstEntryHash As Hashtable = CType(listOfQueriesHash(0), Hashtable)
                    If afirstEntryHash.Contains("RightQueryContent") Then
                        Dim queryRightHash As Hashtable = CType(afirstEntryHash("RightQueryContent"), Hashtable)
                        If queryRightHash.Contains("Prefix") Then
                            Return queryRightHash("Prefix").ToString()
                        End If
                    End If
                End If
            Catch ex As Exception
                Return ""
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Same lookup pattern as GetQueryRightControlName, but it reads "ForeignKeyName" straight
        ''' from the first query's Hashtable. A missing key, an empty or Nothing list, or any
        ''' exception all give "".
        ''' </summary>
        Private Function GetQueryForeignKey(ByVal compositor As ComponentAttributeGroup) As String
            Try
                Dim listOfQueriesHash As ArrayList = compositor.GetQuerys()
                If Not IsNothing(listOfQueriesHash) AndAlso listOfQueriesHash.Count > 0 Then
                    Dim afirstEntryHash As Hashtable = CType(listOfQueriesHash(0), Hashtable)
                    If afirstEntryHash.Contains("ForeignKeyName") Then
                        Return afirstEntryHash("ForeignKeyName").ToString()
                    End If
                End If
            Catch ex As Exception
                Return ""
            End Try
            Return ""
        End Function

#Region " Properties "

#Region "Properties for other classes "
        Friend ReadOnly Property FullFilePath() As String
            Get
                Return _fullFilePath
            End Get
        End Property

        ''' <summary>
        ''' The Boolean field is returned as text, so callers receive "True" or "False" rather than
        ''' a Boolean.
        ''' </summary>
        Friend ReadOnly Property ShowHTML() As String
            Get
                Return _showHTML.ToString
            End Get
        End Property

        Friend ReadOnly Property IsTemplate() As Boolean
            Get
                Return _isTemplate
            End Get
        End Property

        ''' <summary>
        ''' Returns the table object itself. Inititalize replaces the field with a new Hashtable, so
        ''' a caller that keeps an earlier reference goes on seeing the old table.
        ''' </summary>
        Friend ReadOnly Property LookupTable() As Hashtable
            Get
                Return _lookupTable
            End Get
        End Property

        Friend ReadOnly Property IsEditable() As Boolean
            Get
                Return _isEditable
            End Get
        End Property

        Friend ReadOnly Property IsSelectable() As Boolean
            Get
                Return _isSelectable
            End Get
        End Property

        Friend ReadOnly Property IsVertical() As Boolean
            Get
                Return _isVertical
            End Get
        End Property

#End Region


#End Region


#Region " Public functions for others to call. "

#Region "Functions related to IDs"

        ''' <summary>
        ''' Restarts the counter, so IDs are unique only among items created since the last reset.
        ''' Items from an earlier load can share numbers with new ones.
        ''' </summary>
        Private Sub ResetID()
            _maxID = 1000000000
        End Sub

        ''' <summary>
        ''' Hands out the current value and then increments it. After ResetID the first call returns
        ''' 1000000000 and the second returns 1000000001.
        ''' </summary>
        Friend Function NewID() As Long
            NewID = _maxID
            _maxID = _maxID + 1
        End Function

#End Region

#End Region

#Region " Render html, dirty status "
        ''' <summary>
        ''' Refreshes the editor after the item tree has changed. It renumbers, optionally resolves
        ''' MARKER items, rebuilds the lookup table, regenerates source text around the current
        ''' selection, and decides whether a slow render is needed. It then updates the snippet
        ''' editor and restores focus. Exceptions go to HandleException and are not rethrown.
        ''' </summary>
        Friend Sub Render(Optional ByVal doFixupAllMarkers As Boolean = True)
            ' The culture is captured before any step can change it, so the Finally block can put
            ' back whatever the thread had before TurnOnCurrentCulture or later steps ran.
            Dim saveCultureInfo As CultureInfo = Thread.CurrentThread.CurrentCulture

            ' Render does nothing while the design-and-preview tab is selected, unless
            ' ComponentBinding exists and its "Type" self-attribute is exactly "Menu". This exit
            ' happens before the Try, so _renderInProgress and the culture are left untouched.
            If TabInterface.IsDesignAndPreviewTabSelected(False) AndAlso Not (Not ComponentBinding Is Nothing AndAlso Not ComponentBinding.GetSelfAttribute("Type", Nothing) Is Nothing AndAlso CType(ComponentBinding.GetSelfAttribute("Type", Nothing), String) = "Menu") Then
                Exit Sub
            End If

            Try

                GetPageInfo()


                ' Set inside the Try so that the Finally block always clears it, even when a later
                ' step throws.
                _renderInProgress = True

                ' Marker fixup runs before UpdateLookupTable. The table is therefore rebuilt only
                ' after FixupAllMarkers has walked the old table and deleted the markers it found.
                RenumberIDs()
                ' Callers pass False to skip marker resolution; the default is to run it.
                If doFixupAllMarkers Then
                    FixupAllMarkers()
                End If

                UpdateLookupTable()

                FieldPropertiesDialog.TurnOnCurrentCulture()

                ' With no selection, Nothing is passed; otherwise the selected item's ID is passed
                ' so the source text can be generated around it.
                If IsNothing(Me.MostRecentlySelectedItem(False)) Then
                    UpdateSourceText(Nothing)
                Else
                    UpdateSourceText(Me.MostRecentlySelectedItem(False).ID)
                End If


                Dim list As ArrayList = LookupList()

                ' If we are not running in an environment that has the MSHTML DLL present then
                ' see if the slow render control is needed.
                If Not WebBrowserControl.IsMSHTMLDllPresent AndAlso Not _doSlowRender Then
                    ' The scan runs only when the MSHTML DLL is absent and no slow render is
                    ' already pending. The first dirty item triggers ForceSlowRender once and ends
                    ' the scan.
                    For Each baseItemInList As Object In list
                        Dim listItem As BaseItem = CType(baseItemInList, BaseItem)
                        If listItem.IsDirty Then
                            ' We have a dirty item and not the MSHTML DLL present in the environment. we have
                            ' to go with the slow render.
                            ForceSlowRender()
                            Exit For
                        End If
                    Next
                End If
                ' Cleared on every successful pass after the dirty check, so a pending slow-render
                ' request never carries over into the next Render call.
                _doSlowRender = False
                _renderDone = True

                UpdateHTMLSnippetEditor()

                ' Always refocus on the Snippet editor
                RestoreFocus()

            Catch ex As Exception
                HandleException(ex)
            Finally
                ' Cleared here whether or not the body succeeded, so the editor never stays marked
                ' as rendering after an exception.
                _renderInProgress = False
                ' Restoring the culture has its own Try, so a failure here is also routed to
                ' HandleException instead of escaping the Finally block.
                Try
                    Thread.CurrentThread.CurrentCulture = saveCultureInfo
                Catch ex As Exception
                    HandleException(ex)
                End Try
            End Try
        End Sub

#End Region

#Region " Read file.  Parse html, fixup tags "

        ''' <summary>
        ''' A thin wrapper that hands the layout path to PagePropertiesPageUtils and returns its
        ''' result unchanged.
        ''' </summary>
        Private Function GetComponentDefinition(ByVal layoutPath As String) As ComponentDefinition
            Return PagePropertiesPageUtils.GetComponentDefinition(layoutPath)
        End Function
#End Region

#Region " Handle tags whose ends are commented out "
        ''' <summary>
        ''' Resets every per-document field before a new layout or file is loaded. The two intialize
        ''' flags let a caller keep the previous _sourceCode or _controlsCode, while all other state
        ''' is always reset.
        ''' </summary>
        Private Sub Inititalize(Optional ByVal leaveUndoBufferAlone As Boolean = False, _
                                Optional ByVal intializeSourceCode As Boolean = True, _
                                Optional ByVal intializeControlsCode As Boolean = True)
            'We are editing a new layout or a new file, so erase the old one first.
            _fullFilePath = ""
            _isTemplate = False

            'Frees the memory being used by the _fileBuffer string  
            _fileBuffer = ""

            ' Passing False keeps the previous document's source code alongside the otherwise
            ' fresh state.
            If intializeSourceCode Then
                _sourceCode = ""
            End If

            If intializeControlsCode Then
                _controlsCode = ""
            End If

            _aspxFile = ""
            ' ReadLayoutFile rebuilds this array, and ParseTag indexes it together with
            ' _fileBuffer, so both must come from the same text.
            _fileBufferArray = Nothing
            _bufferPosition = 0
            _cellSelectionCount = 0
            _pageinfo = Nothing
            ' This must run before the root item below is created so that the root takes the first
            ' ID after the reset.
            ResetID()

            ' ResetID runs first, so the root item is always "LANRODEX1000000000".
            _HTML = New NestedHTMLItem(Me, Nothing, "LANRODEX" & NewID(), "TOP_LEVEL", True, "")

            ' _fileBuffer was emptied above, so the capacity hint works out to 0 and the table
            ' simply grows as items are added. A 30,000-character buffer would instead have given
            ' a hint of 1000.
            _lookupTable = New Hashtable(_fileBuffer.Length \ 30)
            _columnIndex = 0

            _mostRecentlySelectedItem = Nothing
            _dragAndDropDone = False
            ' This flips the shared flag relative to its previous value instead of setting a fixed
            ' state, so each call alternates it.
            showHtmlGlobal = Not showHtmlGlobal
            _showHTML = False
            _dragAndDropInProgress = False
            _autoDelete = DeleteEmptyStatus.DoNotDelete
            _doSlowRender = False
            _mouseDown = False
            _doNotInsertMarkers = False
            _moveJustDone = False
            _cursorJustDone = False
            _rightToLeft = False
            ' The flag was reset to False just above, so right-to-left holds only when the current
            ' application theme asks for it.
            If SharedUtils.IsAppThemeRightToLeft(SharedUtils.GetApplicationDirectory(), Nothing) Then
                _rightToLeft = True
            End If
            _lastToolboxTarget = Nothing

            _lastToolboxTargetDropDirection = DragDirection.Above


            _editorShouldNotTakeFocus = False

        End Sub

        ''' <summary>
        ''' Returns False and leaves the buffers as Inititalize left them when the path is blank or
        ''' the file does not exist. Otherwise it reads the file, records its change date, cleans
        ''' the text when the editor is not editable, and builds the character array. It then
        ''' returns True.
        ''' </summary>
        Private Function ReadLayoutFile() As Boolean

            ReadLayoutFile = False
            ' The path is trimmed first, so a path made only of spaces counts as empty.
            If _fullFilePath.Trim() = "" OrElse Not File.Exists(_fullFilePath) Then
                Exit Function
            End If
            _fileBuffer = Designer.CommonUtils.ReadTextFile(_fullFilePath)


            ' Remember the lasted changed date of this file. If the file has changed on disk,
            ' Then Load/Render command check for this date on that file, and determines if the
            ' file is out of date. If so. an message is displayed.
            _lastChanged = UpdateDateIfInFuture(_fullFilePath)

            ' Stripping blocks and renaming event attributes happen only for non-editable files.
            ' Editable files keep their text exactly as read.
            If Not IsEditable Then
                ' Every check below uses this upper-case snapshot, taken before any removal or
                ' replacement. This makes each presence test case-insensitive, while later edits
                ' to _fileBuffer do not change the tests.
                Dim upperBuffer As String = _fileBuffer.ToUpper(CultureInfo.InvariantCulture)
                ' Most of these need to be removed during processing as they conflict with the
                ' "magic" HMTL editor does.
                If upperBuffer.IndexOf("<ASP:UPDATEPROGRESS", StringComparison.InvariantCulture) >= 0 Then
                    PagePropertiesPageUtils.RemoveAllBlocks(_fileBuffer, "<ASP:UPDATEPROGRESS", "</ASP:UPDATEPROGRESS>")
                End If

                ' Javascript <SCRIPT> tags cause havoc with the fixing up of the HTML that HTML Editor performs
                If upperBuffer.IndexOf("<SCRIPT", StringComparison.InvariantCulture) >= 0 Then
                    PagePropertiesPageUtils.RemoveAllBlocks(_fileBuffer, "<SCRIPT", "</SCRIPT>")
                End If

                If upperBuffer.IndexOf("<%", StringComparison.InvariantCulture) >= 0 Then
                    PagePropertiesPageUtils.RemoveAllBlocks(_fileBuffer, "<%", "%>")
                End If

                If upperBuffer.IndexOf("<GEN:COMMENT", StringComparison.InvariantCulture) >= 0 Then
                    PagePropertiesPageUtils.RemoveAllBlocks(_fileBuffer, "<GEN:COMMENT>", "</GEN:COMMENT>")
                End If

                ' The "<GEN:C" test also matches "<GEN:COMMENT", so it is true whenever the
                ' previous test was. The end markers passed to RemoveAllBlocks differ, though:
                ' "<GEN:C>" requires the closing bracket.
                If upperBuffer.IndexOf("<GEN:C", StringComparison.InvariantCulture) >= 0 Then
                    PagePropertiesPageUtils.RemoveAllBlocks(_fileBuffer, "<GEN:C>", "</GEN:C>")
                End If

                ' Replacing onload= with a meaningless name will stop the Visual Studio Designer from dumping
                ' it's opening screen when it loads a <body> tag that has an event. We can't prevent this in code,
                ' so we replace the text after loading and before navigating.
                If upperBuffer.IndexOf("ONLOAD=", StringComparison.InvariantCulture) >= 0 Then
                    ' Every spelling is renamed, whatever its letter case.
                    _fileBuffer = Regex.Replace(_fileBuffer, "ONLOAD=", "ignoreevent=", RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)
                    _fileBuffer = _fileBuffer.Replace("onload=", "ignoreevent=")
                    _fileBuffer = _fileBuffer.Replace("Onload=", "ignoreevent=")
                End If

                ' Detection is case-insensitive through the snapshot, but only these three exact
                ' spellings are replaced. A form such as onUnload=, or one with a space before
                ' "=", is left unchanged. The same pattern applies to each event attribute below.
                If upperBuffer.IndexOf("ONUNLOAD=", StringComparison.InvariantCulture) >= 0 Then
                    _fileBuffer = _fileBuffer.Replace("ONUNLOAD=", "ignoreevent=")
                    _fileBuffer = _fileBuffer.Replace("onunload=", "ignoreevent=")
                    _fileBuffer = _fileBuffer.Replace("Onunload=", "ignoreevent=")
                End If

                If upperBuffer.IndexOf("ONCLICK=", StringComparison.InvariantCulture) >= 0 Then
                    _fileBuffer = _fileBuffer.Replace("ONCLICK=", "ignoreevent=")
                    _fileBuffer = _fileBuffer.Replace("onclick=", "ignoreevent=")
                    _fileBuffer = _fileBuffer.Replace("Onclick=", "ignoreevent=")
                End If

                If upperBuffer.IndexOf("ONDBLCLICK=", StringComparison.InvariantCulture) >= 0 Then
                    _fileBuffer = _fileBuffer.Replace("ONDBLCLICK=", "ignoreevent=")
                    _fileBuffer = _fileBuffer.Replace("ondblclick=", "ignoreevent=")
                    _fileBuffer = _fileBuffer.Replace("Ondblclick=", "ignoreevent=")
                End If

                If upperBuffer.IndexOf("ONMOUSEUP=", StringComparison.InvariantCulture) >= 0 Then
                    _fileBuffer = _fileBuffer.Replace("ONMOUSEUP=", "ignoreevent=")
                    _fileBuffer = _fileBuffer.Replace("onmouseup=", "ignoreevent=")
                    _fileBuffer = _fileBuffer.Replace("Onmouseup=", "ignoreevent=")
                End If

                If upperBuffer.IndexOf("ONMOUSEDOWN=", StringComparison.InvariantCulture) >= 0 Then
                    _fileBuffer = _fileBuffer.Replace("ONMOUSEDOWN=", "ignoreevent=")
                    _fileBuffer = _fileBuffer.Replace("onmousedown=", "ignoreevent=")
                    _fileBuffer = _fileBuffer.Replace("Onmousedown=", "ignoreevent=")
                End If

                If upperBuffer.IndexOf("ONKEYPRESS=", StringComparison.InvariantCulture) >= 0 Then
                    _fileBuffer = _fileBuffer.Replace("ONKEYPRESS=", "ignoreevent=")
                    _fileBuffer = _fileBuffer.Replace("onkeypress=", "ignoreevent=")
                    _fileBuffer = _fileBuffer.Replace("Onkeypress=", "ignoreevent=")
                End If

                If upperBuffer.IndexOf("ONKEYDOWN=", StringComparison.InvariantCulture) >= 0 Then
                    _fileBuffer = _fileBuffer.Replace("ONKEYDOWN=", "ignoreevent=")
                    _fileBuffer = _fileBuffer.Replace("onkeydown=", "ignoreevent=")
                    _fileBuffer = _fileBuffer.Replace("Onkeydown=", "ignoreevent=")
                End If

                If upperBuffer.IndexOf("ONKEYUP=", StringComparison.InvariantCulture) >= 0 Then
                    _fileBuffer = _fileBuffer.Replace("ONKEYUP=", "ignoreevent=")
                    _fileBuffer = _fileBuffer.Replace("onkeyup=", "ignoreevent=")
                    _fileBuffer = _fileBuffer.Replace("Onkeyup=", "ignoreevent=")
                End If
            End If


            'We then Flip the Contents of the file into an array of chars
            _fileBufferArray = _fileBuffer.ToCharArray()
            Return True
        End Function

        ''' <summary>
        ''' Consumes one tag that starts at _bufferPosition, which should be a "&lt;". It finds the
        ''' tag's end, builds its text, and then either creates an item or closes open parents. It
        ''' leaves _bufferPosition just past the tag and always returns True. parentItem may come
        ''' back pointing at an ancestor or at a synthesized row, and newItem is Nothing for end
        ''' tags that create no item. tagIsCommentedOut carries the GEN:COMMENT/GEN:C state from one
        ''' call to the next.
        ''' </summary>
        Private Function ParseTag(ByRef parentItem As NestedHTMLItem, ByRef newItem As BaseItem, ByRef tagIsCommentedOut As Boolean) As Boolean
            Dim endOfTag As Integer
            Dim tagLength As Integer
            Dim bufferPos As Integer = _bufferPosition

            Dim tagIsOpen As Boolean = True
            ' This first guess at the tag's end is the next ">" after the current position. It is
            ' refined below when a quote appears inside the tag.
            endOfTag = _fileBuffer.IndexOf(">", bufferPos, StringComparison.InvariantCulture)

            ' We've scanned past the start of a tag to an ending point (i.e. _bufferPosition
            ' had to have started at a "<" )  So, if there isn't an ending tag, then we're
            ' in a broken file.  Store all of the text in a text item, and exit.
            If endOfTag <= bufferPos Then
                ' Make the emergency fix
                tagLength = _fileBuffer.Length - bufferPos
                ' No ">" remains (IndexOf gives -1), so the rest of the buffer becomes one
                ' TextItem. With a buffer of 100 characters and a position of 90, the item holds
                ' the last 10 characters and parsing ends.
                newItem = New TextItem(Me, parentItem, "LANRODEX" & NewID().ToString(), _fileBuffer.Substring(_bufferPosition, tagLength))
                _bufferPosition = _fileBuffer.Length
                Return True
            End If

            '  Example:   <MARKER VALIGN="top">
            Dim curlyQuotePos As Integer
            Dim singlySingleQuotePos As Integer
            ' These positions are used only to decide whether a double quote appears before the
            ' first ">". A single quote found here does not trigger the rescan.
            curlyQuotePos = _fileBuffer.IndexOf("""", bufferPos, StringComparison.InvariantCulture)
            singlySingleQuotePos = _fileBuffer.IndexOf("'", bufferPos, StringComparison.InvariantCulture)

            Dim endTagLengthAdjustment As Integer
            endTagLengthAdjustment = 1
            Dim endTagToAdd As String
            endTagToAdd = ""

            ' A ">" inside a quoted attribute value would end the simple search too early, so the
            ' tag is rescanned character by character. The rescan tracks quote state and nested
            ' angle brackets.
            If curlyQuotePos >= bufferPos AndAlso curlyQuotePos < endOfTag Then
                Dim beginCheckingForEndTag As Integer = -1
                Dim inSinglyQuotedString As Boolean = False
                Dim inDoublyQuotedString As Boolean = False
                Dim openBrackets As Integer = 0
                endOfTag = bufferPos + 1
                ' The loop stops one short of the buffer's last index. If no ending ">" is found,
                ' endOfTag is left at the last index.
                While endOfTag + 1 < _fileBufferArray.Length
                    Dim curChar As Char = CType(_fileBufferArray.GetValue(endOfTag), Char)
                    ' A double quote toggles inSinglyQuotedString, and a single quote toggles
                    ' inDoublyQuotedString. Each toggle happens only outside nested brackets and
                    ' while the other flag is off. Any quote also forgets a remembered ">".
                    If curChar = """"c Then
                        If openBrackets = 0 AndAlso Not inDoublyQuotedString Then
                            inSinglyQuotedString = Not inSinglyQuotedString
                        End If
                        beginCheckingForEndTag = -1
                    ElseIf curChar = "'"c Then
                        If openBrackets = 0 AndAlso Not inSinglyQuotedString Then
                            inDoublyQuotedString = Not inDoublyQuotedString
                        End If
                        beginCheckingForEndTag = -1
                    ElseIf curChar = "<"c Then
                        ' Repairs a missing closing quote. For `<td title="x>` followed by `<br>`,
                        ' the ">" after x is remembered while inside the quote. When the next "<"
                        ' arrives, the tag ends there and `">` is appended, which gives `<td
                        ' title="x">`.
                        If openBrackets = 0 AndAlso beginCheckingForEndTag >= 0 Then
                            endOfTag = beginCheckingForEndTag
                            endTagToAdd = """>"
                            endTagLengthAdjustment = 0
                            Exit While
                        Else
                            ' Any other "<" counts as a nested bracket, such as an embedded tag
                            ' inside an attribute value. Its matching ">" is consumed by the
                            ' decrement below instead of ending the tag.
                            openBrackets = openBrackets + 1
                        End If
                        beginCheckingForEndTag = -1
                    ElseIf curChar = ">"c Then
                        If openBrackets > 0 Then
                            openBrackets = openBrackets - 1
                            beginCheckingForEndTag = -1
                        Else
                            ' An unquoted ">" at bracket depth zero ends the tag.
                            ' endTagLengthAdjustment stays 1, so this ">" is included in tagHTML.
                            If Not inSinglyQuotedString AndAlso Not inDoublyQuotedString Then
                                Exit While
                            ElseIf beginCheckingForEndTag >= 0 Then
                                beginCheckingForEndTag = -1
                            Else
                                beginCheckingForEndTag = endOfTag
                            End If
                        End If
                    End If
                    endOfTag = endOfTag + 1
                End While
            End If

            Dim tagNameEndIndex As Integer
            Dim tagLetter As Char
            Dim tagStartIndex As Integer
            ' The name starts after the "<" and after any characters whose code is at or below a
            ' space.
            tagStartIndex = _bufferPosition + 1

            While CType(_fileBufferArray.GetValue(tagStartIndex), Char) <= " "c
                tagStartIndex = tagStartIndex + 1
            End While
            ' A "/" marks an end tag, and whitespace after it is skipped too. For example, "< /
            ' td>" yields the name TD with tagIsOpen set to False.
            If CType(_fileBufferArray.GetValue(tagStartIndex), String) = "/" Then
                tagIsOpen = False
                tagStartIndex = tagStartIndex + 1
                While CType(_fileBufferArray.GetValue(tagStartIndex), Char) <= " "c
                    tagStartIndex = tagStartIndex + 1
                End While
            End If

            ' The name runs until a character at or below a space or a ">", and is then
            ' upper-cased. `<td class="a">` gives "TD", while `<br/>` gives "BR/" because "/" does
            ' not end the name.
            tagNameEndIndex = tagStartIndex + 1
            tagLetter = CType(_fileBufferArray.GetValue(tagNameEndIndex), Char)
            While tagLetter > " "c AndAlso tagLetter <> ">"
                tagNameEndIndex = tagNameEndIndex + 1
                tagLetter = CType(_fileBufferArray.GetValue(tagNameEndIndex), Char)
            End While
            Dim tagName As String
            tagName = _fileBuffer.Substring(tagStartIndex, tagNameEndIndex - tagStartIndex).ToUpper(CultureInfo.InvariantCulture)

            ' Custom code contains <!--%  --%> on one or more lines.
            ' This prevents the parser from parsing this and subsequent HTML. So we have to handle the
            ' case where the tag contains -- or %--
            If tagName.StartsWith("!--") Then
                ' An HTML comment extends to its "-->". Adding 2 moves endOfTag onto the final
                ' ">", and a missing terminator makes the comment run to the end of the buffer.
                endOfTag = _fileBuffer.IndexOf("-->", tagStartIndex + 1, StringComparison.InvariantCulture)
                If endOfTag < 0 Then
                    endOfTag = _fileBuffer.Length - 1
                Else
                    endOfTag = endOfTag + 2
                End If
            ElseIf tagName.StartsWith("%--") Then
                ' Adding 3 moves endOfTag from the start of "--%>" onto its ">". If no terminator
                ' is found, the rest of the buffer is taken.
                endOfTag = _fileBuffer.IndexOf("--%>", tagStartIndex + 1, StringComparison.InvariantCulture)
                If endOfTag < 0 Then
                    endOfTag = _fileBuffer.Length - 1
                Else
                    endOfTag = endOfTag + 3
                End If
            ElseIf tagName.StartsWith("%") Then
                ' Custom code contains <%  %> on one or more lines.
                ' This prevents the parser from parsing this and subsequent HTML. So we have to handle the
                ' case where the tag contains % or %
                endOfTag = _fileBuffer.IndexOf("%", tagStartIndex + 1, StringComparison.InvariantCulture)
                ' The search starts after the tag's own "%", so for "<% x %>" it finds the "%" of
                ' "%>". Adding 1 then moves onto the ">".
                If endOfTag < 0 Then
                    endOfTag = _fileBuffer.Length - 1
                Else
                    endOfTag = endOfTag + 1
                End If

            End If

            Dim tagHTML As String
            ' The text runs from the "<" through endOfTag inclusive. In the repaired case the
            ' adjustment of 0 drops the remembered ">", and `">` is appended in its place.
            tagHTML = _fileBuffer.Substring(bufferPos, endOfTag - bufferPos + endTagLengthAdjustment) & endTagToAdd
            ' Wrapping the name in semicolons forces a whole-name match, so names such as "T" or
            ' "TABLEX" are not treated as table tags.
            If ";TD;TH;TR;TABLE;".IndexOf(";" & tagName & ";", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
                If tagIsOpen Then

                    ' Start tag of some kind

                    Dim closeTD As Boolean = False
                    Dim closeTH As Boolean = False
                    Dim closeTR As Boolean = False
                    Dim closeTABLE As Boolean = False

                    ' An opening TD or TH implicitly closes only a parent of the same name, and an
                    ' opening TR closes any open TD, TH or TR. An opening TABLE closes nothing, so
                    ' it nests inside the current cell.
                    Select Case tagName
                        Case "TD"
                            closeTD = (parentItem.TagName = "TD")
                        Case "TH"
                            closeTH = (parentItem.TagName = "TH")
                        Case "TR"
                            closeTR = True
                            closeTD = True
                            closeTH = True
                    End Select


                    ' Close the currrent parent tags
                    While Not IsNothing(parentItem) AndAlso Not parentItem Is _HTML
                        If Not (closeTD OrElse closeTH OrElse closeTR OrElse closeTABLE) Then
                            Exit While
                        End If
                        If parentItem.TagName = "TD" Then
                            closeTD = False
                        ElseIf parentItem.TagName = "TH" Then
                            closeTH = False
                        ElseIf parentItem.TagName = "TR" Then
                            closeTD = False
                            closeTH = False
                            closeTR = False
                        ElseIf parentItem.TagName = "TABLE" Then
                            Exit While
                        End If
                        parentItem.EndTagHTML = "</" & parentItem.TagName.ToLower() & ">"
                        parentItem = parentItem.ParentItem
                    End While

                    ' A TD or TH whose parent is not a TR gets a synthesized "<tr>" parent
                    ' carrying the current commented-out state. The exception is a parent that is
                    ' the root.
                    If tagName = "TD" OrElse tagName = "TH" Then
                        If Not parentItem.TagName = "TR" Then
                            If Not parentItem Is _HTML Then
                                parentItem = New NestedHTMLItem(Me, parentItem, "LANRODEX" & NewID().ToString(), "TR", True, "<tr>")
                                parentItem.TagIsCommentedOut = tagIsCommentedOut
                            End If
                        End If

                        ' If the row's own parent is neither a TABLE nor the root, a synthesized
                        ' "<table>" is placed under that grandparent and the row is moved into it.
                        ' The row is first removed from a nested grandparent.
                        If Not (IsNothing(parentItem.ParentItem)) AndAlso Not (parentItem.ParentItem.TagName = "TABLE") Then
                            If Not parentItem.ParentItem Is _HTML Then
                                Dim grandParent As BaseItem = parentItem.ParentItem

                                ' special cases for the parser here. We are here since the new tag 'tag'
                                ' is a <TD/TH/TR/TABLE> tag.
                                If parentItem.ParentItem.IsNested Then
                                    Dim nestedGrandParent As NestedHTMLItem = CType(parentItem.ParentItem, NestedHTMLItem)
                                    nestedGrandParent.RemoveItem(parentItem)
                                End If
                                Dim aTable As BaseItem = New NestedHTMLItem(
                                    Me, grandParent, "LANRODEX" & NewID().ToString(), "TABLE", True, "<table>")
                                aTable.TagIsCommentedOut = tagIsCommentedOut
                                aTable.AddItem(parentItem)
                            End If
                        End If
                    End If

                    ' Table tags become NestedHTMLItem children of the parent, which may be a row
                    ' or table just synthesized above. The ByRef parentItem tells the caller which
                    ' ancestor is now current.
                    newItem = New NestedHTMLItem(Me, parentItem, "LANRODEX" & NewID().ToString(), tagName, tagIsOpen, tagHTML)
                    newItem.TagIsCommentedOut = tagIsCommentedOut

                Else

                    ' End tag of some kind

                    Dim closeTD As Boolean = False
                    Dim closeTH As Boolean = False
                    Dim closeTR As Boolean = False
                    Dim closeTABLE As Boolean = False

                    ' A closing TD or TH acts only when the current parent matches. A closing TR
                    ' closes TD, TH and TR, and a closing TABLE closes everything up to and
                    ' including the nearest TABLE.
                    Select Case tagName
                        Case "TD"
                            closeTD = (parentItem.TagName = "TD")
                        Case "TH"
                            closeTH = (parentItem.TagName = "TH")
                        Case "TR"
                            closeTR = True
                            closeTD = True
                            closeTH = True
                        Case "TABLE"
                            closeTR = True
                            closeTD = True
                            closeTABLE = True
                    End Select


                    ' Close the currrent parent tags
                    While Not IsNothing(parentItem) AndAlso Not parentItem Is _HTML
                        If Not (closeTD OrElse closeTH OrElse closeTR OrElse closeTABLE) Then
                            Exit While
                        End If
                        If parentItem.TagName = "TD" Then
                            closeTD = False
                        ElseIf parentItem.TagName = "TH" Then
                            closeTH = False
                        ElseIf parentItem.TagName = "TR" Then
                            closeTD = False
                            closeTH = False
                            closeTR = False
                        ElseIf parentItem.TagName = "TABLE" Then
                            closeTD = False
                            closeTH = False
                            closeTR = False
                            closeTABLE = False
                        End If
                        If tagName = parentItem.TagName Then
                            parentItem.EndTagHTML = tagHTML
                        End If
                        parentItem = parentItem.ParentItem
                    End While

                    ' End tags of table elements create no item; their only effect is the new
                    ' parentItem.
                    newItem = Nothing

                End If

            Else
                Dim extractTagData As Boolean = False
                ' If this is a simple close tag (i.e. no attributes) and the tag
                ' is one that we want to relocate in the file, then extract the tagData
                If Not tagIsOpen AndAlso TagsToConsolidate.IndexOf(";" & tagName & ";", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
                    extractTagData = True
                End If

                If extractTagData Then
                    newItem = Nothing
                Else ' Not simple close tag to be deleted; 
                    ' Open tags from the list get the canonical mixed-case spelling of their name.
                    ' The Case Else throws, and ParseTag does not catch it, so every name in
                    ' TagsToConsolidate needs a Case here or parsing stops with an exception.
                    If TagsToConsolidate.IndexOf(";" & tagName & ";", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
                        Dim replacementText As String = ""
                        Select Case tagName
                            Case "GEN:FIELDLABEL"
                                replacementText = "GEN:FieldLabel"
                            Case "GEN:FIELDVALUE"
                                replacementText = "GEN:FieldValue"
                            Case "GEN:BUTTON"
                                replacementText = "GEN:Button"
                            Case "GEN:LINKBUTTON"
                                replacementText = "GEN:LinkButton"
                            Case "GEN:IMAGEBUTTON"
                                replacementText = "GEN:ImageButton"
                            Case "GEN:PUSHBUTTON"
                                replacementText = "GEN:PushButton"
                            Case "GEN:RECORD"
                                replacementText = "GEN:Record"
                            Case "GEN:TABLE"
                                replacementText = "GEN:Table"
                            Case "GEN:FIELDSTATISTIC"
                                replacementText = "GEN:FieldStatistic"
                            Case "GEN:FIELDFILTER"
                                replacementText = "GEN:FieldFilter"
                            Case "GEN:SEARCHFILTER"
                                replacementText = "GEN:SearchFilter"
                            Case "GEN:TEMPLATE"
                                replacementText = "GEN:Template"
                            Case "GEN:IMAGE"
                                replacementText = "GEN:Image"
                            Case "GEN:INSERT"
                                replacementText = "GEN:Insert"
                            Case "GEN:HEADER"
                                replacementText = "GEN:Header"
                            Case "GEN:FOOTER"
                                replacementText = "GEN:Footer"
                            Case "GEN:MENU"
                                replacementText = "GEN:Menu"
                            Case "GEN:PAGINGCONTROL"
                                replacementText = "GEN:PagingControl"
                            Case "GEN:PAGINATION"
                                replacementText = "GEN:Pagination"
                            Case "GEN:HTML"
                                replacementText = "GEN:HTML"
                            Case "GEN:TEXT"
                                replacementText = "GEN:Text"
                            Case "GEN:CATEGORYFILTER"
                                replacementText = "GEN:CategoryFilter"
                            Case "GEN:SELECTION"
                                replacementText = "GEN:Selection"
                            Case "GEN:LITERAL"
                                replacementText = "GEN:Literal"
                            Case "GEN:USE"
                                replacementText = "GEN:Use"
                            Case "GEN:LABEL"
                                replacementText = "GEN:Label"
                            Case "GEN:HYPERLINK"
                                replacementText = "GEN:Hyperlink"
                            Case Else
                                Throw New Exception("Missing gen:tag handling")
                        End Select
                        ' Replace the html in tagHTML with the correct tag 
                        If replacementText <> "" Then
                            If tagIsOpen Then
                                ' The swap replaces exactly as many leading characters as "<" plus
                                ' the name and keeps the rest. `<GEN:FIELDVALUE Name="X"/>`
                                ' becomes `<GEN:FieldValue Name="X"/>`. This relies on the name
                                ' starting right after the "<".
                                tagHTML = "<" & replacementText & tagHTML.Substring(("<" & replacementText).Length)
                            Else
                                tagHTML = "</" & replacementText & tagHTML.Substring(("</" & replacementText).Length)
                            End If
                        End If
                    End If

                    ' Apart from the four table tags, every tag that is kept becomes a flat
                    ' HTMLItem holding its full text, including comments, server blocks and gen
                    ' tags.
                    newItem = New HTMLItem(Me, parentItem, "LANRODEX" & NewID().ToString(), tagName, tagIsOpen, tagHTML)
                    newItem.TagIsCommentedOut = tagIsCommentedOut
                End If

            End If


            ' The flag is stamped before the toggle below. An opening GEN:COMMENT or GEN:C item
            ' therefore carries the state in force before it, and items up to the matching close
            ' carry True.
            If Not IsNothing(newItem) Then
                newItem.TagIsCommentedOut = tagIsCommentedOut
            End If
            ' The toggle does not count nesting, so any closing GEN:COMMENT or GEN:C sets the
            ' state back to False.
            Select Case tagName
                Case "GEN:COMMENT", "GEN:C"
                    If tagIsOpen Then
                        tagIsCommentedOut = True
                    Else
                        tagIsCommentedOut = False
                    End If
            End Select
            ' Parsing resumes right after the tag. In the quote-repaired case, that is just after
            ' the remembered ">".
            _bufferPosition = endOfTag + 1

            Return True
        End Function

        Friend Sub RenumberIDs()


        End Sub
#End Region

#Region " Find, select, and fix html table row, cell, and text areas "

        ''' <summary>
        ''' Resolves MARKER items in up to three passes. Each pass collects the markers currently in
        ''' _lookupTable into a separate list, so FixUpCell and Delete run outside the enumeration
        ''' of the table. The method stops early when a pass finds no markers or when the table is
        ''' Nothing.
        ''' </summary>
        Private Sub FixupAllMarkers()
            Dim cell As BaseItem
            Dim de As DictionaryEntry = Nothing
            cell = Nothing

            Dim pass As Integer = 0

            ' Might take a couple of passes to converge if markers nested within markers, e.g.
            ' The first pass removes everything except the first of a group.
            If IsNothing(_lookupTable) Then
                Exit Sub
            End If

            ' Markers still present after the third pass stay in the tree.
            For pass = 1 To 3
                Dim markerArray As ArrayList
                markerArray = New ArrayList(100)
                If IsNothing(markerArray) Then
                    Exit Sub
                End If

                For Each de In _lookupTable
                    If Not IsNothing(de) AndAlso Not IsNothing(de.Value) Then
                        cell = CType(de.Value, BaseItem)
                        If Not IsNothing(cell) AndAlso cell.TagName = "MARKER" Then
                            markerArray.Add(cell)
                        End If
                    End If
                Next
                ' No markers were found in the table, so later passes would find none either and
                ' the loop ends.
                If IsNothing(markerArray) OrElse markerArray.Count = 0 Then
                    Exit For
                End If
                ' We only make multiple passes when nested markers exist. We fixup the
                ' the first (leftmost) instance of the set and delete all of the rest.
                ' We then delete the first instance.

                For Each cell In markerArray

                    ' Each marker is passed to its own FixUpCell before being deleted.
                    If Not IsNothing(cell) Then
                        cell.FixUpCell(cell)
                        ' The delete will remove other nested markers, so after the second loop, it's alright to check
                        cell.Delete()
                    End If
                Next
            Next

        End Sub


#End Region

    End Class

End Namespace
