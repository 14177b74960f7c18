' Runs the database connection step of the designer. A list of DatabaseConnection items,
' lstConnectedServers, is paired with one of six editor controls, one per server type, which
' DisplayCurrentServer swaps into pnlConnectionInformation according to the selected item's
' TypeOfServer. Before the selection moves, SaveCurrentServer validates and saves the edits held
' for the item at CurrentListIndex. An item whose server is "<New Server>" marks an entry not yet
' filled in, and both validation loops skip it. A nesting counter stops the
' ConnectionInformationChanged dirty flag from being set by ProcessChangeHappened while code,
' rather than the user, fills the editors.
Imports GalvaVik.Designer
Imports GalvaVik.Tools
Imports BaseClasses
Imports BaseClasses.Utils

Namespace DesignerUI
Partial Friend Class DatabaseServerSelection

    ''' <summary>
    ''' Exposed text for callers that show progress while a database lookup runs; nothing in this
    ''' class reads it.
    ''' </summary>
    Friend Const DatabaseSearchMessage As String = "Searching for databases..."
    ''' <summary>
    ''' Location tag passed to Tracking.SaveTrack, so every error this control logs is tagged with
    ''' the same origin.
    ''' </summary>
    Private Shared myLocation As String = "DatabaseServerSelection"
    ''' <summary>
    ''' The editor controls raise these events through the Raise* methods below, so listeners only
    ''' need to subscribe to this control.
    ''' </summary>
    Friend Event EnterClicked(ByVal sender As Object, ByVal e As KeyEventArgs)
    Friend Event StartProcessing(ByVal sender As Object, ByVal e As EventArgs)
    Friend Event EndProcessing(ByVal sender As Object, ByVal e As EventArgs)
    Friend Event ChangingDatabaseInConnection(ByVal sender As Object, ByVal e As EventArgs)
    Friend Event ConnectionChanged(ByVal sender As Object, ByVal e As EventArgs)
    Friend Event ConnectionValidationFailed(ByVal sender As Object, ByVal e As EventArgs)

    Private _connectedServerselectIndexChanged As Boolean = False
    ''' <summary>
    ''' Nesting depth, not a flag. SuspendChangeNotification adds one and ResumeChangeNotification
    ''' takes one away, so nested suspend/resume pairs work; notification counts as suspended while
    ''' the value is above zero.
    ''' </summary>
    Private _suspendChangeNotification As Integer = 0
    ''' <summary>
    ''' Starts True so the first selection change is treated as a user click. After that, only
    ''' lstConnectedServers_Click sets it, and the selection handler consumes it.
    ''' </summary>
    Private _lstConnectedServersJustGotClick As Boolean = True
    ''' <summary>
    ''' While True, lstConnectedServers_SelectedIndexChanged returns at once, so replacing a list
    ''' item does not save, redisplay or raise events.
    ''' </summary>
    Private _completelyIgnoreServerSelect As Boolean = False
    ''' <summary>
    ''' One editor per server type, created once by InitializeStaticUI and reused. Only the one
    ''' assigned to _connectionInfoControl is hosted in the panel at a time.
    ''' </summary>
    Private _connectionInfoSqlServer As ConnectionInfoSqlServer
    Private _connectionInfoSqlAzure As ConnectionInfoSqlAzure
    Private _connectionInfoSqlServerCE As ConnectionInfoSqlServerCE
    Private _connectionInfoAccess As ConnectionInfoAccess
    Private _connectionInfoOracle As ConnectionInfoOracle
    Private _connectionInfoMySQL As ConnectionInfoMySQL
    ''' <summary>
    ''' The editor for the current item's server type. It is Nothing until DisplayCurrentServer
    ''' assigns one, and Initialize(True) resets it to force that assignment again.
    ''' </summary>
    Private _connectionInfoControl As BaseConnectionInfoControl
    ''' <summary>
    ''' Dirty flag for the current item's editor. SaveCurrentServer does nothing while it is False.
    ''' </summary>
    Private _ConnectionInformationChanged As Boolean = False
    ''' <summary>
    ''' -2 means no index has been recorded yet. Any negative value makes the CurrentListIndex
    ''' getter fall back to the list's SelectedIndex.
    ''' </summary>
    Private _currentListIndex As Integer = -2
    ''' <summary>
    ''' Nothing when the control runs outside the application wizard. Every check below treats that
    ''' case like editing an existing application, not creating a new one.
    ''' </summary>
    Friend appWiz As AppWizard = Nothing
    ''' <summary>
    ''' Server names of removed items, collected by RemoveSelectedServer and created on first use by
    ''' ConnectionRemoveLst.
    ''' </summary>
    Private _ConnectionRemoveList As ArrayList
    Friend Property ConnectionInfoControl() As BaseConnectionInfoControl
        Get
            Return _connectionInfoControl
        End Get
        Set(ByVal value As BaseConnectionInfoControl)
            _connectionInfoControl = value
        End Set
    End Property

    ''' <summary>
    ''' Every assignment raises ConnectionChanged, even when the value does not change, so listeners
    ''' can refresh enabled states whenever the dirty state is touched.
    ''' </summary>
    Friend Property ConnectionInformationChanged() As Boolean
        Get
            Return _ConnectionInformationChanged
        End Get
        Set(ByVal value As Boolean)
            _ConnectionInformationChanged = value
            RaiseEvent ConnectionChanged(Me, New System.EventArgs())
        End Set
    End Property

    ''' <summary>
    ''' The getter can change state: when nothing is recorded yet, it copies SelectedIndex through
    ''' the setter. That may reset the dirty flag and raise ConnectionChanged. If SelectedIndex is
    ''' -1 the setter ignores it and the getter returns the stored negative value.
    ''' </summary>
    Friend Property CurrentListIndex() As Integer
        Get
            If _currentListIndex < 0 Then
                Me.CurrentListIndex = lstConnectedServers.SelectedIndex
            End If
            Return _currentListIndex
        End Get
        Set(ByVal value As Integer)
            ' Example: stored -2, value 3. The stored index becomes 3 and the dirty flag is
            ' cleared; it is then set again if item 3 is the "<New Server>" placeholder, because a
            ' new entry always needs saving.
            If _currentListIndex <> value Then
                ' A negative value returns before EnableAddRemoveButtons and the event, so a
                ' cleared selection never overwrites the last real index.
                If value < 0 Then Return
                _currentListIndex = value
                ConnectionInformationChanged = False
                If (_currentListIndex >= 0) And StringUtils.InvariantUCase(CType(lstConnectedServers.Items.Item(_currentListIndex), Configuration.DatabaseConnection).DatabaseServerDisplayName).Equals(StringUtils.InvariantUCase("<New Server>")) Then
                    ConnectionInformationChanged = True
                End If
            End If
            ' Also runs when the value is unchanged, so reassigning the same index still refreshes
            ' the buttons and notifies listeners.
            EnableAddRemoveButtons()
            RaiseEvent ConnectionChanged(Me, New System.EventArgs())
        End Set
    End Property

    ''' <summary>
    ''' Created on first read, so callers never get Nothing unless Nothing is assigned explicitly.
    ''' </summary>
    Friend Property ConnectionRemoveLst() As ArrayList
        Get
            If IsNothing(_ConnectionRemoveList) Then
                _ConnectionRemoveList = New ArrayList
            End If
            Return _ConnectionRemoveList
        End Get
        Set(ByVal value As ArrayList)
            _ConnectionRemoveList = value
        End Set
    End Property

    ''' <summary>
    ''' Returns "" rather than Nothing when the index is negative or past the end, for example after
    ''' the last item was removed.
    ''' </summary>
    Friend ReadOnly Property CurrentServer() As String
        Get
            If (CurrentListIndex >= 0) And (CurrentListIndex < lstConnectedServers.Items.Count) Then
                Dim dbConn As Configuration.DatabaseConnection = Nothing
                dbConn = lstConnectedServers.Items(CurrentListIndex)
                Return dbConn.DatabaseServer
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Nothing when no valid item is current. Many callers below test for Nothing before using it.
    ''' </summary>
    Friend ReadOnly Property CurrentConnection() As Configuration.DatabaseConnection
        Get
            Dim connection As Configuration.DatabaseConnection = Nothing
            If (CurrentListIndex >= 0) And (CurrentListIndex < lstConnectedServers.Items.Count) Then
                connection = lstConnectedServers.Items(CurrentListIndex)
            End If
            Return connection
        End Get
    End Property

    ''' <summary>
    ''' Filters out the "&lt;New Server&gt;" placeholder and items whose server is empty, comparing
    ''' in upper case. Example: items "SRV1", "&lt;new server&gt;", "" give a one-element array.
    ''' </summary>
    Friend ReadOnly Property DefaultConnections(Optional ByVal showList As Boolean = True) As Configuration.DatabaseConnection()
        Get
            Dim conn As Configuration.DatabaseConnection
            Dim connectionList As ArrayList = New ArrayList
            For Each conn In lstConnectedServers.Items
                If Not (StringUtils.InvariantUCase(conn.DatabaseServer) = StringUtils.InvariantUCase("<New Server>")) And _
                    Not StringUtils.InvariantUCase(conn.DatabaseServer) = "" Then
                    connectionList.Add(conn)
                End If
            Next
            ' Side effect: reading this property with the default argument also makes pnlServers
            ' visible, and both validation methods read it that way.
            If showList Then
                pnlServers.Visible = True
            End If
            Return connectionList.ToArray(GetType(Configuration.DatabaseConnection))
        End Get
    End Property

    Friend ReadOnly Property ConnectionInfoControlAccess() As ConnectionInfoAccess
        Get
            Return _connectionInfoAccess
        End Get
    End Property
    Friend ReadOnly Property ConnectionInfoControlSqlServerCE() As ConnectionInfoSqlServerCE
        Get
            Return _connectionInfoSqlServerCE
        End Get
    End Property

    ''' <summary>
    ''' Suspends change notification around InitializeComponent, so control values set during
    ''' construction cannot mark a connection as dirty.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        Try
            SuspendChangeNotification()
            'This call is required by the Windows Form Designer.
            InitializeComponent()
        Finally
            ResumeChangeNotification()
        End Try
    End Sub

    ''' <summary>
    ''' Insert and Delete act as keyboard shortcuts for the Add and Remove buttons, but only when
    ''' the button is visible and enabled, so keyboard use follows the same rules as mouse use.
    ''' </summary>
    Private Sub lstConnectedServers_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstConnectedServers.KeyDown
        If e.KeyCode = Keys.Insert Then
            If btnAdd.Visible AndAlso btnAdd.Enabled Then
                btnAdd.PerformClick()
            End If
        ElseIf e.KeyCode = Keys.Delete Then
            If btnRemove.Visible AndAlso btnRemove.Enabled Then
                btnRemove.PerformClick()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs its body only once per instance: the SQL Server editor, created below, serves as the
    ''' marker that setup has already happened.
    ''' </summary>
    Private Sub InitializeStaticUI()
        If Not _connectionInfoSqlServer Is Nothing Then Exit Sub

        '
        ' Make Help Links Visible
        '
        Me.lnkDatabaseRequirements.Visible = True
        Me.lnkSystemRequirements.Visible = True
        Me.lnkSystemRequirements.Visible = True

        ' Create the user control to create database connections used for SQL Server
        _connectionInfoSqlServer = New ConnectionInfoSqlServer(Me)
        _connectionInfoSqlServer.Location = New System.Drawing.Point(0, 0)

        ' Create the user control to create database connections used for SQL Azure
        _connectionInfoSqlAzure = New ConnectionInfoSqlAzure(Me)
        _connectionInfoSqlAzure.Location = New System.Drawing.Point(0, 0)

        ' Create the user control to create database connections used for SQL Server CE
        _connectionInfoSqlServerCE = New ConnectionInfoSqlServerCE(Me)
        _connectionInfoSqlServerCE.Location = New System.Drawing.Point(0, 0)

        ' Create the user control to create database connections used for Access
        _connectionInfoAccess = New ConnectionInfoAccess(Me)
        _connectionInfoAccess.Location = New System.Drawing.Point(0, 0)

        ' Create the user control to create database connections used for Oracle
        _connectionInfoOracle = New ConnectionInfoOracle(Me)
        _connectionInfoOracle.Location = New System.Drawing.Point(0, 0)

        ' Create the user control to create database connections used for MySQL
        _connectionInfoMySQL = New ConnectionInfoMySQL(Me)
        _connectionInfoMySQL.Location = New System.Drawing.Point(0, 0)

        ' Restores the last saved database type only when the list is empty. Checking a radio
        ' button fires its CheckedChanged handler, which does nothing more than take focus while
        ' CurrentConnection is Nothing.
        If Not Me.DesignMode Then
            If lstConnectedServers.Items.Count = 0 Then
                If DesignerSettings.Current.DatabaseType = DesignerSettings.WhichDatabaseTypeValue.MSAccess Then
                    rbtnMicrosoftAccess.Checked = True
                ElseIf DesignerSettings.Current.DatabaseType = DesignerSettings.WhichDatabaseTypeValue.MSSQLServer Then
                    rbtnSqlServer.Checked = True
                ElseIf DesignerSettings.Current.DatabaseType = DesignerSettings.WhichDatabaseTypeValue.MSSQLAzure Then
                    rbtnSqlAzure.Checked = True
                ElseIf DesignerSettings.Current.DatabaseType = DesignerSettings.WhichDatabaseTypeValue.MSSQLServerCE Then
                    rbtnSqlServerCE.Checked = True
                ElseIf DesignerSettings.Current.DatabaseType = DesignerSettings.WhichDatabaseTypeValue.Oracle Then
                    rbtnOracle.Checked = True
                ElseIf DesignerSettings.Current.DatabaseType = DesignerSettings.WhichDatabaseTypeValue.MySQL Then
                    rbtnMySql.Checked = True
                End If
            End If

        End If

        ' Called directly so the Access or SQL Server CE editor gets its width even before the
        ' panel has raised a real Resize event.
        pnlConnectionInformation_Resize(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Sets up a reduced form for SharePoint security: type buttons, server list and help links are
    ''' hidden, and a single SQL Server entry is edited in a panel sized to that editor.
    ''' </summary>
    Friend Sub InitializeFromSPSecurity()
        InitializeStaticUI()
        ConnectionInformationChanged = False
        ' Cleared so that DisplayCurrentServer, reached through AddNewServer, treats the editor as
        ' changed and hosts the SQL Server editor again.
        ConnectionInfoControl = Nothing
        Try
            SuspendChangeNotification()

            ' Hide the server type buttons, the existing servers and the help links
            pnlServerType.Visible = False
            gbxServers.Visible = False
            pnlHelpLinks.Visible = False

            ' Set the connection information
            pnlConnectionInformation.Dock = DockStyle.None
            pnlConnectionInformation.Location = New System.Drawing.Point(6, 0)
            pnlConnectionInformation.Size = _connectionInfoSqlServer.Size

            Me.Size = pnlConnectionInformation.Size

            ' Add a new connection potentially using the defaults using SQL Server
            AddNewServer(BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER)
        Finally
            ResumeChangeNotification()
        End Try

        ' Forces the new entry to count as dirty, so the next validation saves and checks it even
        ' if the user changed nothing.
        ConnectionInformationChanged = True
        EnableAddRemoveButtons()
    End Sub

    ''' <summary>
    ''' With forceInitialize the list is rebuilt from the application's saved connections and the
    ''' default one is shown. Without it the list is left alone, and only a placeholder connection
    ''' is re-marked as dirty.
    ''' </summary>
    Friend Sub Initialize(ByVal forceInitialize As Boolean)
        InitializeStaticUI()
        ConnectionInformationChanged = False
        If forceInitialize Then
            ConnectionInfoControl = Nothing
            Try
                SuspendChangeNotification()
                ' The rebuild runs suspended, because adding items and possibly a placeholder
                ' would otherwise mark the connection dirty.
                DisplayActiveServerList()
            Finally
                ResumeChangeNotification()
            End Try
            ' Only an existing application has saved connections to choose a default from. A new
            ' application keeps the placeholder that DisplayActiveServerList added.
            If appWiz Is Nothing OrElse Not appWiz.CreatingNewApp Then
                ' an existing App
                SelectFirstActiveServer()
            End If
            DisplayCurrentServer()
        Else
            Dim conn As Configuration.DatabaseConnection = CurrentConnection
            If Not IsNothing(conn) Then
                ' A placeholder connection, matched by server or connection name, has never been
                ' saved, so it stays dirty until validation succeeds.
                If (StringUtils.InvariantUCase(conn.DatabaseServer) = StringUtils.InvariantUCase("<New Server>")) Or _
                    (StringUtils.InvariantUCase(conn.ConnectionName) = StringUtils.InvariantUCase("<New Connection>")) Then
                    ConnectionInformationChanged = True
                End If
            End If
        End If
        EnableAddRemoveButtons()
    End Sub

    Friend Sub SuspendChangeNotification()
        _suspendChangeNotification += 1
    End Sub

    ''' <summary>
    ''' Never goes below zero, so an extra Resume cannot leave the counter negative and cause a
    ''' later Suspend to be lost.
    ''' </summary>
    Friend Sub ResumeChangeNotification()
        If _suspendChangeNotification > 0 Then
            _suspendChangeNotification -= 1
        End If
    End Sub

    Friend Function IsChangeNotificationSuspended() As Boolean
        Return (_suspendChangeNotification > 0)
    End Function

    ''' <summary>
    ''' Reuses an existing "&lt;New Server&gt;" or empty item before creating another, so the list
    ''' never holds more than one unsaved entry made by this method.
    ''' </summary>
    Friend Sub AddNewServer(ByVal serverType As Configuration.DatabaseConnection.ServerType)
        Dim idx As Integer = Me.lstConnectedServers.FindStringExact("<New Server>")
        If idx >= 0 Then
            lstConnectedServers.SelectedIndex = idx
        Else
            idx = Me.lstConnectedServers.FindStringExact("")
            If idx >= 0 Then
                lstConnectedServers.SelectedIndex = idx
            Else
                ' Set up a new database connection
                Dim dbConn As Configuration.DatabaseConnection
                Dim dbConnDefault As Configuration.DatabaseConnection
                Dim existingList As DatabaseConnectionList = Nothing

                ' For an existing application, credentials are copied from the default of the
                ' application's saved connections, so a second server starts with the same login.
                If appWiz Is Nothing OrElse Not appWiz.CreatingNewApp Then
                    ' an existing App
                    existingList = WizardUtils.GetAppConnectionList
                End If

                dbConnDefault = Nothing
                If Not (IsNothing(existingList)) Then
                    dbConnDefault = existingList.GetDefault
                End If

                ' For an existing application the connection is built with the application
                ' directory, which new applications do not have yet.
                If appWiz Is Nothing OrElse Not appWiz.CreatingNewApp Then
                    ' an existing App
                    dbConn = New Configuration.DatabaseConnection(SharedUtils.GetApplicationDirectory)
                Else
                    dbConn = New Configuration.DatabaseConnection()
                End If

                dbConn.DatabaseServer = "<New Server>"
                dbConn.ConnectionName = "<New Connection>"
                dbConn.TypeOfServer = serverType

                ' With no default connection, SQL Server starts with integrated security and blank
                ' credentials, while Azure always uses SQL logins. Access and SQL Server CE get no
                ' credential fields set here.
                If IsNothing(dbConnDefault) Then
                    Select Case serverType
                        Case Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER
                            dbConn.IntegratedSecurity = True
                            dbConn.UserName = ""
                            dbConn.Password = ""
                        Case Configuration.DatabaseConnection.ServerType.MS_SQL_AZURE
                            dbConn.IntegratedSecurity = False
                            dbConn.UserName = ""
                            dbConn.Password = ""
                        Case Configuration.DatabaseConnection.ServerType.MS_ACCESS
                        Case Configuration.DatabaseConnection.ServerType.Oracle
                            dbConn.UserName = ""
                            dbConn.Password = ""
                        Case Configuration.DatabaseConnection.ServerType.MySQL
                            dbConn.UserName = ""
                            dbConn.Password = ""
                    End Select
                Else
                    Select Case serverType
                        Case Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER
                            dbConn.IntegratedSecurity = dbConnDefault.IntegratedSecurity
                            dbConn.UserName = dbConnDefault.UserName
                            dbConn.Password = dbConnDefault.Password
                        Case Configuration.DatabaseConnection.ServerType.MS_SQL_AZURE
                            ' Azure never takes integrated security, even when the default
                            ' connection uses it; only the user name and password are copied.
                            dbConn.IntegratedSecurity = False
                            dbConn.UserName = dbConnDefault.UserName
                            dbConn.Password = dbConnDefault.Password
                        Case Configuration.DatabaseConnection.ServerType.MS_ACCESS
                        Case Configuration.DatabaseConnection.ServerType.Oracle
                            dbConn.UserName = dbConnDefault.UserName
                            dbConn.Password = dbConnDefault.Password
                        Case Configuration.DatabaseConnection.ServerType.MySQL
                            dbConn.UserName = dbConnDefault.UserName
                            dbConn.Password = dbConnDefault.Password
                    End Select
                End If
                lstConnectedServers.Items.Add(dbConn)
                ' Setting SelectedItem raises SelectedIndexChanged, which saves the previous item
                ' and moves CurrentListIndex to the new one before the editor is shown.
                lstConnectedServers.SelectedItem = dbConn
                If Not IsNothing(_connectionInfoControl) Then
                    _connectionInfoControl.Visible = True
                End If

                ' set the visibility of the type based on the type of server being used, and give focus
                Select Case serverType
                    Case Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER
                        If Not IsNothing(_connectionInfoSqlServer) Then
                            _connectionInfoSqlServer.Visible = True
                            _connectionInfoSqlServer.BringToFront()
                            _connectionInfoSqlServer.cbxServerList.Focus()
                        End If
                    Case Configuration.DatabaseConnection.ServerType.MS_SQL_AZURE
                        If Not IsNothing(_connectionInfoSqlAzure) Then
                            _connectionInfoSqlAzure.Visible = True
                            _connectionInfoSqlAzure.BringToFront()
                            _connectionInfoSqlAzure.tbxServer.Focus()
                        End If
                    Case Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER_CE
                        If Not IsNothing(_connectionInfoSqlServerCE) Then
                            _connectionInfoSqlServerCE.Visible = True
                            _connectionInfoSqlServerCE.BringToFront()
                            _connectionInfoSqlServerCE.cbxDbFileList.Focus()
                        End If
                    Case Configuration.DatabaseConnection.ServerType.MS_ACCESS
                        If Not IsNothing(_connectionInfoAccess) Then
                            _connectionInfoAccess.Visible = True
                            _connectionInfoAccess.BringToFront()
                            _connectionInfoAccess.cbxDbFileList.Focus()
                        End If
                    Case Configuration.DatabaseConnection.ServerType.Oracle
                        If Not IsNothing(_connectionInfoOracle) Then
                            _connectionInfoOracle.Visible = True
                            _connectionInfoOracle.BringToFront()
                            _connectionInfoOracle.cbxServerList.Focus()
                        End If
                    Case Configuration.DatabaseConnection.ServerType.MySQL
                        If Not IsNothing(_connectionInfoMySQL) Then
                            _connectionInfoMySQL.Visible = True
                            _connectionInfoMySQL.BringToFront()
                            _connectionInfoMySQL.tbxServer.Focus()
                        End If
                End Select

                ' Runs after selection, so CurrentConnection already points to the new entry and
                ' the matching editor gets hosted.
                DisplayCurrentServer()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called by an editor when its input is rejected. It moves the list back to the item that
    ''' failed, focuses the offending control and sets the dirty flag, so the next save validates
    ''' again.
    ''' </summary>
    Friend Sub ValidationFailed(ByRef ctrl As Control, Optional ByVal resetIndex As Boolean = True)
        ' Non-short-circuit And: CurrentListIndex is always evaluated, and its getter may record
        ' the selection as a side effect.
        If (resetIndex And CurrentListIndex >= 0) Then
            If (lstConnectedServers.SelectedIndex <> CurrentListIndex) Then
                lstConnectedServers.SelectedIndex = CurrentListIndex
            End If
        End If
        If Not IsNothing(ctrl) Then
            ctrl.Focus()
            ctrl.Select()
        End If
        ConnectionInformationChanged = True
    End Sub

    ''' <summary>
    ''' TriggerServerChanged runs first so the editor's pending input is applied before the dirty
    ''' flag is read. Requires a hosted editor; a Nothing ConnectionInfoControl would throw here.
    ''' </summary>
    Friend Function ValidateCurrentServer() As Boolean
        ConnectionInfoControl.TriggerServerChanged()
        If Not ConnectionInformationChanged Then
            Return True
        End If

        ' No current connection means nothing to validate, so the result counts as success.
        If IsNothing(CurrentConnection) Then
            Return True
        End If

        Return ConnectionInfoControl.ValidateCurrentServer
    End Function

    ''' <summary>
    ''' A version is read only for SQL Server CE connections; every other type, and no connection at
    ''' all, gives Nothing.
    ''' </summary>
    Friend Function GetCurrentServerVersion() As String
        If IsNothing(CurrentConnection) Then
            Return Nothing
        End If
        If CurrentConnection.TypeOfServer <> Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER_CE Then
            Return Nothing
        End If

        Return SchemaManagement.SchemaReaderSqlServerCE.GetSqlServerCEVersion(CurrentConnection)
    End Function

    ''' <summary>
    ''' Entry point for reporting user edits. It is ignored while notification is suspended, so
    ''' values filled in by code do not make the connection dirty.
    ''' </summary>
    Friend Sub ProcessChangeHappened()
        If Me.IsChangeNotificationSuspended Then
            Exit Sub
        End If
        ConnectionInformationChanged = True
    End Sub

    Friend Function UsedDatabaseServer() As String()
        Dim itmServer As String
        Dim alDbServerList As New ArrayList

        For Each itmServer In lstConnectedServers.Items
            If (Not (StringUtils.InvariantUCase(itmServer) = StringUtils.InvariantUCase("<New Server>"))) And _
            Not (itmServer = "") Then
                alDbServerList.Add(itmServer)
            End If
        Next

        Return alDbServerList.ToArray(GetType(String))
    End Function

    ''' <summary>
    ''' Only selects an existing placeholder; unlike AddNewServer it never creates one, so it does
    ''' nothing when none is listed.
    ''' </summary>
    Friend Sub AddServer()
        Dim idx As Integer = Me.lstConnectedServers.FindStringExact("<New Server>")
        If idx >= 0 Then
            lstConnectedServers.SelectedIndex = idx
        End If
    End Sub

    ''' <summary>
    ''' Renames the current connection and replaces its list item with a copy, so the list shows the
    ''' new name. An empty name leaves everything unchanged.
    ''' </summary>
    Friend Sub UpdateDbServerListName(ByVal databaseServer As String)
        If databaseServer = "" Then
            Exit Sub
        End If
        CurrentConnection.DatabaseServer = databaseServer

        ' The list item is replaced by a new object, not edited in place, which is what makes the
        ' list draw the new text.
        Dim currentDBConn As New Configuration.DatabaseConnection(CurrentConnection)
        currentDBConn.DatabaseServer = databaseServer

        Try
            ' We don't want to select the newly added server which will cause customers to be prompted for
            ' a migrate action that they don't comprehend. Same if you press ok at the end of the wizard.
            _completelyIgnoreServerSelect = True
            ' The replacement can raise SelectedIndexChanged. The guard flag keeps that handler
            ' from saving or selecting, and the Finally block clears the flag even if the
            ' assignment throws.
            lstConnectedServers.Items.Item(CurrentListIndex) = currentDBConn
        Finally
            _completelyIgnoreServerSelect = False
        End Try
        CurrentConnection.DatabaseServer = currentDBConn.DatabaseServer

        ' Step3 is told to initialize again and validate, because its view depends on the server
        ' name that just changed.
        If Not appWiz Is Nothing Then
            appWiz.Step3.ForceInitialize = True
            appWiz.Step3.ShouldValidate = True
        End If
    End Sub

    ''' <summary>
    ''' Used when "new connection" is chosen from a menu: it selects an existing placeholder and
    ''' hands focus to the editor's server field.
    ''' </summary>
    Friend Sub MenuHandler(ByVal createNewConnection As Boolean)
        If createNewConnection Then
            AddServer()
            ConnectionInfoControl.SelectCurrentServer(True)
        End If
    End Sub

    ''' <summary>
    ''' Same checks as ValidateSelection, except that it keeps no wait cursor, makes no SharePoint
    ''' retry and does not copy credentials back into the saved connection list. SQL Server CE trust
    ''' is asked for inside the loop.
    ''' </summary>
    Friend Function ValidateNotUpdateSelection() As Boolean
        Try
            ' Order matters: an empty list is rejected first, then the current edits are saved,
            ' then the list must still hold at least one real server.
            If lstConnectedServers.Items.Count < 1 Then
                Dim msg As String = "Please select at least one database server."
                Designer.Logging.Tracking.SaveTrack(DatabaseServerSelection.myLocation, Designer.Logging.TrackItem.UserAction.Error, msg)
                Designer.WizardUtils.ShowError(Me.Parent, "Database Server Problem", msg)
                Return False
            End If
            If Not SaveCurrentServer() Then
                Return False
            End If
            If Me.DefaultConnections.Length = 0 Then
                ValidationFailed(Nothing)
                Dim msg As String = "There is no database server entered."
                Designer.Logging.Tracking.SaveTrack(DatabaseServerSelection.myLocation, Designer.Logging.TrackItem.UserAction.Error, msg)
                Designer.WizardUtils.ShowError(Me.Parent, "Missing Database Server", msg)
                Return False
            End If

            ' Pushes any pending editor input into its connection before each listed connection is
            ' tested.
            ConnectionInfoControl.TriggerServerChanged()

            Dim conn As Configuration.DatabaseConnection
            Dim sqlServerCE As Boolean = False
            ' Every real connection is test-connected one by one, and the first failure ends
            ' validation. The status bar shows which server is being tried.
            For Each conn In lstConnectedServers.Items
                Dim server As String = conn.DatabaseServer
                If Not (StringUtils.InvariantUCase(conn.DatabaseServer) = StringUtils.InvariantUCase("<New Server>")) And _
                    Not conn.DatabaseServer = "" Then
                    Dim mainForm As GalvaVik.DesignerUI.Main.MainForm = GalvaVik.DesignerUI.Main.MainForm.Instance
                    mainForm.objMainStatusBar.Text = "Connecting to " & server & " database server..."
                    Dim strErr As String = ""
                    Dim blnVerified As Boolean = SchemaLookup.VerifyConnection(conn, strErr)
                    mainForm.objMainStatusBar.Text = ""
                    If Not blnVerified Then
                        If Not strErr = "" Then
                            Designer.Logging.Tracking.SaveTrack(DatabaseServerSelection.myLocation, Designer.Logging.TrackItem.UserAction.Error, strErr)
                            Designer.WizardUtils.ShowError(Me.Parent, "Error Connecting", strErr)
                        End If
                        Return False
                    Else
                        If conn.TypeOfServer = Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER_CE Then
                            ' A SQL Server CE connection also needs the trust confirmation;
                            ' VerifyTrust only asks until the user accepts once.
                            If Not VerifyTrust() Then
                                Return False
                            End If
                        End If
                    End If

                End If
            Next
            ' When the list text differs from the server stored in session state, the stored
            ' database is cleared, since it belonged to the old server.
            Dim dbServer As String = lstConnectedServers.Text
            If (dbServer <> "") And (dbServer <> CType(Designer.SessionState.Item("APP_WIZARD_SERVER"), String)) Then
                Designer.SessionState.Item("APP_WIZARD_SERVER") = dbServer
                Designer.SessionState.Item("APP_WIZARD_DATABASE") = ""
            End If
            ConnectionInfoControl.SelectCurrentServer(False)
            lstConnectedServers.Focus()
            lstConnectedServers.Select()
            ' The chosen type is saved to settings only for a user-driven validation, never during
            ' code-driven updates. When no other button is checked, it falls back to SQL Server.
            If Not IsChangeNotificationSuspended() Then
                If rbtnMicrosoftAccess.Checked Then
                    DesignerSettings.Current.DatabaseType =
                        DesignerSettings.WhichDatabaseTypeValue.MSAccess
                ElseIf rbtnMySql.Checked Then
                    DesignerSettings.Current.DatabaseType = DesignerSettings.WhichDatabaseTypeValue.MySQL
                ElseIf rbtnOracle.Checked Then
                    DesignerSettings.Current.DatabaseType =
                        DesignerSettings.WhichDatabaseTypeValue.Oracle
                ElseIf rbtnSqlAzure.Checked Then
                    DesignerSettings.Current.DatabaseType =
                        DesignerSettings.WhichDatabaseTypeValue.MSSQLAzure
                ElseIf rbtnSqlServerCE.Checked Then
                    DesignerSettings.Current.DatabaseType =
                        DesignerSettings.WhichDatabaseTypeValue.MSSQLServerCE
                Else
                    DesignerSettings.Current.DatabaseType =
                        DesignerSettings.WhichDatabaseTypeValue.MSSQLServer
                End If
            End If
            Return True
        Catch ex As Exception
            Dim tstr As String = "Failed to validate servers. Error was " & ex.Message & "."
            Designer.Logging.Tracking.SaveTrack(DatabaseServerSelection.myLocation, Designer.Logging.TrackItem.UserAction.Error, tstr)
            Designer.WizardUtils.ShowError(Me.Parent, "Error Connecting", tstr)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Asks at most once per control: after a Yes, or when no question was needed, the result is
    ''' cached. A No is not cached, so the question returns on the next validation. The application
    ''' wizard's type step asks it for a RESTful application.
    ''' </summary>
    Friend Function VerifyTrust(Optional ByVal forRestful As Boolean = False) As Boolean
        If _fullTrustAccepted Then  ' already confirmed previously
            Return True
        End If
        Dim validateNeeded As Boolean
        If Not (appWiz Is Nothing) AndAlso appWiz.CreatingNewApp Then
            validateNeeded = True
        Else
            ' For an existing application, the question is skipped when Web.config already
            ' contains the exact text trust level="Full"; a new application has no such file yet,
            ' so it is always asked.
            Dim s As String = Designer.SharedUtils.GetApplicationPath("", "Web.config")
            Dim t As String = Designer.CommonUtils.ReadTextFile(s)
            If Not t.Contains("trust level=""Full""") Then
                validateNeeded = True
            End If
        End If
        If validateNeeded Then
            Dim msg As String = If(forRestful, "Using the RESTful API", "Using SQL CE database") & " requires Full trust setting in the Web.config." & ControlChars.NewLine & _
                "Are you sure you want to proceed?"
            Dim mbr As DialogResult = MessageBox.Show(msg, "Full trust warning", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            If mbr = Windows.Forms.DialogResult.No Then
                Return False
            End If
        End If
        _fullTrustAccepted = True
        Return True
    End Function

    Private _fullTrustAccepted As Boolean = False

    ''' <summary>
    ''' Validates every listed connection before the wizard moves on. It returns False after showing
    ''' the reason, or True after saving the current edits, copying credentials back to the saved
    ''' list and recording the chosen type.
    ''' </summary>
    Friend Function ValidateSelection(Optional ByVal fromSPSecurity As Boolean = False) As Boolean
        Try
            ' The wait cursor covers the connection tests, which can be slow; the Finally block
            ' below always restores it, even on early returns.
            Me.Parent.Cursor = System.Windows.Forms.Cursors.WaitCursor
            If lstConnectedServers.Items.Count < 1 Then
                Dim msg As String = "Please select at least one database server."
                Designer.Logging.Tracking.SaveTrack(DatabaseServerSelection.myLocation, Designer.Logging.TrackItem.UserAction.Error, msg)
                Designer.WizardUtils.ShowError(Me.Parent, "Database Server Problem", msg)
                Return False
            End If
            If Not SaveCurrentServer() Then
                Return False
            End If
            If Me.DefaultConnections.Length = 0 Then
                ValidationFailed(Nothing)
                Dim msg As String = "There is no database server entered."
                Designer.Logging.Tracking.SaveTrack(DatabaseServerSelection.myLocation, Designer.Logging.TrackItem.UserAction.Error, msg)
                Designer.WizardUtils.ShowError(Me.Parent, "Missing Database Server", msg)
                Return False
            End If

            ConnectionInfoControl.TriggerServerChanged()

            Dim conn As Configuration.DatabaseConnection
            Dim sqlServerCE As Boolean = False
            For Each conn In lstConnectedServers.Items
                Dim server As String = conn.DatabaseServer
                If Not (StringUtils.InvariantUCase(conn.DatabaseServer) = StringUtils.InvariantUCase("<New Server>")) And _
                    Not conn.DatabaseServer = "" Then
                    Dim mainForm As DesignerUI.Main.MainForm = DesignerUI.Main.MainForm.Instance
                    mainForm.objMainStatusBar.Text = "Connecting to " & server & " database server..."
                    Dim strErr As String = ""
                    Dim blnVerified As Boolean = SchemaLookup.VerifyConnection(conn, strErr)
                    mainForm.objMainStatusBar.Text = ""
                    If Not blnVerified Then
                        ' if SharePoint, offer to try officeservers as an alternative..
                        If fromSPSecurity AndAlso Not server.ToLowerInvariant.EndsWith("officeservers") Then
                            Dim msg As String = "Connection test for " & server & " SharePoint database server has failed." & ControlChars.NewLine & _
                                                "Do you want to try " & server & "\OFFICESERVERS instead?"
                            Dim r As DialogResult = System.Windows.Forms.MessageBox.Show(msg, "Error Connecting", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            If r = Windows.Forms.DialogResult.Yes Then
                                strErr = ""
                                conn.DatabaseServer = server & "\OFFICESERVERS"
                                blnVerified = SchemaLookup.VerifyConnection(conn, strErr, False)
                            Else
                                ' Declining the alternative ends validation at once, without
                                ' showing the original connection error.
                                Return False
                            End If
                        End If

                        If Not blnVerified Then
                            If Not strErr = "" Then
                                Designer.WizardUtils.ShowError(Me.Parent, "Error Connecting", strErr)
                            End If
                            Return False
                        End If
                    End If

                    If conn.TypeOfServer = Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER_CE Then
                        sqlServerCE = True
                    End If
                End If
            Next

            ' The trust question is asked at most once after the loop, however many SQL Server CE
            ' connections were found.
            If sqlServerCE Then
                If Not VerifyTrust() Then
                    Return False
                End If
            End If

            ' Credentials edited here are written back to the application's saved connections, but
            ' not for the SharePoint variant, which edits a standalone connection.
            If Not fromSPSecurity Then
                UpdateExistingDBConnections()
            End If
            Dim dbServer As String = lstConnectedServers.Text
            If (dbServer <> "") And (dbServer <> CType(Designer.SessionState.Item("APP_WIZARD_SERVER"), String)) Then
                Designer.SessionState.Item("APP_WIZARD_SERVER") = dbServer
                Designer.SessionState.Item("APP_WIZARD_DATABASE") = ""
            End If
            ConnectionInfoControl.SelectCurrentServer(False)
            lstConnectedServers.Focus()
            lstConnectedServers.Select()
            If Not IsChangeNotificationSuspended() Then
                If rbtnMicrosoftAccess.Checked Then
                    DesignerSettings.Current.DatabaseType =
                        DesignerSettings.WhichDatabaseTypeValue.MSAccess
                ElseIf rbtnMySql.Checked Then
                    DesignerSettings.Current.DatabaseType = DesignerSettings.WhichDatabaseTypeValue.MySQL
                ElseIf rbtnOracle.Checked Then
                    DesignerSettings.Current.DatabaseType =
                        DesignerSettings.WhichDatabaseTypeValue.Oracle
                ElseIf rbtnSqlAzure.Checked Then
                    DesignerSettings.Current.DatabaseType =
                        DesignerSettings.WhichDatabaseTypeValue.MSSQLAzure
                ElseIf rbtnSqlServerCE.Checked Then
                    DesignerSettings.Current.DatabaseType =
                        DesignerSettings.WhichDatabaseTypeValue.MSSQLServerCE
                Else
                    DesignerSettings.Current.DatabaseType =
                        DesignerSettings.WhichDatabaseTypeValue.MSSQLServer
                End If
            End If
            Return True
        Catch ex As Exception
            Dim tstr As String = "Failed to validate servers. Error was " & ex.Message & "."
            Designer.Logging.Tracking.SaveTrack(DatabaseServerSelection.myLocation, Designer.Logging.TrackItem.UserAction.Error, tstr)
            Designer.WizardUtils.ShowError(Me.Parent, "Error Connecting", tstr)
        Finally
            Me.Parent.Cursor = System.Windows.Forms.Cursors.Default
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Makes the editor write its fields into the connection first, so the returned object carries
    ''' the credentials the user just typed.
    ''' </summary>
    Friend Function GetCurrentConnectionWithCredentials() As Configuration.DatabaseConnection
        If (Not (_connectionInfoControl Is Nothing)) Then
            _connectionInfoControl.SaveCurrentServer()
        End If
        Return CurrentConnection
    End Function

    Friend Function SetCurrentConnection(ByVal conn As Configuration.DatabaseConnection) As Boolean
        Dim existingList As DatabaseConnectionList
        existingList = WizardUtils.GetAppConnectionList
    End Function

    ''' <summary>
    ''' Selects a connection after the list has been filled. Without saved application connections
    ''' it picks the first item; otherwise it picks the item whose text equals the requested
    ''' connection's display name, falling back to 0 when it is absent or conn is Nothing.
    ''' </summary>
    Friend Sub SelectSpecifiedServer(ByVal conn As Configuration.DatabaseConnection)
        If lstConnectedServers.Items.Count > 0 Then
            Dim existingList As DatabaseConnectionList = WizardUtils.GetAppConnectionList
            If IsNothing(existingList) Then
                ' Select the first in the list
                lstConnectedServers.SelectedIndex = 0
                ' With exactly one item the editor takes focus for immediate entry; with more,
                ' focus goes to the list so the user can choose first.
                If lstConnectedServers.Items.Count = 1 Then
                    If Not IsNothing(ConnectionInfoControl) Then
                        ConnectionInfoControl.SelectCurrentServer(True)
                    End If
                Else
                    If Not IsNothing(ConnectionInfoControl) Then
                        ConnectionInfoControl.SelectCurrentServer(False)
                    End If
                    lstConnectedServers.Focus()
                    lstConnectedServers.Select()
                End If
            Else
                Dim index As Integer = 0
                If Not IsNothing(conn) Then
                    index = Me.lstConnectedServers.FindStringExact(conn.DatabaseServerDisplayName)
                End If
                If index < 0 Then
                    index = 0
                End If
                'Another weird app-wizard menu bug. When selecting from db server menu list, Step 3 text box random
                'is put into edit mode.
                'Hack: to fix this, had to assign lstConnectedServers.Text to empty string.
                lstConnectedServers.Text = ""
                lstConnectedServers.SelectedIndex = index
                ' Non-short-circuit And: the editor takes focus only when the list is a lone
                ' placeholder; any real saved server leaves focus on the list.
                If lstConnectedServers.Items.Count <= 1 And lstConnectedServers.FindStringExact("<New Server>") >= 0 Then
                    If Not IsNothing(ConnectionInfoControl) Then
                        ConnectionInfoControl.SelectCurrentServer(True)
                    End If
                Else
                    If Not IsNothing(ConnectionInfoControl) Then
                        ConnectionInfoControl.SelectCurrentServer(False)
                    End If
                    lstConnectedServers.Focus()
                    lstConnectedServers.Select()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' These relay methods let the hosted editors raise this control's events with their own sender
    ''' and arguments.
    ''' </summary>
    Friend Sub RaiseEnterClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        RaiseEvent EnterClicked(sender, e)
    End Sub

    Friend Sub RaiseStartProcessing(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent StartProcessing(sender, e)
    End Sub

    Friend Sub RaiseEndProcessing(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent EndProcessing(sender, e)
    End Sub

    Friend Sub RaiseChangingDatabaseInConnection(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent ChangingDatabaseInConnection(sender, e)
    End Sub

    Friend Sub RaiseConnectionValidationFailed(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent ConnectionValidationFailed(sender, e)
    End Sub

    ''' <summary>
    ''' Sets the Remove button and the editor's server field from the current item. A server that is
    ''' saved in the application and listed only once can be neither removed nor renamed; Add is
    ''' always enabled.
    ''' </summary>
    Friend Sub EnableAddRemoveButtons()
        Dim enableRemove As Boolean = True
        Dim enableAdd As Boolean = True
        Dim enableServerChanges As Boolean = True
        Dim newServerIndex As Integer = Me.lstConnectedServers.FindStringExact("<New Server>")

        ' With no current connection only adding makes sense, and the editor's server-field state
        ' is left as it was.
        If IsNothing(CurrentConnection) Then
            btnRemove.Enabled = False
            btnAdd.Enabled = True
            Exit Sub
        End If
        If CurrentListIndex >= 0 Then
            Dim currentServer As String = CurrentConnection.DatabaseServerDisplayName
            ' A placeholder can always be removed or edited, since it is not saved anywhere yet.
            If StringUtils.InvariantUCase(currentServer).Equals(StringUtils.InvariantUCase("<New Server>")) Then
                enableRemove = True
                enableServerChanges = True
            Else
                ' Looks for another list item with the same display name after the first match.
                ' Example: items A, B, A with current A: the first match is 0 and index 2 matches,
                ' so the item counts as a duplicate and may still be removed.
                Dim currentIndex As Integer = Me.lstConnectedServers.FindStringExact(currentServer)
                Dim foundDupServer As Boolean = False
                If currentIndex >= 0 Then
                    For i As Integer = currentIndex + 1 To lstConnectedServers.Items.Count - 1
                        If CType(lstConnectedServers.Items(i), Configuration.DatabaseConnection).DatabaseServerDisplayName.ToUpper = currentServer.ToUpper Then
                            foundDupServer = True
                        End If
                    Next
                End If

                If Not foundDupServer Then
                    Dim existingList As DatabaseConnectionList
                    ' Only an existing application has saved connections. Matching one locks the
                    ' item, so a server the application already uses is not removed or renamed
                    ' from here.
                    If appWiz Is Nothing OrElse Not appWiz.CreatingNewApp Then
                        existingList = WizardUtils.GetAppConnectionList
                        If Not IsNothing(existingList) Then
                            For Each conn As Configuration.DatabaseConnection In existingList.GetArrayList
                                If StringUtils.InvariantUCase(currentServer).Equals(StringUtils.InvariantUCase(conn.DatabaseServerDisplayName)) Then
                                    enableRemove = False
                                    enableServerChanges = False
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        Else
            ' A negative index means nothing is selected, so Remove is disabled while the editor's
            ' server field stays enabled.
            enableRemove = False
        End If
        btnRemove.Enabled = enableRemove
        btnAdd.Enabled = enableAdd
        If Not IsNothing(ConnectionInfoControl) Then
            ConnectionInfoControl.EnableServerSelection(enableServerChanges)
        End If
    End Sub

    ''' <summary>
    ''' Same focus rule as SelectSpecifiedServer: a single item sends focus to the editor, several
    ''' items keep it on the list.
    ''' </summary>
    Private Sub SetDefaultFocus()
        If lstConnectedServers.Items.Count = 1 Then
            ConnectionInfoControl.SelectCurrentServer(True)
        Else
            ConnectionInfoControl.SelectCurrentServer(False)
            lstConnectedServers.Focus()
            lstConnectedServers.Select()
        End If
    End Sub

    ''' <summary>
    ''' Fills the list from the application's saved connections, keeping only the first connection
    ''' for each display name compared in upper case. Example: "Srv1" and then "SRV1" give one item,
    ''' the first.
    ''' </summary>
    Private Sub DisplayActiveServerList()
        Dim existingList As DatabaseConnectionList
        Dim showDefaultPage As Boolean
        If appWiz Is Nothing OrElse Not appWiz.CreatingNewApp Then
            ' an existing App
            existingList = WizardUtils.GetAppConnectionList
        End If
        If Not IsNothing(existingList) Then
            Dim conn As Configuration.DatabaseConnection
            lstConnectedServers.Items.Clear()
            ' The Hashtable serves only as a set of upper-cased names already added; its values
            ' are unused empty strings.
            Dim nameList As System.Collections.Hashtable = New Hashtable()
            For Each conn In existingList.GetArrayList
                If Not nameList.ContainsKey(StringUtils.InvariantUCase(conn.DatabaseServerDisplayName)) Then
                    nameList.Add(StringUtils.InvariantUCase(conn.DatabaseServerDisplayName), "")
                    lstConnectedServers.Items.Add(conn)
                End If
            Next
        End If
        ' A new application always gets the type chooser; an existing one only when no saved
        ' connection was listed.
        If appWiz Is Nothing OrElse Not appWiz.CreatingNewApp Then
            ' an existing App
            showDefaultPage = (lstConnectedServers.Items.Count = 0)
        Else
            showDefaultPage = True
        End If
        If showDefaultPage Then
            gbxServers.Visible = False
            pnlServerType.Location = gbxServers.Location
            pnlServerType.Visible = True

            ' The placeholder's type follows whichever radio button is checked; with none checked,
            ' no placeholder is added.
            If rbtnSqlServer.Checked Then
                AddNewServer(Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER)
            ElseIf rbtnSqlAzure.Checked Then
                AddNewServer(Configuration.DatabaseConnection.ServerType.MS_SQL_AZURE)
            ElseIf rbtnSqlServerCE.Checked Then
                AddNewServer(Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER_CE)
            ElseIf rbtnMicrosoftAccess.Checked Then
                AddNewServer(Configuration.DatabaseConnection.ServerType.MS_ACCESS)
            ElseIf rbtnOracle.Checked Then
                AddNewServer(Configuration.DatabaseConnection.ServerType.Oracle)
            ElseIf rbtnMySql.Checked Then
                AddNewServer(Configuration.DatabaseConnection.ServerType.MySQL)
            End If
        Else
            pnlServerType.Visible = False
            gbxServers.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Shows the default connection of the application's saved list. It relies on
    ''' GetAppConnectionList returning a list, since GetDefault is called on it without a check.
    ''' </summary>
    Private Sub SelectFirstActiveServer()
        Dim existingList As DatabaseConnectionList = WizardUtils.GetAppConnectionList
        Dim dbConnDefault As Configuration.DatabaseConnection = existingList.GetDefault
        SelectSpecifiedServer(dbConnDefault)
    End Sub

    ''' <summary>
    ''' Saves the current editor if it is dirty. The steps run in order: skip when clean or when no
    ''' connection is current, read the server name, validate, then save, clear the flag and
    ''' announce a Changed event.
    ''' </summary>
    Private Function SaveCurrentServer() As Boolean
        If Not ConnectionInformationChanged Then
            Return True
        End If

        Dim oldServerName As String
        Dim connAction As EntityChangeEventArgs

        If IsNothing(CurrentConnection) Then
            Return True
        End If

        ' Read before validation, because the empty-name check below has to look at the name as it
        ' was before validation ran.
        oldServerName = ConnectionInfoControl.GetCurrentServerName

        ' A validation failure goes back to the caller, which typically restores the list
        ' selection and keeps the user on the failing item.
        If Not ValidateCurrentServer() Then
            Return False
        End If

        'Ignore if we pressed a button before focus had been transfered
        If oldServerName = "" Then
            Return True
        End If

        If Not ConnectionInfoControl.SaveCurrentServer Then
            Return False
        End If
        ' Cleared before the event is raised, so listeners see the connection as saved.
        ConnectionInformationChanged = False
        connAction = New EntityChangeEventArgs(EntityChangeEventArgs.EntityType.DBServer, _
                                                EntityChangeEventArgs.EntityAction.Changed, "", False)
        RaiseEvent ConnectionChanged(Me, connAction)
        Return True
    End Function

    ''' <summary>
    ''' Passed to the Access editor when it is hosted, letting callers turn off its database file
    ''' list.
    ''' </summary>
    Friend Property DisableAccessDBList As Boolean = False

    ''' <summary>
    ''' Hosts the editor matching the current connection's type and fills it. The panel is cleared
    ''' and refilled only when the type changes, so editing within one type keeps the same control.
    ''' </summary>
    Private Sub DisplayCurrentServer(Optional ByVal waitForServerList As Boolean = False)
        Dim currentConn As Configuration.DatabaseConnection

        Try
            ' Layout is suspended across clearing and adding the panel's controls, and the outer
            ' Finally block always resumes it.
            pnlConnectionInformation.SuspendLayout()
            currentConn = CurrentConnection
            If Not IsNothing(currentConn) Then
                Try
                    ' Filling the editor from the connection would otherwise be reported as user
                    ' edits and set the dirty flag.
                    SuspendChangeNotification()
                    Select Case currentConn.TypeOfServer
                        Case Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER
                            If IsNothing(ConnectionInfoControl) OrElse ConnectionInfoControl IsNot _connectionInfoSqlServer Then
                                ConnectionInfoControl = _connectionInfoSqlServer
                                pnlConnectionInformation.Controls.Clear()
                                pnlConnectionInformation.Controls.Add(ConnectionInfoControl)
                            End If
                        Case Configuration.DatabaseConnection.ServerType.MS_SQL_AZURE
                            If IsNothing(ConnectionInfoControl) OrElse ConnectionInfoControl IsNot _connectionInfoSqlAzure Then
                                ConnectionInfoControl = _connectionInfoSqlAzure
                                pnlConnectionInformation.Controls.Clear()
                                pnlConnectionInformation.Controls.Add(ConnectionInfoControl)
                            End If
                        Case Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER_CE
                            If IsNothing(ConnectionInfoControl) OrElse ConnectionInfoControl IsNot _connectionInfoSqlServerCE Then
                                ConnectionInfoControl = _connectionInfoSqlServerCE
                                pnlConnectionInformation.Controls.Clear()
                                pnlConnectionInformation.Controls.Add(ConnectionInfoControl)
                            End If
                        Case Configuration.DatabaseConnection.ServerType.MS_ACCESS
                            If IsNothing(ConnectionInfoControl) OrElse ConnectionInfoControl IsNot _connectionInfoAccess Then
                                ' The Access setting is applied only while switching to that
                                ' editor; changing DisableAccessDBList later takes effect on the
                                ' next switch.
                                _connectionInfoAccess.DisableDBFileList = DisableAccessDBList
                                ConnectionInfoControl = _connectionInfoAccess
                                pnlConnectionInformation.Controls.Clear()
                                pnlConnectionInformation.Controls.Add(ConnectionInfoControl)
                            End If
                        Case Configuration.DatabaseConnection.ServerType.Oracle
                            If IsNothing(ConnectionInfoControl) OrElse ConnectionInfoControl IsNot _connectionInfoOracle Then
                                ConnectionInfoControl = _connectionInfoOracle
                                pnlConnectionInformation.Controls.Clear()
                                pnlConnectionInformation.Controls.Add(ConnectionInfoControl)
                            End If
                        Case Configuration.DatabaseConnection.ServerType.MySQL
                            If IsNothing(ConnectionInfoControl) OrElse ConnectionInfoControl IsNot _connectionInfoMySQL Then
                                ConnectionInfoControl = _connectionInfoMySQL
                                pnlConnectionInformation.Controls.Clear()
                                pnlConnectionInformation.Controls.Add(ConnectionInfoControl)
                            End If
                    End Select
                    ' Runs for every type. Focus then returns to the list and the buttons are
                    ' recomputed for the item now shown.
                    ConnectionInfoControl.DisplayCurrentServer()
                    lstConnectedServers.Focus()
                    lstConnectedServers.Select()
                    EnableAddRemoveButtons()
                Finally
                    ResumeChangeNotification()
                End Try
            End If
        Catch ex As Exception
        Finally
            pnlConnectionInformation.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Copies credentials and file settings from the listed connections back into the application's
    ''' saved ones, then calls Update on the saved list for each match.
    ''' </summary>
    Private Sub UpdateExistingDBConnections()
        Dim existingList As DatabaseConnectionList = WizardUtils.GetAppConnectionList
        If Not IsNothing(existingList) Then
            Dim i As Integer
            Dim tConn As Configuration.DatabaseConnection
            Dim checkName As String
            Dim targetName As String
            Dim conn As Configuration.DatabaseConnection
            i = 0
            For i = 0 To Me.lstConnectedServers.Items.Count - 1
                tConn = Me.lstConnectedServers.Items.Item(i)
                For Each conn In existingList.GetArrayList
                    ' Matches are made within one server type only. Server-based types match on
                    ' DatabaseServer, file-based types (Access, SQL Server CE) on ConnectionName,
                    ' all case-insensitive.
                    If tConn.TypeOfServer = conn.TypeOfServer Then
                        If (conn.TypeOfServer = Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER) Or _
                        (conn.TypeOfServer = Configuration.DatabaseConnection.ServerType.MS_SQL_AZURE) Then
                            checkName = tConn.DatabaseServer
                            targetName = conn.DatabaseServer
                        ElseIf (conn.TypeOfServer = Configuration.DatabaseConnection.ServerType.MS_ACCESS) Or _
                        (conn.TypeOfServer = Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER_CE) Then
                            checkName = tConn.ConnectionName
                            targetName = conn.ConnectionName
                        ElseIf conn.TypeOfServer = Configuration.DatabaseConnection.ServerType.Oracle Then
                            checkName = tConn.DatabaseServer
                            targetName = conn.DatabaseServer
                        ElseIf conn.TypeOfServer = Configuration.DatabaseConnection.ServerType.MySQL Then
                            checkName = tConn.DatabaseServer
                            targetName = conn.DatabaseServer
                        End If
                        ' Which fields get copied depends on the type: SQL logins for server
                        ' types, with Azure forcing integrated security off; file path and
                        ' database password for SQL Server CE; for Access, those plus the system
                        ' database and credentials.
                        If StringUtils.InvariantUCase(checkName).Equals(StringUtils.InvariantUCase(targetName)) Then
                            If conn.TypeOfServer = Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER Then
                                conn.IntegratedSecurity = tConn.IntegratedSecurity
                                conn.UserName = tConn.UserName
                                conn.Password = tConn.Password
                            ElseIf conn.TypeOfServer = Configuration.DatabaseConnection.ServerType.MS_SQL_AZURE Then
                                conn.IntegratedSecurity = False
                                conn.UserName = tConn.UserName
                                conn.Password = tConn.Password
                            ElseIf conn.TypeOfServer = Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER_CE Then
                                conn.DatabaseServer = tConn.DatabaseServer
                                conn.DatabasePassword = tConn.DatabasePassword
                            ElseIf conn.TypeOfServer = Configuration.DatabaseConnection.ServerType.MS_ACCESS Then
                                conn.DatabaseServer = tConn.DatabaseServer
                                conn.DatabasePassword = tConn.DatabasePassword
                                conn.SystemDatabase = tConn.SystemDatabase
                                conn.UserName = tConn.UserName
                                conn.Password = tConn.Password
                            ElseIf conn.TypeOfServer = Configuration.DatabaseConnection.ServerType.Oracle Then
                                conn.UserName = tConn.UserName
                                conn.Password = tConn.Password
                            ElseIf conn.TypeOfServer = Configuration.DatabaseConnection.ServerType.MySQL Then
                                conn.UserName = tConn.UserName
                                conn.Password = tConn.Password
                            End If
                            existingList.Update(conn)
                        End If
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Switching type throws away the current entry without asking, rebuilds the list and marks the
    ''' new placeholder dirty. The handler acts only on the button that became checked; the one that
    ''' was unchecked does nothing.
    ''' </summary>
    Private Sub rbtnSqlServer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnSqlServer.CheckedChanged
        If rbtnSqlServer.Checked Then
            Dim conn As Configuration.DatabaseConnection = CurrentConnection
            If Not IsNothing(conn) Then
                ' Without a prompt, RemoveSelectedServer is still skipped when Remove is disabled
                ' in a non-trial licence, so Initialize then runs with the old entry still listed.
                RemoveSelectedServer(False)
                Initialize(True)
                ConnectionInformationChanged = True
            End If
            rbtnSqlServer.Focus()
        End If
    End Sub

    Private Sub rbtnSqlAzure_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbtnSqlAzure.CheckedChanged
        If rbtnSqlAzure.Checked Then
            Dim conn As Configuration.DatabaseConnection = CurrentConnection
            If Not IsNothing(conn) Then
                RemoveSelectedServer(False)
                Initialize(True)
                ConnectionInformationChanged = True
            End If
            rbtnSqlAzure.Focus()
        End If
    End Sub

    Private Sub rbtnSqlServerCE_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnSqlServerCE.CheckedChanged
        If rbtnSqlServerCE.Checked Then
            Dim conn As Configuration.DatabaseConnection = CurrentConnection
            If Not IsNothing(conn) Then
                RemoveSelectedServer(False)
                Initialize(True)
                ConnectionInformationChanged = True
            End If
            ' The file-based editors are resized for the panel right away, because their width
            ' depends on which type is checked.
            Me.pnlConnectionInformation_Resize(Nothing, Nothing)
            rbtnSqlServerCE.Focus()
        End If
    End Sub

    Private Sub rbtnMicrosoftAccess_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnMicrosoftAccess.CheckedChanged
        If rbtnMicrosoftAccess.Checked Then
            Dim conn As Configuration.DatabaseConnection = CurrentConnection
            If Not IsNothing(conn) Then
                RemoveSelectedServer(False)
                Initialize(True)
                ConnectionInformationChanged = True
            End If
            Me.pnlConnectionInformation_Resize(Nothing, Nothing)
            rbtnMicrosoftAccess.Focus()
        End If
    End Sub

    Private Sub rbtnOracle_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnOracle.CheckedChanged
        If rbtnOracle.Checked Then
            Dim conn As Configuration.DatabaseConnection = CurrentConnection
            If Not IsNothing(conn) Then
                RemoveSelectedServer(False)
                Initialize(True)
                ConnectionInformationChanged = True
            End If
            rbtnOracle.Focus()
        End If
    End Sub

    Private Sub rbtnMySql_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnMySql.CheckedChanged
        If rbtnMySql.Checked Then
            Dim conn As Configuration.DatabaseConnection = CurrentConnection
            If Not IsNothing(conn) Then
                RemoveSelectedServer(False)
                Initialize(True)
                ConnectionInformationChanged = True
            End If
            rbtnMySql.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Moves the selection to another item only after the current one saves; if the save fails, the
    ''' list snaps back. The guard flag, the same-index check and the nested suspension keep the
    ''' snap-back from running the handler again.
    ''' </summary>
    Private Sub lstConnectedServers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstConnectedServers.SelectedIndexChanged
        Dim confirmedClick As Boolean

        If _completelyIgnoreServerSelect Then
            Exit Sub
        End If

        ' The click flag is read once and cleared, so only the first selection change after a
        ' click counts as user-confirmed.
        confirmedClick = _lstConnectedServersJustGotClick
        _lstConnectedServersJustGotClick = False

        ' Make sure we're not selecting the same item we already have selected...
        If lstConnectedServers.SelectedIndex = CurrentListIndex Then
            Exit Sub
        End If
        Me.SuspendChangeNotification()
        Try
            If Not SaveCurrentServer() Then
                ' Setting SelectedIndex re-enters this handler, which exits at the same-index
                ' check, so the failing item stays selected with its edits intact.
                lstConnectedServers.SelectedIndex = CurrentListIndex
                Exit Sub
            ElseIf IsChangeNotificationSuspended Then
                CurrentListIndex = lstConnectedServers.SelectedIndex
            End If
            CurrentListIndex = lstConnectedServers.SelectedIndex
            DisplayCurrentServer()
            ' Selecting a placeholder marks it dirty, and on a confirmed click also focuses the
            ' editor's server field. A real server is treated as clean and keeps focus on the
            ' list.
            If StringUtils.InvariantUCase(lstConnectedServers.Text) = StringUtils.InvariantUCase("<New Server>") Then
                If confirmedClick Then
                    ConnectionInfoControl.SelectCurrentServer(True)
                End If
                ConnectionInformationChanged = True
            Else
                ConnectionInformationChanged = False
                ConnectionInfoControl.SelectCurrentServer(False)
                lstConnectedServers.Focus()
                lstConnectedServers.Select()
            End If

            If StringUtils.InvariantUCase(lstConnectedServers.Text.Trim) <> StringUtils.InvariantUCase("<New Server>") Then
                ' If the selected combo box entity has been actually selected by a user,
                ' then raise an event saying that an entity with a specified name has been selected.
                ' Other objects listening for this event may want to sync their state up to
                ' the newly selected entity.
                Dim connAction As EntityChangeEventArgs = New EntityChangeEventArgs(EntityChangeEventArgs.EntityType.DBServer, _
                                                        EntityChangeEventArgs.EntityAction.Selected, _
                                                        lstConnectedServers.Text.Trim, False)
                RaiseEvent ConnectionChanged(Me, connAction)
            End If
        Finally
            ResumeChangeNotification()
        End Try
    End Sub

    ''' <summary>
    ''' Sets the flag that the next SelectedIndexChanged consumes as a user-confirmed click.
    ''' </summary>
    Private Sub lstConnectedServers_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstConnectedServers.Click
        ' We want users to be able to click on a selected item in the server list box
        ' in order to re-edit its value
        _lstConnectedServersJustGotClick = True
    End Sub

    ''' <summary>
    ''' The current edits must save before another server can be added; a failed save leaves the
    ''' dialog closed.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        If Not SaveCurrentServer() Then
            Exit Sub
        End If
        ' The new server's type follows the checked radio button. If none of the listed buttons is
        ' checked, dbType keeps its default value.
        Dim dbType As DesignerSettings.WhichDatabaseTypeValue
        If rbtnSqlServer.Checked Then
            dbType = DesignerSettings.WhichDatabaseTypeValue.MSSQLServer
        ElseIf rbtnSqlAzure.Checked Then
            dbType = DesignerSettings.WhichDatabaseTypeValue.MSSQLAzure
        ElseIf rbtnMicrosoftAccess.Checked Then
            dbType = DesignerSettings.WhichDatabaseTypeValue.MSAccess
        ElseIf rbtnOracle.Checked Then
            dbType = DesignerSettings.WhichDatabaseTypeValue.Oracle
        ElseIf rbtnMySql.Checked Then
            dbType = DesignerSettings.WhichDatabaseTypeValue.MySQL
        End If
        Dim addServerDialog As AddServerDlg = New AddServerDlg(Me, dbType)
        Dim result As DialogResult = addServerDialog.ShowDialog
        If result = DialogResult.OK Then
            _connectionInfoControl.Visible = True
            ConnectionInformationChanged = True
        ElseIf result = DialogResult.Abort Then
            LicenseManager.ShowFeatureMessage(LicenseFeatures.Features.MultipleDB)
        End If
    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        RemoveSelectedServer(True)
    End Sub

    ''' <summary>
    ''' Removes the current item and reselects a neighbour. With prompt False no confirmation is
    ''' shown, which is how a type switch replaces the entry.
    ''' </summary>
    Private Sub RemoveSelectedServer(ByVal prompt As Boolean)
        If Not LicenseManager.IsTrial(Nothing) AndAlso Not btnRemove.Enabled Then ' when call internally from changing db type, always enabled as when selecting count always = 1.
            Exit Sub
        End If
        If CurrentListIndex < 0 Then
            Exit Sub
        End If

        Dim currentServer As String = CurrentConnection.DatabaseServer
        If prompt Then
            If System.Windows.Forms.MessageBox.Show(("Remove " & currentServer & " database server from this application?"), ("Confirm Database Server Removal"), MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.Cancel Then
                EnableAddRemoveButtons()
                Exit Sub
            End If
        End If
        Dim connAction As EntityChangeEventArgs

        Dim removeIndex As Integer = CurrentListIndex
        If CurrentListIndex >= 0 Then
            Try
                SuspendChangeNotification()
                Dim currentConn As Configuration.DatabaseConnection = lstConnectedServers.Items.Item(CurrentListIndex)
                ' Removed by reference, so the exact object at CurrentListIndex goes even if
                ' another item has the same text.
                lstConnectedServers.Items.Remove(currentConn)
                Dim currentSelectServerName As String = ConnectionInfoControl.GetCurrentServerName
                ' The server name is recorded for removal only when the editor's server is not
                ' still listed at another index; the If branch is deliberately empty.
                If lstConnectedServers.FindStringExact(currentSelectServerName) >= 0 And _
                lstConnectedServers.FindStringExact(currentSelectServerName) <> CurrentListIndex Then

                Else
                    ConnectionRemoveLst.Add(currentConn.DatabaseServer)
                End If
                ' Cleared so the edits of the removed connection are not saved onto whichever item
                ' gets selected next.
                ConnectionInformationChanged = False
            Finally
                ResumeChangeNotification()
            End Try
        End If
        connAction = New EntityChangeEventArgs(EntityChangeEventArgs.EntityType.DBServer, _
                                               EntityChangeEventArgs.EntityAction.Changed, currentServer, False)
        RaiseEvent ConnectionChanged(Me, connAction)

        ' The same index now holds the next item. Example: three items with index 2 removed leaves
        ' two, so 2 becomes 1; removing the only item gives -1, and the editor is hidden.
        If removeIndex >= lstConnectedServers.Items.Count Then
            removeIndex -= 1
            If removeIndex < 0 Or removeIndex >= lstConnectedServers.Items.Count Then
                _connectionInfoControl.Visible = False
                EnableAddRemoveButtons()
                Exit Sub
            End If
        End If

        lstConnectedServers.SelectedIndex = removeIndex
        DisplayCurrentServer()
        EnableAddRemoveButtons()
    End Sub

    Private Sub lnkDatabaseRequirements_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkDatabaseRequirements.LinkClicked
        System.Diagnostics.Process.Start("http://www.galvavik.example/products/System-Requirements.aspx#databases")
    End Sub

    Private Sub lnkSystemRequirements_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkSystemRequirements.LinkClicked
        HelpMenuHandler.ShowHelp(Me, "SystemRequirements")
    End Sub


    Private Sub lnkProductionServer_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkProductionServer.LinkClicked
        HelpMenuHandler.ShowHelp(Me, "AppWizardStep3b")
    End Sub

    ''' <summary>
    ''' Widens the Access or SQL Server CE editor to the panel width minus 6, keeping its height,
    ''' but only while its type is checked. Example: a 500-pixel panel gives a 494-pixel editor.
    ''' </summary>
    Private Sub pnlConnectionInformation_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlConnectionInformation.Resize
        If Not IsNothing(_connectionInfoSqlServerCE) AndAlso rbtnSqlServerCE.Checked Then
            _connectionInfoSqlServerCE.Size = New System.Drawing.Size(pnlConnectionInformation.Width - 6, _connectionInfoSqlServerCE.Height)
            _connectionInfoSqlServerCE.ResizeIt(Me, Nothing)
        End If

        If Not IsNothing(_connectionInfoAccess) AndAlso rbtnMicrosoftAccess.Checked Then
            _connectionInfoAccess.Size = New System.Drawing.Size(pnlConnectionInformation.Width - 6, _connectionInfoAccess.Height)
            _connectionInfoAccess.ResizeIt(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Returns False after showing an information message naming the product level when multiple
    ''' databases are not supported.
    ''' </summary>
    Private Function MultipleDatabaseSupported() As Boolean
        If Not Designer.WizardUtils.IsMultipleDatabaseSupported() Then
            Dim msg As String
            msg = "This feature is not available in GalvaVik Designer " & Designer.LicenseFeatures.GetProductLevel() & " Edition."
            msg = msg & vbCrLf & "To upgrade, contact GalvaVik at sales@galvavik.example."

            Designer.WizardUtils.ShowInfo(Me.Parent, "Application Wizard", msg)
            Return False
        End If
        Return True
    End Function

    Private Sub DatabaseServerSelection_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Switches to a one-connection view: after the licence check and a successful save, most type
    ''' buttons are hidden with Oracle left visible, the server list group is shown, and the list is
    ''' reduced to just the current connection.
    ''' </summary>
    Private Sub btnMultDb_Click(sender As System.Object, e As System.EventArgs) Handles btnMultDb.Click
        If Not MultipleDatabaseSupported() Then
            Exit Sub
        End If
        If Not SaveCurrentServer() Then
            Return
        End If
        Me.rbtnMySql.Visible = False
        Me.rbtnOracle.Visible = True
        Me.rbtnSqlServer.Visible = False
        Me.rbtnSqlAzure.Visible = False
        Me.rbtnMicrosoftAccess.Visible = False
        Me.pnlServerType.Visible = False
        Me.gbxServers.Visible = True

        ' The connection is read before the list is cleared, because clearing the list leaves
        ' CurrentConnection pointing at nothing.
        Dim conn As Configuration.DatabaseConnection = CurrentConnection
        lstConnectedServers.Items.Clear()
        lstConnectedServers.Items.Add(conn)
        lstConnectedServers.SelectedItem = conn
    End Sub
End Class
End Namespace
