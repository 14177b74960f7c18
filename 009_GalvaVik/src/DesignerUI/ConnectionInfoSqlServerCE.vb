' Lets the user pick a SQL Server CE database file (.sdf) for one connection in a wizard's
' database step, either from files found in a sample-databases folder under the code path or
' through a file dialog. A shared list of .sdf paths, filled once, feeds DisplayPossibleServers,
' which fills the combo box with files no other connection uses and picks a default. Selection
' changes are checked for unsupported characters and confirmed, then passed to DatabaseCtl between
' its suspend and resume change-notification calls, so the control's own updates do not re-trigger
' the handlers. ValidateCurrentServer rejects a missing, duplicate, unreachable,
' version-mismatched or unconfirmed read-only file. SaveCurrentServer then copies the file and
' password settings into the current connection.
Option Explicit On 

Imports System.Collections
Imports System.ComponentModel
Imports System.Text
Imports System.Web.UI.WebControls


Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Configuration

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Logging
Imports GalvaVik.Designer.SchemaLookup
Imports GalvaVik.Designer.UserMessage
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Web.UI

Namespace DesignerUI
Partial Friend Class ConnectionInfoSqlServerCE

   ''' <summary>
   ''' Created in code by InitializeUI rather than by the designer.
   ''' </summary>
   Friend WithEvents userDescriptionTip As InfoTip

   ''' <summary>
   ''' Location tag passed to every Tracking.SaveTrack call in this class.
   ''' </summary>
   Private Shared myLocation As String = "ConnectionInfoSqlServerCE"
   ''' <summary>
   ''' Shared by all instances and filled by GetServerList. It stays Nothing until a sample folder
   ''' is found, so a later call searches again.
   ''' </summary>
   Private Shared ServerList As String() = Nothing

   Friend Sub New(ByVal dbCtl As DatabaseServerSelection)
      MyBase.New(dbCtl)

      'This call is required by the Windows Form Designer.
      InitializeComponent()

      ' Must follow InitializeComponent, because InitializeUI reads tbxDbPassword's position and
      ' adds to gbServerInformation, and both are created there.
      InitializeUI()

   End Sub

   Private Sub InitializeUI()
      Me.userDescriptionTip = New InfoTip

      Me.gbServerInformation.Controls.Add(Me.userDescriptionTip)
      ' The tip goes 5 pixels right of the password box and 1 pixel below its top. For example, a
      ' box with Right 300 and Top 20 puts the 16x16 tip at (305, 21).
      Me.userDescriptionTip.Location = New System.Drawing.Point(Me.tbxDbPassword.Right + 5, Me.tbxDbPassword.Top + 1)
      Me.userDescriptionTip.Name = "userDescriptionTip"
      Me.userDescriptionTip.Size = New System.Drawing.Size(16, 16)
      Me.userDescriptionTip.TabIndex = 101
      ' Delays are in milliseconds: the tip appears after 100 ms and stays up for 30 seconds.
      Me.userDescriptionTip.AutomaticDelay = 100
      Me.userDescriptionTip.AutoPopDelay = 30000
      Me.userDescriptionTip.InfoText = BaseConnectionInfoControl.UserInfoTipText
      Me.userDescriptionTip.InitialDelay = 100

   End Sub

    Private Sub InitializeServerList()
        GetServerList()
    End Sub

   ''' <summary>
   ''' Returns the cached list when there is one. Otherwise it looks for "Sample Databases" under
   ''' the code path, then "SampleDatabases", and caches the *.sdf files at the top level of
   ''' whichever exists. If neither folder exists, it returns Nothing.
   ''' </summary>
   Friend Function GetServerList() As String()
      Dim serverDir As String

      ' In design mode the disk is never searched; whatever is cached, possibly Nothing, is
      ' returned.
      If DesignMode Then
         Return ServerList
      End If

      If Not ServerList Is Nothing Then
         Return ServerList
      End If

      'place db file in a folder outside the bin so we don't have to restart the app each time we update it.
      serverDir = SharedUtils.GetCodePath() & "\Sample Databases"
      If Not System.IO.Directory.Exists(serverDir) Then
         'make sure blank spaces in folder name isn't getting truncated in checkin/checkout
         serverDir = SharedUtils.GetCodePath() & "\SampleDatabases"
      End If

      If System.IO.Directory.Exists(serverDir) Then
         ' GetFiles returns full paths, so combo items and DatabaseServer comparisons elsewhere
         ' work on full paths.
         ServerList = System.IO.Directory.GetFiles(serverDir, "*.sdf")
      End If

      Return ServerList
   End Function

    ''' <summary>
    ''' Browse and the file list are switched together, so the user cannot pick a file by one route
    ''' while the other is disabled.
    ''' </summary>
    Friend Overrides Sub EnableServerSelection(ByVal enabled As Boolean)
        Me.btnBrowse.Enabled = enabled
        Me.cbxDbFileList.Enabled = enabled
    End Sub


   ''' <summary>
   ''' Gives the Text of the selected ListItem, which is a full path. When nothing is selected
   ''' (SelectedIndex -1) it gives Nothing.
   ''' </summary>
   Friend Overrides Function GetCurrentServerName() As String
      If cbxDbFileList.SelectedIndex >= 0 Then
        Return DirectCast(cbxDbFileList.SelectedItem, System.Web.UI.WebControls.ListItem).Text
      Else
         Return Nothing
      End If
   End Function

   ''' <summary>
   ''' Selecting picks the first item when the list has any, then focuses the list. Passing False
   ''' does nothing.
   ''' </summary>
   Friend Overrides Sub SelectCurrentServer(ByVal selected As Boolean)
       If selected Then
           If cbxDbFileList.Items.Count > 0 Then
               cbxDbFileList.SelectedIndex = 0
           End If
           cbxDbFileList.Focus()
       End If
   End Sub

   ''' <summary>
   ''' Checks run in a fixed order and stop at the first failure: empty selection, the "&lt;New
   ''' Server&gt;" placeholder, a duplicate file name, a connection attempt, a SQL Server CE version
   ''' clash, the connection result, and read-only confirmation. Each failure marks a control
   ''' through ValidationFailed, logs, shows a message and returns False.
   ''' </summary>
   Friend Overrides Function ValidateCurrentServer() As Boolean
      Dim dbFile As String
      Dim dbServer As DatabaseConnection
      dbFile = GetCurrentServerName()
      If IsNothing(dbFile) OrElse dbFile = "" Then
         DatabaseCtl.ValidationFailed(cbxDbFileList, True)
         Dim message As String = "Missing Database File"
         Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, "SQL Server CE DB Invalid: " & message)
         WizardUtils.ShowError(Me.Parent, message, "Please select a database file.")
         Return (False)
      End If

      ' The placeholder passes with no connection test. Both sides are upper-cased, so the
      ' comparison ignores case.
      If StringUtils.InvariantUCase(dbFile).Equals(StringUtils.InvariantUCase("<New Server>")) Then
         Return True
      End If

      ' Duplicates are found by file name alone, ignoring folder and case. For example,
      ' C:\a\Data.sdf clashes with D:\b\DATA.SDF. The entry at CurrentListIndex is the connection
      ' being edited and is skipped.
      For Each dbServer In DatabaseCtl.lstConnectedServers.Items
         ' With no backslash, LastIndexOf gives -1, so +1 keeps the whole string.
         Dim dbFileName As String = dbFile.Substring(dbFile.LastIndexOf("\", StringComparison.InvariantCulture) + 1)
         Dim serverName As String = dbServer.DatabaseServer.Substring(dbServer.DatabaseServer.LastIndexOf("\", StringComparison.InvariantCulture) + 1)

         If dbFileName.Equals(serverName, StringComparison.InvariantCultureIgnoreCase) AndAlso DatabaseCtl.lstConnectedServers.Items.IndexOf(dbServer) <> DatabaseCtl.CurrentListIndex Then
            DatabaseCtl.ValidationFailed(cbxDbFileList, True)
            Dim message As String = "The database file named " & serverName & " is already configured.  Please select another."
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, "SQL Server CE DB Invalid: " & message)
            WizardUtils.ShowError(Me.Parent, "Duplicate Database File", message)
            Return False
         End If
      Next

      ' A separate connection is built for the test, so DatabaseCtl.CurrentConnection is not
      ' changed before SaveCurrentServer.
      Dim dbConnection As DatabaseConnection
      dbConnection = New DatabaseConnection(SharedUtils.GetApplicationDirectory())
      dbConnection.TypeOfServer = DatabaseConnection.ServerType.MS_SQL_SERVER_CE
      dbConnection.DatabaseServer = dbFile
      dbConnection.IntegratedSecurity = False
      If Me.tbxDbPassword.Text <> "" Then
         dbConnection.DatabasePassword = Me.tbxDbPassword.Text
      End If

      Dim theMainForm As MainForm = MainForm.Instance
      theMainForm.objMainStatusBar.Text = "Connecting to " + dbFile + " database server..."

      Dim errMessage As String = ""
      Dim success As Boolean
      ' The result is kept in success and acted on only after the version check, so a version
      ' clash is reported ahead of a connection error.
      success = VerifyConnection(dbConnection, errMessage, True, True)
      ' The version check runs only when more than one connection is listed. It compares the new
      ' file with each other SQL Server CE connection.
      If DatabaseCtl.lstConnectedServers.Items.Count > 1 Then
         For Each dbServer In DatabaseCtl.lstConnectedServers.Items
            If dbServer.TypeOfServer = DatabaseConnection.ServerType.MS_SQL_SERVER_CE Then
               Dim dbFileName As String = dbFile.Substring(dbFile.LastIndexOf("\", StringComparison.InvariantCulture) + 1)
               Try
                  ' Entries whose DatabaseServer equals the new file are skipped. If reading any
                  ' version throws, the Catch below rejects the file.
                  If (dbServer.DatabaseServer <> dbConnection.DatabaseServer) AndAlso (SchemaReaderSqlServerCE.GetSqlServerCEVersion(dbServer) <> SchemaReaderSqlServerCE.GetSqlServerCEVersion(dbConnection)) Then
                     ' This mismatch is the only one not rejected outright: the new file reports
                     ' "SqlCe3.5" and another reports "SqlCe4.0". In that case
                     ' VerifySQLCeConnection decides: True moves on to the next connection, and
                     ' False rejects with no message from this method. Any other mismatch is
                     ' rejected with the incompatibility message.
                     If SchemaReaderSqlServerCE.GetSqlServerCEVersion(dbConnection) = "SqlCe3.5" AndAlso SchemaReaderSqlServerCE.GetSqlServerCEVersion(dbServer) = "SqlCe4.0" Then
                        If VerifySQLCeConnection(dbConnection, True, True, False, "", True) Then
                           Continue For
                        End If
                        Return False
                     End If
                     DatabaseCtl.ValidationFailed(cbxDbFileList, True)
                     Dim message As String = "The database " & dbFileName & " is a different SQL Server CE version than other selected databases.  All SQL Server CE databases must be the same version.  Please select another."
                     Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, "SQL Server CE DB Invalid: " & message)
                     WizardUtils.ShowError(Me.Parent, "Incompatible Database File", message)
                     Return False
                  End If
               Catch ex As System.Exception
                  DatabaseCtl.ValidationFailed(cbxDbFileList, True)
                  Dim message As String = "The database version for " & dbFileName & " cannot be verified.  Please select another."
                  Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, "SQL Server CE DB Invalid: " & message)
                  WizardUtils.ShowError(Me.Parent, "Database File Error", message)
                  Return False
               End Try
            End If
         Next
      End If

      theMainForm.objMainStatusBar.Text = ""
      ' The password box is highlighted when it is enabled; otherwise the connected-server list
      ' is. The error is logged and shown only when VerifyConnection filled errMessage.
      If Not success Then
         If tbxDbPassword.Enabled Then
            Me.DatabaseCtl.ValidationFailed(tbxDbPassword, True)
         Else
            Me.DatabaseCtl.ValidationFailed(DatabaseCtl.lstConnectedServers, True)
         End If
         If errMessage <> "" Then
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, "Sql Server CE DB: " & errMessage)
            WizardUtils.ShowError(Me.Parent, "Error Connecting To Database", errMessage)
         End If
         Return False
      End If

      ' A Mode of "1" leads to the read-only confirmation, but only while _warnReadOnly is set;
      ' Test Connection clears it.
      If dbConnection.Mode = "1" And _warnReadOnly Then
         If Not ConfirmReadOnlyDatabase(dbConnection) Then
            Return False
         End If
      End If

      Return True
   End Function

   ''' <summary>
   ''' Writes into the existing DatabaseCtl.CurrentConnection object and always returns True. Either
   ''' security choice clears user name, password and system database, leaving DatabasePassword as
   ''' the only credential set. If neither button is checked, the credentials are left unchanged.
   ''' </summary>
   Friend Overrides Function SaveCurrentServer() As Boolean
      Dim dbFile As String
      Dim dbConnection As DatabaseConnection

      dbFile = GetCurrentServerName()
      dbConnection = DatabaseCtl.CurrentConnection
      dbConnection.DatabaseServer = dbFile
      dbConnection.IntegratedSecurity = False

      If Me.rbtnNoSecurity.Checked Then
         dbConnection.DatabasePassword = Nothing
         dbConnection.UserName = Nothing
         dbConnection.Password = Nothing
         dbConnection.SystemDatabase = Nothing
      ElseIf Me.rbtnDatabasePasswordSecurity.Checked Then
         dbConnection.DatabasePassword = Me.tbxDbPassword.Text
         dbConnection.UserName = Nothing
         dbConnection.Password = Nothing
         dbConnection.SystemDatabase = Nothing
      End If

      Return True
   End Function

   Private _disableDBFileList As Boolean = False
   Friend Property DisableDBFileList() As Boolean
      Get
         Return _disableDBFileList
      End Get
      Set(ByVal Value As Boolean)
      _disableDBFileList = Value
      End Set
    End Property

   ''' <summary>
   ''' Loads the current connection into the form. The group title shows the server type, and the
   ''' password option is chosen by whether a non-empty database password exists. File selection is
   ''' locked, and the list is rebuilt.
   ''' </summary>
   Friend Overrides Sub DisplayCurrentServer()
      Dim objDbServer As DatabaseConnection

      objDbServer = DatabaseCtl.CurrentConnection

      If Not objDbServer Is Nothing Then
         gbServerInformation.Text = "Database Connection Information - " & DatabaseConnection.ServerTypeToString(objDbServer.TypeOfServer)
            If Not IsNothing(objDbServer.DatabasePassword) AndAlso objDbServer.DatabasePassword.Length > 0 Then
                ' The password text is set after the radio button, because its CheckedChanged
                ' handler clears tbxDbPassword.
                rbtnDatabasePasswordSecurity.Checked = True
                tbxDbPassword.Text = objDbServer.DatabasePassword
            Else
                rbtnNoSecurity.Checked = True
            End If
            ' File choice stays locked until EnableServerSelection turns it back on.
            cbxDbFileList.Enabled = False
            btnBrowse.Enabled = False
            cbxDbFileList.Select(0, 0)
         DisplayPossibleServers()
      End If
   End Sub

   ''' <summary>
   ''' Runs the selection handler with a Nothing sender. The current selection is applied, but
   ''' ProcessChangeHappened is not called.
   ''' </summary>
   Friend Overrides Sub TriggerServerChanged()
      cbxDbFileList_SelectedIndexChanged(Nothing, Nothing)
   End Sub

   ''' <summary>
   ''' Collects the upper-cased paths of all listed connections, then lists each cached file that is
   ''' unused or is the current connection's own file. Selection falls back in order: the current
   ''' file if listed; for "&lt;New Server&gt;" at list index 0, a file ending in SOUTHWIND.SDF if
   ''' one exists; otherwise CurrentServer added as a custom item. It reads ServerList directly,
   ''' which is Nothing until GetServerList has run.
   ''' </summary>
   Private Sub DisplayPossibleServers()
        Dim serverTable As New Hashtable
        Dim dbConnection As DatabaseConnection
        For Each dbConnection In DatabaseCtl.lstConnectedServers.Items
            ' The Hashtable serves as a set. ContainsKey guards Add, which throws on a duplicate
            ' key, for connections that share a file.
            If Not serverTable.ContainsKey(StringUtils.InvariantUCase(dbConnection.DatabaseServer)) Then
                serverTable.Add(StringUtils.InvariantUCase(dbConnection.DatabaseServer), "")
            End If
        Next

        cbxDbFileList.SuspendLayout()
        cbxDbFileList.Items.Clear()

        Dim currentDbServer As ListItem = Nothing
        Dim dbFile As String
        Dim findItem2 As ListItem = Nothing
        If Not IsNothing(ServerList) Then
            Dim index As Integer = 0
            For Each dbFile In ServerList
                ' Example: with connections on C:\x\A.sdf and C:\x\B.sdf and B current, A is
                ' hidden and B is listed.
                If (Not serverTable.ContainsKey(StringUtils.InvariantUCase(dbFile))) _
                   Or StringUtils.InvariantUCase(DatabaseCtl.CurrentServer).Equals(StringUtils.InvariantUCase(dbFile)) Then
                    Dim findItem As New ListItem(dbFile)
                    cbxDbFileList.Items.Add(findItem)
                    If StringUtils.InvariantUCase(dbFile).EndsWith("SOUTHWIND.SDF") Then
                        findItem2 = findItem
                    End If
                    If StringUtils.InvariantUCase(dbFile).Equals(StringUtils.InvariantUCase(DatabaseCtl.CurrentServer)) Then
                        currentDbServer = findItem
                    End If
                End If
            Next
        End If

        Try
            ' While suspended, the SelectedIndexChanged raised by the assignments below returns
            ' before notifying DatabaseCtl. Finally resumes notification even if a selection
            ' throws.
            DatabaseCtl.SuspendChangeNotification()

            If cbxDbFileList.Items.Count > 0 And Not IsNothing(currentDbServer) Then
                cbxDbFileList.SelectedItem = currentDbServer
            ElseIf StringUtils.InvariantUCase(DatabaseCtl.CurrentServer) = StringUtils.InvariantUCase("<New Server>") Then
                ' if we are a New Server connection not established then use south wind by default.  Otherwise just let it default to nothing
                ' selected
                If DatabaseCtl.CurrentListIndex = 0 Then
                    If Not IsNothing(findItem2) Then
                        cbxDbFileList.SelectedItem = findItem2
                    End If
                End If
            Else
                ' If none of the items in the server list above match the current server
                ' then this should be a custom DB file .. add the server as an item so
                ' it will show up in the list and set it as the selected one
                Dim findItem As ListItem = New ListItem(DatabaseCtl.CurrentServer, DatabaseCtl.CurrentServer)
                ' Text and value are both the path, so GetCurrentServerName returns it.
                cbxDbFileList.Items.Add(findItem)
                cbxDbFileList.SelectedItem = findItem
            End If
        Finally
            DatabaseCtl.ResumeChangeNotification()
        End Try
        cbxDbFileList.ResumeLayout(True)
    End Sub

    ''' <summary>
    ''' _revertingServerBack stops re-entry while the handler resets the selection. _changeConfirmed
    ''' is set by btnBrowse_Click after it has asked, so the handler does not ask again.
    ''' </summary>
    Private _revertingServerBack As Boolean = False
    Private _changeConfirmed As Boolean = False

    ' user selected something else from the combo box.  Notify the DatabaseCtl that it changed.
    Private Sub cbxDbFileList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxDbFileList.SelectedIndexChanged
        ' Rejects unsupported names and unconfirmed changes by reverting the selection. It then
        ' updates the Test Connection button, and, unless notification is suspended, pushes the
        ' new name to DatabaseCtl.
        Dim cancelled As Boolean
        ' Setting SelectedIndex during a revert raises this event again; returning here ends that
        ' loop.
        If _revertingServerBack Then
            Return
        End If

        cancelled = False

        Dim serverName As String
        serverName = Me.GetCurrentServerName()

        ' Nothing or empty names skip the character check.
        If Not IsNothing(serverName) AndAlso serverName.Length > 0 AndAlso Not TableSchemaManager.IsValidDatabasePath(serverName) Then
            Dim message As String = serverName & " cannot be used in the application because the file name includes special characters that are not supported."
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, "SQL Server CE DB Unsupported: " & message)
            MessageBox.Show(message, "Unsupported Database", MessageBoxButtons.OK, MessageBoxIcon.Information)
            cancelled = True
        End If

        If Not cancelled AndAlso Not _changeConfirmed Then
            cancelled = Not VerifyDatabaseChange(serverName)
        End If

        If cancelled Then
            _revertingServerBack = True
            ' Reverts to the stored DatabaseServer. FindStringExact ignores case; if the path is
            ' not listed (-1), the rejected item stays selected.
            Dim index As Integer = cbxDbFileList.FindStringExact(DatabaseCtl.CurrentConnection.DatabaseServer)
            If index >= 0 Then cbxDbFileList.SelectedIndex = index
            _revertingServerBack = False
            Return
        End If

        ' This runs even while notification is suspended, so rebuilding the list also refreshes
        ' the button.
        btnTestConnection.Enabled = Not (IsNothing(serverName) OrElse serverName.Length <= 0)

        'make sure that we do not interfere with other events that might get fired
        'when we are updating our own state
        If DatabaseCtl.IsChangeNotificationSuspended() Then
            Return
        End If

        ' The sender is Nothing only for programmatic calls such as TriggerServerChanged, which
        ' skip ProcessChangeHappened.
        If Not IsNothing(sender) Then DatabaseCtl.ProcessChangeHappened()

        Try
            DatabaseCtl.SuspendChangeNotification()
            ' Setting Text raises TextChanged. The suspension makes that handler return after
            ' updating the button.
            If cbxDbFileList.Text <> serverName Then
                cbxDbFileList.Text = serverName
            End If

            If Not IsNothing(DatabaseCtl.CurrentConnection) Then
                Dim dbConnection As DatabaseConnection = DatabaseCtl.CurrentConnection
                ' set the code value so that we can switch databases..., etc
                DatabaseCtl.UpdateDbServerListName(serverName)
            End If
        Finally
            DatabaseCtl.ResumeChangeNotification()
        End Try
    End Sub

    ' user has selected a new server from the combo box.  Notify the DatabaseCtl that it changed.
    Private Sub cbxDbFileList_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxDbFileList.TextChanged
        ' Like the selection handler but with no validation or confirmation. It uses the selected
        ' item, not typed text.
        Dim serverName As String
        serverName = Me.GetCurrentServerName()

        btnTestConnection.Enabled = (Not IsNothing(serverName) AndAlso serverName.Length > 0)

        If DatabaseCtl.IsChangeNotificationSuspended() Then
            Return
        End If

        DatabaseCtl.ProcessChangeHappened()
        Try
            DatabaseCtl.SuspendChangeNotification()
            DatabaseCtl.UpdateDbServerListName(serverName)
        Finally
            DatabaseCtl.ResumeChangeNotification()
        End Try
    End Sub

    Private Sub btnTestConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestConnection.Click
      Dim connectInfo As StringBuilder
      connectInfo = GetConnectInfo()
      ' Logs a summary such as "CE, C:\Data\A.sdf, DBAuth" before testing.
      Tracking.SaveTrack(myLocation, "TestConnection", connectInfo.ToString)
      Try
         ' Paired with RaiseEndProcessing in Finally, so the end event is raised on every path,
         ' early Returns included.
         DatabaseCtl.RaiseStartProcessing(Me, New System.EventArgs())
         Dim dbConnection As DatabaseConnection
         Dim testResults As String

            ' Cleared so validation during a test skips the read-only prompt, then set again on
            ' both outcomes.
            _warnReadOnly = False
         If Not DatabaseCtl.ValidateCurrentServer() Then
                _warnReadOnly = True
                Return
            End If
            _warnReadOnly = True
         dbConnection = DatabaseCtl.CurrentConnection
         If dbConnection Is Nothing Then Return

         ' Works on a copy, so the unsaved form values applied below never reach the stored
         ' connection.
         dbConnection = New DatabaseConnection(dbConnection)
         ' Unsaved form values are applied only when DatabaseCtl reports a change. The password is
         ' applied only when non-empty.
         If DatabaseCtl.ConnectionInformationChanged Then
            dbConnection.DatabaseServer = Me.GetCurrentServerName()
            dbConnection.IntegratedSecurity = False
            If Me.tbxDbPassword.Text <> "" Then
               dbConnection.DatabasePassword = Me.tbxDbPassword.Text
            End If
         End If

         '   Display Status Message to notify user we're checking the existence of
         '   the server and username/password they typed in.
         Dim theMainForm As MainForm = MainForm.Instance
         theMainForm.objMainStatusBar.Text = "Testing " + dbConnection.DatabaseServer + " database server..."

         testResults = ""
         Dim success As Boolean
         success = VerifyConnection(dbConnection, testResults, True, False)

         '   Reset Mainform statusbar
         theMainForm.objMainStatusBar.Text = ""

         If Not success Then
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, testResults)
            WizardUtils.ShowError(Me.Parent, "Error Connecting To Database", testResults)
            Return
         End If
         Tracking.SaveTrack(myLocation, "TestConnection", "OK")
         WizardUtils.ShowInfo(Me.Parent, "Test Results", "The database connection was verified successfully.")
      Catch ex As System.Exception
         ' The exception may skip the status-bar reset above, so it is cleared here.
         MainForm.Instance.objMainStatusBar.Text = ""
         Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, ex.Message)
         WizardUtils.ShowError(Me.Parent, "Error Connecting To Database", ex.Message)
      Finally
         DatabaseCtl.RaiseEndProcessing(Me, New System.EventArgs())
      End Try
    End Sub

    ''' <summary>
    ''' CheckedChanged fires on both checking and unchecking. The text is always cleared, and the
    ''' box is enabled only while password security is checked.
    ''' </summary>
    Private Sub rbtnDatabasePasswordSecurity_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnDatabasePasswordSecurity.CheckedChanged
        Me.tbxDbPassword.Enabled = Me.rbtnDatabasePasswordSecurity.Checked
        Me.tbxDbPassword.Text = ""
        If Me.rbtnDatabasePasswordSecurity.Checked Then
            Me.tbxDbPassword.SelectAll()
            Me.tbxDbPassword.Focus()
        End If

        ' A security choice counts as a change only when notification is not suspended.
        If DatabaseCtl.IsChangeNotificationSuspended() Then
            Return
        End If

        DatabaseCtl.ProcessChangeHappened()
    End Sub

    ''' <summary>
    ''' Checks the chosen file in order: .sdf extension, not inside the application's bin folder,
    ''' supported characters, and change confirmation. Only then is the file selected, reusing an
    ''' existing list entry when there is one.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim filePicker As OpenFileDialog

            filePicker = New OpenFileDialog
            filePicker.Title = "Select Microsoft SQL Server CE Database File"
            If Me.cbxDbFileList.Text = "" Then filePicker.InitialDirectory = "c:\" Else filePicker.InitialDirectory = Me.cbxDbFileList.Text
            filePicker.Filter = "Microsoft SQL Server CE Databases (*.sdf)|*.sdf"
            ' Puts the process's current directory back after the dialog closes.
            filePicker.RestoreDirectory = True
            If filePicker.ShowDialog = DialogResult.OK Then
                Dim dbFile As String
                dbFile = filePicker.FileName
            If Not IsNothing(dbFile) Then
                    ' EndsWith here ignores case, so a name ending in ".SDF" is accepted.
                    If dbFile.Length > 0 AndAlso Not dbFile.EndsWith(".sdf", StringComparison.InvariantCultureIgnoreCase) Then
                        Dim message As String = dbFile & " is not a valid SQL Server CE database file."
                        Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, "SQL Server CE DB Invalid: " & message)
                        MessageBox.Show(message, "Unsupported Database", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return
                    End If

                    Dim appDir As String = SharedUtils.GetApplicationDirectory()
                    Dim appBinDir As String = SharedUtils.GetApplicationPath("bin", "", "")
                    ' The bin check runs only when both directories are known. A path starting
                    ' with appBinDir, ignoring case, is rejected; for example C:\App\bin\x.sdf
                    ' with bin at C:\App\bin gives IndexOf 0.
                    If Not IsNothing(appDir) AndAlso appDir <> "" AndAlso Not IsNothing(appBinDir) AndAlso appBinDir <> "" Then
                        If dbFile.IndexOf(appBinDir, StringComparison.InvariantCultureIgnoreCase) = 0 Then
                            Dim message As String = "You may not select a database file located in the application's ""\bin"" directory.  This will cause the application to restart each time the database is updated.  Please move the database file elsewhere."
                            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, "SQL Server CE DB Invalid: " & message)
                            MessageBox.Show(message, "Invalid Database File", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Return
                        End If
                    End If

                    If dbFile.Length > 0 AndAlso Not TableSchemaManager.IsValidDatabasePath(dbFile) Then
                        Dim message As String = dbFile & " cannot be used in the application because the file name includes special characters that are not supported."
                        Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, "SQL Server CE DB Invalid: " & message)
                        MessageBox.Show(message, "Unsupported Database", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return
                    End If

                    ' Asking here, and then setting _changeConfirmed, keeps the selection handler
                    ' raised below from asking a second time. Finally clears the flag.
                    If Not VerifyDatabaseChange(dbFile) Then
                        Return
                    End If

                    Dim dpServer As New ListItem(dbFile, dbFile)
                    ' Reusing an existing entry keeps the same path from being listed twice.
                    Dim index As Integer = cbxDbFileList.FindStringExact(dbFile)
                    _changeConfirmed = True
                    Try
                        If index >= 0 Then
                            cbxDbFileList.SelectedIndex = index
                        Else
                            cbxDbFileList.Items.Add(dpServer)
                            cbxDbFileList.SelectedItem = dpServer
                        End If
                    Finally
                        _changeConfirmed = False
                    End Try

                    Try
                        ' Moves focus to the wizard's Next button. Any failed cast or lookup is
                        ' ignored and leaves focus where it is.
                        CType(DirectCast(DatabaseCtl.Parent, DatabaseServerStep).Wizard, AppWizard).NextButton.Focus()
                    Catch ex As System.Exception
                    End Try
                End If
            End If

    End Sub

   ''' <summary>
   ''' Asks only when the connection is not "&lt;New Connection&gt;" and the new path differs,
   ''' ignoring case; otherwise it returns True at once. On Yes, the old path is added to
   ''' ConnectionRemoveLst and ChangingDatabaseInConnection is raised before returning True.
   ''' </summary>
   Private Function VerifyDatabaseChange(ByVal newDbFileName As String) As Boolean

        Dim dbServer As DatabaseConnection
        dbServer = DatabaseCtl.CurrentConnection
        If dbServer.ConnectionName <> "<New Connection>" AndAlso StringUtils.InvariantUCase(dbServer.DatabaseServer) <> StringUtils.InvariantUCase(newDbFileName) Then
            Dim message As String
            message = "Are you sure you want to change the database file from " + ControlChars.NewLine + ControlChars.NewLine + ControlChars.Tab + dbServer.DatabaseServer + ControlChars.NewLine + ControlChars.Tab + ControlChars.Tab + "to" + ControlChars.NewLine + ControlChars.Tab + newDbFileName + "?" + ControlChars.NewLine + ControlChars.NewLine + _
               "If the schema of the new database does not match the schema of the old database, pages you created using the old database may not work properly." & ControlChars.NewLine & ControlChars.NewLine & _
               "To verify the new schema: " + ControlChars.NewLine + _
               "1.  Click Yes below." & ControlChars.NewLine & _
               "2.  Click Next to apply your change." & ControlChars.NewLine & _
               "3.  Select " & ControlChars.Quote & "Synchronize Database Schema" & ControlChars.Quote & " from the Database menu." + ControlChars.NewLine + ControlChars.NewLine + "Are you sure you want to proceed?"
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, message)
            If MessageBox.Show(message, "Change Database File?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                DatabaseCtl.ConnectionRemoveLst.Add(dbServer.DatabaseServer)
                DatabaseCtl.RaiseChangingDatabaseInConnection(Me, New EventArgs)
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.ErrorReply, "Reply Yes")
                Return True
            Else
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.ErrorReply, "Reply No")
                Return False
            End If
        End If
        Return True
    End Function

   ''' <summary>
   ''' Right-aligns both buttons 25 pixels from the control's edge and stretches the list to 5
   ''' pixels short of Browse. Example: Width 500 and Browse width 75 give Browse.Left 400; a list
   ''' at Left 120 gets width 275. Browse must move first, because the list width reads its Left.
   ''' </summary>
   Friend Sub ResizeIt(ByVal sender As Object, ByVal e As System.EventArgs)
      SuspendLayout()
      btnBrowse.Location = New System.Drawing.Point(Me.Width - 25 - btnBrowse.Width, btnBrowse.Top)

      btnTestConnection.Location = New System.Drawing.Point(Me.Width - 25 - btnTestConnection.Width, btnTestConnection.Top)
      cbxDbFileList.Size = New System.Drawing.Size(btnBrowse.Left - cbxDbFileList.Left - 5, cbxDbFileList.Height)
      ResumeLayout(True)
   End Sub

   ''' <summary>
   ''' True by default; only btnTestConnection_Click clears it, around its validation call.
   ''' </summary>
   Private _warnReadOnly As Boolean = True

   ''' <summary>
   ''' Returns True only when the user answers Yes; both replies are logged.
   ''' </summary>
   Private Function ConfirmReadOnlyDatabase(ByVal con As DatabaseConnection) As Boolean
      Dim message As String
      message = "The database file " & con.DatabaseServer & " is read only.  No Add, Edit, or Delete pages or controls will be created for this database.  Are you sure you want to proceed?"
      Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, message)
      If MessageBox.Show(message, "Database is Read Only", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
         Tracking.SaveTrack(myLocation, TrackItem.UserAction.ErrorReply, "Reply Yes")
         Return True
      Else
         Tracking.SaveTrack(myLocation, TrackItem.UserAction.ErrorReply, "Reply No")
         Return False
      End If
    End Function

    Friend Function GetConnectInfo() As StringBuilder
        Dim connectInfo As New StringBuilder("CE, ")
        connectInfo.Append(GetCurrentServerName())
        connectInfo.Append(", ")
        If rbtnDatabasePasswordSecurity.Checked Then
            connectInfo.Append("DBAuth")
        Else
            connectInfo.Append("NoSecurity")
        End If
        Return connectInfo
    End Function

    Private Sub ConnectionInfoSqlServerCE_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The file list is loaded on Load, so until then DisplayPossibleServers sees a cached list
        ' only if another instance has already filled it.
        InitializeServerList()
    End Sub
End Class

End Namespace
