Imports System.Windows.Forms


Namespace DesignerUI.DataGrid
'-------------------------- DataGridColumnStyle ----------------------------
Friend Class DataGridComboBoxColumnStyle
    Inherits DataGridColumnStyle


    Private xMargin As Integer = 2 ' Margin at left, in pixels.
    Private yMargin As Integer = 1 ' Margin at top, in pixels.

    ''' <summary>
    ''' A single hidden ComboBox per column style, reused for whichever cell is being edited and
    ''' hosted in the grid's Controls.
    ''' </summary>
    Private Combo As DataGridComboBox = New DataGridComboBox
    Private _DisplayMember, _ValueMember As String
    Private OldVal As String = String.Empty

    ''' <summary>
    ''' Resolves the column indexes to names through ToString. Only this overload sets
    ''' _DisplayMember and _ValueMember; the string overload leaves them Nothing.
    ''' </summary>
    Friend Sub New(ByRef DataSource As DataTable, ByVal DisplayMember As Integer, ByVal ValueMember As Integer)
        Me._DisplayMember = DataSource.Columns(DisplayMember).ToString
        Me._ValueMember = DataSource.Columns(ValueMember).ToString

        ' Make sure the user can't see this combo box.
        With Combo
            .Visible = False

            ' Set the ComboBox's DataSource.
            .DataSource = DataSource
            ' Set the ComboBox's DisplayMember.
            .DisplayMember = Me._DisplayMember
            ' Set the ComboBox's ValueMember.
            .ValueMember = Me._ValueMember
        End With

    End Sub
    Friend Sub New(ByRef DataSource As DataTable, ByVal DisplayMember As String, ByVal ValueMember As String)
        ' Make sure the user can't see this combo box.
        With Combo
            .Visible = False

            ' Set the ComboBox's DataSource.
            .DataSource = DataSource
            ' Set the ComboBox's DisplayMember.
            .DisplayMember = DisplayMember
            ' Set the ComboBox's ValueMember.
            .ValueMember = ValueMember
        End With

    End Sub
    ''' <summary>
    ''' Abort restores the combo text from OldVal and never writes the cell.
    ''' </summary>
    Protected Overrides Sub Abort(ByVal RowNum As Integer)
        ' Treat an Abort as rolling back to the previous value.
        ' Do not commit the ComboBox value to the DataGrid.
        RollBack()
        HideComboBox()
        EndEdit()
    End Sub


    ''' <summary>
    ''' Writes the combo value only while isInEditOrNavigateMode is False. Edit clears the flag and
    ''' EndEdit sets it, so a Commit after the edit has already ended returns True without writing.
    ''' With no rows the write is skipped, but edit mode still ends.
    ''' </summary>
    Protected Overrides Function Commit(ByVal DataSource As CurrencyManager, ByVal RowNum As Integer) As Boolean
        ' Indicate if the ComboBox value was successfully committed.
        Dim Success As Boolean
        Dim tmpBoolean As Boolean

        ' Hide the ComboBox.
        HideComboBox()

        If ComboBox.isInEditOrNavigateMode Then
            Return True
        End If
        ' Set the value of the current grid cell to the value that was 
        ' selected in the ComboBox.
        If DataSource.Count > 0 Then
            Try
                Dim newText As Object = Combo.CurrentValue

                ' Choosing the NullText value stores DBNull instead of the text.
                If NullText.Equals(newText) Then newText = Convert.DBNull

                Me.SetColumnValueAtRow(DataSource, RowNum, newText)

            Catch ex As Exception
                ' An error occurred while trying to update the cell - ignore.
                RollBack()
                ' tmpBoolean is never assigned, so a failed write returns False and EndEdit is not
                ' reached.
                Return tmpBoolean
            End Try

        End If

        ' Exit edit mode.
        EndEdit()

        ComboBox.SetColumnStyle(CType(Me, DataGridComboBoxColumnStyle))

        'Return True if better do, so Paint() will not be invoked again
        Return True

    End Function

    ''' <summary>
    ''' This only hides the combo; unlike HideComboBox, it does not move focus back to the grid.
    ''' </summary>
    Protected Overrides Sub ConcedeFocus()
        ' Conceding the focus means hiding the ComboBox.
        Combo.Visible = False
    End Sub


    Protected Overloads Overrides Sub Edit(ByVal Source As CurrencyManager, ByVal Rownum As Integer, ByVal Bounds As Rectangle, ByVal [ReadOnly] As Boolean, ByVal InstantText As String, ByVal CellIsVisible As Boolean)
        ' Set the ComboBox value which is taken from the grid.
        Combo.CurrentValue = String.Empty

        Dim originalBounds As Rectangle = Bounds
        ' Copy the Text value from the grid cell.
        OldVal = GetText(Me.GetColumnValueAtRow(Source, Rownum))
        '
        ' Hide the ComboBox if this is a null column.
        '
        If CellIsVisible Then
            ' Insets the combo inside the cell, so bounds at (10,5) sized 100x20 become (12,6)
            ' sized 96x19.
            Bounds.Offset(xMargin, yMargin)
            Bounds.Width = Bounds.Width - xMargin * 2
            Bounds.Height = Bounds.Height - yMargin
            '
            ' Position and display the ComboBox in the grid.
            '
            Combo.Bounds = Bounds
            Combo.Visible = True
        Else
            '
            ' Do not show a ComboBox for a null column.
            '
            Combo.Bounds = originalBounds
            Combo.Visible = False
        End If
        '
        ' Set the ComboBox value.
        '
        Combo.CurrentValue = GetText(Me.GetColumnValueAtRow(Source, Rownum))

        ' InstantText takes priority over the cell value, and the caret is placed after it instead
        ' of selecting all the text.
        If Not InstantText Is Nothing Then
            '
            ' If the InstantText is not null, then it should replace the ComboBox value.
            ' The InstantText happens when the grid is scrolled, and then the grid 
            ' restarts alters the editing of the cell.  The InstantText saves keystrokes.
            '
            Combo.CurrentValue = InstantText
        End If
        '
        ' Set the right to left value.
        '
        Combo.RightToLeft = DataGridTableStyle.DataGrid.RightToLeft

        ' Make the ComboBox be the focused control.
        Combo.Focus()

        ' Select all the ComboBox text.
        If InstantText Is Nothing Then
            Combo.SelectAll()
        Else
            Dim newLen As Integer = Combo.Text.Length
            Combo.Select(newLen, 0)

        End If

        ' Invalidate the unselected ComboBox so it gets drawn correctly.
        If Combo.Visible Then
            ' Invalidates the unshifted cell bounds so the margin strip around the combo repaints.
            DataGridTableStyle.DataGrid.Invalidate(originalBounds)
        End If

        ' Marks the edit as active so that Commit will write.
        ComboBox.isInEditOrNavigateMode = False
    End Sub

    Protected Overrides Function GetMinimumHeight() As Integer
        ' Need a bit of extra height to make it look good.
        Return Combo.PreferredHeight + yMargin
    End Function


    Protected Overrides Function GetPreferredHeight(ByVal g As Graphics, ByVal Value As Object) As Integer
        Dim idx As Integer = 0
        Dim height As Integer = 0
        Dim testval As String = GetText(Value)
        While idx <> -1
            idx = testval.IndexOf(vbLf, idx)
            If idx <> -1 Then idx = idx + 1
            height = height + 1
        End While

        Return height * DataGridTableStyle.DataGrid.Font.Height + yMargin
    End Function

    ''' <summary>
    ''' For example, text measuring 50x13 with solid grid lines gives 50 + 2*2 + 1 = 55 wide and 13
    ''' + 1 = 14 high.
    ''' </summary>
    Protected Overrides Function GetPreferredSize(ByVal g As Graphics, ByVal Value As Object) As Size
        ' The ideal with is the width of the longest text
        ' plus the margin at each side.
        Dim idealSize As Size = Size.Ceiling(g.MeasureString(GetText(Value), DataGridTableStyle.DataGrid.Font))

        ' Increased idealWidth by adding the column line width (1 or 0) 
        idealSize.Width = idealSize.Width + xMargin * 2 + DataGridTableGridLineWidth
        idealSize.Height = idealSize.Height + yMargin

        Return idealSize

    End Function

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal Source As CurrencyManager, ByVal RowNum As Integer)
        'simply call the other Paint method
        Paint(g, Bounds, Source, RowNum, False)
    End Sub

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal Source As CurrencyManager, ByVal RowNum As Integer, ByVal AlignToRight As Boolean)

        Dim Text As String = GetText(GetColumnValueAtRow(Source, RowNum))

        PaintText(g, Bounds, Text, AlignToRight)

    End Sub

    Protected Overloads Sub Paint(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal Source As CurrencyManager, ByVal RowNum As Integer, ByVal BackBrush As Brush, ByVal ForeBrush As Brush, ByVal AlignToRight As Boolean)

        Dim Text As String = GetText(GetColumnValueAtRow(Source, RowNum))

        PaintText(g, Bounds, Text, BackBrush, ForeBrush, AlignToRight)

    End Sub

    Protected Overrides Sub SetDataGridInColumn(ByVal Value As System.Windows.Forms.DataGrid)
        MyBase.SetDataGridInColumn(Value)

        ' Remove the ComboBox from the old DataGrid control.
        If (Not Combo.Parent Is Value) Then
            If Not Combo.Parent Is Nothing Then
                Combo.Parent.Controls.Remove(Combo)
            End If
        End If
        ' Add the ComboBox to the DataGrid control.
        If Not Value Is Nothing Then
            Value.Controls.Add(Combo)
        End If

        ComboBox.SetColumnStyle(CType(Me, DataGridComboBoxColumnStyle))

    End Sub

    Protected Overrides Sub UpdateUI(ByVal Source As CurrencyManager, ByVal RowNum As Integer, ByVal InstantText As String)
        ' Set the ComboBox value, which is taken from the grid.
        Combo.CurrentValue = GetText(GetColumnValueAtRow(Source, RowNum))
        '
        ' Set the ComboBox value to the contents of the InstantText argument, if it is not null.
        '        
        ' Remarks:	 Occurs when the grid is scrolled and the grid
        '			 Restarts Editing.
        If Not InstantText Is Nothing Then
            Combo.CurrentValue = InstantText
        End If
    End Sub
    '
    ' Returns 1 if the grid has solid gridlines; otherwise 0.
    '
    Private ReadOnly Property DataGridTableGridLineWidth() As Integer
        Get
            ' Only solid grid lines add a pixel to the preferred width.
            If DataGridTableStyle.GridLineStyle = DataGridLineStyle.Solid Then
                Return 1
            Else
                Return 0
            End If
        End Get
    End Property
    '
    ' Exits edit mode.
    '
    Private Sub EndEdit()
        ' Sets the flag that turns further Commit calls into no-ops until the next Edit, then
        ' repaints the column.
        ComboBox.isInEditOrNavigateMode = True

        Invalidate()
    End Sub

    Private Function GetText(ByVal Value As Object) As String
        ' DBNull is checked first so that null cells show NullText.
        If Value Is Convert.DBNull Then Return NullText
        If Value Is Nothing Then
            Return String.Empty
        Else
            Return Value.ToString
        End If
    End Function

    ''' <summary>
    ''' Focus goes back to the grid only when the combo was holding it.
    ''' </summary>
    Private Sub HideComboBox()
        ' If the Combo is being hidden, set the focus back to the grid.
        If Combo.Focused Then
            DataGridTableStyle.DataGrid.Focus()
        End If
        Combo.Visible = False
    End Sub

    Private Sub RollBack()
        ' Restore the Combo text to the previous value.
        Combo.CurrentValue = OldVal
    End Sub

    Private Sub PaintText(ByVal g As Graphics, ByVal Bounds As Rectangle, ByVal Text As String, ByVal AlignToRight As Boolean)
        Dim BackBrush As Brush = New SolidBrush(DataGridTableStyle.BackColor)
        Dim ForeBrush As Brush = New SolidBrush(DataGridTableStyle.ForeColor)

        'determine if the cell is selected....if it is change imediately to the selected colors
        Try
            Dim grid As System.Windows.Forms.DataGrid = DataGridTableStyle.DataGrid
            Dim hti As System.Windows.Forms.DataGrid.HitTestInfo
            ' The row is found by hit-testing the cell's top-left corner. Any failure keeps the
            ' normal colors.
            hti = grid.HitTest(Bounds.Location)
            If grid.IsSelected(hti.Row) Then
                BackBrush.Dispose()
                ForeBrush.Dispose()
                BackBrush = New SolidBrush(DataGridTableStyle.SelectionBackColor)
                ForeBrush = New SolidBrush(DataGridTableStyle.SelectionForeColor)
            End If
        Catch e As Exception
            'no big deal...just will not set the cell colors
        End Try

        PaintText(g, Bounds, Text, BackBrush, ForeBrush, AlignToRight)
        BackBrush.Dispose()
        ForeBrush.Dispose()
    End Sub

    Private Sub PaintText(ByVal g As Graphics, ByVal TextBounds As Rectangle, ByVal Text As String, ByVal BackBrush As Brush, ByVal ForeBrush As Brush, ByVal AlignToRight As Boolean)
        Dim r As Rectangle = TextBounds
        Dim rf As RectangleF = r

        Dim Format As StringFormat = New StringFormat

        ' Align according to the column text alignment property.
        If (AlignToRight) Then
            Format.FormatFlags = StringFormatFlags.DirectionRightToLeft
        End If
        Select Case Alignment
            Case HorizontalAlignment.Left
                Format.Alignment = StringAlignment.Near
            Case HorizontalAlignment.Right
                Format.Alignment = StringAlignment.Far
            Case HorizontalAlignment.Center
                Format.Alignment = StringAlignment.Center
        End Select
        ' NoWrap is OR'd in after the right-to-left assignment so both flags survive, and the text
        ' stays on one line.
        Format.FormatFlags = Format.FormatFlags Or StringFormatFlags.NoWrap

        ' Clear the bounds then draw.
        g.FillRectangle(BackBrush, r)
        r.Offset(0, yMargin)
        r.Height = r.Height - yMargin
        rf = r
        g.DrawString(Text, DataGridTableStyle.DataGrid.Font, ForeBrush, rf, Format)
        Format.Dispose()

    End Sub

    Friend ReadOnly Property ComboBox() As DataGridComboBox
        Get
            Return Combo
        End Get
    End Property

    ''' <summary>
    ''' Acts only on an editable column whose combo is visible and whose edit has ended. It sets
    ''' NullText and clears the flag, so the next Commit stores DBNull.
    ''' </summary>
    Protected Overrides Sub EnterNullValue()
        ' If the column is not read-only and the current cell is on edit mode,
        ' set the current cell to the NullText value.
        If Not Me.ReadOnly AndAlso Combo.Visible AndAlso (ComboBox.isInEditOrNavigateMode) Then
            ComboBox.CurrentValue = NullText
            ComboBox.isInEditOrNavigateMode = False

            If Not IsNothing(GridENS) Then
                GridENS.ColumnStartedEditing(ComboBox)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns this column style itself as its editing notification service, so the IsNothing check
    ''' in EnterNullValue always passes.
    ''' </summary>
    Friend ReadOnly Property GridENS() As System.Windows.Forms.IDataGridColumnStyleEditingNotificationService
        Get
            Return Me
        End Get
    End Property

End Class 'DataGridColumnStyle
End Namespace
