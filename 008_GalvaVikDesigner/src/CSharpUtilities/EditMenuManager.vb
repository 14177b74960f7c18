' Routes the commands of an Edit menu to whichever control holds the keyboard focus, looking it up
' through Win32API each time the menu opens or an item is clicked. Edit_Popup and Menu_Click have
' event-handler signatures for the menu's popup and the items' clicks. Both turn an item's text
' into a command key and branch first on ISupportsEdit, then on TextBoxBase, so a focused control
' that is neither gets every item disabled and no action. One FindReplaceForm is kept per manager
' and reused until it is disposed, so Find Next can repeat the last search text.
Imports System.Windows.Forms

Namespace Global.GalvaVik.CSharpUtilities.MenuManagers

    ''' <summary>
    ''' Runs an Edit menu for the control that has the focus. A control that implements ISupportsEdit
    ''' is asked what it can do and does it; a text box cuts, copies, pastes, deletes, selects and
    ''' undoes itself (one with a Document, the syntax editor, undoes through the document's
    ''' UndoRedo) and finds, replaces and goes to a line through a small find form. The items are
    ''' told apart by their text: Undo, Redo, Cut, Copy, Paste, Delete, Select All, Find..., Find
    ''' Next, Replace..., Go To...
    ''' </summary>
    Public Class EditMenuManager
        Private ReadOnly _editMenu As MenuItem
        Private ReadOnly _form As Form
        ''' <summary>
        ''' Made at the first Find or Replace and made again once the user has closed it; its search
        ''' text stays between showings so Find Next can repeat it.
        ''' </summary>
        Private _findForm As FindReplaceForm

        Public Sub New(ByVal editMenu As MenuItem, ByVal form As Form)
            _editMenu = editMenu
            _form = form
        End Sub

        Private Shared Function CommandOf(ByVal item As MenuItem) As String
            ' Normalises the caption to a command key, e.g. "&Find..." becomes "find" and "Select
            ' &All" becomes "select all"; text that matches no Select Case key below does nothing.
            Return item.Text.Replace("&", "").Replace("...", "").Trim().ToLowerInvariant()
        End Function

        Private Shared Function FocusedControl() As Control
            ' With no active form GetFocus gives IntPtr.Zero, which GetFrameworkControl turns into
            ' Nothing, so both handlers then take neither branch.
            Return Win32API.GetFrameworkControl(Win32API.GetFocus())
        End Function

        ''' <summary>The document's UndoRedo of a control that has a Document, or Nothing.</summary>
        Private Shared Function DocumentUndoRedo(ByVal ctl As Control) As Object
            ' Late-bound: any control with a public Document property is taken to have
            ' Document.UndoRedo, which is resolved at run time.
            If ctl Is Nothing OrElse ctl.GetType().GetProperty("Document") Is Nothing Then Return Nothing
            Return CObj(ctl).Document.UndoRedo
        End Function

        ''' <summary>Enables each item for what the focused control can do now.</summary>
        Public Sub Edit_Popup(ByVal sender As Object, ByVal e As EventArgs)
            Dim ctl As Control = FocusedControl()
            Dim edit As ISupportsEdit = TryCast(ctl, ISupportsEdit)
            Dim box As TextBoxBase = TryCast(ctl, TextBoxBase)
            Dim undoRedo As Object = DocumentUndoRedo(ctl)
            For Each item As MenuItem In _editMenu.MenuItems
                ' Separators keep their enabled state.
                If item.Text = "-" Then Continue For
                ' Whatever no case below matches stays disabled, so Find, Replace and Go To are
                ' never enabled for an ISupportsEdit control.
                Dim enabled As Boolean = False
                If edit IsNot Nothing Then
                    Select Case CommandOf(item)
                        Case "undo" : enabled = edit.CanUndo
                        Case "redo" : enabled = edit.CanRedo
                        Case "cut" : enabled = edit.CanCut
                        Case "copy" : enabled = edit.CanCopy
                        Case "paste" : enabled = edit.CanPaste
                        Case "delete" : enabled = edit.CanDelete
                        Case "select all" : enabled = edit.CanSelectAll
                    End Select
                ElseIf box IsNot Nothing Then
                    Select Case CommandOf(item)
                        ' With a document, undo state comes from its UndoRedo rather than the
                        ' box's own buffer; redo is offered only through UndoRedo, since
                        ' TextBoxBase has no redo.
                        Case "undo" : enabled = If(undoRedo Is Nothing, box.CanUndo, CBool(undoRedo.CanUndo))
                        Case "redo" : enabled = undoRedo IsNot Nothing AndAlso CBool(undoRedo.CanRedo)
                        Case "cut", "delete" : enabled = Not box.ReadOnly AndAlso box.SelectionLength > 0
                        Case "copy" : enabled = box.SelectionLength > 0
                        Case "paste" : enabled = Not box.ReadOnly AndAlso Clipboard.ContainsText()
                        ' Find Next needs a find form made earlier with some search text, so it
                        ' stays disabled before the first Find.
                        Case "find next" : enabled = _findForm IsNot Nothing AndAlso _findForm.FindText <> ""
                        Case "replace" : enabled = Not box.ReadOnly
                        ' Select All, Find, Go To and any item with unmatched text are enabled
                        ' whenever a text box has the focus.
                        Case Else : enabled = True
                    End Select
                End If
                item.Enabled = enabled
            Next
        End Sub

        ''' <summary>Does the clicked item's command on the focused control.</summary>
        Public Sub Menu_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim item As MenuItem = TryCast(sender, MenuItem)
            If item Is Nothing Then Return
            Dim ctl As Control = FocusedControl()
            Dim edit As ISupportsEdit = TryCast(ctl, ISupportsEdit)
            Dim box As TextBoxBase = TryCast(ctl, TextBoxBase)
            If edit IsNot Nothing Then
                Select Case CommandOf(item)
                    Case "undo" : edit.Undo()
                    Case "redo" : edit.Redo()
                    Case "cut" : edit.Cut()
                    Case "copy" : edit.Copy()
                    Case "paste" : edit.Paste()
                    Case "delete" : edit.Delete()
                End Select
            ElseIf box IsNot Nothing Then
                ' Looked up again at click time, since the focused control may differ from the one
                ' seen when the menu opened.
                Dim undoRedo As Object = DocumentUndoRedo(ctl)
                Select Case CommandOf(item)
                    Case "undo" : If undoRedo Is Nothing Then box.Undo() Else undoRedo.Undo()
                    Case "redo" : If undoRedo IsNot Nothing Then undoRedo.Redo()
                    Case "cut" : box.Cut()
                    Case "copy" : box.Copy()
                    Case "paste" : box.Paste()
                    ' Delete replaces the selection with an empty string; with nothing selected
                    ' the text is unchanged.
                    Case "delete" : box.SelectedText = ""
                    Case "select all" : box.SelectAll()
                    ' Find and Replace open the same form, retargeted to the box that has the
                    ' focus now.
                    Case "find", "replace" : ShowFindForm(box)
                    ' Repeats the form's last search text without showing the form.
                    Case "find next" : If _findForm IsNot Nothing Then _findForm.FindNext(box)
                    Case "go to" : GoToLine(box)
                End Select
            End If
        End Sub

        Private Sub ShowFindForm(ByVal box As TextBoxBase)
            ' Closing a modeless form disposes it, so a new one is made instead of showing a
            ' disposed instance.
            If _findForm Is Nothing OrElse _findForm.IsDisposed Then _findForm = New FindReplaceForm()
            _findForm.Target = box
            ' Owned by the main form so it stays above it; a form already visible is only brought
            ' forward.
            If Not _findForm.Visible Then _findForm.Show(_form)
            _findForm.Activate()
        End Sub

        Private Shared Sub GoToLine(ByVal box As TextBoxBase)
            Dim answer As String = Microsoft.VisualBasic.Interaction.InputBox("Line number:", "Go To Line", "1")
            Dim line As Integer
            ' Cancelling the input box gives an empty string, which fails TryParse, so nothing
            ' happens; zero and negative numbers are ignored as well.
            If Not Integer.TryParse(answer, line) OrElse line < 1 Then Return
            Dim offset As Integer = box.GetFirstCharIndexFromLine(line - 1)
            If offset < 0 Then offset = box.TextLength
            box.Select(offset, 0)
            box.ScrollToCaret()
        End Sub

        ''' <summary>
        ''' Lets the owner release the find form; a later Find makes a new one.
        ''' </summary>
        Public Sub DisposeFindReplaceForm()
            If _findForm IsNot Nothing Then
                _findForm.Dispose()
                _findForm = Nothing
            End If
        End Sub
    End Class

    ''' <summary>Finds and replaces text in a text box, without regard to case.</summary>
    Friend Class FindReplaceForm
        Inherits Form

        Private ReadOnly _find As New TextBox()
        Private ReadOnly _replace As New TextBox()
        ''' <summary>
        ''' The box that Find Next and the Replace buttons act on, set by ShowFindForm on every Find
        ''' or Replace; while it is Nothing the buttons do nothing.
        ''' </summary>
        Public Target As TextBoxBase

        Public Sub New()
            Text = "Find and Replace"
            FormBorderStyle = FormBorderStyle.FixedToolWindow
            ClientSize = New System.Drawing.Size(360, 100)
            Dim findLabel As New Label() With {.Text = "Find what:", .Location = New System.Drawing.Point(8, 12), .AutoSize = True}
            Dim replaceLabel As New Label() With {.Text = "Replace with:", .Location = New System.Drawing.Point(8, 42), .AutoSize = True}
            _find.SetBounds(96, 8, 160, 20)
            _replace.SetBounds(96, 38, 160, 20)
            Dim findNext As New Button() With {.Text = "Find Next"}
            Dim replaceOne As New Button() With {.Text = "Replace"}
            Dim replaceAll As New Button() With {.Text = "Replace All"}
            findNext.SetBounds(264, 6, 88, 24)
            replaceOne.SetBounds(264, 36, 88, 24)
            replaceAll.SetBounds(264, 66, 88, 24)
            ' The lambdas read Target when clicked, not when wired, so retargeting needs no
            ' rewiring.
            AddHandler findNext.Click, Sub() Me.FindNext(Target)
            AddHandler replaceOne.Click, Sub() Me.ReplaceNext(Target)
            AddHandler replaceAll.Click, Sub() Me.ReplaceAll(Target)
            Controls.AddRange(New Control() {findLabel, replaceLabel, _find, _replace, findNext, replaceOne, replaceAll})
            AcceptButton = findNext
        End Sub

        Public ReadOnly Property FindText() As String
            Get
                Return _find.Text
            End Get
        End Property

        ''' <summary>Selects the next match after the selection, going round to the start; False when there is none.</summary>
        Public Function FindNext(ByVal box As TextBoxBase) As Boolean
            If box Is Nothing OrElse _find.Text = "" Then Return False
            ' The search starts just past the selection, so a match already selected is skipped:
            ' with "ab" selected at index 3, it resumes at 5.
            Dim at As Integer = box.Text.IndexOf(_find.Text, box.SelectionStart + box.SelectionLength, StringComparison.OrdinalIgnoreCase)
            ' No match after the selection: wrap and search from the start, which finds the
            ' selected match again when it is the only one.
            If at < 0 Then at = box.Text.IndexOf(_find.Text, StringComparison.OrdinalIgnoreCase)
            If at < 0 Then Return False
            box.Select(at, _find.Text.Length)
            box.ScrollToCaret()
            Return True
        End Function

        Private Sub ReplaceNext(ByVal box As TextBoxBase)
            If box Is Nothing OrElse box.ReadOnly Then Return
            ' Only a selection that already equals the search text (ignoring case) is replaced, so
            ' the first click just finds a match and the next one replaces it and moves on.
            If String.Compare(box.SelectedText, _find.Text, True) = 0 AndAlso _find.Text <> "" Then box.SelectedText = _replace.Text
            FindNext(box)
        End Sub

        Private Sub ReplaceAll(ByVal box As TextBoxBase)
            If box Is Nothing OrElse box.ReadOnly OrElse _find.Text = "" Then Return
            ' The whole text is replaced through the selection rather than by assigning Text.
            box.SelectAll()
            ' The search text is escaped so it matches literally, and each $ in the replacement is
            ' doubled so it is not read as a group reference, e.g. "$1" is inserted as "$1".
            box.SelectedText = System.Text.RegularExpressions.Regex.Replace(box.Text, System.Text.RegularExpressions.Regex.Escape(_find.Text), _replace.Text.Replace("$", "$$"), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        End Sub
    End Class

End Namespace
