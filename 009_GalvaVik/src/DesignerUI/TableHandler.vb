' Runs the designer's database commands: creating and deleting custom queries, searching all or
' selected tables for schema changes and accepting them, and adding virtual foreign and primary
' keys. Most schema commands follow one pattern: save the project, confirm the databases are
' reachable through CheckDBConnection, lock the UI, open a StatusDialog, hand ReportStatus to the
' shared SchemaManager as its ReportStatusProc, run the scan or change, then detach the callback,
' show the queued messages and unlock in Finally blocks. The shared fields scanDialog,
' messageQueue and progressMessage carry one command's context into ReportStatus, so they must be
' set before the schema manager reports and only one command can use them at a time.
' RefreshAllSchemaChanges and RefreshSelectedSchemaChanges call SearchAllSchemaChanges first,
' which runs its own save, lock and cleanup cycle before the caller locks the UI again.
#Region " Imports "

Imports System.Text
Imports BaseClasses.Configuration
Imports BaseClasses.Data.DatabaseMaintenance
Imports GalvaVik.Designer
Imports GalvaVik.Designer.ApplicationFunctions
Imports GalvaVik.Designer.PageElements
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.SchemaLookup
Imports GalvaVik.Designer.SchemaManagement.TableSchemaManager
Imports GalvaVik.Designer.SharedUtils
Imports GalvaVik.Designer.WebConfigSettings
Imports GalvaVik.Designer.XmlDefinition
Imports GalvaVik.DesignerUI.Dialogs
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.Main.MainForm
Imports GalvaVik.DesignerUI.TableProperties
Imports GalvaVik.DesignerUI.DBFTGroup
#End Region ' Imports


Namespace DesignerUI
    ''' <summary>
    ''' Holds only Shared members; the three shared fields below act as the context of whichever
    ''' command is running and are reset by that command when it ends.
    ''' </summary>
    Friend Class TableHandler

        ''' <summary>
        ''' GetDisplayMessage compares each queued message's whole text to this string with =, not
        ''' with a prefix test, so any code that queues this notice must use exactly this wording or
        ''' the notice stops appearing.
        ''' </summary>
        Friend Const NewTableFoundMessage As String = "More database table(s) or view(s) are found."

        ''' <summary>
        ''' Members take 0, 1 and 2 in declaration order, because only the first one is given a
        ''' value explicitly.
        ''' </summary>
        <Global.System.Reflection.Obfuscation(ApplyToMembers:=True, Exclude:=True)> Friend Enum DBSchemaActions
            SearchSchemaChanges = 0
            RefreshAllSchemaChanges
            RefreshSelectedSchemaChanges
        End Enum

#Region " Locals "
        ''' <summary>
        ''' Progress dialog of the running command; ReportStatus advances it on every call, so it
        ''' must be created and shown before ReportStatusProc is set or ReportStatus is called
        ''' directly.
        ''' </summary>
        Private Shared scanDialog As StatusDialog
        ''' <summary>
        ''' Collects every StatusMessage passed to ReportStatus during one command; between commands
        ''' it is Nothing, since commands set it to Nothing after ShowMessages, and ShowMessages
        ''' does nothing while it is Nothing.
        ''' </summary>
        Private Shared messageQueue As ArrayList
        ''' <summary>
        ''' Text the progress dialog shows on each ReportStatus step; each command sets it before
        ''' opening the dialog and sets it back to an empty string when done.
        ''' </summary>
        Private Shared progressMessage As String = ""
#End Region ' Locals

        ''' <summary>
        ''' Empties the current command's queue; messageQueue must hold a list at that moment,
        ''' because outside a command it is Nothing and Clear cannot be called on it.
        ''' </summary>
        Friend Shared Sub ClearMessageQueue()
            messageQueue.Clear()
        End Sub

#Region " Methods "
        ''' <summary>
        ''' Builds a StatusDialog centred over the main form and owned by it; the local starts as
        ''' Nothing, so a new dialog is made on every call. The step count handed on is maxStep + 1,
        ''' and each ReportStatus call advances the dialog once; several commands make one
        ''' ReportStatus call of their own before the schema manager starts reporting.
        ''' </summary>
        Private Shared Function GetStatusDialog(ByVal title As String, ByVal maxStep As Integer) As StatusDialog
            Dim dialog As StatusDialog
            If dialog Is Nothing Then
                dialog = New StatusDialog(title, maxStep + 1, 1, 1, Nothing)
                Dim frmMain As MainForm = MainForm.Instance
                ' "/" yields a Double, and assigning it to Integer rounds to the nearest whole
                ' number, with halves going to even. Example: form at X=100, width 800, dialog
                ' width 300 gives 800/2 + 100 - 150 = 350.
                Dim x As Integer = frmMain.Size.Width / 2 + frmMain.Location.X - dialog.Size.Width / 2
                Dim y As Integer = frmMain.Size.Height / 2 + frmMain.Location.Y - dialog.Size.Height / 2
                ' A negative result is clamped so the dialog gets no negative coordinate: a form
                ' at X=-300, 400 wide, with a 300-wide dialog gives 200 - 300 - 150 = -250, which
                ' becomes x = 2; a negative y becomes 0.
                If x < 0 Then
                    x = 2
                End If
                If y < 0 Then
                    y = 0
                End If
                ' Setting Owner before the caller shows the dialog keeps it above the main form
                ' and tied to it.
                dialog.Owner = frmMain
                dialog.Location = New Point(x, y)
            End If

            Return dialog
        End Function

        ''' <summary>
        ''' Check if this table is linked to an existing user table. If so, we are trying to add the designer history table
        ''' or something like that. 
        ''' </summary>
        ''' <remarks></remarks>
        ''' <returns> a warning message if necessary </returns>
        Friend Shared Function HandleDatabaseSecurity(ByVal dbConnection As DatabaseConnection) As String
            Dim message As String = ""
            Dim webSetting As WebConfigSettings = New WebConfigSettings(False)
            If Not webSetting Is Nothing Then
                ' Only the proprietary authentication type leads to the table check; with no
                ' AuthenticationType setting or any other value the empty message is returned at
                ' once.
                Dim appSettingsItem As AppSettingsItem = webSetting.GetAppSetting(ApplicationSettings.ConfigurationKey.AuthenticationType)
                If appSettingsItem Is Nothing OrElse appSettingsItem.Value <> "ProprietorySecurity" Then ' proceed if there is no security, or proprietary security
                    Return message
                End If
            End If
            Dim relink As Boolean = False
            ' Walks the currently linked definitions and stops at the first user-type or virtual
            ' table whose User definition is flagged as a user table and whose connection names
            ' the same database as dbConnection. Example: a linked user table in database Sales
            ' and dbConnection.DatabaseName = Sales return the warning naming that table.
            Dim xmlTables As List(Of XmlTableDefinition) = Common.SchemaMgr.GetCurrentlyLinkedTableDefinitions(False)
            Dim xmlTable As XmlTableDefinition
            For i As Integer = 0 To xmlTables.Count - 1
                xmlTable = xmlTables(i)
                Dim xmlDef As Definition = xmlTable.User
                If Definition.isUserType(xmlTable.Type.ToString) OrElse xmlTable.Type = Designer.Definition.TABLETYPES.VIRTUAL Then
                    If xmlDef.GetIsUserTable Then ' is user table
                        ' Databases are matched by name only, not by server, so two servers
                        ' holding databases of the same name count as a match.
                        If dbConnection.DatabaseName = xmlTable.Connection.DatabaseName Then
                            message = vbCrLf + "This database contains a '" + xmlTable.TableName + _
                                      "' table used by the Application Security Wizard." + _
                                      vbCrLf + "If you proceed, you must reconfigure or disable application security" + _
                                      " in the Application Security Wizard." + vbCrLf
                            Return message
                        End If
                    End If
                End If
            Next
            ' No matching table was found, and the empty string tells the caller there is nothing
            ' to warn about.
            Return message
        End Function

        ''' <summary>
        ''' Lets the user name a new custom query and build it in the PageBuilderWizardDialog, then
        ''' selects the new query in the tree; the project is saved first and the command stops if
        ''' saving fails.
        ''' </summary>
        Friend Shared Sub CreateQuery()

            If Not FileMenuHandler.Save() Then Exit Sub

            ' Create a new query for which you will setup a custom query 
            Dim objPreviousCursor As Cursor = Cursor.Current

            Try
                ' The wait cursor covers the reachability check and the dialogs; the Finally
                ' restores the saved cursor on every exit, including the early Exit Sub calls
                ' inside this Try.
                Cursor.Current = Cursors.WaitCursor
                ContextManager.SetApplicationTabSelected()

                If Not AreAllDatabasesReachable() Then
                    ' Error was already reported by AreAllDatabasesReachable()
                    Exit Sub
                End If

                ' Connections are read from the application directory; an empty list stops the
                ' command before any dialog opens.
                Dim dbConnList As New DatabaseConnectionList(SharedUtils.GetApplicationDirectory(), DatabaseConnectionList.RetrievalType.ByDirectory)
                Dim connArray As ArrayList = dbConnList.GetArrayList()

                ' Error out and exit if there are no database connections configured. 
                If connArray.Count = 0 Then
                    MessageBox.Show("You must add a database to your application before you can create a query.", "No Database Configured", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                ' Set the default value and show the Create Query dialog
                Dim newQueryProperties As New NewQueryDialogInfo
                Dim newQueryDialog As New NewQueryDialog(newQueryProperties)
                newQueryDialog.ShowDialog()

                ' Cancelling the name dialog ends the command with nothing created.
                If newQueryDialog.DialogResult = DialogResult.OK Then

                    ' Set the default value and show the Query Expression Builder
                    Dim queryName As String = newQueryDialog.GetQueryName()
                    Dim qebDialog As New PageBuilderWizardDialog(queryName, False, "")
                    ' The builder dialog is shown only if it reports a successful initialization;
                    ' otherwise the command ends without a message.
                    If qebDialog.InitializedSuccessfully Then
                        If qebDialog.ShowDialog() = DialogResult.OK Then
                            ' The new node is found by the connection chosen inside the builder
                            ' together with the query name from the first dialog.
                            MainForm.Instance.objTreeView.SelectTableNode(qebDialog.CurrentDBConnection.ConnectionName, queryName)
                        End If
                    End If
                End If
            Finally
                MainForm.Instance.Cursor = objPreviousCursor
            End Try

        End Sub

        ''' <summary>
        ''' Returns whether the named connection can be reached, letting the user retry through a
        ''' Retry/Cancel box until a retry succeeds or the user cancels. A first failure that leaves
        ''' ErrorMessage empty returns False without any prompt.
        ''' </summary>
        Private Shared Function CheckDBConnection(ByVal connectionName As String) As Boolean
            Dim ErrorMessage As String = ""
            Dim frmMain As MainForm = MainForm.Instance

            Dim initialEnabled As Boolean
            Dim enabled As Boolean

            ' The first attempt and the retries pass different flag pairs to VerifyConnection;
            ' ErrorMessage is filled by reference and drives both the loop condition and the text
            ' of the box.
            initialEnabled = VerifyConnection(connectionName, ErrorMessage, False, True)
            enabled = initialEnabled

            While Not enabled AndAlso ErrorMessage <> "" ' need to try access the database connection
                Dim Result As DialogResult = MessageBox.Show(ErrorMessage, "Unable To Connect To Database", _
                                                   MessageBoxButtons.RetryCancel, _
                                                          MessageBoxIcon.Exclamation)

                ' The status bar text brackets each retry, showing the attempt and then its
                ' outcome.
                If Result = System.Windows.Forms.DialogResult.Retry Then
                    frmMain.objMainStatusBar.Text = "Connecting to database server..."
                    enabled = VerifyConnection(connectionName, ErrorMessage, True, False)

                    If enabled Then
                        frmMain.objMainStatusBar.Text = ""
                    Else
                        frmMain.objMainStatusBar.Text = "Unable to connect to database server."
                    End If
                Else
                    Exit While
                End If
            End While

            ' Refresh the tree view if the connection was modified. 
            If enabled <> initialEnabled Then
                TabUtils.RaiseEntityChangeEvent2(EntityChangeEventArgs.EntityType.DBConnection, _
                                                 EntityChangeEventArgs.EntityAction.Changed, _
                                                 connectionName, False)
            End If

            Return enabled
        End Function

        ''' <summary>
        ''' Removes the selected custom query by unlinking it through the schema manager, after a
        ''' reachability check on its connection and a Yes/No confirmation; returns True only when
        ''' the unlink path runs to its end without an exception.
        ''' </summary>
        Friend Shared Function DeleteQuery() As Boolean
            Dim oldCursor As Cursor
            Dim frmMain As MainForm = MainForm.Instance
            Dim node As DesignerTreeNode = frmMain.objTreeView.CurrentSelectedNode
            Dim deleted As Boolean = False

            If IsNothing(frmMain.objTreeView) OrElse IsNothing(frmMain.objTreeView.CurrentSelectedNode) Then
                MessageBox.Show("You must select a query first.", "Select a Query First", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            ' Only DatabaseQuery nodes pass; any other node type gets the same message as having
            ' nothing selected.
            Select Case node.NodeType
                Case DesignerTreeNode.TreeNodeType.DatabaseQuery

                Case Else
                    MessageBox.Show("You must select a query first.", "Select a Query First", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
            End Select

            oldCursor = Cursor.Current
            Try
                Cursor.Current = Cursors.WaitCursor
                ' The UI stays locked and cancel disabled until the outer Finally, which runs on
                ' every exit, including the early Returns below.
                ContextManager.LockDesignerUI(Nothing)
                ContextManager.SetCancelEnabled(False)
                ContextManager.SetApplicationTabSelected()

                Try
                    Dim queryName As String = frmMain.objTreeView.CurrentSelectedNode.Text
                    ' The node's Tag holds the name of the connection the query belongs to.
                    Dim connectionName As String = frmMain.objTreeView.CurrentSelectedNode.Tag
                    Dim dbconnections As New DatabaseConnectionList
                    Dim dbconnection As DatabaseConnection
                    Dim servername As String
                    dbconnection = dbconnections.Item(connectionName)

                    Select Case dbconnection.TypeOfServer
                        Case DatabaseConnection.ServerType.MS_SQL_SERVER, DatabaseConnection.ServerType.MySql
                            servername = dbconnection.DatabaseName + " on " + dbconnection.DatabaseServer
                        Case DatabaseConnection.ServerType.MS_ACCESS
                            servername = dbconnection.DatabaseServer
                        Case DatabaseConnection.ServerType.Oracle
                            servername = dbconnection.DatabaseName + " on " + dbconnection.DatabaseServer
                    End Select

                    ' Only this query's connection is checked here, after the whole-list check
                    ' that the schema commands make is skipped.
                    If Not CheckDBConnection(connectionName) Then
                        Return False
                    End If

                    If MessageBox.Show("Delete " + queryName + " custom query?", "Delete Custom Query", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) <> Windows.Forms.DialogResult.Yes Then
                        Return False
                    End If

                    frmMain.objOutputArea.Clear()

                    Dim scMgr As SchemaManager = Common.SchemaMgr
                    ContextManager.SetUnlinkInProgress()
                    Dim tablesToManage As New ArrayList(100)

                    ' A single UnLink entry; the list is scanned and then changed in that order,
                    ' and the status dialog is sized from its count, so one entry gives two steps.
                    tablesToManage.Add(New TableToManage(queryName, connectionName, MigrationAction.UnLink, True))

                    ' A fresh queue must exist before ReportStatus is first called below, since
                    ' ReportStatus adds every message to it.
                    messageQueue = New ArrayList

                    progressMessage = "Deleting selected query..."
                    scanDialog = GetStatusDialog("Delete Query", tablesToManage.Count)
                    scanDialog.Show()
                    Dim message As New Designer.SchemaManagement.StatusMessage("Deleting query", Designer.SchemaManagement.StatusMessage.MessageType.Information)
                    ReportStatus(message)

                    ' The callback is attached only around the scan and change calls and detached
                    ' right after them.
                    scMgr.ReportStatusProc = AddressOf ReportStatus

                    scMgr.ScanTables(tablesToManage)
                    scMgr.PerformChanges(tablesToManage)

                    scMgr.ReportStatusProc = Nothing

                    ' The entity name joins connection and query through
                    ' AppWizardUtils.JoinConnectionTable, so listeners receive the query together
                    ' with its connection.
                    TabUtils.RaiseEntityChangeEvent2(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Deleted, AppWizardUtils.JoinConnectionTable(connectionName, queryName), False)

                    deleted = True
                Catch exc As Exception
                Finally
                    ' The Catch above swallows any failure so deleted stays False; this cleanup
                    ' closes the dialog, shows the collected messages and drops the queue in that
                    ' order, because ShowMessages reads messageQueue.
                    progressMessage = ""
                    If Not scanDialog Is Nothing Then
                        scanDialog.Close()
                    End If
                    ShowMessages()
                    ' reset the message queue
                    messageQueue = Nothing
                End Try
                ' Reached after a completed delete or a swallowed exception, but not after the
                ' early Returns for an unreachable connection or a declined confirmation, which
                ' leave through the Finally blocks only.
                Designer.StatusMessage.Show(Designer.StatusMessage.MessageLevel.Information, "Delete query complete.", Designer.StatusMessage.MessagePriority.Normal, False)
                ' Moves the tree selection to the Custom Queries folder, found by name under the
                ' database node.
                frmMain.objTreeView.SelectedNode = frmMain.objTreeView.FindNodeByName(frmMain.objTreeView.DatabaseNode, "Custom Queries", True)

            Finally
                If Not scanDialog Is Nothing Then
                    scanDialog.Dispose()
                End If

                ContextManager.SetCancelEnabled(True)
                ContextManager.UnLockDesignerUI()
                ' The cursor goes back to Default here, not to the oldCursor captured earlier.
                MainForm.Instance.Cursor = Cursors.Default
            End Try

            Return deleted
        End Function

        ''' <summary>
        ''' Checks each configured connection in turn through CheckDBConnection and returns False at
        ''' the first one that stays unreachable once the user cancels its retry box; with no
        ''' connections it returns True.
        ''' </summary>
        Private Shared Function AreAllDatabasesReachable() As Boolean
            Dim DbConnectionList As DatabaseConnectionList = Nothing
            Try
                ' Building the list reads the connection settings, and a failure there is reported
                ' in this method so callers only need to exit.
                DbConnectionList = New DatabaseConnectionList
            Catch ex As Exception
                MessageBox.Show("Unable to read in your application's list of database connections.  This may be caused by a Web.config file with invalid syntax such as duplicate keys.  Please review your database connections in your application's Web.config file.", "Database Connection Configuration Problem", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End Try

            Dim DbConnList As ArrayList = DbConnectionList.GetArrayList()

            For Each DbConn As DatabaseConnection In DbConnList
                If Not CheckDBConnection(DbConn.ConnectionName) Then
                    Return False
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' True while SearchAllSchemaChanges is scanning; it is set inside that method's outer Try
        ''' and cleared in the Finally of its scan block.
        ''' </summary>
        Friend Shared ReadOnly Property ProcessSchemaSynchronization() As Boolean
            Get
                Return TableHandler._ProcessSchemaSynchronization
            End Get
        End Property
        Private Shared _ProcessSchemaSynchronization As Boolean = False
        ''' <summary>
        ''' Scans every linked table for schema changes and returns the scan's error texts, plus the
        ''' exception message if the scan throws. An empty list also comes back when the save or the
        ''' designer database check stops the search early. With sqlCeVersion True, a pending SQL CE
        ''' 3.5 downgrade or 4.0 upgrade of Web.config counts as one more change.
        ''' </summary>
        Friend Shared Function SearchAllSchemaChanges(ByVal sqlCeVersion As Boolean) As ArrayList
            Dim scMgr As SchemaManager
            Dim errorMsgs As New ArrayList
            Dim oldCursor As Cursor
            If Not FileMenuHandler.Save() Then Return errorMsgs
            'in case the database settings are changed during this time,need to reinitialize the database
            'connection
            SchemaLookup.RefreshDatabaseConnections(True)
            ' Stops with an empty error list when the designer database cannot be reached.
            If Not MainForm.Instance.CanConnectToDesignerDatabse() Then Return errorMsgs
            Dim numberOfTableDefs As Integer
            scMgr = Common.SchemaMgr
            ' The linked table count sizes the progress dialog: 10 linked tables give 11 steps,
            ' one of them used by the opening ReportStatus call.
            numberOfTableDefs = scMgr.GetCurrentlyLinkedTableDefinitions(False).Count
            oldCursor = Cursor.Current
            Dim changes As Integer
            Try
                _ProcessSchemaSynchronization = True
                Cursor.Current = Cursors.WaitCursor
                ContextManager.LockDesignerUI(Nothing)
                ContextManager.SetCancelEnabled(False)

                If Not AreAllDatabasesReachable() Then
                    ' Error was already reported by AreAllDatabasesReachable()
                    Return errorMsgs
                End If

                ContextManager.SetApplicationTabSelected()
                Dim frmMain As MainForm = MainForm.Instance
                Try
                    messageQueue = New ArrayList
                    ContextManager.LockDesignerUI(Nothing)
                    ' The main form stays disabled for the length of the scan, and the Finally
                    ' below enables it again.
                    MainForm.Instance.Enabled = False
                    ContextManager.SetCancelEnabled(False)

                    frmMain.objOutputArea.Clear()
                    ContextManager.SetRelinkInProgress()

                    progressMessage = "Scanning tables..."
                    scanDialog = GetStatusDialog("Scan Schema Changes", numberOfTableDefs)
                    scanDialog.Show()
                    scanDialog.Refresh()

                    Dim message As New Designer.SchemaManagement.StatusMessage("Scanning all tables for changes", Designer.SchemaManagement.StatusMessage.MessageType.Information)
                    ReportStatus(message)

                    scMgr.ReportStatusProc = AddressOf ReportStatus

                    ' ScanAllTables returns the scan's error texts, which become this method's
                    ' result.
                    errorMsgs = scMgr.ScanAllTables()
                    If sqlCeVersion Then
                        Dim configSettings As System.Configuration.Configuration = ConfigContent
                        ' Either check being true raises changes from 0 to 1 before the table
                        ' counts are added in the Finally.
                        If ShouldDowngradeToSQLCe35(configSettings) OrElse ShouldUpgradeToSQLCe40(configSettings) Then
                            ReportStatus(New Designer.SchemaManagement.StatusMessage("Changes were detected on the version of Microsoft SQL CE database.  Web.config will be updated.", Designer.SchemaManagement.StatusMessage.MessageType.Information))
                            changes = changes + 1
                        End If
                    End If
                    scMgr.ReportStatusProc = Nothing
                Catch ex As Exception
                    ' Adding the exception text makes the result non-empty, so
                    ' RefreshAllSchemaChanges and RefreshSelectedSchemaChanges stop instead of
                    ' prompting.
                    errorMsgs.Add(ex.Message)
                    MessageBox.Show(ex.Message, "Unable to scan for database schema changes.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Finally
                    _ProcessSchemaSynchronization = False
                    MainForm.Instance.Enabled = True
                    progressMessage = ""
                    If Not scanDialog Is Nothing Then
                        scanDialog.Close()
                    End If
                    ShowMessages()

                    Dim msg As String = "Finished searching."
                    ' The total is the CE adjustment plus the schema manager's change count, e.g.
                    ' 1 + 3 = 4. Only zero changes with no errors gives the 'No changes were
                    ' found.' text; any other result sets StateManager.ChangeType to None.
                    changes = changes + scMgr.GetTableSchemaManagersChangesCount()
                    If changes = 0 AndAlso errorMsgs.Count = 0 Then
                        msg = msg + "  No changes were found."
                    Else
                        StateManager.ChangeType = StateManager.BuildStatus.None
                    End If

                    ' These four events carry an empty name, so they concern no single table; only
                    ' the final Deleted call passes False.
                    TabUtils.RaiseEntityChangeEvent2(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Selected, "", True)
                    TabUtils.RaiseEntityChangeEvent2(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Added, "", True)
                    TabUtils.RaiseEntityChangeEvent2(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Changed, "", True)
                    TabUtils.RaiseEntityChangeEvent2(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Deleted, "", False)
                    ' Forcing the selection of Tables folder in tree.

                    Designer.StatusMessage.Show(Designer.StatusMessage.MessageLevel.Information, msg, Designer.StatusMessage.MessagePriority.Normal, True)
                    ' reset the message queue
                    messageQueue = Nothing
                End Try
            Finally
                If Not scanDialog Is Nothing Then
                    scanDialog.Dispose()
                End If

                ContextManager.SetCancelEnabled(True)
                ContextManager.UnLockDesignerUI()
                ' The tabs are redrawn for whatever node is selected after the scan, once the UI
                ' is unlocked.
                TabInterface.RenderTabs(CType(MainForm.Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode), False)
                MainForm.Instance.Cursor = oldCursor
                LicenseFeatures.ResetSampleDB()
            End Try
            Return errorMsgs
        End Function

        ''' <summary>
        ''' Sends the filtered queue to the status message area; nothing happens when the queue is
        ''' Nothing or filtering leaves no entry, so callers must call this before setting
        ''' messageQueue to Nothing.
        ''' </summary>
        Private Shared Sub ShowMessages()
            If Not messageQueue Is Nothing Then
                Dim arMessages As StatusMessageEventArgs() = GetDisplayMessage()

                If arMessages.Count > 0 Then
                    Designer.StatusMessage.Show(arMessages)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Turns queued schema messages into display entries. Type maps to level, with Information
        ''' and any unlisted type becoming Success; text starting 'Changes were' gets High priority
        ''' and text starting 'Scanned component' gets Trace. Only warnings, internal errors and
        ''' High messages are kept, each text once, so plain progress notes such as 'Scanning all
        ''' tables for changes' never reach the display.
        ''' </summary>
        Private Shared Function GetDisplayMessage() As StatusMessageEventArgs()
            Dim arMessages As New List(Of StatusMessageEventArgs)
            Dim messageKeys As New ArrayList

            Dim message As Designer.SchemaManagement.StatusMessage
            Dim messages As New StringBuilder
            Dim itemCount As Integer = 0
            For Each message In messageQueue
                Dim level As Designer.StatusMessage.MessageLevel
                Dim priority As Designer.StatusMessage.MessagePriority = Designer.StatusMessage.MessagePriority.Normal


                level = Designer.StatusMessage.MessageLevel.Success

                Select Case message.Type
                    Case Designer.SchemaManagement.StatusMessage.MessageType.Information
                        level = Designer.StatusMessage.MessageLevel.Success
                    Case Designer.SchemaManagement.StatusMessage.MessageType.Warning
                        level = Designer.StatusMessage.MessageLevel.Warning
                    Case Designer.SchemaManagement.StatusMessage.MessageType.InternalError
                        level = Designer.StatusMessage.MessageLevel.InternalError
                End Select

                ' The prefix tests read the message text itself, so rewording the messages the
                ' schema manager produces changes their priority here.
                If message.Message.StartsWith("Changes were") Then
                    priority = Designer.StatusMessage.MessagePriority.High
                ElseIf message.Message.StartsWith("Scanned component") Then
                    priority = Designer.StatusMessage.MessagePriority.Trace
                End If

                ' Duplicates are found by exact text through messageKeys, so the first occurrence
                ' fixes the level and priority shown.
                If level = Designer.StatusMessage.MessageLevel.InternalError OrElse level = Designer.StatusMessage.MessageLevel.Warning OrElse priority = Designer.StatusMessage.MessagePriority.High Then
                    If messageKeys.Contains(message.Message) Then
                        ' if this message has already been displayed, do not add it again 
                        Continue For
                    End If
                    ' Continuation lines are indented by seven spaces and a line break is
                    ' appended: 'A' & vbCrLf & 'B' becomes 'A', a line break, seven spaces, 'B',
                    ' and a final line break.
                    arMessages.Add(New StatusMessageEventArgs(message.Message.Replace(vbCrLf, vbCrLf + "       ") & vbCrLf, level, priority))
                    messageKeys.Add(message.Message)

                End If
            Next

            ' Show when the new table or view decitected message, to inform the user a new table or view has been included
            ' in the application. 
            For Each message In messageQueue
                ' Second pass: the first queued message equal to NewTableFoundMessage is appended
                ' at the end as a High-priority Success entry, whatever type it was queued with,
                ' and later copies are ignored.
                If message.Message = NewTableFoundMessage Then
                    arMessages.Add(New StatusMessageEventArgs(message.Message.Replace(vbCrLf, vbCrLf + "       ") & vbCrLf, Designer.StatusMessage.MessageLevel.Success, Designer.StatusMessage.MessagePriority.High))
                    Exit For
                End If
            Next
            Return arMessages.ToArray()
        End Function
        ''' <summary>
        ''' Searches all tables and, once the user confirms, applies every pending change and any
        ''' SQL CE Web.config adjustment. SearchAllSchemaChanges runs its own save, lock and cleanup
        ''' and unlocks the UI before it returns, which is why the UI is locked again before the
        ''' changes are applied.
        ''' </summary>
        Friend Shared Sub RefreshAllSchemaChanges()
            ' FYI this sub is called every time we search for all schema changes and the each 
            ' time we refresh all schema changes. We may want to do something different in the 
            ' refresh branch of the code. 
            If Not FileMenuHandler.Save() Then Exit Sub
            ' Connection settings are reloaded before the reachability check, as
            ' SearchAllSchemaChanges also does.
            SchemaLookup.RefreshDatabaseConnections(True)
            Dim oldCursor As Cursor

            oldCursor = Cursor.Current
            Try
                Cursor.Current = Cursors.WaitCursor
                ContextManager.LockDesignerUI(Nothing)
                ContextManager.SetCancelEnabled(False)

                If Not AreAllDatabasesReachable() Then
                    ' Error was already reported by AreAllDatabasesReachable()
                    Exit Sub
                End If

                ContextManager.SetApplicationTabSelected()
                Dim frmMain As MainForm = MainForm.Instance
                Dim scMgr As SchemaManager = Common.SchemaMgr
                Dim changes As Integer

                ' A non-empty error list ends the command with any found changes left unapplied;
                ' the search has already shown its messages.
                Dim errors As ArrayList = SearchAllSchemaChanges(True)
                If errors.Count > 0 Then
                    Exit Sub
                End If

                ' Recounted here because the search returns only errors; the CE check again adds
                ' one. Zero ends the command without a further message, as the search has already
                ' reported 'No changes were found.'
                changes = scMgr.GetTableSchemaManagersChangesCount
                Dim configSettings As System.Configuration.Configuration
                configSettings = ConfigContent
                If ShouldDowngradeToSQLCe35(configSettings) OrElse ShouldUpgradeToSQLCe40(configSettings) Then
                    changes = changes + 1
                End If
                If changes = 0 Then
                    Exit Sub
                End If

                ' Cancel keeps the detected changes pending, so they can still be accepted later.
                If MessageBox.Show("Your database schema changes are detected.  Press OK to accept these changes. Press Cancel to review these changes.", "Accept All Changes", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = DialogResult.Cancel Then
                    Exit Sub
                End If

                Try
                    ContextManager.LockDesignerUI(Nothing)
                    MainForm.Instance.Enabled = False
                    ContextManager.SetCancelEnabled(False)
                    frmMain.objOutputArea.Clear()
                    ' Brings the output area into view before processing starts.
                    frmMain.objOutputAreaDockingManager.ShowContent(frmMain.objOutputAreaContent)

                    ContextManager.SetRelinkInProgress()

                    messageQueue = New ArrayList

                    progressMessage = "Refreshing schema changes..."
                    ' The dialog is sized from the change count, e.g. 3 changes give 4 steps.
                    scanDialog = GetStatusDialog("Refresh Schema Changes", changes)
                    scanDialog.Show()

                    scMgr.ReportStatusProc = AddressOf ReportStatus
                    ' Applies every pending change; the CE Web.config downgrade or upgrade
                    ' follows, each only when its check holds against the settings read above.
                    scMgr.Process()

                    If ShouldDowngradeToSQLCe35(configSettings) Then
                        DowngradeToSqlCE35(configSettings)
                    End If

                    If ShouldUpgradeToSQLCe40(configSettings) Then
                        UpgradeToSqlCE40(configSettings)
                    End If
                    scMgr.ReportStatusProc = Nothing
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Unable to scan for database schema changes.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Finally
                    MainForm.Instance.Enabled = True
                    progressMessage = ""
                    If Not scanDialog Is Nothing Then
                        scanDialog.Close()
                    End If

                    ShowMessages()

                    ' reset the message queue
                    messageQueue = Nothing

                    Dim msg As String = "Finished searching."
                    ' Counts what Process left unapplied; any remainder sets ChangeType to None,
                    ' as a search with changes does.
                    Dim changesRemaining As Integer = scMgr.GetTableSchemaManagersChangesCount
                    If changesRemaining = 0 AndAlso errors.Count = 0 Then
                        msg = msg + "  No changes were found."
                    Else
                        StateManager.ChangeType = StateManager.BuildStatus.None
                    End If

                    ' changes is at least 1 whenever this block runs, because a zero count leaves
                    ' the command before the inner Try.
                    If changes = 0 Then
                        Designer.StatusMessage.Show(Designer.StatusMessage.MessageLevel.Information, msg, Designer.StatusMessage.MessagePriority.Normal, False)
                    Else
                        Designer.StatusMessage.Show(Designer.StatusMessage.MessageLevel.Information, "Schema refreshing is complete.", Designer.StatusMessage.MessagePriority.Normal, False)
                    End If
                    TabUtils.RaiseEntityChangeEvent2(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Selected, "", True)
                    TabUtils.RaiseEntityChangeEvent2(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Added, "", True)
                    TabUtils.RaiseEntityChangeEvent2(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Changed, "", True)
                    TabUtils.RaiseEntityChangeEvent2(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Deleted, "", False)
                    ' Forcing the selection of Tables folder in tree.
                    PagePropertiesPage.NeedToRefresh = True

                End Try
            Finally
                If Not scanDialog Is Nothing Then
                    scanDialog.Dispose()
                End If

                ContextManager.SetCancelEnabled(True)
                ContextManager.UnLockDesignerUI()
                ' The tabs are redrawn for the node selected once processing ends, then the cursor
                ' is restored and ResetSampleDB runs.
                TabInterface.RenderTabs(CType(MainForm.Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode), False)
                MainForm.Instance.Cursor = oldCursor
                LicenseFeatures.ResetSampleDB()
            End Try
        End Sub


        ''' <summary>
        ''' RefreshSelectedSchemaChanges - refresh the selected table schema changes. But the actually table changes
        ''' that are reported may be different from the selected table besause of dependency. 
        ''' </summary>
        ''' <remarks></remarks>
        Friend Shared Sub RefreshSelectedSchemaChanges()

            If Not FileMenuHandler.Save() Then Exit Sub
            SchemaLookup.RefreshDatabaseConnections(True)
            Dim oldCursor As Cursor

            oldCursor = Cursor.Current
            Try
                Cursor.Current = Cursors.WaitCursor
                ContextManager.LockDesignerUI(Nothing)
                ContextManager.SetCancelEnabled(False)

                If Not AreAllDatabasesReachable() Then
                    ' Error was already reported by AreAllDatabasesReachable()
                    Exit Sub
                End If

                ContextManager.SetApplicationTabSelected()

                Dim frmMain As MainForm = MainForm.Instance
                Dim scMgr As SchemaManager = Common.SchemaMgr
                Dim changes As Integer

                ' With changes already pending from an earlier search, the full search and prompt
                ' are skipped and the selected table is processed straight away.
                changes = scMgr.GetTableSchemaManagersChangesCount

                If changes = 0 Then
                    ' The search runs without the SQL CE check, and this command applies no
                    ' Web.config adjustment.
                    Dim errors As ArrayList = SearchAllSchemaChanges(False)
                    If errors.Count > 0 Then
                        Exit Sub
                    End If

                    changes = scMgr.GetTableSchemaManagersChangesCount
                    ' The prompt follows every error-free search here, whatever count the search
                    ' found.
                    If MessageBox.Show("Your database schema changes are detected.  Press OK to accept these changes. Press Cancel to review these changes.", "Accept Changes to schema", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = DialogResult.Cancel Then
                        Exit Sub
                    End If
                End If
                ' Relink tells the Finally whether to show results; it is cleared only when the
                ' selected node is rejected.
                Dim Relink As Boolean = True
                Try
                    ContextManager.LockDesignerUI(Nothing)
                    MainForm.Instance.Enabled = False
                    ContextManager.SetCancelEnabled(False)
                    frmMain.objOutputArea.Clear()
                    ContextManager.SetRelinkInProgress()

                    Dim tablesToManage As New ArrayList(100)
                    Dim tableUniqueName As String
                    Dim tableConnection As String
                    Dim currentTable As String
                    ' Accepts only nodes whose full path starts with "Databases" in any case,
                    ' splits into at least four parts on the tree's path separator (a table, view or query, or
                    ' a field under one), and is not the Databases node itself.
                    If String.Compare(frmMain.objTreeView.CurrentSelectedNode.FullPath.Substring(0, "Databases".Length), "Databases", StringComparison.InvariantCultureIgnoreCase) <> 0 OrElse frmMain.objTreeView.CurrentSelectedNode.FullPath.Split(CChar(frmMain.objTreeView.CurrentSelectedNode.TreeView.PathSeparator)).Length < 4 OrElse frmMain.objTreeView.CurrentSelectedNode.Text.Equals("Databases") Then
                        MessageBox.Show("Please select a table or view in the Databases folder.", "Accept schema changes", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Relink = False
                        Exit Sub
                    End If
                    ' A node deeper than level 3 is taken as a field, and its parent supplies the
                    ' table name; a level 3 node is used directly.
                    If frmMain.objTreeView.CurrentSelectedNode.Level > 3 Then
                        currentTable = TableNamingManager.GetSchemaAndTableName(frmMain.objTreeView.CurrentSelectedNode.Parent)
                    Else
                        currentTable = TableNamingManager.GetSchemaAndTableName(frmMain.objTreeView.CurrentSelectedNode)
                    End If

                    ' The connection name comes from the selected node's Tag even when the table
                    ' name came from its parent.
                    tableConnection = frmMain.objTreeView.CurrentSelectedNode.Tag
                    tableUniqueName = TableNamingManager.GetTableUniqueName(tableConnection, "", currentTable)
                    ' A single ReLink entry is passed, yet the Finally also reports dependent
                    ' tables still waiting for ReLink after this run.
                    tablesToManage.Add(New TableToManage(tableUniqueName, tableConnection, MigrationAction.ReLink, False))

                    messageQueue = New ArrayList

                    progressMessage = "Refreshing selected schema changes..."
                    ' The dialog is sized by the count of all pending changes, not by the one
                    ' table passed.
                    scanDialog = GetStatusDialog("Refresh Selected Schema Changes", changes)
                    scanDialog.Show()

                    scMgr.ReportStatusProc = AddressOf ReportStatus
                    scMgr.Process(tablesToManage)
                    scMgr.ReportStatusProc = Nothing
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Unable to scan for database schema changes.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Finally
                    MainForm.Instance.Enabled = True
                    ' The result messages are skipped when the node was rejected, but the table
                    ' events below are raised either way.
                    If Relink Then
                        progressMessage = ""
                        If Not scanDialog Is Nothing Then
                            scanDialog.Close()
                        End If

                        ShowMessages()

                        ' reset the message queue
                        messageQueue = Nothing

                        Dim msg As String = "Finished searching."
                        Dim changesRemaining As Integer = scMgr.GetTableSchemaManagersChangesCount
                        If changesRemaining = 0 Then
                            msg = msg + "  No changes were found."
                        Else
                            StateManager.ChangeType = StateManager.BuildStatus.None
                            PagePropertiesPage.NeedToRefresh = True
                        End If

                        If changes = 0 Then
                            Designer.StatusMessage.Show(Designer.StatusMessage.MessageLevel.Information, msg, Designer.StatusMessage.MessagePriority.Normal, False)
                        Else
                            Designer.StatusMessage.Show(Designer.StatusMessage.MessageLevel.Information, "Schema refreshing is complete.", Designer.StatusMessage.MessagePriority.Normal, False)
                            ' Tables still marked for ReLink are named in one warning after the
                            ' fixed lead text, each followed by a space, e.g. 'Customers Orders '.
                            Dim tableNames As ArrayList = scMgr.GetTableSchemaManagersTableNames(MigrationAction.ReLink)
                            If tableNames.Count > 0 Then
                                Dim message As String = "Changes should be accepted for the following dependent tables before rebuilding the application: "
                                For Each name As String In tableNames
                                    message = message & name & " "
                                Next
                                Designer.StatusMessage.Show(Designer.StatusMessage.MessageLevel.Warning, message, Designer.StatusMessage.MessagePriority.Normal, False)
                            End If
                        End If
                    End If
                    TabUtils.RaiseEntityChangeEvent2(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Selected, "", True)
                    TabUtils.RaiseEntityChangeEvent2(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Added, "", True)
                    TabUtils.RaiseEntityChangeEvent2(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Changed, "", True)
                    TabUtils.RaiseEntityChangeEvent2(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Deleted, "", False)
                    ' Forcing the selection of Tables folder in tree.
                    PagePropertiesPage.NeedToRefresh = True
                End Try
            Finally
                If Not scanDialog Is Nothing Then
                    scanDialog.Dispose()
                End If

                ContextManager.SetCancelEnabled(True)
                ContextManager.UnLockDesignerUI()
                TabInterface.RenderTabs(CType(MainForm.Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode), False)
                MainForm.Instance.Cursor = oldCursor
                LicenseFeatures.ResetSampleDB()
            End Try
        End Sub

        ''' <summary>
        ''' Scans only the selected table or view and reports whether changes exist without applying
        ''' them; the final message points the user to the accept command for the selected table.
        ''' </summary>
        Friend Shared Sub SearchSelectedSchema()
            If Not FileMenuHandler.Save() Then Exit Sub
            SchemaLookup.RefreshDatabaseConnections(True)
            Dim oldCursor As Cursor

            oldCursor = Cursor.Current
            Try
                Cursor.Current = Cursors.WaitCursor
                ContextManager.LockDesignerUI(Nothing)
                ContextManager.SetCancelEnabled(False)

                If Not AreAllDatabasesReachable() Then
                    ' Error was already reported by AreAllDatabasesReachable()
                    Exit Sub
                End If

                ContextManager.SetApplicationTabSelected()
                Dim frmMain As MainForm = MainForm.Instance
                Dim tablesToManage As New ArrayList(100)
                ' The unique name is built from the selected tree node, and that node's Tag gives
                ' the connection.
                Dim tableUniqueName As String = GalvaVik.Designer.TableNamingManager.GetTableUniqueNameFromTreeNode(CType(frmMain.objTreeView.CurrentSelectedNode, DesignerTreeNode))

                Dim tableConnection As String = frmMain.objTreeView.CurrentSelectedNode.Tag
                Dim scMgr As SchemaManager = Common.SchemaMgr


                Try
                    ContextManager.LockDesignerUI(Nothing)
                    MainForm.Instance.Enabled = False
                    ContextManager.SetCancelEnabled(False)
                    frmMain.objOutputArea.Clear()

                    ContextManager.SetRelinkInProgress()
                    ' One entry with the Automatic action; only ScanTables runs, so nothing is
                    ' changed in the schema.
                    tablesToManage.Add(New TableToManage(tableUniqueName, tableConnection, MigrationAction.Automatic, True))

                    messageQueue = New ArrayList

                    progressMessage = "Scanning tables..."
                    ' One entry gives a two-step dialog.
                    scanDialog = GetStatusDialog("Scan Schema Changes", tablesToManage.Count)
                    scanDialog.Show()

                    Dim message As New Designer.SchemaManagement.StatusMessage("Scanning all tables for changes", Designer.SchemaManagement.StatusMessage.MessageType.Information)
                    ReportStatus(message)

                    scMgr.ReportStatusProc = AddressOf ReportStatus

                    scMgr.ScanTables(tablesToManage)
                    scMgr.ReportStatusProc = Nothing
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Unable to scan for database schema changes.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Finally
                    MainForm.Instance.Enabled = True
                    progressMessage = ""
                    If Not scanDialog Is Nothing Then
                        scanDialog.Close()
                    End If

                    ShowMessages()

                    ' reset the message queue
                    messageQueue = Nothing

                    Dim msg As String = "Finished searching."
                    Dim changesRemaining As Integer = scMgr.GetTableSchemaManagersChangesCount
                    ' The pending count covers the whole schema manager, not just this table, and
                    ' decides both the hint text and whether ChangeType is set to None.
                    If changesRemaining > 0 Then
                        msg = msg + " Select 'Databases, Accept Changes for Selected Table' to accept changes for the selected table(s) and/or view(s)."
                        StateManager.ChangeType = StateManager.BuildStatus.None
                    Else
                        msg = msg + "  No changes were found."
                    End If
                    TabUtils.RaiseEntityChangeEvent2(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Selected, "", True)
                    TabUtils.RaiseEntityChangeEvent2(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Added, "", True)
                    TabUtils.RaiseEntityChangeEvent2(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Changed, "", True)
                    TabUtils.RaiseEntityChangeEvent2(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Deleted, "", False)
                    Designer.StatusMessage.Show(Designer.StatusMessage.MessageLevel.Information, msg, Designer.StatusMessage.MessagePriority.Normal, True)

                End Try
            Finally
                If Not scanDialog Is Nothing Then
                    scanDialog.Dispose()
                End If

                ContextManager.SetCancelEnabled(True)
                ContextManager.UnLockDesignerUI()
                TabInterface.RenderTabs(CType(MainForm.Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode), False)
                ' Unlike the other schema commands, this cleanup does not call
                ' LicenseFeatures.ResetSampleDB.
                MainForm.Instance.Cursor = oldCursor
            End Try

        End Sub

        ' This should just be calledd in TablePropertiesPage.ToggleSelect for now.
        ' But make it a separate function for easy maintenance
        Friend Shared Sub IncludeInApplciation()
            ' The property is set first, then the display page is told of the change, then the
            ' property page redraws from the new value.
            TablePropertiesPage.tableProperties.IncludeInApplication = "Yes"
            TablePropertiesPage.pnlTableDisplayPage.IncludeInApplicationChanged()
            WorkAreaManager.TablePropPage.RefreshContents()
        End Sub

        ''' <summary>
        ''' Applies pending schema changes for the selected table. When the table's manager holds
        ''' MigrationAction.None, a first pass reports status and re-reads the action; if it is
        ''' still None the command ends, otherwise the user confirms. The apply pass adjusts
        ''' Web.config for SQL CE when needed and then processes one ReLink entry for the table.
        ''' </summary>
        Friend Shared Sub AcceptSelectedSchema()
            If Not FileMenuHandler.Save() Then Exit Sub
            SchemaLookup.RefreshDatabaseConnections(True)
            Dim oldCursor As Cursor
            Dim tableUniqueName As String
            Dim tableConnection As String

            oldCursor = Cursor.Current
            Try
                Cursor.Current = Cursors.WaitCursor
                ContextManager.LockDesignerUI(Nothing)
                ContextManager.SetCancelEnabled(False)

                If Not AreAllDatabasesReachable() Then
                    ' Error was already reported by AreAllDatabasesReachable()
                    Exit Sub
                End If

                ContextManager.SetApplicationTabSelected()

                Dim frmMain As MainForm = MainForm.Instance
                Dim scMgr As SchemaManager = Common.SchemaMgr
                Dim tablesToManage As New ArrayList(100)


                tableUniqueName = TableNamingManager.GetTableUniqueNameFromTreeNode(CType(frmMain.objTreeView.CurrentSelectedNode, DesignerTreeNode))
                tableConnection = frmMain.objTreeView.CurrentSelectedNode.Tag
                ContextManager.LockDesignerUI(Nothing)
                ContextManager.SetCancelEnabled(False)
                ' The first pass runs only when this table's manager holds MigrationAction.None.
                If scMgr.GetTableSchemaManager(tableUniqueName, tableConnection).TableMigrationAction = MigrationAction.None Then
                    tablesToManage.Clear()
                    tablesToManage.Add(New TableToManage(tableUniqueName, tableConnection, MigrationAction.ReLink, False))

                    messageQueue = New ArrayList

                    progressMessage = "Accepting selected table..."
                    scanDialog = GetStatusDialog("Accept Schema Changes", tablesToManage.Count)
                    scanDialog.Show()

                    Dim message As New Designer.SchemaManagement.StatusMessage("Scanning all tables for changes", Designer.SchemaManagement.StatusMessage.MessageType.Information)
                    ReportStatus(message)

                    ' The callback is attached and detached with no schema manager call in
                    ' between, so only the opening ReportStatus call above advances this dialog.
                    scMgr.ReportStatusProc = AddressOf ReportStatus

                    scMgr.ReportStatusProc = Nothing
                    scanDialog.Close()
                    ShowMessages()
                    ' reset the message queue
                    messageQueue = Nothing

                    Dim msg As String = "Finished searching."
                    Dim changesRemaining As Integer = scMgr.GetTableSchemaManagersChangesCount
                    If changesRemaining = 0 Then
                        msg = msg + "  No changes were found."
                        'command line does not always show the message that there is no schema change.
                    End If
                    Designer.StatusMessage.Show(Designer.StatusMessage.MessageLevel.Information, msg, Designer.StatusMessage.MessagePriority.Normal, True)
                    ' The UI is unlocked before the action is checked again and the user is asked;
                    ' the apply pass below locks it again.
                    ContextManager.UnLockDesignerUI()
                    ' Still None after the first pass means nothing to accept, and the command
                    ' ends through the outer Finally.
                    If scMgr.GetTableSchemaManager(tableUniqueName, tableConnection).TableMigrationAction = MigrationAction.None Then
                        Exit Sub
                    End If
                    If MessageBox.Show("Your database schema changes are detected.  Press OK to accept these changes. Press Cancel to review these changes.", "Accept Changes to schema", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = DialogResult.Cancel Then
                        Exit Sub
                    End If
                End If
                Try
                    ContextManager.LockDesignerUI(Nothing)
                    MainForm.Instance.Enabled = False
                    ContextManager.SetCancelEnabled(False)
                    frmMain.objOutputArea.Clear()

                    ContextManager.SetRelinkInProgress()
                    ' Cleared so the list holds exactly one ReLink entry, whatever the first pass
                    ' put in it.
                    tablesToManage.Clear()
                    tablesToManage.Add(New TableToManage(tableUniqueName, tableConnection, MigrationAction.ReLink, False))

                    messageQueue = New ArrayList

                    progressMessage = "Accepting selected table..."
                    scanDialog = GetStatusDialog("Accept Schema Changes", tablesToManage.Count)
                    scanDialog.Show()

                    Dim message As New Designer.SchemaManagement.StatusMessage("Scanning all tables for changes", Designer.SchemaManagement.StatusMessage.MessageType.Information)
                    ReportStatus(message)

                    scMgr.ReportStatusProc = AddressOf ReportStatus
                    Dim configSettings As System.Configuration.Configuration
                    configSettings = ConfigContent
                    ' Here the CE Web.config adjustment runs before Process, whereas
                    ' RefreshAllSchemaChanges runs it after Process.
                    If ShouldDowngradeToSQLCe35(configSettings) Then
                        DowngradeToSqlCE35(configSettings)
                    End If
                    If ShouldUpgradeToSQLCe40(configSettings) Then
                        UpgradeToSqlCE40(configSettings)
                    End If
                    scMgr.Process(tablesToManage)
                    scMgr.ReportStatusProc = Nothing
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Unable to scan for database schema changes.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Finally
                    MainForm.Instance.Enabled = True
                    progressMessage = ""
                    If Not scanDialog Is Nothing Then
                        scanDialog.Close()
                    End If

                    ShowMessages()

                    ' The completion text is shown whether Process finished or threw.
                    Dim msg As String = "Schema refreshing is complete."
                    Designer.StatusMessage.Show(Designer.StatusMessage.MessageLevel.Information, msg, Designer.StatusMessage.MessagePriority.Normal, False)
                    TabUtils.RaiseEntityChangeEvent2(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Selected, "", True)
                    TabUtils.RaiseEntityChangeEvent2(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Added, "", True)
                    TabUtils.RaiseEntityChangeEvent2(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Changed, "", True)
                    TabUtils.RaiseEntityChangeEvent2(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Deleted, "", False)

                End Try
            Finally
                ' progressMessage is cleared here too, covering the exits that never reach the
                ' inner block.
                progressMessage = ""
                If Not scanDialog Is Nothing Then
                    scanDialog.Close()
                End If
                If Not scanDialog Is Nothing Then
                    scanDialog.Dispose()
                End If

                ContextManager.SetCancelEnabled(True)
                ContextManager.UnLockDesignerUI()
                TabInterface.RenderTabs(CType(MainForm.Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode), False)
                MainForm.Instance.Cursor = oldCursor
            End Try

        End Sub

        Friend Shared Sub IncludeTable()
            MessageBox.Show("Todo.", "Todo", MessageBoxButtons.OK)
        End Sub

        Friend Shared Sub AllowEditing()
            MessageBox.Show("Todo.", "Todo", MessageBoxButtons.OK)
        End Sub

        ''' <summary>
        ''' Callback handed to the schema manager through ReportStatusProc and also called directly
        ''' by the commands. DoEvents lets the dialog repaint between steps; each call advances the
        ''' dialog once with progressMessage and queues the message for ShowMessages, so scanDialog
        ''' and messageQueue must both be set first.
        ''' </summary>
        Friend Shared Sub ReportStatus(ByVal message As Designer.SchemaManagement.StatusMessage)
            Application.DoEvents()
            scanDialog.IncrementStatus(progressMessage)
            messageQueue.Add(message)
        End Sub

        ''' <summary>
        ''' Asks for a source column and a target table and column on the same connection, links
        ''' either table into the application if it is not linked yet, then marks the source column
        ''' as an Implicit foreign key, saves both table definitions and refreshes the designer
        ''' views. A link failure stops the command with a message; an exception while setting the
        ''' key ends it with none.
        ''' </summary>
        Friend Shared Sub AddNewVirtualForeignKey()

            MainForm.Instance.Cursor = Cursors.WaitCursor
            ' Connections are read from the application directory and passed to the dialog as an
            ' array, with server names passed as Nothing.
            Dim dbConnList As New DatabaseConnectionList(SharedUtils.GetApplicationDirectory(), _
                                                         DatabaseConnectionList.RetrievalType.ByDirectory)

            ' Set the default value and show the Create Query dialog
            Dim newQueryDialog As Dialogs.VirtualForeignKeyDialog
            Dim scMgr As SchemaManager
            scMgr = Common.SchemaMgr()
            Dim connections() As BaseClasses.Configuration.DatabaseConnection = _
            CType(dbConnList.GetArrayList().ToArray(GetType(BaseClasses.Configuration.DatabaseConnection)), BaseClasses.Configuration.DatabaseConnection())
            Dim serverNames As Hashtable = Nothing

            newQueryDialog = New Dialogs.VirtualForeignKeyDialog(scMgr, connections, serverNames)
            Dim selectedConnection As BaseClasses.Configuration.DatabaseConnection
            Dim tableSC As TableSchemaManager
            Dim selectedTableName As String
            Dim selectedFieldName As String
            Dim targetTableSC As TableSchemaManager
            Dim targetTableName As String
            Dim targetFieldName As String
            Dim tableDef As XmlTableDefinition
            Dim targetTableDef As XmlTableDefinition
            Dim message As String = ""
            Dim messages As New ArrayList
            Dim tableDefs As New List(Of XmlTableDefinition)
            Dim result As Boolean = False
            Dim cbi As RichListItem
            Dim targetColumnDef As ColumnDefinition

            MainForm.Instance.Cursor = Cursors.Default
            newQueryDialog.ShowDialog()

            If newQueryDialog.DialogResult <> Windows.Forms.DialogResult.OK Then
                Return
            End If

            ' The source side comes from DBFTGroup's RichListItem entries, the target side from
            ' the Value of web ListItem entries in the dialog's own combos.
            cbi = CType(newQueryDialog.DBFTGroup.tblDBGroup.cmbDatabase.SelectedItem, RichListItem)
            selectedConnection = cbi.Info
            selectedTableName = CType(newQueryDialog.DBFTGroup.tblDBGroup.cmbTable.SelectedItem, RichListItem).Text
            selectedFieldName = CType(newQueryDialog.DBFTGroup.cmbField.SelectedItem, RichListItem).Text
            targetTableName = CType(newQueryDialog.cmbTableName.SelectedItem, System.Web.UI.WebControls.ListItem).Value
            targetFieldName = CType(newQueryDialog.cmbFieldName.SelectedItem, System.Web.UI.WebControls.ListItem).Value

            ' The lookup goes by table name and connection name first, then by server, database,
            ' table and connection for a table the first form does not find.
            tableSC = scMgr.GetTableSchemaManager(selectedTableName, selectedConnection.ConnectionName)
            If tableSC Is Nothing Then
                tableSC = scMgr.GetTableSchemaManager(selectedConnection.DatabaseServer, selectedConnection.DatabaseName, selectedTableName, selectedConnection)
            End If
            ' An unlinked table falls back to its definition according to the schema and is queued
            ' in tableDefs for AppWizardUtils.ProcessTables below; a linked one is not queued.
            tableDef = tableSC.CurrentlyLinkedTableDefintion
            If tableDef Is Nothing Then
                tableDef = tableSC.TableDefintionAccordingToSchema
                tableDefs.Add(tableDef)
            End If

            If Not CanTableBeIncludedInApplication(selectedTableName, selectedConnection, message) Then
                MessageBox.Show(message, "Unable to Add", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            ' LinkTables links only when the definition passed in is Nothing; otherwise it returns
            ' an empty list and changes nothing.
            messages.AddRange(LinkTables(scMgr, tableSC, tableDef))

            ' The target table is looked up on the same connection as the source.
            targetTableSC = scMgr.GetTableSchemaManager(targetTableName, selectedConnection.ConnectionName)
            If targetTableSC Is Nothing Then
                targetTableSC = scMgr.GetTableSchemaManager(selectedConnection.DatabaseServer, selectedConnection.DatabaseName, targetTableName, selectedConnection)
            End If
            targetTableDef = targetTableSC.CurrentlyLinkedTableDefintion
            If targetTableDef Is Nothing Then
                targetTableDef = targetTableSC.TableDefintionAccordingToSchema
                tableDefs.Add(targetTableDef)
            End If

            If Not CanTableBeIncludedInApplication(targetTableName, selectedConnection, message) Then
                MessageBox.Show(message, "Unable to Add", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            messages.AddRange(LinkTables(scMgr, targetTableSC, targetTableDef))
            ' Messages from both link steps are gathered, and only the first is shown before the
            ' command ends.
            If messages.Count > 0 Then
                MessageBox.Show(CStr(messages(0)), "Unable to Add", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            ' Processes only the queued definitions; the managers and linked definitions are then
            ' fetched again so the key is set on the linked definitions.
            AppWizardUtils.ProcessTables(tableDefs, scMgr, Nothing, Nothing)

            tableSC = scMgr.GetTableSchemaManager(selectedTableName, selectedConnection.ConnectionName)
            tableDef = tableSC.CurrentlyLinkedTableDefintion
            targetTableSC = scMgr.GetTableSchemaManager(targetTableName, selectedConnection.ConnectionName)
            targetTableDef = targetTableSC.CurrentlyLinkedTableDefintion
            Try
                ' When the source still has no linked definition, the key step is skipped and the
                ' refresh below still runs.
                If Not tableDef Is Nothing Then
                    targetColumnDef = tableDef.GetColumnByAnyName(selectedFieldName)
                    ' The key name comes from the dialog's text box, the target side from the
                    ' target definition's table name and owner, and the key type is Implicit.
                    targetColumnDef.SetForeignKey(newQueryDialog.cmbForeignKeyName.Text, targetTableDef.TableName, targetTableDef.Owner, Designer.SchemaManagement.ForeignKey.ForeignKeyType.Implicit, targetFieldName, "")
                    tableSC.UpdateColumnDisplayForeignKeyAs(targetColumnDef, targetTableName, targetTableDef.Owner)
                    tableSC.UpdateTableDisplayForeignKeyAs()
                    tableSC.ScanForChanges()
                    ' Both definitions are saved; if either save fails the command stops before
                    ' SetInUse runs for either table.
                    If Not SaveSourceXML(tableDef) OrElse Not SaveSourceXML(targetTableDef) Then
                        MessageBox.Show("Unable to save table settings due to problem in SaveSourceXML.", "Unable to Save", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return
                    End If
                    XmlTableDefinition.SetInUse(tableDef, Nothing, "", True)
                    XmlTableDefinition.SetInUse(targetTableDef, Nothing, "", True)
                End If
            Catch ex As Exception
                ' Any exception in the key step returns without a message and skips the refresh
                ' below.
                Return
            End Try
            MainForm.Instance.Cursor = Cursors.WaitCursor
            ' EditMenuHandler.Refresh runs under a wait cursor.
            EditMenuHandler.Refresh()
            MainForm.Instance.Cursor = Cursors.Default
            If Not MainForm.Instance Is Nothing Then
                If TabInterface.IsDesignAndPreviewTabSelected(False) Then
                    If Not MainForm.Instance.CurrentDesignAndPreviewPage Is Nothing Then
                        If Not MainForm.Instance.CurrentDesignAndPreviewPage.ShowLivePreview Then
                            'if it is a live preview, the event if automatically fired and the reload will be done
                            'in DesignAndPreviewPage.SetTree
                            'The reason why an event is not fired here is that at this point I don't know the correct 
                            'state of tableproperties.reloadneeded, reloadneeded should be set in EntityChangeEvent only
                            MainForm.Instance.CurrentDesignAndPreviewPage.RefreshTree(False, True)
                        End If
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Links a table that has no linked definition yet and, on success, replaces both ByRef
        ''' arguments with the fresh manager and its linked definition. Returns the link messages;
        ''' an empty list means either success or that tableDef was already set. Example: tableDef
        ''' Nothing and LinkTable returning no messages leave tableScMgr and tableDef pointing at
        ''' the newly linked table.
        ''' </summary>
        Friend Shared Function LinkTables(ByVal scMgr As SchemaManager, ByRef tableScMgr As TableSchemaManager, ByRef tableDef As XmlTableDefinition) As ArrayList
            Dim messages As New ArrayList
            If tableDef Is Nothing Then
                messages = TabUtils.LinkTable(tableScMgr.TableName, tableScMgr.ConnectionName, True)
                If messages.Count <= 0 Then
                    tableScMgr = scMgr.GetTableSchemaManager(tableScMgr.TableName, tableScMgr.ConnectionName)
                    tableDef = tableScMgr.CurrentlyLinkedTableDefintion
                End If
            End If
            Return messages
        End Function

        ''' <summary>
        ''' Lets the user choose up to four columns as a virtual primary key, linking the table
        ''' first if needed, and saves the definition. dbconns and tablename go to the dialog
        ''' unchanged. Returns False on cancel, a rejected or failed link, a failed save or an
        ''' exception, and True otherwise, including when no definition was found to change.
        ''' </summary>
        Friend Shared Function AddNewVirtualPrimaryKey(Optional ByVal dbconns() As DatabaseConnection = Nothing, Optional ByVal tablename As String = Nothing) As Boolean
            Dim shouldProcessTables As Boolean = False
            MainForm.Instance.Cursor = Cursors.WaitCursor
            Dim PrimaryKeyDlg As New VirtualPrimaryKeyDlg(Common.SchemaMgr, dbconns, tablename)
            MainForm.Instance.Cursor = Cursors.Default
            PrimaryKeyDlg.ShowDialog()
            If PrimaryKeyDlg.DialogResult <> Windows.Forms.DialogResult.OK Then
                Return False
            End If
            Dim tableDefs As New List(Of XmlTableDefinition)
            Dim scMgr As SchemaManager = Common.SchemaMgr()
            Dim cbi As RichListItem = CType(PrimaryKeyDlg.DBFTGroup.tblDBGroup.cmbDatabase.SelectedItem, RichListItem)
            Dim connection As DatabaseConnection = CType(cbi.Info, DatabaseConnection)
            Dim selectedTableName As String = CType(PrimaryKeyDlg.DBFTGroup.tblDBGroup.cmbTable.SelectedItem, RichListItem).Text
            ' The manager is looked up by server, database, table and connection here, without
            ' trying the name and connection name form first.
            Dim tableSC As TableSchemaManager = Common.SchemaMgr.GetTableSchemaManager(connection.DatabaseServer, connection.DatabaseName, selectedTableName, connection)

            Dim tableDef As XmlTableDefinition = tableSC.CurrentlyLinkedTableDefintion()
            If tableDef Is Nothing Then
                Dim message As String = ""
                ' An unlinked table must pass CanTableBeIncludedInApplication before any link is
                ' tried.
                If Not CanTableBeIncludedInApplication(selectedTableName, connection, message) Then
                    MessageBox.Show(message, "Unable to link table", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ' shouldProcessTables is still False at this point, so this returns False.
                    Return shouldProcessTables
                End If
                ' On a clean link the manager and definition are fetched again; if LinkTable
                ' returns messages, the table is instead added to the schema manager with the Link
                ' action and processed directly, and only if that throws is the first link message
                ' shown.
                Dim messages As ArrayList = TabUtils.LinkTable(selectedTableName, connection.ConnectionName, True)
                If messages.Count <= 0 Then
                    shouldProcessTables = True
                    tableSC = scMgr.GetTableSchemaManager(tableSC.TableName, tableSC.ConnectionName)
                    tableDef = tableSC.CurrentlyLinkedTableDefintion
                Else
                    Try
                        shouldProcessTables = True
                        Dim tableToManage As New TableToManage(selectedTableName, connection, MigrationAction.Link, True)
                        Common.SchemaMgr.AddTableToManage(tableToManage)
                        tableDef = tableSC.TableDefintionAccordingToSchema
                        tableDefs.Add(tableDef)
                        AppWizardUtils.ProcessTables(tableDefs, Common.SchemaMgr, Nothing, Nothing)
                        tableDef = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableToManage.TableName)
                    Catch ex As Exception
                        MessageBox.Show(CStr(messages(0)), "Unable to Save", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                    End Try
                End If
            End If

            Try
                If Not tableDef Is Nothing Then
                    ' Each existing primary column loses both its PrimaryKey flag and its User
                    ' virtual key flag, so the dialog's choice replaces the old key instead of
                    ' adding to it.
                    Dim allPrimaryColumns As ArrayList = tableDef.GetPrimaryColumns()
                    For Each columnName As String In allPrimaryColumns
                        Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName(columnName)
                        columnDef.PrimaryKey = False
                        columnDef.VirtualPrimayKey(DataSources.User) = False
                    Next
                    SetPrimaryKey(tableDef, PrimaryKeyDlg.DBFTGroup.cmbField, True)
                    ' An extra composite field counts only when its combo's index is above 0; e.g.
                    ' OrderId in the main combo plus index 2 in the second combo gives a
                    ' two-column key.
                    If PrimaryKeyDlg.CmbCompositeKeyField2.SelectedIndex > 0 Then
                        SetPrimaryKey(tableDef, PrimaryKeyDlg.CmbCompositeKeyField2, True)
                    End If
                    If PrimaryKeyDlg.CmbCompositeKeyField3.SelectedIndex > 0 Then
                        SetPrimaryKey(tableDef, PrimaryKeyDlg.CmbCompositeKeyField3, True)
                    End If
                    If PrimaryKeyDlg.CmbCompositeKeyField4.SelectedIndex > 0 Then
                        SetPrimaryKey(tableDef, PrimaryKeyDlg.CmbCompositeKeyField4, True)
                    End If


                    ' A failed save returns False after the key flags have already been changed on
                    ' the definition object.
                    If Not SaveSourceXML(tableDef) Then
                        MessageBox.Show("Unable to save table settings due to problem in SaveSourceXML.", "Unable to Save", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                    End If
                End If
            Catch ex As Exception
                Return False
            End Try
            If Not MainForm.Instance Is Nothing Then
                If TabInterface.IsDesignAndPreviewTabSelected(False) Then
                    If Not MainForm.Instance.CurrentDesignAndPreviewPage Is Nothing Then
                        If Not MainForm.Instance.CurrentDesignAndPreviewPage.ShowLivePreview Then
                            'if it is a live preview, the event if automatically fired and the reload will be done
                            'in DesignAndPreviewPage.SetTree
                            'The reason why an event is not fired here is that at this point I don't know the correct 
                            'state of tableproperties.reloadneeded, reloadneeded should be set in EntityChangeEvent only
                            MainForm.Instance.CurrentDesignAndPreviewPage.RefreshTree(False, True)
                        End If
                    End If
                End If
            End If

            ' EditMenuHandler.Refresh runs last, after any design page tree refresh.
            EditMenuHandler.Refresh()
            Return True
        End Function

        ''' <summary>
        ''' Finds the column named by the combo's selected RichListItem text and sets both its
        ''' PrimaryKey flag and its User virtual primary key flag to isPrimaryKey;
        ''' GetColumnByAnyName must find that column.
        ''' </summary>
        Private Shared Sub SetPrimaryKey(ByRef tableDef As XmlTableDefinition, ByRef Cmb As ComboBox, ByVal isPrimaryKey As Boolean)
            Dim columnDef As ColumnDefinition = tableDef.GetColumnByAnyName((CType(Cmb.SelectedItem, RichListItem).Text))
            columnDef.PrimaryKey = isPrimaryKey
            columnDef.VirtualPrimayKey(DataSources.User) = isPrimaryKey
        End Sub

#End Region ' Methods

    End Class
End Namespace
