Imports System.IO
Imports System.Text.RegularExpressions
Imports GalvaVik.Designer

Namespace DesignerUI.PageBuilder

    ''' <summary>
    ''' The editor's state fields and the members its other parts call: panel numbering, the full
    ''' (slow) render, focus, and the names and tips it uses.
    ''' </summary>
    Partial Friend Class HTMLEditor
        Implements HTMLUpdator

#Region " Constants "
        ' The non-breaking space character the editor puts in empty cells; counted as white space.
        Friend Const SpecialNBSP As String = ChrW(160)
        ' The line break the editor puts between two controls of a record; only this exact markup
        ' is taken out again.
        Friend Const SpecialBRTag As String = "<br />"
        ' A date range is a pair of filters named FromX and ToX (see PanelBinder.IsValidDateFilterName).
        Friend Const PrefixFromDateFilter As String = "From"
        Friend Const PrefixToDateFilter As String = "To"
        ' The CheckSum of a template the user has customized; a computed checksum always holds a dash.
        Private Const CustomizedChecksum As String = "Customized"

        ' The id="..." of a tag, as the page's name dictionary collects it.
        Private Shared ReadOnly RXidname As New Regex("\sid\s*=\s*[""']?(?<idname>[^""'\s>]+)", RegexOptions.IgnoreCase)

        Private Const MoveHelpTip As String = "Tip: Use the arrow keys to move from cell to cell."
        Private Const DragAndDropHelpTip As String = "Tip: You can also drag a selected cell and drop it where it should go."
        Private Const UndoHelpTip As String = "Tip: Press Ctrl+Z to undo the last change."
        Private Const CtrlClickHelpTip As String = "Tip: Ctrl+Click adds a cell to the selection or removes it."
        Private Const ShiftClickHelpTip As String = "Tip: Shift+Click selects all cells between the last selected cell and this one."
        Private Const RightClickHelpTip As String = "Tip: Right-click the selection for the commands that apply to it."
        Private Const DragAndDrop2HelpTip As String = "Tip: Release the mouse button over the cell where the selection should go."
#End Region

#Region " Fields "
        Private Shared showHtmlGlobal As Boolean

        Private _pageinfo As Designer.PageBuilder.PageInfo
        Private _gettingPageInfo As Boolean
        Private _forcePageInfoRebuild As Boolean
        Private _finishProcessingInProgress As Boolean

        Private _bufferPosition As Integer
        Private _maxID As Long
        Private _columnIndex As Integer
        Private _lastChanged As DateTime

        Private _sourceCode As String = ""
        Private _controlsCode As String = ""
        Private _aspxFile As String = ""

        Private _isTemplate As Boolean
        Private _isEditable As Boolean
        Private _isSelectable As Boolean
        Private _isVertical As Boolean
        Private _showHTML As Boolean
        Private _skipAppendingHTML As Boolean
        Private _doNotInsertMarkers As Boolean
        Private _editorShouldNotTakeFocus As Boolean
        ' Set by the page builder panel whenever the text of its HTML snippet editor changes.
        Friend UnsavedSnippetChanges As Boolean

        Private _renderInProgress As Boolean
        Private _renderDone As Boolean
        Private _doSlowRender As Boolean
        Private _autoDelete As DeleteEmptyStatus = DeleteEmptyStatus.DoNotDelete

        Private _mouseDown As Boolean
        Private _dragAndDropInProgress As Boolean
        Private _dragAndDropDone As Boolean
        Private _moveJustDone As Boolean
        Private _cursorJustDone As Boolean
        Private _cellSelectionCount As Integer
        Private _currentCursor As Cursor

        ' The state BeginEdit keeps so that EndEdit can tell whether the edit changed anything.
        Private _tempUndoLayout As String
        Private _tempUndoSelection As String
        Private _tempCollapsedGroups As String
        Private _tempUndoCBF As String
        Private _tempUndoSourceCode As String
        Private _tempUndoControlsCode As String
        Private _tempUndoAspxFile As String
        Private _tempScrollLeft As String
        Private _tempScrollTop As String

        ' Each status-bar tip is on until the user has no more need of it.
        Private _showCursorHelpTip As Boolean = True
        Private _showDragAndDropHelpTip As Boolean = True
        Private _showUndoHelpTip As Boolean = True
        Private _showCtrlClickHelpTip As Boolean = True
        Private _showShiftClickHelpTip As Boolean = True
        Private _showRightClickHelpTip As Boolean = True
#End Region

#Region " Properties "
        Friend Property DoNotInsertMarkers() As Boolean
            Get
                Return _doNotInsertMarkers
            End Get
            Set(ByVal value As Boolean)
                _doNotInsertMarkers = value
            End Set
        End Property

        ''' <summary>
        ''' A layout that cannot be edited is shown as a preview, without the editing borders.
        ''' </summary>
        Friend ReadOnly Property PreviewMode() As Boolean
            Get
                Return Not _isEditable
            End Get
        End Property

        ''' <summary>
        ''' Whether rows and columns an edit has left empty may go. With prompting, the user is
        ''' asked once and the answer holds for the rest of the edit.
        ''' </summary>
        Friend ReadOnly Property OkayToDeleteEmptyStuff() As Boolean
            Get
                If _autoDelete = DeleteEmptyStatus.DeleteWithPrompting Then
                    If MessageBox.Show("Delete the rows and columns this change has left empty?", "Delete Empty Cells", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        _autoDelete = DeleteEmptyStatus.Delete
                    Else
                        _autoDelete = DeleteEmptyStatus.DoNotDelete
                    End If
                End If
                Return _autoDelete = DeleteEmptyStatus.Delete
            End Get
        End Property
#End Region

#Region " Panel numbers "
        ' Panels are numbered from 1 in the order their start tags come, counted as in
        ' GetParentPanelIndex and GetPanelTagIDRange.
        Private Shared Function IsCountedPanel(ByVal item As BaseItem) As Boolean
            Return item.IsAPanel AndAlso Not item.IsGroupAHiddenSpecialOne
        End Function

        ' A panel tag closes its level when it is an end tag, or when it is a GEN:MENU, which
        ' opens and closes in one tag.
        Private Shared Function ClosesPanel(ByVal item As BaseItem) As Boolean
            Return Not item.IsStartTag OrElse item.TagName = "GEN:MENU"
        End Function

        ''' <summary>
        ''' The number of the innermost panel holding item (the panel itself for its own tags),
        ''' 0 for an item outside every panel, -1 for an item not in the page.
        ''' </summary>
        Private Function GetPanelIndex(ByVal item As BaseItem) As Integer
            Dim openPanels As New Stack(Of Integer)
            Dim panelIndex As Integer = 0
            For Each theItem As BaseItem In LookupList()
                If IsCountedPanel(theItem) Then
                    If theItem.IsStartTag Then
                        panelIndex += 1
                        openPanels.Push(panelIndex)
                    End If
                    If theItem Is item Then Return openPanels.Peek()
                    If ClosesPanel(theItem) Then openPanels.Pop()
                ElseIf theItem Is item Then
                    If openPanels.Count = 0 Then Return 0
                    Return openPanels.Peek()
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' How deep the given panel sits: 1 for a panel on the page itself, 0 when there is no
        ''' such panel.
        ''' </summary>
        Private Function GetPanelNestingLevel(ByVal goalPanelIndex As Integer) As Integer
            Dim panelIndex As Integer = 0
            Dim tableLevel As Integer = 0
            For Each theItem As BaseItem In LookupList()
                If IsCountedPanel(theItem) Then
                    If theItem.IsStartTag Then
                        tableLevel += 1
                        panelIndex += 1
                        If panelIndex = goalPanelIndex Then Return tableLevel
                    End If
                    If ClosesPanel(theItem) Then tableLevel -= 1
                End If
            Next
            Return 0
        End Function

        Private Function GetNumberOfPanels() As Integer
            Dim count As Integer = 0
            For Each theItem As BaseItem In LookupList()
                If IsCountedPanel(theItem) AndAlso theItem.IsStartTag Then count += 1
            Next
            Return count
        End Function
#End Region

#Region " Render, focus "
        ''' <summary>
        ''' Shows the whole page again in the browser instead of updating the changed items one by
        ''' one; Render then leaves it at that.
        ''' </summary>
        Friend Sub ForceSlowRender()
            _doSlowRender = True
            If IsNothing(_browser) OrElse IsNothing(_HTML) Then Return
            Dim builder As New System.Text.StringBuilder(DefaultLayoutBuilderSize)
            _HTML.AppendPreviewHTML(builder)
            _browser.UpdateContent(builder)
        End Sub

        Private Sub MarkEntirePageDirty()
            For Each theItem As BaseItem In LookupList()
                theItem.IsDirty = True
            Next
        End Sub

        ''' <summary>
        ''' Gives the focus back to the layout in the browser, unless the editor is told not to take it.
        ''' </summary>
        Friend Sub RestoreFocus()
            If _editorShouldNotTakeFocus OrElse IsNothing(_browser) Then Return
            _browser.Focus()
        End Sub

        ''' <summary>
        ''' The code-behind of the page or user control built from the layout file: Orders.html
        ''' gives Orders.aspx.vb when that exists, else Orders.ascx.vb (.cs for C#).
        ''' </summary>
        Friend Function GetFilePathToSourceCode(ByVal layoutPath As String) As String
            Dim basePath As String = layoutPath
            If layoutPath.LastIndexOf("."c) > layoutPath.LastIndexOf("\"c) Then
                basePath = layoutPath.Substring(0, layoutPath.LastIndexOf("."c))
            End If
            Dim extension As String = "." & CommonUtils.GetCodeFileExtension(ApplicationFunctions.GetApplicationCodeLanguage())
            If File.Exists(basePath & ".aspx" & extension) Then
                Return basePath & ".aspx" & extension
            End If
            Return basePath & ".ascx" & extension
        End Function
#End Region

    End Class

End Namespace
