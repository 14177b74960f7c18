' Lets the user name an alias for a table within a single query, proposing a free default name and
' rejecting bad ones before the dialog closes. A QueryAliasDialogInfo object carries the query
' name, table name and the query's existing aliases in, and carries the accepted AliasName back
' out. The OK handler validates in a fixed order, and only after every check passes does it write
' the alias. IsNameInUse is shared by the default-name search, which shows no messages, and by the
' OK check, which does. QuerySelectDialogInfo is a separate holder of foreign-key and field
' details for another dialog.
Option Explicit On

Imports GalvaVik.DesignerUI.TableProperties

Namespace DesignerUI.Dialogs

	Friend Class QueryTableAliasDialog

		''' <summary>
		''' Keeps the info object so the OK handler can write the chosen alias back where the caller
		''' holds the same object.
		''' </summary>
		Friend Sub New(ByRef dlgInfo As QueryAliasDialogInfo)
			_dlgInfo = dlgInfo

			'This call is required by the Windows Form Designer.
			InitializeComponent()

			'Add any initialization after the InitializeComponent() call
			Me.Text = "Table Alias for " & dlgInfo.TableName

			TabUtils.AddInfotip( _
				 "Aliases are specific to a single query.  Within this query you will be able to refer to the " _
					 & dlgInfo.TableName & " by this name.<br>" _
					 & "By created multiple aliases for the same table, you can join a table with itself.", _
					 Me.pnlTop, 308, 19)
			Me.tbxName.Text = Me.GetDefaultAliasName(dlgInfo.TableName)
			Me.tbxName.Select()
			' KeyPreview lets the form's KeyDown handler see F1 even while the text box has focus.
			Me.KeyPreview = True

		End Sub

		''' <summary>
		''' Appends 1, 2 and so on to the table name and returns the first unused result, so
		''' "Orders" becomes "Orders1" unless that is taken. If all 20000 are in use, it returns
		''' "Orders20000" anyway.
		''' </summary>
		Private Function GetDefaultAliasName(ByVal tableName As String) As String
			Dim candidateName As String
			Dim i As Integer

			For i = 1 To 20000
				candidateName = tableName & i.ToString()
				' False keeps the search silent; only the OK button should raise messages.
				If Not IsNameInUse(candidateName, False) Then
					Return candidateName
				End If
			Next
			Return candidateName
		End Function

		Private _dlgInfo As QueryAliasDialogInfo

		'checks if name has already been used in query or app 
		Private Function IsNameInUse(ByVal aliasName As String, ByVal showMessage As Boolean)

			' Check if the alias name is already in use in this query
			If Not IsNothing(Me._dlgInfo.AliasDictionary.Item(aliasName)) Then
				If showMessage Then
					MessageBox.Show("There is already a table, view, or alias named '" & aliasName & "' in this application.", "Duplicate Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				End If
				Return True
			End If

			Return NewQueryDialog.IsNameInUse(aliasName, showMessage, Nothing, Nothing, Nothing, False, Nothing)
		End Function

		Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
			Dim aliasName As String
			Dim isParent As Boolean
			Dim isInvalidName As Boolean

			' Surrounding spaces are trimmed, so input made only of blanks is caught as empty
			' below.
			aliasName = Me.tbxName.Text.Trim()

			isParent = (aliasName.ToUpper(Globalization.CultureInfo.InvariantCulture) = "PARENT")
			isInvalidName = Not (Designer.SchemaManagement.TableSchemaManager.IsValidTableName((aliasName)))

			If aliasName = "" Then
				MessageBox.Show("Please provide a name for the alias.", "Missing Table Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				' Setting DialogResult back to None keeps the form open after a failed check. The
				' focus then returns to the name box for another try.
				Me.DialogResult = Windows.Forms.DialogResult.None
				Me.tbxName.Select()
				Return
			End If

			If isInvalidName Then
				MessageBox.Show("The '" & aliasName.ToLower(Globalization.CultureInfo.InvariantCulture) & "' query name is invalid.  " _
						& "Valid query names contain only alphanumeric characters, spaces, and underscores.  " _
						& "The following names are reserved and invalid:  " _
						& "TABLE, AUX, COM1-9, CON, LPT1-9, NUL, PRN. " _
						& "Please enter a valid query name.", "Invalid Table Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				DialogResult = Windows.Forms.DialogResult.None
				tbxName.Select()
				Return
			End If

			If isParent Then
				MessageBox.Show("The '" & aliasName.ToLower(Globalization.CultureInfo.InvariantCulture) & "' query name is reserved.  Please enter another.", "Reserved Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Me.DialogResult = Windows.Forms.DialogResult.None
				Me.tbxName.Select()
				Return
			End If

			If IsNameInUse(aliasName, True) Then
				Me.DialogResult = Windows.Forms.DialogResult.None
				Me.tbxName.Select()
				Return
			End If

			' Compared without regard to case, so "Sales" clashes with a query named "SALES".
			If aliasName.ToLower(Globalization.CultureInfo.InvariantCulture) = Me._dlgInfo.QueryName.ToLower(Globalization.CultureInfo.InvariantCulture) Then
				MessageBox.Show("The alias name is the same as the query name.  Please enter another.", "Duplicate Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Me.DialogResult = Windows.Forms.DialogResult.None
				Me.tbxName.Select()
				Return
			End If

			' Reached only when every check above has passed.
			Me._dlgInfo.AliasName = aliasName
		End Sub

		Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnHelp.Click
			HelpMenuHandler.ShowHelp(Me, "QueryTableAliasDialog")
		End Sub

		Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
			' Only a bare F1 opens help. Shift, Ctrl or Alt with F1 is ignored.
			If e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
				Me.btnHelp.PerformClick()
			End If
		End Sub
	End Class

	Friend Class QueryAliasDialogInfo

		Friend QueryName As String
		Friend TableName As String
		''' <summary>
		''' Stays unset until the user confirms a valid alias.
		''' </summary>
		Friend AliasName As String
		Friend AliasDictionary As IDictionary

		Friend Sub New(ByVal queryName As String, ByVal tableName As String, ByVal aliasDictionary As IDictionary)
			Me.QueryName = queryName
			Me.TableName = tableName
			Me.AliasDictionary = aliasDictionary
		End Sub

	End Class

	''' <summary>
	''' Bundles key and foreign-key details with the connection, table and field names. The
	''' constructor only copies them.
	''' </summary>
	Friend Class QuerySelectDialogInfo

		Friend KeysInfo As ArrayList
		Friend Fk As TabUtils.FKInfo
		Friend Fki As TabUtils.FKFieldInfo
		Friend ConnectionName As String
		Friend TableName As String
		Friend FieldName As String

		Friend Sub New(ByRef keysInfo As ArrayList, ByRef fk As TabUtils.FKInfo, ByRef fki As TabUtils.FKFieldInfo, ByVal connectionName As String, ByVal tableName As String, ByVal fieldName As String)
			Me.KeysInfo = keysInfo
			Me.Fk = fk
			Me.Fki = fki
			Me.ConnectionName = connectionName
			Me.TableName = tableName
			Me.FieldName = fieldName
		End Sub

	End Class

End Namespace
