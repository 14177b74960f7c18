Imports System.Windows.Forms

Namespace DesignerUI.DataGrid

    ''' <summary>
    ''' A combobox implementation that can be used inside a DataGridView.
    ''' </summary>
    Friend Class DataGridComboBox
        Inherits ComboBox

        Friend Sub New()
            MyBase.New()
        End Sub

        '----------------------------------------------------------------------------------------------------
        ' Item needs to be converted from object used in ItemSource to object that drives the underlying 
        ' data values.  Using ValueMember to drive underlying.  The object in ItemSource should have a
        ' property that matches ValueMember (that is bound to the field in the column style).
        ' 
        Private Function GetItemValue(ByVal item As Object) As Object
            item = FilterItemOnProperty(item, ValueMember)
            Return item
        End Function

        '----------------------------------------------------------------------------------------------------
        ' After leaving a selection by keyboard, Text remains unassigned while Selectedxxx are ok.
        ' Whilst after leaving selection by mouse both Text and Selectedxxx are assidged ok.
        ' 
        ' Get the ValueMember value of the item
        ' 
        Private Function [GetCurrentValue]() As Object
            ' A DropDownList cannot hold typed text, so SelectedValue is the only source; it is
            ' Nothing when no item is selected.
            If DropDownStyle = ComboBoxStyle.DropDownList Then
                Return SelectedValue
            End If
            If SelectedIndex >= 0 Then
                ' Since Selected Index >= 0, so SelectedValue >=0 too, and we cannot check for Nothing.
                Return SelectedValue
            End If
            ' After a keyboard selection Text may be the only thing set; an exact text match maps
            ' back to that item's ValueMember value instead of returning the string.
            Dim index As Integer = FindStringExact(Text)
            If index >= 0 Then ' There is selectable item having this text.
                Dim item As Object = Items(index)
                Return GetItemValue(item)
            Else : Return Text 'The text typed in by the user is not in the list.
            End If
        End Function

        Private Sub SetCurrentValue(ByVal value As Object)
            ' Assigning SelectedValue selects a matching item if one exists; the branches below
            ' handle the case where none matches.
            Me.SelectedValue = value
            If DropDownStyle = ComboBoxStyle.DropDownList Then
                ' A DropDownList cannot show a value that is not in the list, so it falls back to
                ' the first item; an empty list leaves nothing selected.
                If SelectedIndex < 0 AndAlso Items.Count > 0 Then
                    ' means that failed to find an object in the combo list that has a valuemember
                    ' so just set the first one in the list.
                    SelectedIndex = 0
                End If
            Else
                ' Re-reading CurrentValue after the assignment above tells whether a matching item
                ' was found.
                If Not Object.Equals(CurrentValue, value) Then
                    ' Default case/current cell value is not in the list; put it in the text.
                    If IsNothing(value) Then
                        ' Nothing and DBNull both display as empty text; calling ToString on
                        ' Nothing would throw.
                        value = ""
                    End If
                    If DBNull.Value.Equals(value) Then
                        value = ""
                    End If
                    ' With no selection, GetCurrentValue reads the value back from Text rather
                    ' than from SelectedValue.
                    SelectedIndex = -1 'Text remains unassigned while Selectedxxx are ok. 
                    Text = value.ToString
                End If
            End If
        End Sub

        Friend Property [CurrentValue]() As Object
            Get
                Return GetCurrentValue()
            End Get
            Set(ByVal value As Object)
                ' Equal values are skipped so the selection and text are not rewritten needlessly.
                If Not Object.Equals(value, CurrentValue) Then
                    SetCurrentValue(value)
                End If
            End Set
        End Property

        Private ReadOnly Property GridENS() As IDataGridColumnStyleEditingNotificationService
            Get
                ' SetColumnStyle must be called before any key, click or clipboard message
                ' arrives, since every edit notification goes through this property.
                Return _DataGridComboBoxColumnStyle.GridENS
            End Get
        End Property

        Private _DataGridComboBoxColumnStyle As DataGridComboBoxColumnStyle
        Friend Sub SetColumnStyle(ByVal style As DataGridComboBoxColumnStyle)
            _DataGridComboBoxColumnStyle = style
        End Sub

        ''' <summary>
        ''' Signifies whether the combobox is in edit or navigate mode, similarly to the DataGridView.
        ''' </summary>
        ''' <remarks>This is a field that cannot overload a property in the base class.</remarks>
        Friend isInEditOrNavigateMode As Boolean = True

        '----------------------------------------------------------------------------------------------------
        ' Update interna state.
        '
        Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
            ' Note that e.KeyChar is set to ' ' for the Shift+Space combination.
            MyBase.OnKeyPress(e)
            ' Discard actions that start edit, since we handled this in ProcessKeyMessage.
            If (e.KeyChar = Microsoft.VisualBasic.ChrW(32) AndAlso (Keys.Shift And Control.ModifierKeys) = Keys.Shift) _
                OrElse (e.KeyChar = Microsoft.VisualBasic.ChrW(32) AndAlso _
                        ((Keys.Control And Control.ModifierKeys) = Keys.Control)) Then
                ' Shift+Space and Ctrl+Space leave the mode unchanged and do not notify the grid.
                Return
            End If
            isInEditOrNavigateMode = False
            GridENS.ColumnStartedEditing(Me)
        End Sub

        '----------------------------------------------------------------------------------------------------
        ' Decides whether a key is handled by the grid (navigation) or by the combobox (editing).
        '
        Protected Overrides Function ProcessKeyMessage(ByRef m As System.Windows.Forms.Message) As Boolean
            ' The modifier state is read at processing time and ORed into the key code, so, for
            ' example, Enter with Ctrl held compares equal to Keys.Enter Or Keys.Control.
            Dim keyCode As Keys = m.WParam.ToInt32()
            Dim keyData As Keys = (keyCode Or Control.ModifierKeys)
            ' A)
            ' If not a key that starts edit then do underlying processing..
            If keyData = Keys.Enter OrElse keyData = Keys.Escape OrElse _
              keyData = (Keys.Enter Or Keys.Control) Then ' Ctrl+Enter. 
                ' Enter, Escape and Ctrl+Enter are routed to the parent for commit or cancel;
                ' their WM_CHAR is consumed here.
                If m.Msg = &H102 Then ' WM_CHAR
                    Return True ' avoid Beep
                End If
                Return ProcessKeyPreview(m)
            ElseIf m.Msg = &H102 Then ' WM_CHAR
                ' Ctrl+Enter arrives as a line feed character.
                If keyCode = Keys.LineFeed Then 'Ctrl+Enter
                    Return True ' avoid Beep
                End If
                Return ProcessKeyEventArgs(m)
            End If

            ' From here on only non-WM_CHAR messages are handled.
            Dim key As Keys = (keyCode And Keys.KeyCode)
            Select Case key
                Case Keys.Left ' B)
                    ' If Cursor has reached left most position then do
                    ' underlying processing (which will move to previous cell).
                    If (SelectionStart + SelectionLength) = 0 OrElse _
                        (isInEditOrNavigateMode AndAlso SelectionLength = Text.Length) Then
                        Return ProcessKeyPreview(m)
                    End If
                    Return ProcessKeyEventArgs(m)
                Case Keys.Right ' C)
                    ' If Cursor has reached right most position then do
                    ' underlying processing (which will move to next cell).
                    If (SelectionStart + SelectionLength) = Text.Length Then
                        Return ProcessKeyPreview(m)
                    End If
                    Return ProcessKeyEventArgs(m)
                Case Keys.Down
                    ' If there is no further line below the cursor then do
                    ' underlying processing (which will move to the next row).
                    Dim position As Integer = SelectionStart + SelectionLength
                    ' With Text "ab" and the caret at 2, no line break follows, so the grid moves
                    ' to the next row.
                    If Text.IndexOf(vbCrLf, position) = -1 Then
                        Return ProcessKeyPreview(m)
                    End If
                    Return ProcessKeyEventArgs(m)
                Case Keys.Up
                    ' If the cursor is on the first line then do
                    ' underlying processing (which will move to the previous row).
                    If Text.IndexOf(vbCrLf) < 0 OrElse (SelectionStart + SelectionLength) < Text.IndexOf(vbCrLf) Then
                        Return ProcessKeyPreview(m)
                    End If
                    Return ProcessKeyEventArgs(m)
                Case Keys.Home, Keys.End ' D)
                    ' If Cursor has reached left most or right most position then do
                    ' underlying processing (which will move to first or last cell of the row).
                    If Me.SelectionLength = Text.Length Then
                        Return ProcessKeyPreview(m)
                    End If
                    Return ProcessKeyEventArgs(m)
                Case Keys.Space
                    ' Toggle the combo checkbox.
                    If isInEditOrNavigateMode AndAlso (Keys.Shift And Control.ModifierKeys) = Keys.Shift Then
                        If m.Msg = &H102 Then ' WM_CHAR
                            Return True ' avoid Beep
                        End If
                        Return ProcessKeyPreview(m)
                    End If
                    Return ProcessKeyEventArgs(m)
                Case Keys.A
                    ' In navigate mode, Ctrl+A belongs to the grid.
                    If isInEditOrNavigateMode AndAlso (Keys.Control And Control.ModifierKeys) = Keys.Control Then
                        If m.Msg = &H102 Then ' WM_CHAR
                            Return True ' avoid Beep
                        End If
                        Return ProcessKeyPreview(m)
                    End If
                    Return ProcessKeyEventArgs(m)
                Case Keys.Add, Keys.Subtract
                    ' Add and Subtract belong to the grid only in navigate mode.
                    If isInEditOrNavigateMode Then
                        Return ProcessKeyPreview(m)
                    End If
                    Return ProcessKeyEventArgs(m)
                Case Keys.F2
                    ' Enter edit mode and put the cursor at the end of the text.
                    isInEditOrNavigateMode = False
                    SelectionStart = Text.Length
                    Return True
                Case Keys.Tab
                    ' Ctrl+Tab goes to the grid; plain Tab goes to the combobox.
                    If (Keys.Control And Control.ModifierKeys) = Keys.Control Then
                        Return ProcessKeyPreview(m)
                    End If
                    Return ProcessKeyEventArgs(m)
                Case Keys.Delete
                    ' DELETE will empty whatever is is the combobo, so
                    ' editing is often desired. The delete key is processed via default
                    ' action (WM_KeyDown).
                    If isInEditOrNavigateMode Then
                        ' Continue below and enter edit mode.
                    Else
                        Return ProcessKeyEventArgs(m)
                    End If
                ' Case order matters: A and F2 are matched earlier, so this covers only the
                ' remaining keys above Delete.
                Case Is > Keys.Delete
                    Return ProcessKeyEventArgs(m)
            End Select
            ' Enter edit mode and delegate editing to the underlying edit control.
            If ProcessKeyPreview(m) Then Return True
            isInEditOrNavigateMode = False
            GridENS.ColumnStartedEditing(Me)
            Return ProcessKeyEventArgs(m)
        End Function

        '----------------------------------------------------------------------------------------------------
        ' Process a Win32 Message
        ' 
        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            ' Ensure entry in edit mode when text is cut, pasted or cleared.
            ' WM_CUT == 768, WM_PASTE == 770, WM_CLEAR == 771
            If m.Msg = &H302 OrElse _
                m.Msg = &H300 OrElse _
                m.Msg = &H303 Then
                isInEditOrNavigateMode = False
                GridENS.ColumnStartedEditing(Me)
            End If

            MyBase.WndProc(m)
        End Sub

        '----------------------------------------------------------------------------------------------------
        ' Ensure the combo enters edit mode on Click (mouse down and up).
        '
        Private Sub DataGridComboBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Click
            ' The grid counts on a control with the focus in order to turn edit mode on;
            ' this is not the case for a combobox, so Click simulates it.
            Dim dropdown As Boolean = Me.DroppedDown
            isInEditOrNavigateMode = False
            GridENS.ColumnStartedEditing(Me)
            Me.DroppedDown = dropdown
        End Sub

    End Class
End Namespace
