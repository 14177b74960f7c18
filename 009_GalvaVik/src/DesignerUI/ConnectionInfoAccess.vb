Imports GalvaVik.Designer
Imports GalvaVik.Designer.Logging
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports System.IO
Imports System.Collections
Imports System.Text

Namespace DesignerUI
Partial Class ConnectionInfoAccess

#Region "Declarations of fields and properties"

    Private Shared myLocation As String = "ConnectionInfoAccess"
	Private Shared ServerList() As String = Nothing

    Private _disableDBFileList As Boolean = False

    ''' <summary>
    ''' True only while a rejected selection is being put back.
    ''' </summary>
    Private _revertingServerBack As Boolean = False
    ''' <summary>
    ''' Ask before accepting a read-only database. Test Connection turns this off for its own
    ''' validation.
    ''' </summary>
    Private _warnReadOnly As Boolean = True
    ''' <summary>
    ''' True only while Browse selects a file whose switch the user has already confirmed.
    ''' </summary>
    Private _browseChangeConfirmed As Boolean = False

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' End of Declarations of fields and properties

#End Region

#Region "Realization of BaseConnectionControl methods"
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Friend Sub New(ByVal dbCtl As DatabaseServerSelection)
        MyBase.New(dbCtl)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InitializeUI()
    End Sub 'New

    Private Sub InitializeUI()

        ' Note that these need to be set before the rest of the form is called
        ' or get set.

        Me.userDescriptionTip = New InfoTip
        ' Added to the group box, so its Location is in group box coordinates: 283 + 160 + 5 = 448
        ' across, 79 + 1 = 80 down, just right of tbxDbPassword.
        Me.gbServerInformation.Controls.Add(userDescriptionTip)

        Me.userDescriptionTip.Location = _
                New System.Drawing.Point(Me.tbxDbPassword.Right + 5, Me.tbxDbPassword.Top + 1)
        Me.userDescriptionTip.Name = "userDescriptionTip"
		Me.userDescriptionTip.Size = New System.Drawing.Size(16, 16)
		Me.userDescriptionTip.TabIndex = 101

		Me.userDescriptionTip.AutomaticDelay = 100
		Me.userDescriptionTip.AutoPopDelay = 30000
		Me.userDescriptionTip.InfoText = BaseConnectionInfoControl.UserInfoTipText
		Me.userDescriptionTip.InitialDelay = 100

	End Sub

	Private Sub InitializeServerList()
		GetServerList()
	End Sub

	''' <summary>
	''' Get the list of full path filenames for available servers of 
	''' this type.
	''' </summary>
	''' <returns>Array of strings, each is a full path filename 
	''' for an available database file.</returns>
	Friend Function GetServerList() As String()
		' ServerList is shared by all instances and filled once per process, never in design mode.
		' If neither folder exists it stays Nothing, and the lookup is retried on the next call.
		If Not Me.DesignMode AndAlso (ServerList Is Nothing) Then
			Dim pathToSampleDBs As String = SharedUtils.GetCodePath() + _
			   "\Sample Databases"
			'check for a space
			If Not System.IO.Directory.Exists(pathToSampleDBs) Then
				' Fallback folder name without the space.
				pathToSampleDBs = SharedUtils.GetCodePath() + "\SampleDatabases"
			End If
			If Directory.Exists(pathToSampleDBs) Then
				'use the 'databases' directory
				ServerList = Directory.GetFiles(pathToSampleDBs, "*.*db")
			End If
		End If

		Return ServerList
	End Function

	''' <summary>
	''' Enable/disable the various controls used for selecting a server.
	''' </summary>
	''' <param name="enabled">Whether to enable or disable</param>
	Friend Overrides Sub EnableServerSelection(ByVal enabled As Boolean)
		Me.btnBrowse.Enabled = enabled
		Me.cbxDbFileList.Enabled = enabled
	End Sub

	''' <summary>
	''' Get current server name.
	''' </summary>
	''' <returns>Current server name</returns>
	Friend Overrides Function GetCurrentServerName() As String
		If (Me.cbxDbFileList.SelectedIndex >= 0) Then
			' Items are ListItem objects whose Text is the full file path. Any other item type in
			' the list would make this cast fail.
			Return CType(Me.cbxDbFileList.SelectedItem, System.Web.UI.WebControls.ListItem).Text
		Else
			Return Nothing
		End If
	End Function

	''' <summary>
	''' Select the current server in the list displayed, if it is in the 
	''' list.
	''' </summary>
	''' <param name="selected">Indicates whether to select or un-select
	''' the current server.  If selected is true, then the control should
	''' select the current server in the list/combo.</param>
	Friend Overrides Sub SelectCurrentServer(ByVal selected As Boolean)
		If (selected) Then
			If (Me.cbxDbFileList.Items.Count > 0) Then
				' This selects the first entry in the list and raises SelectedIndexChanged.
				Me.cbxDbFileList.SelectedIndex = 0
			End If
			Me.cbxDbFileList.Focus()
		End If
	End Sub

	''' <summary>
	''' Validate the values entered for the current server.  
	''' </summary>
	''' <returns>Return true if things are okay, false otherwise. If false
	''' is returned, then the control should use ValidationFailed() to 
	''' indicate which UI has the invalid value.  This method should
	''' assume that the current server is being changed from, and thus any
	''' validation errors are being shown to the user.</returns>
	Friend Overrides Function ValidateCurrentServer() As Boolean
		Dim dbName As String = GetCurrentServerName()

		If (IsNothing(dbName) OrElse (dbName = "")) Then
			' if no db selected, tell the user, otherwise we'd have the
			' wrong page count.
			Me.DatabaseCtl.ValidationFailed(CType(Me.cbxDbFileList, Control), True)
			' Logged and shown before returning False, so the caller only has to stop.
			Dim msg As String = "Missing Database File"
			Tracking.SaveTrack(myLocation, TrackItem.UserAction.[Error], "Access DB Invalid: " + msg)
			WizardUtils.ShowError(Me.Parent, msg, "Please select a database file.")
			Return False
		End If

		If (StringUtils.InvariantUCase(dbName).Equals(StringUtils.InvariantUCase("<New Server>"))) Then
			Return True
		End If

		Dim con As New BaseClasses.Configuration.DatabaseConnection(SharedUtils.GetApplicationDirectory)
		con.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_ACCESS
		con.DatabaseServer = dbName
		con.IntegratedSecurity = False

		' Only non-empty boxes are copied, so a blank field leaves the new connection's own value
		' in place.
		If (Me.tbxDbPassword.Text <> "") Then
			con.DatabasePassword = Me.tbxDbPassword.Text
		End If
		If (Me.tbxUserName.Text <> "") Then
			con.UserName = Me.tbxUserName.Text
		End If
		If (Me.tbxPassword.Text <> "") Then
			con.Password = Me.tbxPassword.Text
		End If
		If (Me.tbxMdwFile.Text <> "") Then
			con.SystemDatabase = Me.tbxMdwFile.Text
		End If

		Dim MainForm As Main.MainForm = Main.MainForm.Instance
		MainForm.objMainStatusBar.Text = "Connecting to " + _
		   dbName + " database server..."
		Dim errString As String = ""
		Dim success As Boolean = SchemaLookup.VerifyConnection(con, errString, True, False)
		MainForm.objMainStatusBar.Text = ""
		If (Not success) Then
			' The first enabled credential box is flagged on failure. With no security selected,
			' the connected server list is flagged instead.
			If (Me.tbxDbPassword.Enabled) Then
				Me.DatabaseCtl.ValidationFailed(CType(Me.tbxDbPassword, Control), True)
			ElseIf (Me.tbxUserName.Enabled) Then
				Me.DatabaseCtl.ValidationFailed(CType(Me.tbxUserName, Control), True)
			Else
				Me.DatabaseCtl.ValidationFailed(CType(Me.DatabaseCtl.lstConnectedServers, Control), True)
			End If
			Tracking.SaveTrack(myLocation, TrackItem.UserAction.[Error], "Access DB: " + errString)
			WizardUtils.ShowError(Me.Parent, "Error Connecting To Database", errString)
			Return False
		End If

		' A Mode of "1" after a successful verify asks for read-only confirmation, unless a test
		' connection has turned the prompt off.
		If (con.Mode = "1") And Me._warnReadOnly Then
			If Not (ConfirmReadOnlyDatabase(con)) Then
				Return False
			End If
		End If

		Return True

	End Function

	''' <summary>
	''' Save the control's value for the current server.
	''' </summary>
	''' <returns>Return true if things are okay, false otherwise. If false
	''' is returned, then the control should use ValidationFailed() to 
	''' indicate which UI has the invalid value.  This method should
	''' assume that the current server is being changed from.</returns>
	Friend Overrides Function SaveCurrentServer() As Boolean
		Dim dbName As String = GetCurrentServerName()
		Dim con As BaseClasses.Configuration.DatabaseConnection
		con = Me.DatabaseCtl.CurrentConnection
		con.DatabaseServer = dbName
		con.IntegratedSecurity = False
		' Each mode clears the fields of the other modes, so credentials from an earlier mode are
		' not saved. Unlike validation, empty boxes are stored as empty strings here.
		If (Me.rbtnNoSecurity.Checked) Then
			con.DatabasePassword = Nothing
			con.UserName = Nothing
			con.Password = Nothing
			con.SystemDatabase = Nothing
		ElseIf (Me.rbtnDatabasePasswordSecurity.Checked) Then
			con.DatabasePassword = Me.tbxDbPassword.Text
			con.UserName = Nothing
			con.Password = Nothing
			con.SystemDatabase = Nothing
		ElseIf (Me.rbtnWorkgroupSecurity.Checked) Then
			con.DatabasePassword = Nothing
			con.UserName = Me.tbxUserName.Text
			con.Password = Me.tbxPassword.Text
			con.SystemDatabase = Me.tbxMdwFile.Text
		End If

		Return True
	End Function

	Friend Property DisableDBFileList() As Boolean
		Get
			Return Me._disableDBFileList
		End Get
		Set(ByVal value As Boolean)
			Me._disableDBFileList = value
		End Set
	End Property

	' show the currently selected server in the UI
	Friend Overrides Sub DisplayCurrentServer()
		Dim con As BaseClasses.Configuration.DatabaseConnection = _
			Me.DatabaseCtl.CurrentConnection

		If Not (con Is Nothing) Then
			Me.gbServerInformation.Text = "Database Connection Information - " + _
				  BaseClasses.Configuration.DatabaseConnection.ServerTypeToString(con.TypeOfServer)

			' A workgroup file takes priority over a database password. A connection with neither
			' is shown as no security.
			If Not IsNothing(con.SystemDatabase) AndAlso
					 (con.SystemDatabase.Length > 0) Then

				' Checking a radio button fires its CheckedChanged handler, which clears the
				' related text boxes. The values must be assigned after Checked, or they would be
				' wiped.
				Me.rbtnWorkgroupSecurity.Checked = True

				Me.tbxUserName.Text = con.UserName
				Me.tbxPassword.Text = con.Password
				Me.tbxMdwFile.Text = con.SystemDatabase

			ElseIf Not IsNothing(con.DatabasePassword) AndAlso
					(con.DatabasePassword.Length > 0) Then

				Me.rbtnDatabasePasswordSecurity.Checked = True
				Me.tbxDbPassword.Text = con.DatabasePassword

			Else

				Me.rbtnNoSecurity.Checked = True

			End If

			' While an existing connection is displayed, the file cannot be changed.
			' EnableServerSelection turns these back on.
			Me.cbxDbFileList.Enabled = False
			Me.btnBrowse.Enabled = False

			Me.cbxDbFileList.Select(0, 0) ' deselect any selected text
			DisplayPossibleServers()
		End If
	End Sub

	Friend Overrides Sub TriggerServerChanged()
		cbxDbFileList_SelectedIndexChanged(Nothing, Nothing)
	End Sub

	Private Sub DisplayPossibleServers()
		' Paths already used by other connections, upper-cased. The ContainsKey check is needed
		' because Hashtable.Add throws on a duplicate key.
		Dim connectedServersHash As Hashtable = New Hashtable
		Dim con As BaseClasses.Configuration.DatabaseConnection
		For Each con In Me.DatabaseCtl.lstConnectedServers.Items
			If Not connectedServersHash.ContainsKey(StringUtils.InvariantUCase(con.DatabaseServer)) Then
				connectedServersHash.Add(StringUtils.InvariantUCase(con.DatabaseServer), "")
			End If
		Next

		Me.cbxDbFileList.SuspendLayout()
		Me.cbxDbFileList.Items.Clear()
		Dim currentItem As System.Web.UI.WebControls.ListItem = Nothing
		Dim defaultItem As System.Web.UI.WebControls.ListItem = Nothing

		If Not IsNothing(ServerList) Then
			Dim i As Integer = 0

			Dim dbServer As String
			For Each dbServer In ServerList
				' A file already used by another connection is hidden, unless it is this
				' connection's own server.
				If ((Not connectedServersHash.ContainsKey(StringUtils.InvariantUCase(dbServer))) _
					Or StringUtils.InvariantUCase(Me.DatabaseCtl. _
					  CurrentServer).Equals(StringUtils.InvariantUCase(dbServer))) Then

					Dim item As System.Web.UI.WebControls.ListItem = _
						New System.Web.UI.WebControls.ListItem(dbServer)
					Me.cbxDbFileList.Items.Add(item)

					' The entry ending in SOUTHWIND.MDB becomes the default pick for a brand-new
					' server.
					If (StringUtils.InvariantUCase(dbServer).EndsWith("SOUTHWIND.MDB")) Then
						defaultItem = item
					End If
					If (StringUtils.InvariantUCase(dbServer).Equals( _
							StringUtils.InvariantUCase(Me.DatabaseCtl.CurrentServer))) Then
						currentItem = item
					End If
				End If
			Next dbServer
		End If

		Try
			' Notifications are suspended so that setting SelectedItem below is not reported as a
			' user change.
			Me.DatabaseCtl.SuspendChangeNotification()
			' put the current connection in the list so that, for instance
			' if the application file is moved or deleted, and someone pulls
			' up the "properties" page for the server, the file name won't
			' appear invalid.
			If (Me.cbxDbFileList.Items.Count > 0) And Not IsNothing(currentItem) Then
				Me.cbxDbFileList.SelectedItem = currentItem
			Else
				'only add a <New Server> to the combo box only if it's truly a new server
				If StringUtils.InvariantUCase(Me.DatabaseCtl.CurrentServer) = _
					StringUtils.InvariantUCase("<New Server>") Then
					' Only when the current list index is 0 is a sample pre-selected.
					If (Me.DatabaseCtl.CurrentListIndex = 0) Then
						'the first time we are adding a new server, set the current server
						'to one of the samples.
						If Not IsNothing(defaultItem) Then
							Me.cbxDbFileList.SelectedItem = defaultItem
						End If
					End If
				Else
					' A current server that is not among the samples still gets its own entry, so
					' its path is shown.
					Dim item As New System.Web.UI.WebControls.ListItem(Me.DatabaseCtl.CurrentServer, Me.DatabaseCtl.CurrentServer)
					Me.cbxDbFileList.Items.Add(item)
					Me.cbxDbFileList.SelectedItem = item
				End If
			End If
		Finally
			Me.DatabaseCtl.ResumeChangeNotification()
		End Try

		Me.cbxDbFileList.ResumeLayout(True)
	End Sub

	''' <summary>
	''' Handle a change in which db file is selected.  If the selected index
	''' changes and this is the first time, then we want to change the conn 
	''' info object, set the defaults, lookup the db file and read the schema.
	''' </summary>
	''' <param name="sender">sender of this event</param>
	''' <param name="e">arguments</param>
	Private Sub cbxDbFileList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
			Handles cbxDbFileList.SelectedIndexChanged
		Dim revert As Boolean = False

		' Setting SelectedIndex during a revert raises this handler again. The flag makes that
		' nested call return at once, so it does not re-check the path or prompt again.
		If _revertingServerBack Then
			Return
		End If

		' Don't change anything if the value doesn't change
		Dim newDbFileName As String = GetCurrentServerName()
		If Not IsNothing(newDbFileName) AndAlso newDbFileName.Length > 0 AndAlso Not _
		  SchemaManagement.TableSchemaManager.IsValidDatabasePath(newDbFileName) Then

			Dim message As String = newDbFileName + " cannot be used in the application " +
										"because the file name includes special characters that are not supported."
			Tracking.SaveTrack(myLocation, TrackItem.UserAction.[Error], "Access DB Unsupported: " + message)
			MessageBox.Show(message, "Unsupported Database",
				MessageBoxButtons.OK, MessageBoxIcon.Information)
			revert = True
		End If
		' The switch confirmation is only offered when the path passed the special-character
		' check, so the user never gets two dialogs for one selection.
		If Not revert AndAlso Not Me._browseChangeConfirmed AndAlso Not VerifyDatabaseChange(newDbFileName) Then
			revert = True
		End If

		If (revert) Then
			' If the previous file is not found in the list (index -1), the selection stays on the
			' rejected entry.
			Me._revertingServerBack = True
			Dim index As Integer = Me.cbxDbFileList.FindStringExact(Me.DatabaseCtl. _
			   CurrentConnection.DatabaseServer)
			If (index >= 0) Then
				Me.cbxDbFileList.SelectedIndex = index
			End If
			Me._revertingServerBack = False
			Return
		End If

		' Testing needs a file name. An empty selection disables the button.
		Me.btnTestConnection.Enabled = (Not IsNothing(newDbFileName) AndAlso (newDbFileName.Length > 0))

		If Me.DatabaseCtl.IsChangeNotificationSuspended Then Return
		' TriggerServerChanged passes Nothing as sender, so a forced refresh updates the list name
		' without reporting a user change.
		If Not IsNothing(sender) Then
			Me.DatabaseCtl.ProcessChangeHappened()
		End If

		Try
			' While suspended, the Text assignment below makes cbxDbFileList_TextChanged return
			' early, so the change is not reported twice.
			Me.DatabaseCtl.SuspendChangeNotification()
			' make sure they are shown the server name too correctly
			If (Me.cbxDbFileList.Text <> newDbFileName) Then
				Me.cbxDbFileList.Text = newDbFileName
			End If

			If Not IsNothing(Me.DatabaseCtl.CurrentConnection) Then

				Dim Con As BaseClasses.Configuration.DatabaseConnection =
					Me.DatabaseCtl.CurrentConnection
				Me.DatabaseCtl.UpdateDbServerListName(newDbFileName)
			End If
		Finally
			Me.DatabaseCtl.ResumeChangeNotification()
		End Try

	End Sub

	Private Sub cbxDbFileList_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
	 Handles cbxDbFileList.TextChanged
		Dim newDbFileName As String = GetCurrentServerName()

		Me.btnTestConnection.Enabled = (Not IsNothing(newDbFileName) AndAlso newDbFileName.Length > 0)

		' While suspended, the button state is still refreshed, but nothing is reported or
		' renamed.
		If Me.DatabaseCtl.IsChangeNotificationSuspended Then Return
		Me.DatabaseCtl.ProcessChangeHappened()
		Try
			Me.DatabaseCtl.SuspendChangeNotification()
			Me.DatabaseCtl.UpdateDbServerListName(newDbFileName)
		Finally
			Me.DatabaseCtl.ResumeChangeNotification()
		End Try
	End Sub

	Private Sub btnTestConnection_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTestConnection.Click
		Dim sbDebugString As System.Text.StringBuilder = GetConnectInfo()
		Tracking.SaveTrack(myLocation, "TestConnection", sbDebugString.ToString)

		Try
			Me.DatabaseCtl.RaiseStartProcessing(Me, New System.EventArgs)

			' Turning the read-only prompt off for a test keeps it from asking about generating
			' pages. It is turned back on for both outcomes of validation.
			Me._warnReadOnly = False
            If Not Me.DatabaseCtl.ValidateCurrentServer Then
				Me._warnReadOnly = True
				Return
			End If
			Me._warnReadOnly = True

			Dim originalCon As BaseClasses.Configuration.DatabaseConnection = _
			   Me.DatabaseCtl.CurrentConnection
			If (originalCon Is Nothing) Then Return

			' first gather all the information from the UI for the connection object
			Dim con As New BaseClasses.Configuration.DatabaseConnection(originalCon)

			' UI values replace the stored ones only when the connection information has changed.
			' Blank boxes keep the stored values.
			If (Me.DatabaseCtl.ConnectionInformationChanged) Then
				con.DatabaseServer = GetCurrentServerName()
				con.IntegratedSecurity = False
				If (Me.tbxDbPassword.Text <> "") Then
					con.DatabasePassword = Me.tbxDbPassword.Text
				End If
				If (Me.tbxUserName.Text <> "") Then
					con.UserName = Me.tbxUserName.Text
				End If
				If (Me.tbxPassword.Text <> "") Then
					con.Password = Me.tbxPassword.Text
				End If
				If (Me.tbxMdwFile.Text <> "") Then
					con.SystemDatabase = Me.tbxMdwFile.Text
				End If
			End If

			Dim MainForm As Main.MainForm = Main.MainForm.Instance
			MainForm.objMainStatusBar.Text = "Testing " + con.DatabaseServer + " database server..."
			Dim errString As String = ""
			Dim success As Boolean = SchemaLookup.VerifyConnection(con, errString, True, False)
			MainForm.objMainStatusBar.Text = ""
			If (Not success) Then
				Tracking.SaveTrack(myLocation, TrackItem.UserAction.[Error], errString)
				WizardUtils.ShowError(Me.Parent, "Error Connecting To Database", errString)
				Return
			End If

			Tracking.SaveTrack(myLocation, "TestConnection", "OK")
			WizardUtils.ShowInfo(Me.Parent, "Test Results", _
			  "The database connection was verified successfully.")

		Catch ex As Exception
			' there's a call to showError within SchemaLookup, and it's one of
			' two places that throws up errors to the UI.  It won't use the
			' statusbar, which is why this routine can't use showError.

		Finally
			' This sits in Finally so every RaiseStartProcessing is matched, even on the early
			' Returns above.
			Me.DatabaseCtl.RaiseEndProcessing(Me, New System.EventArgs)
		End Try
	End Sub

	Private Sub tbxPassword_tbxUserName_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbxPassword.KeyDown, tbxUserName.KeyDown

		If Me.DatabaseCtl.IsChangeNotificationSuspended Then Return
		Me.DatabaseCtl.ProcessChangeHappened()
	End Sub

	Private Sub rbtnDatabasePasswordSecurity_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnDatabasePasswordSecurity.CheckedChanged
		Me.tbxDbPassword.Enabled = Me.rbtnDatabasePasswordSecurity.Checked
		' The password is cleared both when this mode is picked and when it is left, so an old
		' entry never carries over.
		Me.tbxDbPassword.Text = ""

		If (Me.rbtnDatabasePasswordSecurity.Checked) Then
			Me.tbxDbPassword.SelectAll()
			Me.tbxDbPassword.Focus()
		End If
		' Controls are enabled and disabled even while notifications are suspended. Only the
		' change report is skipped.
		If Me.DatabaseCtl.IsChangeNotificationSuspended Then Return
		Me.DatabaseCtl.ProcessChangeHappened()
	End Sub

	Private Sub rbtnWorkgroupSecurity_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnWorkgroupSecurity.CheckedChanged
		Me.lblUserName.Enabled = Me.rbtnWorkgroupSecurity.Checked
		' Name, password and file are cleared on every toggle, whether this mode is entered or
		' left.
		Me.tbxUserName.Enabled = Me.rbtnWorkgroupSecurity.Checked
		Me.tbxUserName.Text = ""
		Me.lblPassword.Enabled = Me.rbtnWorkgroupSecurity.Checked
		Me.tbxPassword.Enabled = Me.rbtnWorkgroupSecurity.Checked
		Me.tbxPassword.Text = ""
		Me.lblMdwFile.Enabled = Me.rbtnWorkgroupSecurity.Checked
		Me.tbxMdwFile.Enabled = Me.rbtnWorkgroupSecurity.Checked
		Me.tbxMdwFile.Text = ""
		Me.btnBrowseMdw.Enabled = Me.rbtnWorkgroupSecurity.Checked

		If (Me.rbtnWorkgroupSecurity.Checked) Then
			Me.tbxUserName.SelectAll()
			Me.tbxUserName.Focus()
		End If

		If Me.DatabaseCtl.IsChangeNotificationSuspended Then Return
		Me.DatabaseCtl.ProcessChangeHappened()
	End Sub

	'BrowseClick
	'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''        
	'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
		Using dlgAddNewServer As New OpenFileDialog
		Dim fileSelected As String
		dlgAddNewServer.Title = "Select Microsoft Access Database File"

		' With a file already chosen, the dialog starts from that file's folder. Otherwise it starts
		' at the root of drive C.
		If (Me.cbxDbFileList.Text = "") Then
			dlgAddNewServer.InitialDirectory = "c:\"
		Else
			dlgAddNewServer.InitialDirectory = Path.GetDirectoryName(Me.cbxDbFileList.Text)
		End If

		dlgAddNewServer.Filter = "Microsoft Access Databases (*.mdb;*.accdb)|*.mdb;*.accdb"

		dlgAddNewServer.RestoreDirectory = True
		If (dlgAddNewServer.ShowDialog() = DialogResult.OK) Then
			fileSelected = dlgAddNewServer.FileName

			If Not IsNothing(fileSelected) Then
				Dim appDirectory As String = SharedUtils.GetApplicationDirectory()
				Dim appBinDirectory As String = SharedUtils.GetApplicationPath("bin", "", "")

				' A path starting with the bin directory, ignoring case, is rejected. For example,
				' with bin at C:\App\bin, the file C:\App\bin\data.mdb is refused.
				If Not IsNothing(appDirectory) AndAlso (appDirectory <> "") AndAlso
				   Not IsNothing(appBinDirectory) AndAlso (appBinDirectory <> "") AndAlso
				   (fileSelected.IndexOf(appBinDirectory, StringComparison.InvariantCultureIgnoreCase) = 0) Then

					Dim msg As String
					msg = "You may not select a database file located in the " +
						"application's ""\bin"" directory.  This will cause the application to " +
						"restart each time the database is updated.  Please move the " +
						"database file elsewhere."
					Tracking.SaveTrack(myLocation, TrackItem.UserAction.[Error], "Access DB Invalid: " + msg)
					MessageBox.Show(msg, "Invalid Database File",
					MessageBoxButtons.OK, MessageBoxIcon.Information)
					Return
				End If

				If fileSelected.Length > 0 AndAlso Not _
				 SchemaManagement.TableSchemaManager.IsValidDatabasePath(fileSelected) Then

					Dim message2 As String = fileSelected + " cannot be used in the application " +
						"because the file name includes special characters that are not supported."
					Tracking.SaveTrack(myLocation, TrackItem.UserAction.[Error], "Access DB Invalid: " + message2)
					MessageBox.Show(message2, "Unsupported Database",
						MessageBoxButtons.OK, MessageBoxIcon.Information)
					Return
				End If

				' The switch is confirmed before the file is added to or selected in the list.
				If Not VerifyDatabaseChange(fileSelected) Then
					Return
				End If

				Dim indexSelected As Integer
				Dim fileNameStatement As New System.Web.UI.WebControls.ListItem(fileSelected, fileSelected)
				' An existing entry is reused rather than added twice. Either way, the selection
				' change runs cbxDbFileList_SelectedIndexChanged.
				indexSelected = Me.cbxDbFileList.FindStringExact(fileSelected)
				Me._browseChangeConfirmed = True
				If (indexSelected >= 0) Then
					' maybe shouldn't do this by default.  But selects it so that user knows what the "target" 
					' db is in the case of multiple instances, perhaps.
					Me.cbxDbFileList.SelectedIndex = indexSelected
				Else
					Me.cbxDbFileList.Items.Add(fileNameStatement)
					Me.cbxDbFileList.SelectedItem = fileNameStatement
				End If
				Me._browseChangeConfirmed = False
				' Moving focus to Next is best effort. A failed cast is ignored.
				Try
					CType(CType(Me.DatabaseCtl.Parent, DatabaseServerStep).Wizard, AppWizard).NextButton.Focus()
				Catch ex As Exception
				End Try
			End If
		End If
		End Using
	End Sub

	'BrowseClick
	'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''        
	'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	Private Sub btnBrowseMdw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseMdw.Click
		Dim dlgAddNewServer As New OpenFileDialog
		Dim fileSelected As String
		dlgAddNewServer.Title = "Select Workgroup Information File"

		dlgAddNewServer.InitialDirectory = "c:\"

		dlgAddNewServer.Filter = "mdw files (*.mdw)|*.mdw"

		dlgAddNewServer.RestoreDirectory = True
		If (dlgAddNewServer.ShowDialog() = DialogResult.OK) Then
			fileSelected = dlgAddNewServer.FileName
			If Not (fileSelected Is Nothing) Then
				Me.tbxMdwFile.Text = fileSelected
			End If
		End If
	End Sub

	Private Function VerifyDatabaseChange(ByVal newDbFileName As String) As Boolean
		Dim con As BaseClasses.Configuration.DatabaseConnection = _
		 Me.DatabaseCtl.CurrentConnection
		' Only an existing connection whose file differs, ignoring case, needs confirmation. "<New
		' Connection>" never prompts.
		If (con.ConnectionName <> "<New Connection>") AndAlso
				(BaseClasses.Utils.StringUtils.InvariantUCase(con.DatabaseServer) <> _
				BaseClasses.Utils.StringUtils.InvariantUCase(newDbFileName)) Then

			Dim message As String
			message = "Are you sure you want to change the database file from " +
			   vbCrLf + vbCrLf + vbTab + con.DatabaseServer + vbCrLf + vbTab +
			   vbTab + "to" + vbCrLf + vbTab + newDbFileName + "?" +
						vbCrLf + vbCrLf + _
			   "If the schema of the new database does not match the schema of " +
			   "the old database, pages you created using the old database may " +
			   "not work properly." + vbCrLf + vbCrLf +
				"To verify the new schema: " + vbCrLf +
				"1.  Click Yes below." + vbCrLf +
			   "2.  Click Next to apply your change." + vbCrLf +
			   "3.  Select ""Synchronize Database Schema"" from the Database menu." + vbCrLf + vbCrLf +
			   "Are you sure you want to proceed?"
			' The question is logged under the Error action, and the reply under ErrorReply.
			Tracking.SaveTrack(myLocation, TrackItem.UserAction.[Error], message)
			If (MessageBox.Show(message, "Change Database File?",
			   MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes) Then
				' The old file is queued for removal before the change event is raised, so
				' handlers of that event can see it in the list.
				Me.DatabaseCtl.ConnectionRemoveLst.Add(con.DatabaseServer)
				' a switch in database names triggers a "changingdatabaseinconnection" event
				Me.DatabaseCtl.RaiseChangingDatabaseInConnection(Me, New System.EventArgs)
				Tracking.SaveTrack(myLocation, TrackItem.UserAction.ErrorReply, "Reply Yes")
				Return True
			Else
				Tracking.SaveTrack(myLocation, TrackItem.UserAction.ErrorReply, "Reply No")
				Return False
			End If
		End If

		Return True
	End Function

	Friend Sub ResizeIt(ByVal sender As Object, ByVal e As System.EventArgs)
		Me.SuspendLayout()

		' Buttons are moved first, because the widths below are measured from their new Left. For
		' example, Width 610 and button width 80 give Left 505, and the combo at 106 becomes 505 -
		' 106 - 5 = 394 wide.
		Me.btnBrowse.Location = New System.Drawing.Point(Me.Width - 25 - Me.btnBrowse.Width, Me.btnBrowse.Top)
		Me.btnBrowseMdw.Location = New System.Drawing.Point(Me.Width - 25 - Me.btnBrowseMdw.Width, Me.btnBrowseMdw.Top)
		Me.btnTestConnection.Location = New System.Drawing.Point(Me.Width - 25 - Me.btnTestConnection.Width, Me.btnTestConnection.Top)

		Me.cbxDbFileList.Size = New System.Drawing.Size(Me.btnBrowse.Left - Me.cbxDbFileList.Left - 5, Me.cbxDbFileList.Height)
		Me.tbxMdwFile.Size = New System.Drawing.Size(Me.btnBrowseMdw.Left - Me.tbxMdwFile.Left - 5, Me.tbxMdwFile.Height)

		Me.ResumeLayout(True)
	End Sub

	''' <summary>
	''' Returns True only if the user answers Yes to proceeding with a read-only file.
	''' </summary>
	Private Function ConfirmReadOnlyDatabase(ByVal con As BaseClasses.Configuration.DatabaseConnection) As Boolean
		Dim message As String
		message = "The database file " + con.DatabaseServer + " is read only." + _
	   "  No Add, Edit, or Delete pages or controls will be created for this " +
	   "database.  Are you sure you want to proceed?"
		Tracking.SaveTrack(myLocation, TrackItem.UserAction.[Error], message)
		If (MessageBox.Show(message, "Database is Read Only",
	   MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes) Then
			Tracking.SaveTrack(myLocation, TrackItem.UserAction.ErrorReply, "Reply Yes")
			Return True
		Else
			Tracking.SaveTrack(myLocation, TrackItem.UserAction.ErrorReply, "Reply No")
			Return False
		End If
	End Function

	Friend Function GetConnectInfo() As System.Text.StringBuilder
		' Produces text such as "Access, C:\data\x.mdb, Workgroup" for tracking. No credentials
		' are included.
		Dim sbDebugString As New System.Text.StringBuilder("Access, ")
		sbDebugString.Append(GetCurrentServerName)
		sbDebugString.Append(", ")
		If Me.rbtnDatabasePasswordSecurity.Checked Then
			sbDebugString.Append("DBAuth")
		ElseIf Me.rbtnWorkgroupSecurity.Checked Then
			sbDebugString.Append("Workgroup")
		Else
			sbDebugString.Append("NoSecurity")
		End If
		Return sbDebugString
	End Function

    ''' <summary>
    ''' The sample list is filled on Load. DisplayPossibleServers reads ServerList directly, so
    ''' before this runs no samples are listed.
    ''' </summary>
    Private Sub ConnectionInfoAccess_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        InitializeServerList()
    End Sub
#End Region

End Class
End Namespace
