' Provides the Oracle page of the database connection wizard: it lists TNS aliases as candidate
' servers, collects integrated or user/password credentials, and checks, saves, displays and tests
' the connection for the entry the owning DatabaseServerSelection control has selected. The alias
' list is parsed once into a shared cache, which the refresh button clears and reloads. Every UI
' event checks the owner's change-notification flag and reports edits through
' ProcessChangeHappened. Code that changes the combo text on purpose wraps the change in
' SuspendChangeNotification and ResumeChangeNotification, so its own events don't count as user
' edits.
Imports Microsoft.Win32
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Logging
Imports BaseClasses.Utils
Imports System.Windows.Forms

Namespace DesignerUI
Partial Friend Class ConnectionInfoOracle
	Inherits BaseConnectionInfoControl

	''' <summary>
	''' Tag passed to every Tracking.SaveTrack call so logged actions can be traced to this page.
	''' </summary>
	Private Shared myLocation As String = "ConnectionInfoOracle"

	''' <summary>
	''' The base constructor must run first because the handlers and overrides read the owner
	''' through DatabaseCtl. InitializeUI must follow InitializeComponent because it sets properties
	''' on the tip controls that method creates.
	''' </summary>
	Friend Sub New(ByVal dbCtl As DatabaseServerSelection)
		MyBase.New(dbCtl)
		InitializeComponent()
		InitializeUI()
		InitializeServerList()
	End Sub

	''' <summary>
	''' Loads the info tip's text from this class's resources and gives the user tip the shared
	''' base-class text, with short show delays and a long stay-up time.
	''' </summary>
	Private Sub InitializeUI()
		Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(ConnectionInfoOracle))
		Me.InfoTip1.InfoText = resources.GetString("InfoTip1.InfoText")
		Me.userDescriptionTip.AutomaticDelay = 100
		Me.userDescriptionTip.AutoPopDelay = 30000
		Me.userDescriptionTip.InfoText = BaseConnectionInfoControl.UserInfoTipText
		Me.userDescriptionTip.InitialDelay = 100
	End Sub

	''' <summary>
	''' Shared by every instance, so the TNS aliases are parsed at most once until the refresh
	''' button sets this back to Nothing.
	''' </summary>
	Private Shared ServerList As ArrayList = Nothing

	''' <summary>
	''' Only empties the combo and fills the cache. The combo is refilled later by
	''' DisplayPossibleServers, which filters the cached aliases.
	''' </summary>
	Private Sub InitializeServerList()
		cbxServerList.Items.Clear()
		GetServerList()
	End Sub

	''' <summary>
	''' Returns the cache when it is already set. Otherwise it parses the TNS entries and adds each
	''' entry's alias in file order. The cache is assigned before parsing, so a parse that throws
	''' partway leaves a partial, non-Nothing list that later calls will reuse.
	''' </summary>
	Private Function GetServerList() As ArrayList
		If Not ServerList Is Nothing Then Return ServerList

		ServerList = New ArrayList
		Try
			Dim tnsParser As New CSharpUtilities.Oracle.TnsParser
			tnsParser.Parse()
			Dim entries As CSharpUtilities.Oracle.TnsEntryCollectionType = _
				tnsParser.TnsFileEntries
			If Not entries Is Nothing Then
				Dim entry As CSharpUtilities.Oracle.TnsEntryType
				For Each entry In CType(entries, ArrayList)
					ServerList.Add(entry.Alias)
				Next entry
			End If
			Return ServerList
		Catch ex As Exception
			'Can't find any Oracle instances.
		End Try
	End Function

	''' <summary>
	''' Enables or disables the find button, the combo and its label as one group.
	''' </summary>
	Friend Overrides Sub EnableServerSelection(ByVal enabled As Boolean)
		btnFind.Enabled = enabled
		cbxServerList.Enabled = enabled
		lblServerList.Enabled = enabled
	End Sub

	''' <summary>
	''' Trimmed so that stray spaces around a typed name never reach validation, saving or the
	''' owner's list.
	''' </summary>
	Friend Overrides Function GetCurrentServerName() As String
		Return cbxServerList.Text.Trim()
	End Function

	''' <summary>
	''' When selected, it picks the first alias if there is one and gives the combo focus. Otherwise
	''' it only removes the text highlight and keeps the text.
	''' </summary>
	Friend Overrides Sub SelectCurrentServer(ByVal selected As Boolean)
		If selected Then
			If cbxServerList.Items.Count > 0 Then cbxServerList.SelectedIndex = 0
			cbxServerList.Focus()
			cbxServerList.Select()
		Else
			cbxServerList.SelectionLength = 0
		End If
	End Sub

	''' <summary>
	''' Checks run cheapest first: empty name, protocol prefix, the new-server placeholder,
	''' duplicates, unlisted names, and only then a live connection attempt. Every failure except
	''' the unlisted-name prompt marks a control through ValidationFailed and shows an error before
	''' returning False.
	''' </summary>
	Friend Overrides Function ValidateCurrentServer() As Boolean
		Dim serverName As String = GetCurrentServerName()
		'Make sure serverName is not empty
		If serverName = "" Then
			DatabaseCtl.ValidationFailed(Me.cbxServerList, False)
			Dim tmpName As String = "Missing Server Name"
			Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, tmpName)
            WizardUtils.ShowError(Me.Parent, tmpName, _
                                   "Please enter a database server name.")
			Return False
		End If

		If StringUtils.InvariantUCase(serverName).StartsWith("HTTP:") Or StringUtils.InvariantUCase(serverName).StartsWith("HTTPS:") Then
			DatabaseCtl.ValidationFailed(Me.cbxServerList, True)
			Dim strError As String = "Please enter a valid machine name.  A valid machine name may be any of the following: an IP address, e.g. 203.0.113.17; a computer on your intranet, e.g. mymachine; or a machine on the Internet, e.g. mymachine.mycompany.com.  Do not include a protocol such as http in your machine name."
			Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, _
				"Invalid Server Name: " & strError)
			WizardUtils.ShowError(Me.Parent, "Invalid Server Name", strError)
			Return False
		End If

		' Writes the trimmed name back, for example "  orcl " becomes "orcl". Notifications are
		' suspended so the resulting TextChanged isn't counted as a user edit.
		If cbxServerList.Text <> serverName Then
			Try
				Me.DatabaseCtl.SuspendChangeNotification()
				cbxServerList.Text = serverName
			Finally
				Me.DatabaseCtl.ResumeChangeNotification()
			End Try
		End If

		' The placeholder entry has no real server behind it, so it passes without building or
		' testing a connection.
		If StringUtils.InvariantUCase(serverName).Equals(StringUtils.InvariantUCase("<New Server>")) Then
			'We don't need to verify the Connection
			Return True
		End If

		' A fresh connection is built from the current UI values, so the stored connection stays
		' unchanged while validating.
		Dim conn As BaseClasses.Configuration.DatabaseConnection = New BaseClasses.Configuration.DatabaseConnection
		conn.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.Oracle
		conn.DatabaseServer = serverName
		conn.IntegratedSecurity = Me.btnUseWinAuthentication.Checked
		conn.UserName = Me.tbxUserName.Text
		conn.Password = Me.txtPassword.Text
		' A match found at the current list index is the entry being edited and is allowed. For
		' example, a match at index 0 while index 2 is being edited is rejected as a duplicate.
		If Me.DatabaseCtl.lstConnectedServers.FindStringExact(conn.DatabaseServerDisplayName) >= 0 _
		And Me.DatabaseCtl.lstConnectedServers.FindStringExact(conn.DatabaseServerDisplayName) <> Me.DatabaseCtl.CurrentListIndex Then
			Me.DatabaseCtl.ValidationFailed(Me.cbxServerList, True)
			Dim strError As String = "The database server named " & serverName & " is already configured.  Please select another."
			Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, "Duplicate Database Server: " & strError)
			WizardUtils.ShowError(Me.Parent, "Duplicate Database Server", strError)
			Return False
		End If

		' The warning appears only when the alias list has entries. An empty or missing list skips
		' the prompt, and choosing OK lets validation go on to the connection test.
		If Not IsNothing(ServerList) AndAlso ServerList.Count > 0 AndAlso Not ServerList.Contains(serverName) Then
			Me.DatabaseCtl.RaiseConnectionValidationFailed(Me, New System.EventArgs)
			Dim message As String = "The database server you entered is not in the current server list.  " & _
				"If this is an invalid machine name, attempting to connect to it may take a while to time out.  Press OK to continue."
			Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, message)
			Dim result As DialogResult = MessageBox.Show(message, _
				"Unlisted Database Server", _
				MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
			If result = DialogResult.Cancel Then
				DatabaseCtl.ValidationFailed(Me.cbxServerList, True)
				Tracking.SaveTrack(myLocation, TrackItem.UserAction.ErrorReply, "Reply Cancel")
				Return False
			Else
				Tracking.SaveTrack(myLocation, TrackItem.UserAction.ErrorReply, "Reply OK")
			End If
		End If

		' The status bar shows progress during the possibly slow check and is cleared on both the
		' failure and success paths.
		Dim mainForm As Main.MainForm = Main.MainForm.Instance
		mainForm.objMainStatusBar.Text = _
			"Connecting to " & serverName & " database server..."
		Dim errorMessage As String = ""
		'Ok, we now want to validate this database server
        If Not GalvaVik.Designer.SchemaLookup.VerifyConnection(conn, errorMessage, True, False) Then
			mainForm.objMainStatusBar.Text = ""
            'Failed, show error message
            If Me.tbxUserName.Enabled Then
                DatabaseCtl.ValidationFailed(Me.tbxUserName, True)
            ElseIf Me.cbxServerList.Enabled Then
                DatabaseCtl.ValidationFailed(Me.cbxServerList, True)
            Else
                DatabaseCtl.ValidationFailed(Me.DatabaseCtl.lstConnectedServers, True)
            End If
			Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMessage)
		WizardUtils.ShowError(Me.Parent, "Error Connecting To Database", errorMessage)
			Return False
		End If
		mainForm.objMainStatusBar.Text = ""

		Return True
	End Function

	''' <summary>
	''' Writes the trimmed name and the credentials into the owner's current connection object and
	''' always returns True. Under integrated security the stored user name and password are blanked
	''' so stale credentials aren't kept.
	''' </summary>
	Friend Overrides Function SaveCurrentServer() As Boolean
		Dim serverName As String = GetCurrentServerName()
		Dim conn As BaseClasses.Configuration.DatabaseConnection = Me.DatabaseCtl.CurrentConnection
		conn.DatabaseServer = serverName

		If Me.btnUseWinAuthentication.Checked Then
			conn.IntegratedSecurity = True
			conn.UserName = ""
			conn.Password = ""
		Else
			conn.IntegratedSecurity = False
			conn.UserName = Me.tbxUserName.Text
			conn.Password = Me.txtPassword.Text
		End If

		Return True
	End Function

	''' <summary>
	''' Setting btnSpecificUserPassword.Checked raises its handler, which clears both text boxes.
	''' That is why the stored credentials are written only after both radio buttons are set.
	''' </summary>
	Friend Overrides Sub DisplayCurrentServer()
		Dim connection As BaseClasses.Configuration.DatabaseConnection = Me.DatabaseCtl.CurrentConnection
		If Not connection Is Nothing Then
			Me.gbServerInformation.Text = "Database Connection Information" _
			 & " - " & BaseClasses.Configuration.DatabaseConnection.ServerTypeToString(connection.TypeOfServer)

			Me.btnUseWinAuthentication.Checked = connection.IntegratedSecurity
			Me.btnSpecificUserPassword.Checked = Not connection.IntegratedSecurity
			If connection.IntegratedSecurity Then
				Me.tbxUserName.Text = ""
				Me.txtPassword.Text = ""
			Else
				Me.tbxUserName.Text = connection.UserName
				Me.txtPassword.Text = connection.Password
			End If

			btnFind.Enabled = True
			cbxServerList.Enabled = True
			cbxServerList.Select(0, 0)
			cbxServerList.SelectionLength = 0
			DisplayPossibleServers()
		End If
	End Sub

	''' <summary>
	''' Passes Nothing as the sender so the handler skips ProcessChangeHappened. The change is
	''' pushed to the owner's list without being counted as a user edit.
	''' </summary>
	Friend Overrides Sub TriggerServerChanged()
		Me.cbxServerList_SelectedIndexChanged(Nothing, Nothing)
	End Sub

	''' <summary>
	''' Fills the combo with aliases that aren't already configured, plus the current server even
	''' when it is configured. For example, with ORCL and DEV configured, ORCL current, and aliases
	''' orcl, dev and test, the combo shows orcl and test, and orcl is selected.
	''' </summary>
	Private Sub DisplayPossibleServers()

		'Need to cache the list of servers connected to
		Dim ConnectedServers As Hashtable = New Hashtable
		Dim dbConn As BaseClasses.Configuration.DatabaseConnection
		' Names are keyed in upper case so matching ignores case. Every item in the owner's list
		' must be a DatabaseConnection, because the loop variable is of that type.
		For Each dbConn In DatabaseCtl.lstConnectedServers.Items
			If Not ConnectedServers.ContainsKey(StringUtils.InvariantUCase(dbConn.DatabaseServer)) Then _
				ConnectedServers.Add(StringUtils.InvariantUCase(dbConn.DatabaseServer), "")
		Next dbConn

		Me.cbxServerList.SuspendLayout()
		Me.cbxServerList.Items.Clear()
		Dim newItem As Web.UI.WebControls.ListItem = Nothing
		If Not IsNothing(ServerList) Then
			Dim index As Integer = 0

			For Each server As String In ServerList
				If Not ConnectedServers.ContainsKey(StringUtils.InvariantUCase(server)) _
					 Or StringUtils.InvariantUCase(DatabaseCtl.CurrentServer).Equals(StringUtils.InvariantUCase(server)) Then
					Dim newDisplayItem As New Web.UI.WebControls.ListItem(server)
					Me.cbxServerList.Items.Add(newDisplayItem)
					If StringUtils.InvariantUCase(server).Equals(StringUtils.InvariantUCase(Me.DatabaseCtl.CurrentServer)) Then
						newItem = newDisplayItem
					End If
				End If
			Next
		End If
		Try
			Me.DatabaseCtl.SuspendChangeNotification()
			' When no alias matches the current server, the name is shown as free text instead.
			' The new-server placeholder is shown as an empty box so the user can type a name.
			If Me.cbxServerList.Items.Count > 0 And Not IsNothing(newItem) Then
				Me.cbxServerList.SelectedItem = newItem
			Else
				If StringUtils.InvariantUCase(Me.DatabaseCtl.CurrentServer) = StringUtils.InvariantUCase("<New Server>") Then
					Me.cbxServerList.Text = ""
				Else
					Me.cbxServerList.Text = Me.DatabaseCtl.CurrentServer
				End If
			End If
		Finally
			Me.DatabaseCtl.ResumeChangeNotification()
		End Try
		Me.cbxServerList.ResumeLayout(True)
	End Sub

	''' <summary>
	''' The test button's state is updated even while notifications are suspended. After that, it
	''' writes back the trimmed text and renames the owner's list entry to match.
	''' </summary>
	Private Sub cbxServerList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxServerList.SelectedIndexChanged
		Dim newServer As String = GetCurrentServerName()
		Me.btnTestConnection.Enabled = (newServer.Length > 0)
		If DatabaseCtl.IsChangeNotificationSuspended Then Exit Sub
		If Not IsNothing(sender) Then
			DatabaseCtl.ProcessChangeHappened()
		End If

		Try
			DatabaseCtl.SuspendChangeNotification()

			If cbxServerList.Text <> newServer Then cbxServerList.Text = newServer

			If Not IsNothing(DatabaseCtl.CurrentConnection) Then
				Dim dbConn As BaseClasses.Configuration.DatabaseConnection = DatabaseCtl.CurrentConnection
				DatabaseCtl.UpdateDbServerListName(newServer)
			End If
		Finally
			DatabaseCtl.ResumeChangeNotification()
		End Try
	End Sub

	''' <summary>
	''' Each edit renames the owner's list entry to the trimmed text, with notifications suspended
	''' so the rename can't feed back into this handler.
	''' </summary>
	Private Sub cbxServerList_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxServerList.TextChanged
		Dim newServer As String = GetCurrentServerName()
		Me.btnTestConnection.Enabled = (newServer.Length > 0)
		If DatabaseCtl.IsChangeNotificationSuspended Then Exit Sub
		DatabaseCtl.ProcessChangeHappened()

		Try
			DatabaseCtl.SuspendChangeNotification()

			DatabaseCtl.UpdateDbServerListName(newServer)
		Finally
			DatabaseCtl.ResumeChangeNotification()
		End Try
	End Sub

	Private Sub btnTestConnection_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTestConnection.Click
		Dim coninfo As System.Text.StringBuilder = GetConnectInfo()
		Tracking.SaveTrack(myLocation, "TestConnection", coninfo.ToString())

		' Validation runs first and may show its own dialogs. The test then uses a copy, so
		' unsaved edits reach only the copy and never the stored connection. End processing is
		' always raised, even when an exception is shown.
		Try
			DatabaseCtl.RaiseStartProcessing(Me, New System.EventArgs)
			' Validation goes through the owner so its own validation flow runs. A failure there
			' has already shown its own message, so this handler simply exits.
			If Not DatabaseCtl.ValidateCurrentServer() Then Exit Sub

			Dim conn As BaseClasses.Configuration.DatabaseConnection = _
			  Me.DatabaseCtl.CurrentConnection
			If conn Is Nothing Then Exit Sub

			'Make a copy of the connection
			Dim connectionCopy As BaseClasses.Configuration.DatabaseConnection = _
			  New BaseClasses.Configuration.DatabaseConnection(conn)
			' When nothing was edited, the stored values are tested as they are. Under integrated
			' security the copy keeps whatever user name and password it already had.
			If Me.DatabaseCtl.ConnectionInformationChanged Then
				connectionCopy.DatabaseServer = Me.GetCurrentServerName()
				connectionCopy.IntegratedSecurity = Me.btnUseWinAuthentication.Checked
				If Not connectionCopy.IntegratedSecurity Then
					connectionCopy.UserName = Me.tbxUserName.Text
					connectionCopy.Password = Me.txtPassword.Text
				End If
			End If

			Dim mainForm As Main.MainForm = Main.MainForm.Instance
			mainForm.objMainStatusBar.Text = _
			  "Testing " & connectionCopy.DatabaseServer & " database server..."
			Dim errorMessage As String = ""

			If Not GalvaVik.Designer.SchemaLookup.VerifyConnection(connectionCopy, errorMessage, True, False) Then
				mainForm.objMainStatusBar.Text = ""
				Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMessage)
			WizardUtils.ShowError(Me.Parent, "Error Connecting To Database", errorMessage)
				Exit Sub
			Else
				mainForm.objMainStatusBar.Text = ""

				Tracking.SaveTrack(myLocation, "TestConnection", "OK")
			WizardUtils.ShowInfo(Me.Parent, "Test Results", "The database connection was verified successfully.")
			End If

		Catch ex As Exception
			Main.MainForm.Instance.objMainStatusBar.Text = ""
			Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, ex.Message)
			WizardUtils.ShowError(Me.Parent, "Error Connecting To Database", ex.Message)
		Finally
			DatabaseCtl.RaiseEndProcessing(Me, New System.EventArgs)
		End Try
	End Sub

	''' <summary>
	''' Exits when notifications are suspended, which also avoids a nested refresh. Because it
	''' returns before suspending, the Finally block's resume is only reached when a matching
	''' suspend was made.
	''' </summary>
	Private Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFind.Click
		If DatabaseCtl.IsChangeNotificationSuspended Then Exit Sub

		Try
			DatabaseCtl.SuspendChangeNotification()

			DatabaseCtl.RaiseStartProcessing(Me, New System.EventArgs)
			' Clearing the shared cache forces GetServerList to parse the TNS entries again, for
			' every instance of this page.
			ServerList = Nothing
			Dim mainForm As Main.MainForm = Main.MainForm.Instance
			mainForm.objMainStatusBar.Text = "Refreshing list of servers..."
			cbxServerList.Enabled = False
			btnFind.Enabled = False
			cbxServerList.Select(0, 0)
			InitializeServerList()
			DisplayPossibleServers()

			mainForm.objMainStatusBar.Text = ""
			btnFind.Enabled = True
			cbxServerList.Enabled = True
			cbxServerList.Focus()
			cbxServerList.Select()

			' The number of listed servers is logged as the result of the search.
			Dim sLength As String = cbxServerList.Items.Count.ToString()
			Tracking.SaveTrack(myLocation, "Find", sLength)
		Catch ex As Exception
			'Some error occurred getting a list of servers - don't let the exception
			'go up the stack (or else we may prevent the user from ever moving on).
			'This may occur for example for a non-supported database version
			Main.MainForm.Instance.objMainStatusBar.Text = ""
			btnFind.Enabled = True
			cbxServerList.Enabled = True
			Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, ex.Message)
			WizardUtils.ShowError(Me.Parent, "Error Refreshing Server List", ex.Message)
		Finally
			DatabaseCtl.RaiseEndProcessing(Me, New System.EventArgs)
			DatabaseCtl.ResumeChangeNotification()
		End Try
	End Sub

	''' <summary>
	''' Both text boxes are cleared on every toggle, in either direction and even during a
	''' programmatic change. Only the change report and the focus move are skipped while
	''' notifications are suspended.
	''' </summary>
	Private Sub btnSpecificUserPassword_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSpecificUserPassword.CheckedChanged
		Me.lblUserName.Enabled = Me.btnSpecificUserPassword.Checked
		Me.tbxUserName.Enabled = Me.btnSpecificUserPassword.Checked
		Me.tbxUserName.Text = ""
		Me.lblPassword.Enabled = Me.btnSpecificUserPassword.Checked
		Me.txtPassword.Enabled = Me.btnSpecificUserPassword.Checked
		Me.txtPassword.Text = ""
		If DatabaseCtl.IsChangeNotificationSuspended Then Exit Sub
		DatabaseCtl.ProcessChangeHappened()

		Me.tbxUserName.Select()
		Me.tbxUserName.Focus()
	End Sub

	Private Sub btnUseWinAuthentication_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUseWinAuthentication.CheckedChanged
		If DatabaseCtl.IsChangeNotificationSuspended Then Exit Sub
		DatabaseCtl.ProcessChangeHappened()
	End Sub

	''' <summary>
	''' Any key press in either credential box counts as an edit, including keys that leave the text
	''' unchanged.
	''' </summary>
	Private Sub txtPassword_tbxUserName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbxUserName.KeyDown, txtPassword.KeyDown
		If DatabaseCtl.IsChangeNotificationSuspended Then Exit Sub
		DatabaseCtl.ProcessChangeHappened()
	End Sub

	''' <summary>
	''' Opens the info tip exactly as a click on its icon would, so the link and the icon show the
	''' same text.
	''' </summary>
	Private Sub lnkDBNotShown_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkDBNotShown.LinkClicked
		Me.InfoTip1.pbxInfoIcon_Click(Nothing, Nothing)
	End Sub

	''' <summary>
	''' Builds a short summary for tracking, for example "Oracle, orcl, DBAuth" or "Oracle, orcl,
	''' WinAuth". The user name and password are never included.
	''' </summary>
	Friend Function GetConnectInfo() As System.Text.StringBuilder
		Dim coninfo As New System.Text.StringBuilder("Oracle, ")
		coninfo.Append(Me.GetCurrentServerName)
		coninfo.Append(", ")
		If Me.btnSpecificUserPassword.Checked Then
			coninfo.Append("DBAuth")
		Else
			coninfo.Append("WinAuth")
		End If
		Return coninfo
	End Function
	
End Class
End Namespace
