Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports GalvaVik.ComponentDefinition
Imports GalvaVik.Designer

Namespace DesignerUI
Partial Friend Class OrderedFieldSelector

	Private Sub OrderedFieldSelector_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

		' Setup runs only when this control is not itself being edited in a designer, because the
		' binding and data calls below need a live binding control.
		If (Me.Site Is Nothing) OrElse (Not Me.Site.DesignMode) Then

			InitializePrivateMembers()

			If _currentBindingControl.GetPassthrough("InternalUse:Table") <> "" Then
				_currentBindingControl.PopulateTableList(_currentBindingControl.GetPassthrough("InternalUse:Table"), cmbTableViewQuery, True, False, True)
				PopulateFieldListBox()
				' Runs after the table list and field list are filled, so the saved fields are
				' moved out of a complete available list. If filling the combo raises
				' SelectedValueChanged, that handler clears the selected list, and this call then
				' refills it.
				PopulateSelectedFieldsFromCBF()
			Else
				_currentBindingControl.PopulateTableList("", cmbTableViewQuery, True, False, True)
			End If

			' A SearchFilterBinder does not use field order, so the move buttons are hidden for
			' it.
			If IsInSearchPanel() Then

				btnMoveDown.Visible = False
				btnMoveUp.Visible = False

			Else

				btnMoveDown.Visible = True
				btnMoveUp.Visible = True

			End If

		End If

	End Sub

	Private Function IsInSearchPanel() As Boolean

		Return TypeOf _currentBindingControl Is SearchFilterBinder

	End Function

	Friend Overrides Sub SaveBindings()
		_currentBindingControl.SetPassthrough("InternalUse:Table", BinderUtils.GetSelectedItemValue(cmbTableViewQuery), True)
		_currentBindingControl.SetPassthrough("Fields", ConvertSelectedFieldsToString(), True)
	End Sub

	Private Function ConvertSelectedFieldsToString() As String
		Dim outStr As String = ""
		' Values are joined with commas, e.g. "Name", "City" gives "Name,City". An empty list
		' gives "". A value containing a comma would split into two on reload.
		For Each item As ListItem In lbxSelectedFields.Items
			If outStr = "" Then
				outStr = item.Value
			Else
				outStr &= "," & item.Value
			End If
		Next
		Return outStr
	End Function

	Private Sub PopulateSelectedFieldsFromCBF()
		Dim fields As String = _currentBindingControl.GetPassthrough("Fields")

		' An empty setting splits into one empty element, which the Trim check below skips.
		Dim fieldArray As String() = Split(fields, ",")

		lbxFields.ClearSelected()
		For Each fld As String In fieldArray

			' Only one field is selected per pass, so each add moves a single field and the saved
			' order is kept.
			lbxFields.ClearSelected()

			If Trim(fld) <> "" Then
				Dim i As Integer = lbxFields.FindStringExact(Trim(fld))
				' Saved fields that are missing from the available list are dropped. The next save
				' then omits them.
				If i > -1 Then
					lbxFields.SetSelected(i, True)
					' A field was just selected, so the handler does not show its message box.
					btnAddFields_Click(Me, Nothing)
				End If
			End If

		Next

	End Sub

	Private Sub cmbTableViewQuery_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTableViewQuery.SelectedValueChanged
		Dim selectedTable As String = BinderUtils.GetSelectedItemValue(cmbTableViewQuery)

		' An empty value leaves both lists unchanged. Any other table discards the current
		' selection.
		If selectedTable <> "" Then
			PopulateFieldListBox()
			lbxSelectedFields.Items.Clear()
		End If
	End Sub

	Private Sub PopulateFieldListBox()

		If _currentBindingControl.GetPassthrough("InternalUse:Table") <> "" AndAlso _currentBindingControl.GetPassthrough("InternalUse:Table") = BinderUtils.GetSelectedItemValue(cmbTableViewQuery) Then
			_currentBindingControl.PopulateSearchableFieldList("", _currentBindingControl.GetPassthrough("InternalUse:Table"), lbxFields, "SearchFilter", True, True)
		Else
			_currentBindingControl.PopulateSearchableFieldList("", BinderUtils.GetSelectedItemValue(cmbTableViewQuery), lbxFields, "SearchFilter", True, True)
		End If
	End Sub

	Private Sub btnAddFields_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddFields.Click
		Dim o As ListItem
		If lbxFields.SelectedItems.Count = 0 Then
			MessageBox.Show("Please select one or more fields from the """ & BinderUtils.GetSelectedItemValue(cmbTableViewQuery) & " Fields"" list.", _
				"No Fields Selected", _
				MessageBoxButtons.OK, _
				MessageBoxIcon.Information, _
				MessageBoxDefaultButton.Button1)

			Exit Sub
		End If

		' Items are copied before the removal loop below, which changes the indexes.
		For Each o In lbxFields.SelectedItems
			lbxSelectedFields.Items.Add(o)
		Next

		' find the index of where the the first selected item was before removing it
		Dim removeIndex As Integer = -1
		' Removes from the end so the lower indexes stay valid. When the loop ends, removeIndex
		' holds the lowest selected index. For example, with 2 and 4 selected out of 0..5,
		' removeIndex is 2.
		For i As Integer = lbxFields.Items.Count - 1 To 0 Step -1
			If lbxFields.GetSelected(i) Then
				removeIndex = i
				lbxFields.Items.RemoveAt(i)
			End If
		Next

		' if the removeIndex is not -1, then we must have removed something.  Select an item that is most sensible in the list
		If removeIndex <> -1 AndAlso lbxFields.Items.Count > 0 Then
			' set the selection to the last element, unless we removed item #3 of 5, and there are 4 left now.  Then, want to set the selection to the same element now at index 3 (which is item #4)
			Dim maxIndex As Integer = lbxFields.Items.Count - 1

			' If the removed items were at the end, the selection moves to the new last item. For
			' example, removing index 5 of 6 selects index 4.
			If removeIndex > maxIndex Then
				removeIndex = maxIndex
			End If

			lbxFields.SetSelected(removeIndex, True)
		End If
	End Sub

	Private Sub btnRemoveFields_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveFields.Click
		Dim o As ListItem, sortedIndex As Integer

		If lbxSelectedFields.SelectedItems.Count = 0 Then
			MessageBox.Show("Please select one or more fields from the ""Selected fields"" list.", _
				"No Fields Selected", _
				MessageBoxButtons.OK, _
				MessageBoxIcon.Exclamation, _
				MessageBoxDefaultButton.Button1)
			Exit Sub
		End If

		For Each o In lbxSelectedFields.SelectedItems
			' Keeps the available list ordered by Value.
			sortedIndex = FindInsertPosition(lbxFields, o)
			lbxFields.Items.Insert(sortedIndex, o)
		Next

		' find the index of where the the first selected item was before removing it
		Dim removeIndex As Integer = -1
		For i As Integer = lbxSelectedFields.Items.Count - 1 To 0 Step -1
			If lbxSelectedFields.GetSelected(i) Then
				removeIndex = i
				lbxSelectedFields.Items.RemoveAt(i)
			End If
		Next

		' if the removeIndex is not -1, then we must have removed something.  Select an item that is most sensible in the list
		If removeIndex <> -1 AndAlso lbxSelectedFields.Items.Count > 0 Then
			' set the selection to the last element, unless we removed item #3 of 5, and there are 4 left now.  Then, want to set the selection to the same element now at index 3 (which is item #4)
			Dim maxIndex As Integer = lbxSelectedFields.Items.Count - 1

			If removeIndex > maxIndex Then
				removeIndex = maxIndex
			End If

			lbxSelectedFields.SetSelected(removeIndex, True)
		End If
	End Sub

	Private Sub btnMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveUp.Click

		If lbxSelectedFields.SelectedItems.Count = 0 Then
			MessageBox.Show("Please select one field from the ""Selected Fields"" list.", _
			 "No Fields Selected", _
			 MessageBoxButtons.OK, _
			 MessageBoxIcon.Information, _
			 MessageBoxDefaultButton.Button1)

			Exit Sub

		ElseIf lbxSelectedFields.SelectedItems.Count > 1 Then

			MessageBox.Show("Only one field can be moved at a time.  Please de-select the extra fields.", _
			 "Too many fields selected.", _
			 MessageBoxButtons.OK, _
			 MessageBoxIcon.Information, _
			 MessageBoxDefaultButton.Button1)

			Exit Sub

		ElseIf lbxSelectedFields.SelectedIndex <= 0 Then

			' do nothing

		Else
			Dim index As Integer
			Dim newSelectedItem As ListItem = CType(lbxSelectedFields.SelectedItem, ListItem)
			index = lbxSelectedFields.SelectedIndex

			' Removing the item drops its selection. Re-selecting it afterwards leaves it as the
			' only selected item.
			lbxSelectedFields.Items.Remove(newSelectedItem)
			lbxSelectedFields.Items.Insert(index - 1, newSelectedItem)
			lbxSelectedFields.SetSelected(index - 1, True)
		End If
	End Sub

	Private Sub btnMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveDown.Click
		If lbxSelectedFields.SelectedItems.Count = 0 Then
			MessageBox.Show("Please select one field from the ""Selected Fields"" list.", _
				"No Fields Selected", _
				MessageBoxButtons.OK, _
				MessageBoxIcon.Information, _
				MessageBoxDefaultButton.Button1)

			Exit Sub
		ElseIf lbxSelectedFields.SelectedItems.Count > 1 Then

			MessageBox.Show("Only one field can be moved at a time.  Please de-select the extra fields.", _
				"To many fields selected.", _
				MessageBoxButtons.OK, _
				MessageBoxIcon.Information, _
				MessageBoxDefaultButton.Button1)

			Exit Sub

		ElseIf lbxSelectedFields.SelectedIndex >= lbxSelectedFields.Items.Count - 1 Then

			' do nothing

		Else
			Dim index As Integer
			Dim newSelectedItem As ListItem = CType(lbxSelectedFields.SelectedItem, ListItem)
			index = lbxSelectedFields.SelectedIndex

			' The upper bound was checked above, so index + 1 is at most the last index after
			' removal.
			lbxSelectedFields.Items.Remove(newSelectedItem)
			lbxSelectedFields.Items.Insert(index + 1, newSelectedItem)
			lbxSelectedFields.SetSelected(index + 1, True)
		End If
	End Sub

	''' <summary>
	''' Finds the index at which to insert the given item into the given ListBox.  Keeps the list sorted according to Value.
	''' </summary>
	''' <param name="lbx">Listbox.  Assumed to be sorted by Value.</param>
	''' <param name="li">Item to be inserted.</param>
	''' <returns>Index of lbx to insert item.</returns>
	Private Function FindInsertPosition(ByVal lbx As System.Windows.Forms.ListBox, ByVal li As ListItem) As Integer

		Dim i As Integer
		Dim liInList As ListItem

		For i = 0 To lbx.Items.Count - 1 ' item at index lbx.Items.Count-1 is the last item.
			liInList = CType(lbx.Items.Item(i), ListItem)
			' A strict comparison places equal values after the existing ones.
			If li.Value < liInList.Value Then
				Return i
			End If
		Next

		' Insert position is at end of list.
		Return i
	End Function

	Private Sub lbxFields_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbxFields.DoubleClick
		btnAddFields_Click(sender, e)
	End Sub

	Private Sub lbxSelectedFields_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbxSelectedFields.DoubleClick
		btnRemoveFields_Click(sender, e)
	End Sub

	Private Sub lbxFields_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbxFields.SelectedIndexChanged
		If lbxFields.SelectedItems.Count < 1 Then
			btnAddFields.Enabled = False
		Else
			btnAddFields.Enabled = True
		End If
	End Sub

	Private Sub lbxSelectedFields_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbxSelectedFields.SelectedIndexChanged
		If lbxSelectedFields.SelectedItems.Count < 1 Then
			btnRemoveFields.Enabled = False
			btnMoveUp.Enabled = False
			btnMoveDown.Enabled = False
		Else
			btnRemoveFields.Enabled = True
			btnMoveUp.Enabled = True
			btnMoveDown.Enabled = True
		End If
	End Sub

End Class
End Namespace
