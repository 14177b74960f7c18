' Asks the user for the name of a new query, proposes a free default, and accepts the name only
' when it passes every check. The constructor loads the linked and unlinked table definitions
' once, and both the default-name search and the OK handler reuse them. Both paths go through the
' shared IsNameInUse. That method compares the candidate, ignoring case, with the definitions and
' with the tables and views of each reachable database connection. After a successful OK the
' caller reads the accepted name through GetQueryName. Load and FormClosed set and clear the main
' form's DialogIsOpen flag and hand the form to a shared size and location helper.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.SchemaLookup
Imports GalvaVik.Designer.SchemaManagement.TableSchemaManager
Imports GalvaVik.Designer.SchemaManagement.XmlTableDefinition
Imports BaseClasses.Configuration
Imports System.Data
Imports System.Collections
Imports System.Collections.Generic
Imports System.Globalization


Namespace DesignerUI.Dialogs
	Friend Class NewQueryDialog

		Friend Sub New(ByRef dlgInfo As NewQueryDialogInfo)

			MyBase.New()

			' This call is required by the Windows Form Designer.
			_dlgInfo = dlgInfo
			InitializeComponent()

			'This add short description for the name
			Dim tabIP As InfoTip = DesignerUI.TableProperties.TabUtils.AddInfotip("Provide a name to refer to the query throughout GalvaVik Designer.  The name must not be the same as any other tables or views.", pnlTop, 308, 19)
			' Keeps the info tip out of the tab order so tabbing moves between the input controls
			' only.
			tabIP.TabStop = False

			Me.tbxName.Select()

			' The table lists must be loaded before GetDefaultQueryName runs, because that method
			' passes these fields on instead of letting IsNameInUse reload them for every
			' candidate.
			_linkedTables = ApplicationFunctions.GetLinkedTables(True, True)
			_unlinkedTables = ApplicationFunctions.GetLinkedTables(False, True)
			Me.tbxName.Text = GetDefaultQueryName()

			' Lets the form's KeyDown handler see F1 even while the text box has focus.
			Me.KeyPreview = True

		End Sub

		''' <summary>
		''' Tries "Query1", "Query2" and so on up to "Query20000", without messages, and returns the
		''' first name that is free. If "query1" and "QUERY2" already exist, the comparison ignores
		''' case and the result is "Query3". Each rejected candidate also scans the schema of every
		''' reachable connection, so the search gets slower as more names are taken.
		''' </summary>
		Private Function GetDefaultQueryName() As String
			Dim queryName As String
			Dim count As Integer = 1
			While count <= 20000
				queryName = "Query" & count.ToString
				If IsNameInUse(queryName, False, _linkedTables, _unlinkedTables, Nothing, True, _connectionList) = False Then
					Return queryName
				End If
				count += 1
			End While
			Return queryName
		End Function

		Private _linkedTables As List(Of SchemaManagement.XmlTableDefinition)
		Private _unlinkedTables As List(Of SchemaManagement.XmlTableDefinition)
		Private _connectionList As ArrayList
		Private _conns As ArrayList
		Private _dlgInfo As NewQueryDialogInfo
		Private _QueryName As String
		''' <summary>
		''' Shared, so every instance of the dialog uses the same helper, and what SetValues records
		''' on close is available to InitializeForm when the dialog next opens.
		''' </summary>
		Private Shared _sizeLoc As New SizeLocationUtils

		''' <summary>
		''' Returns True at the first name that matches, ignoring case, and stops there. It checks
		''' linked definitions first, then unlinked ones, then live tables and views. When
		''' showMessage is set, the user sees a message that matches the kind of object found. Table
		''' lists that are not passed in are loaded fresh.
		''' </summary>
		Friend Shared Function IsNameInUse(ByVal queryName As String, ByVal showMessage As Boolean, Optional ByVal linkedTables As List(Of SchemaManagement.XmlTableDefinition) = Nothing, Optional ByVal unlinkedTables As List(Of SchemaManagement.XmlTableDefinition) = Nothing, Optional ByVal connectionList As DatabaseConnectionList = Nothing, Optional ByVal useConnectionArrayList As Boolean = False, Optional ByVal connectionArrayList As ArrayList = Nothing) As Boolean
			If IsNothing(linkedTables) Then
				linkedTables = ApplicationFunctions.GetLinkedTables(True, True)
			End If
			If IsNothing(unlinkedTables) Then
				unlinkedTables = ApplicationFunctions.GetLinkedTables(False, True)
			End If

			' The connection source depends on useConnectionArrayList. When it is False, the
			' DatabaseConnectionList is used, read from the application directory if none was
			' given. When it is True, the ArrayList passed in is used, or a new one is read from
			' the application directory if that ArrayList is Nothing.
			If IsNothing(connectionList) AndAlso useConnectionArrayList = False Then
				connectionList = New DatabaseConnectionList(SharedUtils.GetApplicationDirectory(), DatabaseConnectionList.RetrievalType.ByDirectory)
			End If
			Dim connList As ArrayList
			If useConnectionArrayList = False Then
				connList = connectionList.GetArrayList
			Else
				If Not IsNothing(connectionArrayList) Then
					connList = connectionArrayList
				Else
					Dim tDatabaseConnectionList As New DatabaseConnectionList(SharedUtils.GetApplicationDirectory(), DatabaseConnectionList.RetrievalType.ByDirectory)
					connList = tDatabaseConnectionList.GetArrayList
				End If
			End If

			Dim table As XmlTableDefinition
			Dim ret As Boolean
			Dim t As String = ""
			Dim ts As String = ""
			For Each table In linkedTables
				t = table.TableName
				' Both sides are upper-cased with the invariant culture, so "orders" and "ORDERS"
				' count as the same name whatever the user's locale.
				If t.ToUpper(CultureInfo.InvariantCulture) = queryName.ToUpper(CultureInfo.InvariantCulture) Then
					If table.Type = Designer.Definition.TABLETYPES.VIRTUAL Then
						If showMessage Then MessageBox.Show("There is already a query named '" & queryName & "' in this application.", _
							"Duplicate Name", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
					Else
						If showMessage Then MessageBox.Show("There is already a table or view named '" & queryName & "' in this application.", _
							"Duplicate Name", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
					End If
					ret = True
					Return ret
				End If
			Next
			Dim unlinkedTable As XmlTableDefinition
			' Unlinked definitions still block their names. A removed query keeps its name
			' reserved until the application is rebuilt, as the message tells the user.
			For Each unlinkedTable In unlinkedTables
				t = unlinkedTable.TableName
				If t.ToUpper(CultureInfo.InvariantCulture) = queryName.ToUpper(CultureInfo.InvariantCulture) Then
					If unlinkedTable.Type = Designer.Definition.TABLETYPES.VIRTUAL Then
						If showMessage Then MessageBox.Show("Previously, a query named '" & queryName & "' was removed from this application." & _
							"  You will be able to reuse that query's name after rebuilding the application.", _
							"Duplicate Query Name", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
					Else
						If showMessage Then MessageBox.Show("There is already a table, view, or query named '" & queryName & "' in this application.", _
							"Duplicate Name", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
					End If
					ret = True
					Return ret
				End If
			Next
			Dim connInfo As DatabaseConnection
			For Each connInfo In connList
				Dim connName As String = connInfo.ConnectionName
				Dim c As String = connName

				Dim errorText As String = Nothing
				Dim connected As Boolean = False
				Dim verified As Boolean = False
				' Connections that fail verification are skipped, so the tables of a database that
				' cannot be reached are not checked.
				If VerifyConnection(c, errorText, connected, verified) Then
					Dim tableSchemaTable As DataTable = GetTables(connName)
					Dim tableSchemaRow As DataRow = Nothing
					Dim tableType As String = ""
					Dim tableName As String = ""
					For Each tableSchemaRow In tableSchemaTable.Rows
						' Rows marked deleted are ignored, and only rows whose TABLE_TYPE is
						' exactly "VIEW" or "TABLE" are compared; rows of any other type never
						' block a name.
						If tableSchemaRow.RowState <> DataRowState.Deleted Then
							tableType = CType(tableSchemaRow("TABLE_TYPE"), String)
							If tableType = "VIEW" Or tableType = "TABLE" Then

								tableName = CType(tableSchemaRow("TABLE_NAME"), String)
								If tableName.ToUpper(CultureInfo.InvariantCulture) = queryName.ToUpper(CultureInfo.InvariantCulture) Then
									If showMessage Then MessageBox.Show("There is already a table or view named '" & queryName & "' in this application.", "Duplicate Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
									ret = True
									Return ret
								End If
							End If
						End If
					Next
				End If
			Next
			Return False
		End Function

		''' <summary>
		''' Checks run in a fixed order: empty name, invalid name, the reserved word PARENT, then a
		''' name already in use. The first failure shows its message, sets DialogResult to None so
		''' the form stays open, and returns focus to the text box.
		''' </summary>
		Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
			Try
				Me.Cursor = Cursors.WaitCursor

				' The name is trimmed first, so " Sales " is checked and stored as "Sales", and
				' input made only of spaces counts as empty.
				Dim queryName As String = Me.tbxName.Text.Trim
				' The reserved-word test is computed here but reported only after the empty and
				' invalid checks, so an invalid name gets the invalid-name message first.
				Dim reservedName As Boolean = queryName.ToUpper(CultureInfo.InvariantCulture) = "PARENT"
				Dim invalidName As Boolean
				invalidName = Not IsValidTableName(queryName)

				If queryName = "" Then
					MessageBox.Show("Please provide a name for the query.", "Missing Query Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					Me.DialogResult = Windows.Forms.DialogResult.None
					Me.tbxName.Select()
					Exit Sub
				End If
				If invalidName Then
					MessageBox.Show("The '" & queryName.ToLower(CultureInfo.InvariantCulture) & "' query name is invalid.  Valid query names contain only alphanumeric characters, spaces, and underscores." & _
					"  The following names are reserved and invalid:  TABLE, AUX, COM1-9, CON, LPT1-9, NUL, PRN. " & _
					"Please enter a valid query name.", "Invalid Table Name", _
					MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					Me.DialogResult = Windows.Forms.DialogResult.None
					Me.tbxName.Select()
					Exit Sub
				End If
				If reservedName Then
					MessageBox.Show("The '" & queryName.ToLower(CultureInfo.InvariantCulture) & "' query name is reserved.  Please enter another.", _
						"Reserved Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					Me.DialogResult = Windows.Forms.DialogResult.None
					Me.tbxName.Select()
					Exit Sub
				End If
				' The table lists loaded in the constructor are reused here, and true selects the
				' ArrayList path for connections.
				If IsNameInUse(queryName, True, _linkedTables, _unlinkedTables, Nothing, True, _connectionList) Then
					DialogResult = Windows.Forms.DialogResult.None
					Me.tbxName.Select()
					Exit Sub
				End If
				' Set only after every check has passed; GetQueryName returns Nothing for a dialog
				' that never reached this line.
				_QueryName = queryName
			Finally
				' Runs on every Exit Sub as well, so the wait cursor is never left on after a
				' rejected name.
				Me.Cursor = Cursors.Default
			End Try
		End Sub

		Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
			HelpMenuHandler.ShowHelp(Me, "NewQueryDialog")
		End Sub

		Private Sub tbxName_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbxName.GotFocus
		End Sub

		Private Sub NewQueryDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
			' A dialog was closed
			Main.MainForm.DialogIsOpen = False
			' Called on close so the helper can record the form's final size and location.
			_sizeLoc.SetValues(Me)
		End Sub

		Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
			' Only a plain F1 opens help. It goes through the Help button, so the key and the
			' button take the same path.
			If e.KeyData = (Keys.F1) AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
				btnHelp.PerformClick()
			End If
		End Sub

		Friend Function GetQueryName() As String
			Return _QueryName
		End Function

		Private Sub NewQueryDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
			' Set on load and cleared in FormClosed, so the flag is True only while this dialog is
			' open.
			Main.MainForm.DialogIsOpen = True
			_sizeLoc.InitializeForm(Me)
		End Sub
	End Class

	Friend Class NewQueryDialogInfo
		Friend ConnectionName As String
		Friend QueryName As String
	End Class
End Namespace
