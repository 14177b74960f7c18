' Provides the SQL Server page of the database-server wizard: a combo box of discovered servers, a
' choice of authentication mode, and the validate, save, display and test-connection operations
' that the owning selection control calls through base-class overrides. Server discovery runs on a
' low-priority background thread that fills the shared ServerList and signals an AutoResetEvent.
' DisplayPossibleServers can wait on that event, then hides servers already configured elsewhere.
' Most user edits funnel into the owner's ProcessChangeHappened. Programmatic changes to the combo
' are mostly wrapped in SuspendChangeNotification/ResumeChangeNotification, so the TextChanged and
' SelectedIndexChanged handlers return early instead of reporting them as user edits. Validation
' runs in a fixed order: empty name, URL-style name, duplicate, unlisted-server confirmation, then
' a live connection attempt.
Imports System
Imports System.Text
Imports System.Collections
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Configuration
Imports System.Threading
Imports System.Web.UI.WebControls
Imports System.Windows.Forms
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Logging
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.CSharpUtilities.SqlServer

Namespace DesignerUI
    ''' <summary>
    ''' Connection page for Microsoft SQL Server. The Friend Overrides members are the entry points
    ''' used by the owning DatabaseServerSelection control, while the Private handlers react to
    ''' input on the page's own controls.
    ''' </summary>
    Friend Class ConnectionInfoSqlServer
        Inherits BaseConnectionInfoControl

        ''' <summary>
        ''' Location tag passed as the first argument to every Tracking.SaveTrack call in this
        ''' class, so logged actions and errors can be traced to this page.
        ''' </summary>
        Private Shared myLocation As String = "ConnectionInfoSqlServer"
        ''' <summary>
        ''' Shared by all instances. It holds the result of the last SqlLocator discovery and is
        ''' Nothing before the first discovery finishes and after a refresh clears it. Both
        ''' DisplayPossibleServers and the unlisted-server check in ValidateCurrentServer read it.
        ''' </summary>
        Private Shared ServerList As String() = Nothing

#Region "Lifetime Management"

        'Constructor
        Friend Sub New(ByVal dbCtl As DatabaseServerSelection)

            ' Hands the owning selection control to the base constructor before any designer or UI
            ' setup runs.
            MyBase.New(dbCtl)

            'This call is required by the Windows Form Designer.
            InitializeComponent()
            ' Must run after InitializeComponent, because it assigns properties on the tip
            ' controls that InitializeComponent creates.
            InitializeUI()

            'Add any initialization after the InitializeComponent() call.
        End Sub

        Private Sub InitializeUI()
            ' Reads the tip text from this class's embedded resources, keyed by control name plus
            ' property.
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ConnectionInfoSqlServer))
            Me.InfoTip1.InfoText = resources.GetString("InfoTip1.InfoText")

            ' Short show delays and a long auto-pop delay make the user description tip appear
            ' quickly and stay up long enough to read; its text comes from UserInfoTipText.
            Me.userDescriptionTip.AutomaticDelay = 100
            Me.userDescriptionTip.AutoPopDelay = 30000
            Me.userDescriptionTip.InfoText = UserInfoTipText
            Me.userDescriptionTip.InitialDelay = 100
        End Sub

#End Region


#Region "Server Selection Control methods"

        ''' <summary>
        ''' Starts asynchronous server discovery. The combo is cleared, and the event and busy flag
        ''' are armed, before the thread starts. A DisplayPossibleServers(True) call made right
        ''' after this one therefore finds _isPopulatingServer set and waits on a fresh, unsignalled
        ''' event.
        ''' </summary>
        Private Sub InitializeServerListUsingThread()
            Dim mainWindow As GalvaVik.DesignerUI.Main.MainForm = GalvaVik.DesignerUI.Main.MainForm.Instance

            Me.cbxServerList.Items.Clear()
            _populatingServer = New System.Threading.AutoResetEvent(False)
            _isPopulatingServer = True
            Dim GetServerThread As Thread = New Thread(AddressOf InitializeServerList)
            ' Lowest priority keeps the network scan from competing with the UI thread.
            GetServerThread.Priority = ThreadPriority.Lowest
            GetServerThread.Start()
        End Sub

        ''' <summary>
        ''' Signalled by the worker once ServerList is assigned. It is recreated for each discovery,
        ''' so a signal from an earlier run cannot release a later wait.
        ''' </summary>
        Private _populatingServer As System.Threading.AutoResetEvent
        ''' <summary>
        ''' True from the start of a discovery until a waiting DisplayPossibleServers call clears
        ''' it; a call that does not wait leaves it set.
        ''' </summary>
        Private _isPopulatingServer As Boolean = False
        ''' <summary>
        ''' Lock token used when the refresh handler clears ServerList.
        ''' </summary>
        Private Const SyncStr As String = "Sync"
        ''' <summary>
        ''' Worker-thread body: replaces the shared ServerList with the discovered servers and local
        ''' instances, then releases any caller blocked in DisplayPossibleServers.
        ''' </summary>
        Private Sub InitializeServerList()
            ServerList = SqlLocator.GetServersAndLocalInstances()
            _populatingServer.Set()
            Dim mainWindow As GalvaVik.DesignerUI.Main.MainForm = GalvaVik.DesignerUI.Main.MainForm.Instance
        End Sub

        Private Sub GetServerListTherad()
            ServerList = SqlLocator.GetServersAndLocalInstances()
        End Sub

        ''' <summary>
        ''' Enables or disables the server-name controls together. When enabling, it repopulates the
        ''' combo from whatever ServerList holds at that moment, without waiting for a running
        ''' discovery.
        ''' </summary>
        Friend Overrides Sub EnableServerSelection(ByVal enabled As Boolean)
            Me.btnFind.Enabled = enabled
            Me.cbxServerList.Enabled = enabled
            Me.lblServerList.Enabled = enabled
            If enabled = True Then
                DisplayPossibleServers(False)
            End If
        End Sub

        ''' <summary>
        ''' The trimmed combo text is the single source of the server name for validation, saving,
        ''' testing, logging and change handling.
        ''' </summary>
        Friend Overrides Function GetCurrentServerName() As String
            Return Me.cbxServerList.Text.Trim
        End Function

        ''' <summary>
        ''' When selecting, picks the first list entry if there is one and puts focus in the combo;
        ''' when deselecting, it only collapses the text highlight.
        ''' </summary>
        Friend Overrides Sub SelectCurrentServer(ByVal selected As Boolean)
            If selected Then
                If Me.cbxServerList.Items.Count > 0 Then
                    Me.cbxServerList.SelectedIndex = 0
                End If
                Me.cbxServerList.Focus()
                Me.cbxServerList.Select()
            Else
                Me.cbxServerList.SelectionLength = 0
            End If
        End Sub

        ''' <summary>
        ''' Checks the entered server step by step and stops at the first failure. Each failure is
        ''' reported to the owner through ValidationFailed, which receives the control to flag, and
        ''' a message is shown. Returns True only after a live connection with the entered
        ''' credentials succeeds.
        ''' </summary>
        Friend Overrides Function ValidateCurrentServer() As Boolean
            Dim currentServer As String = GetCurrentServerName()
            ' Names are normalised to upper case except the literal (local), which is kept as
            ' typed; for example 'myhost\sqlexpress' becomes 'MYHOST\SQLEXPRESS'.
            If currentServer <> "(local)" Then
                currentServer = StringUtils.InvariantUCase(currentServer)
            End If
            ' Empty covers blank and whitespace-only input, since GetCurrentServerName trims.
            If currentServer = "" Then
                Me.DatabaseCtl.ValidationFailed(Me.cbxServerList, False)
                Dim err1 As String = "Missing Server Name"
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, err1)
                WizardUtils.ShowError(Me.Parent, err1, "Please enter a database server name.")
                Return False
            End If
            If (StringUtils.InvariantUCase(currentServer).StartsWith("HTTP:")) Or _
                (StringUtils.InvariantUCase(currentServer).StartsWith("HTTPS:")) Then
                Me.DatabaseCtl.ValidationFailed(Me.cbxServerList, True)
                Dim err As String = "Please enter a valid machine name.  A valid " & _
                    "machine name may be any of the following: an IP address, e.g. 203.0.113.17; " & _
                    "a computer on your intranet, e.g. mymachine; or a machine on the Internet, " & _
                    "e.g. mymachine.mycompany.com.  Do not include a protocol such as http " & _
                    "in your machine name."
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, _
                    "Invalid Server Name: " & err)
                WizardUtils.ShowError(Me.Parent, "Invalid Server Name", err)
                Return False
            End If

            ' Writes the normalised name back to the combo with notifications suspended, so
            ' TextChanged does not treat the case change as a user edit. Finally guarantees the
            ' suspension is resumed even if the assignment throws.
            If Me.cbxServerList.Text <> currentServer Then
                Try
                    Me.DatabaseCtl.SuspendChangeNotification()
                    Me.cbxServerList.Text = currentServer
                Finally
                    Me.DatabaseCtl.ResumeChangeNotification()
                End Try
            End If

            ' Built from the current, not yet saved, page values; the owner's CurrentConnection is
            ' not modified here.
            Dim connInfo As New DatabaseConnection()
            connInfo.TypeOfServer = DatabaseConnection.ServerType.MS_SQL_SERVER
            connInfo.DatabaseServer = currentServer
            connInfo.IntegratedSecurity = btnUseWinAuthentication.Checked
            connInfo.UserName = tbxUserName.Text
            connInfo.Password = txtPassword.Text

            ' Counts as a duplicate only if the display name appears in the connected-servers list
            ' at an index other than the entry being edited. For example, a match at index 2 while
            ' CurrentListIndex is 2 is the same entry and passes, while a match at index 1 fails.
            If ((Me.DatabaseCtl.lstConnectedServers.FindStringExact(connInfo.DatabaseServerDisplayName) >= 0) And _
                (Not Me.DatabaseCtl.lstConnectedServers.FindStringExact(connInfo.DatabaseServerDisplayName) = Me.DatabaseCtl.CurrentListIndex)) Then
                Me.DatabaseCtl.ValidationFailed(Me.cbxServerList, True)
                Dim err As String = "The database server named " & currentServer & _
                    " is already configured.  Please select another."
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, _
                                "Duplicate Database Server: " & err)
                WizardUtils.ShowError(Me.Parent, "Duplicate Database Server", err)
                Return False
            End If

            ' This soft check applies only once discovery has produced a non-empty list, and the
            ' name must equal an array element exactly, case included. Even when it fails, the
            ' user may continue after confirming.
            If (Not IsNothing(ServerList)) AndAlso _
                ServerList.Length > 0 AndAlso _
                Array.IndexOf(ServerList, currentServer) < 0 _
            Then
                ' The owner is notified before the question is shown, whichever answer the user
                ' then gives.
                Me.DatabaseCtl.RaiseConnectionValidationFailed(Me, New EventArgs)
                Dim err As String = "The database server you entered is not in the " & _
                    "current server list.  If this is an invalid machine name, " & _
                    "attempting to connect to it may take a while to time out.  " & _
                    "Press OK to continue."
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, err)

                ' Cancel ends validation; OK logs the reply and falls through to the connection
                ' attempt.
                If MessageBox.Show(err, _
                        "Unlisted Database Server", _
                        MessageBoxButtons.OKCancel, _
                        MessageBoxIcon.Question) = DialogResult.Cancel _
                Then
                    Me.DatabaseCtl.ValidationFailed(Me.cbxServerList, True)
                    Tracking.SaveTrack(myLocation, TrackItem.UserAction.ErrorReply, _
                                "Reply Cancel")
                    Return False
                End If

                Tracking.SaveTrack(myLocation, TrackItem.UserAction.ErrorReply, _
                            "Reply OK")
            End If

            ' The status bar text is shown during the blocking connection attempt and cleared
            ' straight after it, on success or failure.
            Dim mainWindow As GalvaVik.DesignerUI.Main.MainForm = GalvaVik.DesignerUI.Main.MainForm.Instance
            mainWindow.objMainStatusBar.Text = "Connecting to " & currentServer & _
                    " database server..."

            Dim errorMessage As String = ""
            Dim connected As Boolean = GalvaVik.Designer.SchemaLookup.VerifyConnection( _
                    connInfo, errorMessage, True, False)

            mainWindow.objMainStatusBar.Text = ""

            ' Flags the first enabled control among user name, server combo and connected-servers
            ' list. When the specific-user option is unchecked, the user name box is disabled, so
            ' the server combo is flagged instead.
            If Not connected Then
                If Me.tbxUserName.Enabled Then
                    Me.DatabaseCtl.ValidationFailed(Me.tbxUserName, True)
                ElseIf Me.cbxServerList.Enabled Then
                    Me.DatabaseCtl.ValidationFailed(Me.cbxServerList, True)
                Else
                    Me.DatabaseCtl.ValidationFailed(Me.DatabaseCtl.lstConnectedServers, True)
                End If
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, _
                                "Error Connecting To Database: " & errorMessage)
                WizardUtils.ShowError(Me.Parent, "Error Connecting To Database", _
                                errorMessage)
                Return False
            End If

            Return True

        End Function

        ''' <summary>
        ''' Copies the page values into the owner's CurrentConnection object in place; the server
        ''' name is stored trimmed but not upper-cased. Credentials are blanked under Windows
        ''' authentication so no SQL login stays attached to the connection. Always returns True.
        ''' </summary>
        Friend Overrides Function SaveCurrentServer() As Boolean
            Dim currentServer As String = GetCurrentServerName()
            Dim currentConnection As DatabaseConnection

            currentConnection = Me.DatabaseCtl.CurrentConnection
            currentConnection.DatabaseServer = currentServer

            If Me.btnUseWinAuthentication.Checked Then
                currentConnection.IntegratedSecurity = True
                currentConnection.UserName = ""
                currentConnection.Password = ""
            Else
                currentConnection.IntegratedSecurity = False
                currentConnection.UserName = Me.tbxUserName.Text
                currentConnection.Password = Me.txtPassword.Text
            End If

            Return True

        End Function

        ''' <summary>
        ''' Loads the owner's CurrentConnection into the page and does nothing when there is none.
        ''' </summary>
        Friend Overrides Sub DisplayCurrentServer()
            Dim currentConnection As DatabaseConnection

            currentConnection = Me.DatabaseCtl.CurrentConnection
            If Not (currentConnection Is Nothing) Then
                gbServerInformation.Text = "Database Connection Information - " & _
                        DatabaseConnection.ServerTypeToString(currentConnection.TypeOfServer)

                ' Both option states are set before the credential boxes are filled, because the
                ' specific-user CheckedChanged handler clears both boxes whenever it fires.
                btnUseWinAuthentication.Checked = currentConnection.IntegratedSecurity
                btnSpecificUserPassword.Checked = Not currentConnection.IntegratedSecurity
                If currentConnection.IntegratedSecurity Then
                    tbxUserName.Text = ""
                    txtPassword.Text = ""
                Else
                    tbxUserName.Text = currentConnection.UserName
                    txtPassword.Text = currentConnection.Password
                End If
                btnFind.Enabled = True
                cbxServerList.Enabled = True
                cbxServerList.Select(0, 0)
                cbxServerList.SelectionLength = 0
                ' The <New Server> placeholder is shown as an empty combo rather than as a name.
                If (Me.DatabaseCtl.CurrentServer = "<New Server>") Then
                    cbxServerList.Text = ""
                Else
                    cbxServerList.Text = Me.DatabaseCtl.CurrentServer
                End If
            End If
        End Sub

        ''' <summary>
        ''' Runs the selection handler with a Nothing sender. That skips ProcessChangeHappened but
        ''' still normalises the text and updates the owner's list name.
        ''' </summary>
        Friend Overrides Sub TriggerServerChanged()
            cbxServerList_SelectedIndexChanged(Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Rebuilds the combo from ServerList, hiding servers already configured in the owner's
        ''' connected list except the one being edited, then selects or types the current server.
        ''' With waitForServerList True and a discovery running, it blocks up to 10000 ms for the
        ''' worker. With False it uses ServerList as it stands, which may be Nothing.
        ''' </summary>
        Private Sub DisplayPossibleServers(ByVal waitForServerList As Boolean)
            Dim ListItem As ListItem
            Dim Conn As DatabaseConnection
            Dim configuredServerNames As New Hashtable
            Dim selectedItem As ListItem

            If _isPopulatingServer Then
                If waitForServerList Then
                    ' WaitOne returns on signal or timeout. Either way the busy flag is cleared,
                    ' so the same discovery is not waited on a second time.
                    _populatingServer.WaitOne(10000, False)
                    _isPopulatingServer = False

                End If
            End If
            ' Upper-cased keys make the configured-name filter case-insensitive, and the
            ' ContainsKey test keeps Hashtable.Add from seeing a repeated key.
            For Each Conn In Me.DatabaseCtl.lstConnectedServers.Items
                If Not configuredServerNames.ContainsKey(StringUtils.InvariantUCase(Conn.DatabaseServer)) Then
                    configuredServerNames.Add(StringUtils.InvariantUCase(Conn.DatabaseServer), "")
                End If
            Next Conn

            Me.cbxServerList.SuspendLayout()
            Me.cbxServerList.Items.Clear()
            selectedItem = Nothing
            If Not IsNothing(ServerList) Then
                Dim currentServer As Integer = 0
                Dim SqlServer As String
                For Each SqlServer In ServerList
                    ' Example: with MYHOST and OTHER configured and MYHOST the current entry, the
                    ' discovered names myhost, other and new yield the items myhost and new, and
                    ' myhost becomes the selected item.
                    If Not configuredServerNames.ContainsKey(StringUtils.InvariantUCase(SqlServer)) Or _
                        StringUtils.InvariantUCase(Me.DatabaseCtl.CurrentServer).Equals( _
                            StringUtils.InvariantUCase(SqlServer)) Then
                        ListItem = New ListItem(SqlServer)
                        Me.cbxServerList.Items.Add(ListItem)
                        If StringUtils.InvariantUCase(SqlServer).Equals( _
                            StringUtils.InvariantUCase(Me.DatabaseCtl.CurrentServer)) Then
                            selectedItem = ListItem
                        End If
                    End If
                Next SqlServer
            End If

            Try
                Me.DatabaseCtl.SuspendChangeNotification()

                ' Prefers selecting the discovered item that matches the current server. Otherwise
                ' a new server gets the first item that is non-empty and does not start with a
                ' dash, which skips header rows such as '--- Local ---'. An existing server is
                ' typed in even if discovery did not find it.
                If Me.cbxServerList.Items.Count > 0 And Not IsNothing(selectedItem) Then
                    Me.cbxServerList.SelectedItem = selectedItem
                Else
                    If StringUtils.InvariantUCase(Me.DatabaseCtl.CurrentServer) = StringUtils.InvariantUCase("<New Server>") Then
                        Me.cbxServerList.Text = ""
                        For Each ListItem In Me.cbxServerList.Items
                            If Not ListItem.Text.StartsWith("-") AndAlso ListItem.Text.Length > 0 Then
                                Me.cbxServerList.Text = ListItem.Text
                                Exit For
                            End If
                        Next
                    Else
                        Me.cbxServerList.Text = Me.DatabaseCtl.CurrentServer
                    End If
                End If
            Finally
                Me.DatabaseCtl.ResumeChangeNotification()
            End Try
            ' Layout resumes only after the items and the selection are final.
            Me.cbxServerList.ResumeLayout(True)
        End Sub

#Region "ComboBox selection utility procedures and functions"

        'PreviousSelectedIndex
        Private _previousSelectedIndex As Integer = -1
        ''' <summary>
        ''' Index of the last valid selection, or -1 until one is made. SelectPreviousOrNextIndex
        ''' uses it both to infer the direction of travel and as its last fallback.
        ''' </summary>
        Private Property PreviousSelectedIndex() As Integer
            Get
                Return Me._previousSelectedIndex
            End Get
            Set(ByVal value As Integer)
                Me._previousSelectedIndex = value
            End Set
        End Property

        'SelectingPreviousIndex
        Private _selectingPreviousIndex As Boolean = False
        ''' <summary>
        ''' True while SelectPreviousOrNextIndex moves the selection, so the SelectedIndexChanged
        ''' raised by that move is ignored and does not overwrite PreviousSelectedIndex.
        ''' </summary>
        Private Property SelectingPreviousIndex() As Boolean
            Get
                Return Me._selectingPreviousIndex
            End Get
            Set(ByVal value As Boolean)
                Me._selectingPreviousIndex = value
            End Set
        End Property
        ''' <summary>
        ''' Display texts of the header rows in the server list; these rows cannot be chosen as
        ''' servers.
        ''' </summary>
        Private Const InvalidLocalSelectionValue As String = "--- Local ---"
        Private Const InvalidNetworkSelectionValue As String = "--- Network Servers ---"

        'IsValidSelection
        Private Function IsValidSelection(ByVal databaseServerName As String) As Boolean
            ' Case-insensitive comparison against the two header texts; any other text, including
            ' empty, counts as valid.
            If StringUtils.InvariantUCase(databaseServerName).Equals(StringUtils.InvariantUCase(InvalidLocalSelectionValue)) OrElse _
                StringUtils.InvariantUCase(databaseServerName).Equals(StringUtils.InvariantUCase(InvalidNetworkSelectionValue)) Then
                Return False
            End If

            Return True
        End Function

        'SelectPreviousOrNextIndex
        Private Function SelectPreviousOrNextIndex(ByVal currentIndex As Integer) As Boolean
            ' Skips a header row by continuing in the direction of travel. Example: with previous
            ' index 0 and a header at 1, moving down lands on 2; with previous index 3 and a
            ' header at 2, moving up lands on 1. With no neighbour in either direction, it returns
            ' to the previous index.
            Me.SelectingPreviousIndex = True

            If (currentIndex > Me.PreviousSelectedIndex AndAlso (currentIndex + 1) < Me.cbxServerList.Items.Count) Then
                Me.cbxServerList.SelectedIndex = currentIndex + 1
            ElseIf (currentIndex - 1) >= 0 Then
                Me.cbxServerList.SelectedIndex = currentIndex - 1
            Else
                Me.cbxServerList.SelectedIndex = Me.PreviousSelectedIndex
            End If

            Me.SelectingPreviousIndex = False
        End Function

#End Region

        ''' <summary>
        ''' Handles selection changes from the user, from SelectPreviousOrNextIndex and from
        ''' TriggerServerChanged. Header rows are redirected before anything else. A valid selection
        ''' is remembered and the test button tracks whether a name is present. Unless notifications
        ''' are suspended, the owner is then told of the change and its list entry is renamed.
        ''' </summary>
        Private Sub cbxServerList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxServerList.SelectedIndexChanged
            If Me.SelectingPreviousIndex Then Exit Sub

            Dim currentServer As String = Me.GetCurrentServerName()

            If Not IsValidSelection(currentServer) Then
                SelectPreviousOrNextIndex(Me.cbxServerList.SelectedIndex)
                Exit Sub
            End If

            Me.PreviousSelectedIndex = Me.cbxServerList.SelectedIndex

            If "(local)" <> currentServer Then
                currentServer = StringUtils.InvariantUCase(currentServer)
            End If
            ' The button state is updated even while notifications are suspended, so programmatic
            ' changes still keep the test button in step with the text.
            Me.btnTestConnection.Enabled = (currentServer.Length > 0)

            If Me.DatabaseCtl.IsChangeNotificationSuspended Then
                Return
            End If

            ' A Nothing sender means the call came from TriggerServerChanged rather than from the
            ' control.
            If Not IsNothing(sender) Then
                Me.DatabaseCtl.ProcessChangeHappened()
            End If

            ' Setting Text here would re-enter TextChanged. Suspending first makes that handler
            ' return right after updating the button.
            Try
                Me.DatabaseCtl.SuspendChangeNotification()
                If Me.cbxServerList.Text <> currentServer Then
                    Me.cbxServerList.Text = currentServer
                End If
                If Not IsNothing(Me.DatabaseCtl.CurrentConnection) Then
                    Dim currentConnection As DatabaseConnection
                    currentConnection = Me.DatabaseCtl.CurrentConnection
                    Me.DatabaseCtl.UpdateDbServerListName(currentServer)
                End If
            Finally
                Me.DatabaseCtl.ResumeChangeNotification()
            End Try
        End Sub

        ''' <summary>
        ''' Any typed change enables the test button for a non-empty name. Unless notifications are
        ''' suspended, it also marks the page changed and renames the owner's list entry to the
        ''' upper-cased name, or to (local) as typed.
        ''' </summary>
        Private Sub cbxServerList_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxServerList.TextChanged
            Dim currentServer As String = Me.GetCurrentServerName()

            If "(local)" <> currentServer Then
                currentServer = StringUtils.InvariantUCase(currentServer)
            End If
            Me.btnTestConnection.Enabled = (currentServer.Length > 0)

            If Me.DatabaseCtl.IsChangeNotificationSuspended Then
                Return
            End If

            Me.DatabaseCtl.ProcessChangeHappened()
            Try
                Me.DatabaseCtl.SuspendChangeNotification()
                Me.DatabaseCtl.UpdateDbServerListName(currentServer)
            Finally
                Me.DatabaseCtl.ResumeChangeNotification()
            End Try
        End Sub

        ''' <summary>
        ''' Tests a connection without saving it. Validation runs first through the owner and
        ''' returns early on failure. A DatabaseConnection built from CurrentConnection is then
        ''' overlaid with the page values when the owner reports unsaved changes. Exits from inside
        ''' the Try, early Returns included, pass through Finally, whose RaiseEndProcessing pairs
        ''' the earlier RaiseStartProcessing.
        ''' </summary>
        Private Sub btnTestConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestConnection.Click

            Dim connectInfo As StringBuilder = GetConnectInfo()
            ' The logged summary holds only the server name and authentication mode; see
            ' GetConnectInfo.
            Tracking.SaveTrack(myLocation, "TestConnection", connectInfo.ToString())
            Try
                Me.DatabaseCtl.RaiseStartProcessing(Me, New EventArgs)
                If Not Me.DatabaseCtl.ValidateCurrentServer() Then
                    Return
                End If

                Dim currentConnection As DatabaseConnection = _
                    Me.DatabaseCtl.CurrentConnection
                If currentConnection Is Nothing Then Return

                Dim testConnection As New DatabaseConnection(currentConnection)
                If Me.DatabaseCtl.ConnectionInformationChanged Then
                    testConnection.DatabaseServer = Me.GetCurrentServerName()
                    testConnection.IntegratedSecurity = Me.btnUseWinAuthentication.Checked
                    If Not testConnection.IntegratedSecurity Then
                        testConnection.UserName = tbxUserName.Text
                        testConnection.Password = txtPassword.Text
                    End If
                End If

                Dim mainWindow As GalvaVik.DesignerUI.Main.MainForm = GalvaVik.DesignerUI.Main.MainForm.Instance
                mainWindow.objMainStatusBar.Text = "Testing " & testConnection.DatabaseServer & _
                                                    " database server..."

                Dim errorMessage As String = ""
                Dim connected As Boolean = GalvaVik.Designer.SchemaLookup.VerifyConnection( _
                        testConnection, errorMessage, True, False)

                mainWindow.objMainStatusBar.Text = ""

                If Not connected Then
                    Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMessage)
                    WizardUtils.ShowError(Me.Parent, "Error Connecting To Database", errorMessage)
                    Return
                Else
                    Tracking.SaveTrack(myLocation, "TestConnection", "OK")
                    WizardUtils.ShowInfo(Me.Parent, "Test Results", "The database connection was verified successfully.")
                End If

            Catch ex As Exception
                ' Clears any status text left set when VerifyConnection threw.
                GalvaVik.DesignerUI.Main.MainForm.Instance.objMainStatusBar.Text = ""
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, ex.Message)
                WizardUtils.ShowError(Me.Parent, "Error Connecting To Database", ex.Message)

            Finally
                Me.DatabaseCtl.RaiseEndProcessing(Me, New EventArgs)
            End Try
        End Sub

        ''' <summary>
        ''' Refreshes the discovered server list while the user waits: it clears ServerList, starts
        ''' discovery and blocks up to 10 seconds in DisplayPossibleServers. It does nothing while
        ''' the owner has change notifications suspended. Its own suspension keeps the repopulated
        ''' combo from being reported as a user edit.
        ''' </summary>
        Private Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFind.Click

            If Me.DatabaseCtl.IsChangeNotificationSuspended() Then
                Return
            End If
            Try
                Me.DatabaseCtl.SuspendChangeNotification()
                Me.DatabaseCtl.RaiseStartProcessing(Me, New EventArgs)

                SyncLock (SyncStr)
                    ServerList = Nothing
                End SyncLock

                Dim mainWindow As GalvaVik.DesignerUI.Main.MainForm = GalvaVik.DesignerUI.Main.MainForm.Instance
                mainWindow.objMainStatusBar.Text = "Refreshing list of servers..."

                ' Controls are disabled during the wait and re-enabled on both the success and the
                ' error path.
                Me.cbxServerList.Enabled = False
                Me.btnFind.Enabled = False
                Me.cbxServerList.Select(0, 0)

                InitializeServerListUsingThread()
                DisplayPossibleServers(True)

                mainWindow.objMainStatusBar.Text = ""
                Me.btnFind.Enabled = True
                Me.cbxServerList.Enabled = True
                Me.cbxServerList.Focus()
                Me.cbxServerList.Select()
                ' Logs the number of combo entries after the refresh, which can include header
                ' rows.
                Dim count As String = cbxServerList.Items.Count.ToString
                Tracking.SaveTrack(myLocation, "Find", count)
            Catch ex As Exception
                GalvaVik.DesignerUI.Main.MainForm.Instance.objMainStatusBar.Text = ""
                Me.btnFind.Enabled = True
                Me.cbxServerList.Enabled = True
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, ex.Message)
                WizardUtils.ShowError(Me.Parent, "Error Refreshing Server List", ex.Message)

            Finally
                ' Ends processing and resumes notifications whatever happened, pairing the calls
                ' made at the start of the Try.
                Me.DatabaseCtl.RaiseEndProcessing(Me, New EventArgs)
                Me.DatabaseCtl.ResumeChangeNotification()
            End Try

        End Sub

        ''' <summary>
        ''' Builds a short log summary such as 'SqlServer, myhost, WinAuth' or 'SqlServer, myhost,
        ''' DBAuth', using the trimmed name as typed; the user name and password are never included.
        ''' </summary>
        Friend Function GetConnectInfo() As StringBuilder
            Dim sBuilder As New StringBuilder("SqlServer, ")
            sBuilder.Append((Me.GetCurrentServerName()))
            sBuilder.Append(", ")
            If (Me.btnSpecificUserPassword.Checked) Then
                sBuilder.Append("DBAuth")
            Else
                sBuilder.Append("WinAuth")
            End If
            Return sBuilder
        End Function

        ''' <summary>
        ''' Fires on both check and uncheck, so switching authentication mode always clears the user
        ''' name and password, and the credential controls follow the specific-user option. Focus
        ''' moves to the user name only for changes made while notifications are active.
        ''' </summary>
        Private Sub btnSpecificUserPassword_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSpecificUserPassword.CheckedChanged
            lblUserName.Enabled = btnSpecificUserPassword.Checked
            tbxUserName.Enabled = btnSpecificUserPassword.Checked
            tbxUserName.Text = ""
            lblPassword.Enabled = btnSpecificUserPassword.Checked
            txtPassword.Enabled = btnSpecificUserPassword.Checked
            txtPassword.Text = ""
            If Me.DatabaseCtl.IsChangeNotificationSuspended Then
                Return
            End If
            Me.DatabaseCtl.ProcessChangeHappened()
            tbxUserName.Select()
            tbxUserName.Focus()
        End Sub

        ''' <summary>
        ''' Only reports the change to the owner; the specific-user handler enables and clears the
        ''' credential boxes.
        ''' </summary>
        Private Sub btnUseWinAuthentication_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUseWinAuthentication.CheckedChanged
            If Me.DatabaseCtl.IsChangeNotificationSuspended Then
                Return
            End If
            Me.DatabaseCtl.ProcessChangeHappened()
        End Sub

        ''' <summary>
        ''' Every key press in either credential box marks the page changed, even keys that leave
        ''' the text as it was.
        ''' </summary>
        Private Sub txtPassword_tbxUserName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPassword.KeyDown, tbxUserName.KeyDown
            If Me.DatabaseCtl.IsChangeNotificationSuspended Then
                Return
            End If
            Me.DatabaseCtl.ProcessChangeHappened()
        End Sub
#End Region

        ''' <summary>
        ''' Reuses the info tip icon's click handler, so the link shows the same text as clicking
        ''' the icon.
        ''' </summary>
        Private Sub lnkDBNotShown_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkDBNotShown.LinkClicked
            Me.InfoTip1.pbxInfoIcon_Click(Nothing, Nothing)
        End Sub

    End Class

End Namespace
