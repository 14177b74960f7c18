' Provides a modal editor for a list of database connection settings, showing one connection at a
' time and adapting its fields to that connection's server type. Choosing a name in the list box
' first writes the form's values into the connection being left, via SaveCurrentConnection, and
' caches it by name in _updatedConnections. It then loads the chosen connection, preferring a
' cached copy, and UpdateUI reshapes the controls and checks one authentication radio button. Each
' radio button's CheckedChanged handler then enables and fills the user, password and workgroup
' fields. On OK, every cached connection is written back to the list, and a stored-procedure batch
' script is run for each one; Test opens a live connection with the saved values.
Imports System.Web
Imports System.Configuration
Imports System.Data.OleDb

Imports BaseClasses.Configuration

Imports MySql.Data.MySqlClient



Namespace GalvaVik.Installer
#Region "DatabaseConnectionsDialog class"

	Friend Class DatabaseConnectionsDialog

		Public Sub New(ByVal databaseConnections As DatabaseConnectionList, ByVal applicationName As String, ByVal applicationDirectory As String)

			Me._databaseConnections = databaseConnections
			' Holds connections that passed SaveCurrentConnection, keyed by ConnectionName; later
			' writes for the same name replace the entry. It is read when a connection is
			' reselected and when OK is pressed.
			Me._updatedConnections = New System.Collections.Hashtable()
			Me._appName = applicationName
			Me._appDirectory = applicationDirectory

			' Required for Windows Form Designer support
			InitializeComponent()

			' Must follow InitializeComponent, because it fills lbxConnections and sets its
			' selection, which raises SelectedIndexChanged on the designer-created controls.
			InitializeDatabaseList()
		End Sub

#Region "Private Methods"

		Private Sub InitializeDatabaseList()
			Dim c As BaseClasses.Configuration.DatabaseConnection

			If Not IsNothing(Me.DatabaseConnections) Then
				For Each c In Me.DatabaseConnections.GetConnectionList()
					lbxConnections.Items.Add(c.ConnectionName)
				Next
				' Selecting index 0 raises SelectedIndexChanged, which loads the first connection
				' into the form. _currentConnection is still Nothing at that point, so the save
				' step returns at once; the list is expected to hold at least one connection.
				lbxConnections.SelectedIndex = 0
			End If
		End Sub

		Private Sub lbxConnections_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
			Handles lbxConnections.SelectedIndexChanged

			' Writes the form into the connection being left before the selection changes. Its
			' Boolean result is not consulted here, so the new connection is loaded even when
			' validation showed a message.
			SaveCurrentConnection()
			Dim strConnection As String = CStr(lbxConnections.SelectedItem)
			Dim conn As BaseClasses.Configuration.DatabaseConnection
			' A connection already edited in this session is taken from the cache so its pending
			' values reappear; otherwise it comes from the original list.
			If _updatedConnections.ContainsKey(strConnection) Then
				conn = CType(_updatedConnections.Item(strConnection), BaseClasses.Configuration.DatabaseConnection)
			Else
				conn = Me.DatabaseConnections.Item(strConnection)
			End If
			Me._currentConnection = conn
			UpdateUI()
		End Sub

		''' <summary>
		''' CheckedChanged fires both when the button becomes checked and when it is cleared, so
		''' each branch tests Checked itself. MySQL and Azure fall through without a case, since
		''' UpdateUI hides this button for them.
		''' </summary>
		Private Sub rbtnAuth1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
			Handles rbtnAuth1.CheckedChanged
			If (IsNothing(Me._currentConnection)) Then
				Return
			End If
			Select Case Me._currentConnection.TypeOfServer
				Case DatabaseConnection.ServerType.ORACLE, DatabaseConnection.ServerType.MS_SQL_SERVER
					' For server types, only the checked state matters; clearing this option
					' leaves the fields to whichever handler becomes checked.
					If (Not rbtnAuth1.Checked) Then
						Return
					End If

					lblUser.Enabled = False
					tbxUser.Enabled = False
					tbxUser.Text = ""
					lblPassword.Enabled = False
					tbxPassword.Enabled = False
					tbxPassword.Text = ""

				' For file databases this option means no security, so every credential field is
				' blanked and disabled and the password label is reset from "Database password:".
				Case DatabaseConnection.ServerType.MS_ACCESS, DatabaseConnection.ServerType.MS_SQL_SERVER_CE
					If (rbtnAuth1.Checked) Then
						lblUser.Enabled = False
						tbxUser.Enabled = False
						tbxUser.Text = ""
						lblPassword.Enabled = False
						lblPassword.Text = "Password:"
						tbxPassword.Enabled = False
						tbxPassword.Text = ""
					End If

			End Select

		End Sub

		Private Sub rbtnAuth2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
			Handles rbtnAuth2.CheckedChanged
			If (IsNothing(Me._currentConnection)) Then
				Return
			End If
			Select Case Me._currentConnection.TypeOfServer
				' For server types this is the name/password option: both fields are enabled and
				' refilled from the stored connection, replacing anything typed into them earlier.
				Case DatabaseConnection.ServerType.ORACLE, DatabaseConnection.ServerType.MS_SQL_SERVER, DatabaseConnection.ServerType.MySQL
					If (Not rbtnAuth2.Checked) Then
						Return
					End If

					lblUser.Enabled = True
					tbxUser.Enabled = True
					lblPassword.Enabled = True
					lblPassword.Text = "Password:"
					tbxPassword.Enabled = True

					If (Not IsNothing(Me._currentConnection)) Then
						tbxUser.Text = Me._currentConnection.UserName
					Else
						tbxUser.Text = ""
					End If
					If (Not IsNothing(Me._currentConnection)) Then
						tbxPassword.Text = Me._currentConnection.Password
					Else
						tbxPassword.Text = ""
					End If

				' For file databases, this option means a single database password with no user
				' name.
				Case DatabaseConnection.ServerType.MS_ACCESS, DatabaseConnection.ServerType.MS_SQL_SERVER_CE
					If (rbtnAuth2.Checked) Then
						lblUser.Enabled = False
						tbxUser.Enabled = False
						tbxUser.Text = ""
						lblPassword.Enabled = True
						lblPassword.Text = "Database password:"
						tbxPassword.Enabled = True
						If (Not IsNothing(Me._currentConnection)) Then
							tbxPassword.Text = Me._currentConnection.DatabasePassword
						Else
							tbxPassword.Text = ""
						End If
					End If
			End Select
		End Sub

		''' <summary>
		''' Only Access uses this third option, workgroup security, which needs a user name, a
		''' password and a workgroup information file.
		''' </summary>
		Private Sub rbtnAuth3_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
			Handles rbtnAuth3.CheckedChanged
			If (IsNothing(Me._currentConnection)) Then
				Return
			End If

			Select Case Me._currentConnection.TypeOfServer
				Case DatabaseConnection.ServerType.MS_ACCESS
					If (rbtnAuth3.Checked) Then
						lblUser.Enabled = True
						tbxUser.Enabled = True
						lblPassword.Enabled = True
						lblPassword.Text = "Password:"
						tbxPassword.Enabled = True
						If (Not IsNothing(Me._currentConnection)) Then
							tbxUser.Text = Me._currentConnection.UserName
						Else
							tbxUser.Text = ""
						End If
						If (Not IsNothing(Me._currentConnection)) Then
							tbxPassword.Text = Me._currentConnection.Password
						Else
							tbxPassword.Text = ""
						End If

						lblWorkgroupSecurity.Enabled = True
						lblWorkgroupSecurity.Visible = True
						tbxWorkgroupSecurity.Enabled = True
						tbxWorkgroupSecurity.Visible = True
						btnBrowseWorkgroup.Enabled = True
						btnBrowseWorkgroup.Visible = True

						If (Not IsNothing(Me._currentConnection)) Then
							tbxWorkgroupSecurity.Text = Me._currentConnection.SystemDatabase
						Else
							tbxWorkgroupSecurity.Text = ""
						End If
					Else
						lblWorkgroupSecurity.Enabled = False
						lblWorkgroupSecurity.Visible = False
						tbxWorkgroupSecurity.Enabled = False
						tbxWorkgroupSecurity.Visible = False
						btnBrowseWorkgroup.Enabled = False
						btnBrowseWorkgroup.Visible = False
					End If
			End Select

		End Sub

		Private Sub btnBrowseServer_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
			Handles btnBrowseServer.Click
			Dim filename As String = ""
			Dim osfd As New System.Windows.Forms.OpenFileDialog()

			' Only the file-based types set a title and filter; UpdateUI shows this button only
			' for those two types.
			Select Case Me._currentConnection.TypeOfServer
				Case DatabaseConnection.ServerType.MS_ACCESS
					osfd.Title = "Select Microsoft Access Database File"
					osfd.Filter = "Microsoft Access Databases (*.mdb)|*.mdb"
				Case DatabaseConnection.ServerType.MS_SQL_SERVER_CE
					osfd.Title = "Select Microsoft SQL CE File"
					osfd.Filter = "Microsoft SQL CE (*.sdf)|*.sdf"
			End Select

			osfd.InitialDirectory = "C:\"
			osfd.RestoreDirectory = True
			osfd.ShowHelp = True

			Dim result As DialogResult = osfd.ShowDialog()
			If result = DialogResult.OK Then
				filename = osfd.FileName
				If Not filename Is Nothing Then
					' The chosen path goes into the server box, which file-based connections use
					' as the database file location.
					tbxServer.Text = filename
				End If
			End If

		End Sub

		Private Sub btnBrowseWorkgroup_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
			Handles btnBrowseWorkgroup.Click
			Dim filename As String = ""
			Dim osfd As New System.Windows.Forms.OpenFileDialog()
			osfd.Title = "Select Workgroup Information File"
			osfd.InitialDirectory = "C:\"
			osfd.Filter = "mdw files (*.mdw)|*.mdw"
			osfd.RestoreDirectory = True

			If osfd.ShowDialog() = DialogResult.OK Then
				filename = osfd.FileName
				If Not filename Is Nothing Then
					tbxWorkgroupSecurity.Text = filename
				End If
			End If
		End Sub

		''' <summary>
		''' Each case sets visibility, labels and values of every relevant control for one server
		''' type, so switching between connections of different types leaves no stale layout. The
		''' radio buttons are checked last, so their handlers configure the credential fields.
		''' </summary>
		Private Sub UpdateUI()
			Dim conn As DatabaseConnection

			If (IsNothing(Me._currentConnection)) Then
				Return
			End If
			conn = Me._currentConnection
			Select Case conn.TypeOfServer
				Case DatabaseConnection.ServerType.MS_SQL_SERVER
					lblDatabase.Enabled = True
					lblDatabase.Visible = True
					lblDatabase.Text = "Database:"
					tbxDatabase.Enabled = True
					tbxDatabase.Visible = True
					lblServer.Text = "Server:"
					' A server name is typed rather than browsed, so the file browse button is
					' hidden.
					btnBrowseServer.Enabled = False
					btnBrowseServer.Visible = False
					lblPort.Enabled = False
					lblPort.Visible = False
					tbxPort.Enabled = False
					tbxPort.Enabled = False
					tbxPort.Text = ""

					rbtnAuth1.Enabled = True
					rbtnAuth1.Visible = True
					rbtnAuth2.Enabled = True
					rbtnAuth2.Visible = True
					rbtnAuth3.Enabled = False
					rbtnAuth3.Visible = False
					rbtnAuth1.Text = "Windows authentication"
					rbtnAuth2.Text = "SQL Server name/password"

					lblWorkgroupSecurity.Enabled = False
					lblWorkgroupSecurity.Visible = False
					tbxWorkgroupSecurity.Enabled = False
					tbxWorkgroupSecurity.Visible = False
					btnBrowseWorkgroup.Enabled = False
					btnBrowseWorkgroup.Visible = False

					tbxDatabase.Text = conn.DatabaseName
					tbxServer.Text = conn.DatabaseServer
					btnTestConnection.Visible = True

					'Select one of the radio buttons
					rbtnAuth1.Checked = False
					rbtnAuth2.Checked = False

					If (conn.IntegratedSecurity) Then
						rbtnAuth1.Checked = True
					Else
						rbtnAuth2.Checked = True
					End If

				' Azure hides all three authentication options and fills user and password
				' directly, so no CheckedChanged handler runs for it. SaveCurrentConnection always
				' stores it as name/password.
				Case DatabaseConnection.ServerType.MS_SQL_AZURE
					lblDatabase.Enabled = True
					lblDatabase.Visible = True
					lblDatabase.Text = "Database:"
					tbxDatabase.Enabled = True
					tbxDatabase.Visible = True
					lblServer.Text = "Server:"
					btnBrowseServer.Enabled = False
					btnBrowseServer.Visible = False
					lblPort.Enabled = False
					lblPort.Visible = False
					tbxPort.Enabled = False
					tbxPort.Enabled = False
					tbxPort.Text = ""

					rbtnAuth1.Enabled = False
					rbtnAuth1.Visible = False
					rbtnAuth2.Enabled = False
					rbtnAuth2.Visible = False
					rbtnAuth3.Enabled = False
					rbtnAuth3.Visible = False

					rbtnAuth1.Text = "Windows authentication"
					rbtnAuth2.Text = "SQL Server name/password"

					lblWorkgroupSecurity.Enabled = False
					lblWorkgroupSecurity.Visible = False
					tbxWorkgroupSecurity.Enabled = False
					tbxWorkgroupSecurity.Visible = False
					btnBrowseWorkgroup.Enabled = False
					btnBrowseWorkgroup.Visible = False

					tbxDatabase.Text = conn.DatabaseName
					tbxServer.Text = conn.DatabaseServer
					tbxUser.Text = conn.UserName
					tbxPassword.Text = conn.Password

					rbtnAuth1.Checked = False
					rbtnAuth2.Checked = False
					btnTestConnection.Visible = True

				Case DatabaseConnection.ServerType.MS_ACCESS
					lblDatabase.Enabled = False
					lblDatabase.Visible = False
					tbxDatabase.Enabled = False
					tbxDatabase.Visible = False
					lblServer.Text = "Database file:"
					btnBrowseServer.Enabled = True
					btnBrowseServer.Visible = True
					lblPort.Enabled = False
					lblPort.Visible = False
					tbxPort.Enabled = False
					tbxPort.Enabled = False
					tbxPort.Text = ""

					rbtnAuth1.Enabled = True
					rbtnAuth1.Visible = True
					rbtnAuth2.Enabled = True
					rbtnAuth2.Visible = True
					rbtnAuth3.Enabled = True
					rbtnAuth3.Visible = True
					rbtnAuth1.Text = "None"
					rbtnAuth2.Text = "Database password:"
					rbtnAuth3.Text = "Workgroup security"

					tbxServer.Text = conn.DatabaseServer
					rbtnAuth1.Checked = False
					rbtnAuth2.Checked = False
					rbtnAuth3.Checked = False
					btnTestConnection.Visible = True
					' A database password selects it, else a workgroup information file selects
					' workgroup security, else None is selected.
					If (Not IsNothing(conn.DatabasePassword)) Then
						rbtnAuth2.Checked = True
					ElseIf (Not IsNothing(conn.SystemDatabase)) Then
						rbtnAuth3.Checked = True
					Else
						rbtnAuth1.Checked = True
					End If

				Case DatabaseConnection.ServerType.MS_SQL_SERVER_CE
					lblDatabase.Enabled = False
					lblDatabase.Visible = False
					tbxDatabase.Enabled = False
					tbxDatabase.Visible = False
					lblServer.Text = "Database file:"
					btnBrowseServer.Enabled = True
					btnBrowseServer.Visible = True
					lblPort.Enabled = False
					lblPort.Visible = False
					tbxPort.Enabled = False
					tbxPort.Enabled = False
					tbxPort.Text = ""

					rbtnAuth1.Enabled = True
					rbtnAuth1.Visible = True
					rbtnAuth2.Enabled = True
					rbtnAuth2.Visible = True
					rbtnAuth3.Enabled = False
					rbtnAuth3.Visible = False
					rbtnAuth1.Text = "None"
					rbtnAuth2.Text = "Database password:"
					rbtnAuth3.Text = "Workgroup security"

					tbxServer.Text = conn.DatabaseServer
					rbtnAuth1.Checked = False
					rbtnAuth2.Checked = False
					rbtnAuth3.Checked = False
					' The Test button is hidden for SQL Server CE, so its connections cannot be
					' verified from this dialog.
					btnTestConnection.Visible = False
					If (Not IsNothing(conn.DatabasePassword)) Then
						rbtnAuth2.Checked = True
					Else
						rbtnAuth1.Checked = True
					End If

				' Oracle shows only a server box; the database name field is hidden and
				' SaveCurrentConnection does not write a database name for it.
				Case DatabaseConnection.ServerType.ORACLE
					lblDatabase.Enabled = False
					lblDatabase.Visible = False
					tbxDatabase.Enabled = False
					tbxDatabase.Visible = False
					lblServer.Text = "Server:"
					btnBrowseServer.Enabled = False
					btnBrowseServer.Visible = False
					lblPort.Enabled = False
					lblPort.Visible = False
					tbxPort.Enabled = False
					tbxPort.Enabled = False
					tbxPort.Text = ""

					rbtnAuth1.Enabled = True
					rbtnAuth1.Visible = True
					rbtnAuth2.Enabled = True
					rbtnAuth2.Visible = True
					rbtnAuth3.Enabled = False
					rbtnAuth3.Visible = False
					rbtnAuth1.Text = "Windows authentication"
					rbtnAuth2.Text = "Oracle name/password"

					lblWorkgroupSecurity.Enabled = False
					lblWorkgroupSecurity.Visible = False
					tbxWorkgroupSecurity.Enabled = False
					tbxWorkgroupSecurity.Visible = False
					btnBrowseWorkgroup.Enabled = False
					btnBrowseWorkgroup.Visible = False

					tbxServer.Text = conn.DatabaseServer
					rbtnAuth1.Checked = False
					rbtnAuth2.Checked = False
					btnTestConnection.Visible = True

					'Select one of the radio buttons
					If (conn.IntegratedSecurity) Then
						rbtnAuth1.Checked = True
					Else
						rbtnAuth2.Checked = True
					End If

				Case DatabaseConnection.ServerType.MySQL

					lblDatabase.Enabled = True
					lblDatabase.Visible = True
					lblDatabase.Text = "Database:"
					tbxDatabase.Enabled = True
					tbxDatabase.Visible = True
					lblServer.Text = "Server:"
					btnBrowseServer.Enabled = False
					btnBrowseServer.Visible = False
					lblPort.Enabled = True
					lblPort.Visible = True
					tbxPort.Enabled = True
					tbxPort.Enabled = True

					' MySQL offers only name/password authentication, so just the second option is
					' shown.
					rbtnAuth1.Enabled = False
					rbtnAuth1.Visible = False
					rbtnAuth2.Enabled = True
					rbtnAuth2.Visible = True
					rbtnAuth2.Checked = False
					rbtnAuth3.Enabled = False
					rbtnAuth3.Visible = False
					rbtnAuth2.Text = "MySQL name/password"

					lblWorkgroupSecurity.Enabled = False
					lblWorkgroupSecurity.Visible = False
					tbxWorkgroupSecurity.Enabled = False
					tbxWorkgroupSecurity.Visible = False
					btnBrowseWorkgroup.Enabled = False
					btnBrowseWorkgroup.Visible = False

					tbxDatabase.Text = conn.DatabaseName
					tbxServer.Text = conn.DatabaseServer
					' Unlike the other types, MySQL shows the port box and fills it from the
					' connection's Port.
					tbxPort.Text = conn.Port
					btnTestConnection.Visible = True

					rbtnAuth2.Checked = True
					' The handler is also called directly, so the user and password boxes are
					' filled from this connection even if the Checked change raised no event.
					rbtnAuth2_CheckedChanged(Nothing, Nothing)
			End Select

		End Sub

		''' <summary>
		''' Validates the form for the current connection's type and copies its values into that
		''' connection. It returns False after showing a message when a required field is empty, and
		''' True when there is no current connection. Callers use False to stop switching, testing
		''' or closing.
		''' </summary>
		Private Function SaveCurrentConnection() As Boolean
			Dim conn As BaseClasses.Configuration.DatabaseConnection

			If (IsNothing(Me._currentConnection)) Then
				Return True
			End If
			conn = Me._currentConnection
			Select Case conn.TypeOfServer
				Case DatabaseConnection.ServerType.MS_SQL_SERVER
					' Validation comes before any assignment. For example, a SQL Server entry with
					' an empty Database box shows the message and returns False with the
					' connection unchanged.
					If (tbxDatabase.Text.Length = 0) Or (tbxServer.Text.Length = 0) Then
						MessageBox.Show("Please enter values for both the Database and Server names.", _
							"Missing Values", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						Return False
					End If
					conn.DatabaseName = tbxDatabase.Text
					conn.DatabaseServer = tbxServer.Text

					' Windows authentication clears the stored name and password so they are not
					' kept alongside integrated security.
					If (rbtnAuth1.Checked) Then
						conn.IntegratedSecurity = True
						conn.UserName = Nothing
						conn.Password = Nothing
					Else
						conn.IntegratedSecurity = False
						conn.UserName = tbxUser.Text
						conn.Password = tbxPassword.Text
					End If

				Case DatabaseConnection.ServerType.MS_SQL_AZURE
					If (tbxDatabase.Text.Length = 0) Or (tbxServer.Text.Length = 0) Then
						MessageBox.Show("Please enter values for both the Database and Server names.", _
							"Missing Values", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						Return False
					End If
					conn.DatabaseName = tbxDatabase.Text
					conn.DatabaseServer = tbxServer.Text
					' Credentials are taken from the text boxes regardless of the radio buttons,
					' which UpdateUI hides for Azure.
					conn.IntegratedSecurity = False
					conn.UserName = tbxUser.Text
					conn.Password = tbxPassword.Text

				Case DatabaseConnection.ServerType.MS_ACCESS
					If (tbxServer.Text.Length = 0) Then
						MessageBox.Show("Please select a database file.", _
							"Select Database File", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						Return False
					End If

					conn.DatabaseServer = tbxServer.Text
					' Exactly one of the three options decides which credential fields are kept;
					' the others are set to Nothing. If none is checked, only the file path is
					' written.
					If rbtnAuth1.Checked = True Then
						conn.UserName = Nothing
						conn.Password = Nothing
						conn.DatabasePassword = Nothing
						conn.SystemDatabase = Nothing

					ElseIf rbtnAuth2.Checked Then
						If (tbxPassword.Text.Length = 0) Then
							MessageBox.Show("Please select a database password.", _
							  "Select Password", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							Return False
						End If
						conn.UserName = Nothing
						conn.Password = Nothing
						conn.DatabasePassword = tbxPassword.Text
						conn.SystemDatabase = Nothing

					ElseIf rbtnAuth3.Checked Then
						' Workgroup security requires all three of user name, password and
						' workgroup file before anything beyond the file path is stored.
						If (tbxUser.Text.Length = 0) Or (tbxPassword.Text.Length = 0) Then
							MessageBox.Show("Please select a user name and password.", _
								"Missing Values", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							Return False
						End If
						If (tbxWorkgroupSecurity.Text.Length = 0) Then
							MessageBox.Show("Please select a workgroup information file.", _
								"Select Workgroup Information File", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							Return False
						End If

						conn.UserName = tbxUser.Text
						conn.Password = tbxPassword.Text
						conn.DatabasePassword = Nothing
						conn.SystemDatabase = tbxWorkgroupSecurity.Text
					End If

				Case DatabaseConnection.ServerType.MS_SQL_SERVER_CE
					If (tbxServer.Text.Length = 0) Then
						MessageBox.Show("Please select a database file.", _
							"Select Database File", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						Return False
					End If

					conn.DatabaseServer = tbxServer.Text
					If rbtnAuth1.Checked = True Then
						conn.UserName = Nothing
						conn.Password = Nothing
						conn.DatabasePassword = Nothing
						conn.SystemDatabase = Nothing
					ElseIf rbtnAuth2.Checked Then
						If (tbxPassword.Text.Length = 0) Then
							MessageBox.Show("Please select a database password.", _
							  "Select Password", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							Return False
						End If

						conn.UserName = Nothing
						conn.Password = Nothing
						conn.DatabasePassword = tbxPassword.Text
						conn.SystemDatabase = Nothing
					End If

				Case DatabaseConnection.ServerType.ORACLE
					If (tbxServer.Text.Length = 0) Then
						MessageBox.Show("Please enter a Server name.", _
							"Missing Values", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						Return False
					End If
					conn.DatabaseServer = tbxServer.Text
					If (rbtnAuth1.Checked) Then
						conn.IntegratedSecurity = True
						conn.UserName = Nothing
						conn.Password = Nothing
					Else
						conn.IntegratedSecurity = False
						conn.UserName = tbxUser.Text
						conn.Password = tbxPassword.Text
					End If

				Case DatabaseConnection.ServerType.MySQL
					If (tbxDatabase.Text.Length = 0) Or (tbxServer.Text.Length = 0) Then
						MessageBox.Show("Please enter values for both the Database and Server names.", _
							"Missing Values", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						Return False
					End If
					' Name and server are assigned before the port check, so an empty port returns
					' False after these two fields have already changed, but without caching the
					' connection.
					conn.DatabaseName = tbxDatabase.Text
					conn.DatabaseServer = tbxServer.Text
					If (tbxPort.Text.Length = 0) Then
						MessageBox.Show("Please enter a Port number.", _
							"Missing Values", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						Return False
					End If
					conn.Port = tbxPort.Text
					conn.UserName = tbxUser.Text
					conn.Password = tbxPassword.Text

			End Select

			' Caching under ConnectionName lets reselection and OK find this edited connection; a
			' second save of the same name simply replaces it.
			Me._updatedConnections.Item(conn.ConnectionName) = conn
			Return True

		End Function

		Private Sub btnTestConnection_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
			Handles btnTestConnection.Click

			' Saving first makes the test use what is on screen rather than the last stored
			' values.
			If SaveCurrentConnection() = False Then
				Return
			End If

			If Not IsNothing(Me._currentConnection) AndAlso VerifyConnection(Me._currentConnection) Then
				MessageBox.Show("The database connection was verified successfully.", "Connection verified", MessageBoxButtons.OK)
			End If
		End Sub

		Private Sub btnReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
			Handles btnReset.Click
			Dim strConnection As String

			' Clears pending edits for every connection, not just the selected one, then reloads
			' the selected connection from the original list and redraws.
			Me._updatedConnections.Clear()

			strConnection = CStr(lbxConnections.SelectedItem)
			Me._currentConnection = Me.DatabaseConnections.Item(strConnection)
			UpdateUI()
		End Sub

		Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
			Handles btnOK.Click
			Dim conn, updatedConnection As BaseClasses.Configuration.DatabaseConnection

			' Disabling the button prevents a second click while connections are written and
			' scripts run; both Finally blocks re-enable it.
			btnOK.Enabled = False
			Try
				If SaveCurrentConnection() = False Then
					' Setting DialogResult to None keeps the form open on this click, so the user
					' can correct the field named in the message.
					Me.DialogResult = System.Windows.Forms.DialogResult.None
					btnOK.Enabled = True
					Return
				End If

				Try
					Me.Cursor = Cursors.WaitCursor

					' Walks the original list so connections are written back in list order. Only
					' names present in the cache are updated, and each update is followed by the
					' stored-procedure script for that connection. The script's Boolean result is
					' not checked.
					For Each conn In Me.DatabaseConnections.GetConnectionList()
						If Me._updatedConnections.ContainsKey(conn.ConnectionName) Then
							updatedConnection = CType(Me._updatedConnections(conn.ConnectionName), BaseClasses.Configuration.DatabaseConnection)
							If Not IsNothing(updatedConnection) Then
								Me.DatabaseConnections.Update(updatedConnection)
								LoadStoredProceduresInDB(updatedConnection)
							End If
						End If
					Next


				Catch ex As Exception
					Throw ex
				Finally
					' Resets to the arrow cursor rather than to whatever cursor was showing
					' before.
					Me.Cursor = Cursors.Arrow
				End Try
			Finally
				btnOK.Enabled = True
			End Try
		End Sub

		''' <summary>
		''' Returns True when a connection can be opened and closed with the given settings.
		''' Otherwise it shows a message ending with the shared Web.config advice and returns False.
		''' The cursor is restored on every return path.
		''' </summary>
		Private Function VerifyConnection(ByVal connection As BaseClasses.Configuration.DatabaseConnection) As Boolean
			Dim message As String = vbCrLf & "Your deployed application will not run properly. " & vbCrLf & "Please make sure the database connections are configured properly in your application’s Web.config file."
			Dim previousCursor As System.Windows.Forms.Cursor

			previousCursor = Me.Cursor
			Me.Cursor = Cursors.WaitCursor

			Try
				'Check to see if file exists for Microsoft Access connection
				If connection.TypeOfServer = DatabaseConnection.ServerType.MS_ACCESS AndAlso Not System.IO.File.Exists(connection.DatabaseServer) Then
					Dim errorString As String = "Unable to connect to database " & connection.DatabaseServer & ".  The file does not exist."
					MessageBox.Show(errorString & message, "Unable to verify connection", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					Me.Cursor = previousCursor
					Return False
				End If

				' MySQL goes through the MySQL client with ToConnectionString; every other type is
				' opened through OLE DB with ToOleDBConnectionString. The connection is only
				' opened and closed; no query is run.
				If connection.TypeOfServer = DatabaseConnection.ServerType.MySQL Then
					Dim myConn As New MySqlConnection(connection.ToConnectionString())
					myConn.Open()
					myConn.Close()
				Else
					Dim dbConn As New OleDbConnection(connection.ToOleDBConnectionString())
					dbConn.Open()
					dbConn.Close()
				End If

				Me.Cursor = previousCursor
				Return True
			Catch ex As Exception
				Dim errorString As String

				' Some errors are pretty scary so try to simplify it to the most likely problem
				errorString = ""
				' SQL Server errors get extra hints. When the database name is Nothing or only
				' blanks, for example "  ", which trims to "", the message also mentions the
				' account's default database.
				If connection.TypeOfServer = DatabaseConnection.ServerType.MS_SQL_SERVER Then
					If connection.DatabaseName Is Nothing OrElse connection.DatabaseName.Trim() = "" Then
						errorString = "Unable to connect to " & connection.DatabaseServer & " server.  Error: " & ex.Message & _
							 vbCrLf & vbCrLf & "Please make sure your database is running and your database account is still valid.  In addition, make sure that the database user has access to its default database.  Also, the SQL Server name could either be " & _
						  connection.DatabaseServer & " or " & connection.DatabaseServer & "\[instance name]."
					Else
						errorString = "Unable to connect to " & connection.DatabaseName & " database on " & connection.DatabaseServer & " server.  Error: " & ex.Message & _
							 vbCrLf & vbCrLf & "Please make sure your database is running and your database account is still valid.  Also, the SQL Server name could either be " & _
						  connection.DatabaseServer & " or " & connection.DatabaseServer & "\[instance name]."
					End If
				Else
					errorString = "Unable to connect to " & connection.DatabaseServer & " server.  Error: " & ex.Message
				End If

				Me.Cursor = previousCursor
				MessageBox.Show(errorString & message, "Unable to verify connection", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Return False
			End Try
		End Function

		''' <summary>
		''' Runs StoredProcedures\LoadStoredProcedures.bat under the application directory, if
		''' present, against one connection. It returns True when the script is absent or has
		''' exited, and False only when starting it throws.
		''' </summary>
		Private Function LoadStoredProceduresInDB(ByVal dbCon As BaseClasses.Configuration.DatabaseConnection) As Boolean
			Dim args As String = ""
			Dim scriptPath As String

			scriptPath = System.IO.Path.Combine(Me.AppDirectory, "StoredProcedures\LoadStoredProcedures.bat")
			If System.IO.File.Exists(scriptPath) Then
				' For example, application "App", directory C:\A, server S and database D produce
				' ` App "C:\A" "S" "D"`. The user name and password are appended unquoted only
				' when integrated security is off, followed by "> LoadStoredProcedures.log".
				args = " " & Me.AppName & " """ & Me.AppDirectory & """ """ & _
						dbCon.DatabaseServer & """ """ & dbCon.DatabaseName & """"
				If dbCon.IntegratedSecurity = False Then
					args = args & " " & dbCon.UserName & " " & dbCon.Password
				End If
				args = args & " > LoadStoredProcedures.log"
				Try
					' The process working directory is switched to the StoredProcedures folder and
					' is not switched back afterward.
					System.IO.Directory.SetCurrentDirectory(Me.AppDirectory & "\StoredProcedures")
					Dim p As System.Diagnostics.Process
					Dim psiNew As System.Diagnostics.ProcessStartInfo = New System.Diagnostics.ProcessStartInfo(scriptPath, args)
					psiNew.RedirectStandardOutput = False
					psiNew.ErrorDialog = True
					psiNew.CreateNoWindow = True
					psiNew.UseShellExecute = False
					p = System.Diagnostics.Process.Start(psiNew)
					' Polls for the script to end: each pass waits up to 2 s, sleeps 2 s more,
					' then repaints the dialog so it does not appear frozen while the script runs.
					' The script's exit code is not examined.
					While p.WaitForExit(2000) = False
						System.Threading.Thread.Sleep(2000)
						Me.Refresh()
					End While
				Catch ex As Exception
					MessageBox.Show(ex.Message, "Unable to load stored procedures", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					Return False
				End Try
			End If
			Return True
		End Function

#End Region

#Region "Data Members"
		''' <summary>
		''' The connection currently shown in the form, either from the cache or from the original
		''' list; Nothing only before the first selection.
		''' </summary>
		Private _currentConnection As BaseClasses.Configuration.DatabaseConnection
		Private _updatedConnections As Hashtable
		''' <summary>
		''' Passed to the stored-procedure script as its first arguments and used to locate the
		''' script folder.
		''' </summary>
		Private _appName, _appDirectory As String
		Private _databaseConnections As DatabaseConnectionList
#End Region

#Region "Properties"
		''' <summary>
		''' The connection list supplied at construction; it fills the list box, serves unedited
		''' connections and receives updates on OK.
		''' </summary>
		Friend Property DatabaseConnections() As DatabaseConnectionList
			Get
				Return Me._databaseConnections
			End Get
			Set(ByVal value As DatabaseConnectionList)
				Me._databaseConnections = value
			End Set
		End Property

		Friend Property AppName() As String
			Get
				Return Me._appName
			End Get
			Set(ByVal value As String)
				Me._appName = value
			End Set
		End Property

		Friend Property AppDirectory() As String
			Get
				Return Me._appDirectory
			End Get
			Set(ByVal value As String)
				Me._appDirectory = value
			End Set
		End Property

#End Region

	End Class

#End Region

End Namespace
