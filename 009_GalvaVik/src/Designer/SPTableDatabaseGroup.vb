' Drives a staged picker in which the user chooses a database server, then a database, then a
' groups table and a webs table, and records the result as SPConnection entries.
' InitializeServerList fills cmbServers from the stored SPConnectionsList. Choosing a server runs
' OnCmbServer_SelectedIndexChanged, which calls PopulateDatabasesUsingConnection; databases that a
' config "Objects" table links to a web application are grouped under that application's name.
' Choosing a database runs On_CmbDatabase_SelectedIndexChanged and FindTables, which either reuses
' the table names stored for that connection or lists every table through PopulateTables and
' checks the required columns. PopulateSiteGroupsTable reads the chosen Webs and Groups rows into
' per-site group lists, and UpdateSPConnections followed by SaveSPConnections writes the selection
' back.
#Region "Imports statements"

Option Explicit On

Imports System.Collections.Generic
Imports BaseClasses
Imports BaseClasses.Configuration
Imports BaseClasses.Utils
Imports System.Windows.Forms.Design
Imports System.Windows.Forms
Imports System.Data
Imports GalvaVik.Designer

#End Region

Namespace Designer

    ''' <summary>
    ''' Holds the state shared by the four cascading combo boxes (servers, databases, groups table,
    ''' webs table). Each handler clears the stages below it before refilling them, so a later stage
    ''' never shows entries left over from an earlier choice.
    ''' </summary>
    Friend Class SPTableDatabaseGroup

        ''' <summary>
        ''' InitializeComponent builds the child controls first. The two field lists are created
        ''' here because both table handlers call Clear on them before any table has been chosen.
        ''' </summary>
        Friend Sub New()
            InitializeComponent()
            ' Starts empty, which makes ValidateGroupsTable load the fields on its first call.
            _groupsFieldsArrayList = New ArrayList()
            _websFieldsArrayList = New ArrayList()
        End Sub

#Region " Declarations "

        ''' <summary>
        ''' Placeholder text added at index 0 of cmbServers. SelectServer falls back to it when a
        ''' name is not found, and btnMore_Click skips it by comparing Text.
        ''' </summary>
        Friend Const please_select_server As String = "<Please select a server>"
        ''' <summary>
        ''' Section header placed at index 0 of the database list. Its Info is Nothing, so selecting
        ''' it sends On_CmbDatabase_SelectedIndexChanged into NoDatabaseSelectedState.
        ''' </summary>
        Friend Const web_applications As String = "--------------------------------------------web applications--------------------------------------------"
        ''' <summary>
        ''' Second section header, appended only when at least one database has no web-application
        ''' mapping. Databases without a mapping are inserted after it.
        ''' </summary>
        Friend Const other_databases As String = "--------------------------------------------other databases---------------------------------------------"
        ''' <summary>
        ''' Used only in the exception fallback of PopulateDatabasesUsingConnection, where it
        ''' becomes index 0 ahead of the connection's own database.
        ''' </summary>
        Friend Const please_select_database As String = "<Please select a database>"
        ''' <summary>
        ''' Placeholder at index 0 of each table combo when tables are listed. The Select*Table
        ''' methods fall back to it, and IsSelectedTableValid rejects a selected Value equal to it,
        ''' compared case-insensitively.
        ''' </summary>
        Friend Const please_select_table As String = "<Please select a table>"
        Friend Const infoTipTableText As String = "Select a table"

        ''' <summary>
        ''' Stored connection list. It is created in InitializeServerList when absent or empty, and
        ''' FindTables depends on the selection state that its SelectConnection calls leave behind.
        ''' </summary>
        Private spConnections As SPConnectionsList
        ''' <summary>
        ''' Every selection handler returns False without doing anything while this flag is True.
        ''' FindTables clears it in its Finally block.
        ''' </summary>
        Private _lockForEdit As Boolean = False
        ''' <summary>
        ''' Fallback for the WebsTable property when cmbWebsTable has no selected item. FindTables
        ''' sets it from the stored configuration and resets it to Nothing at the start.
        ''' </summary>
        Private _websTable As RichListItem = Nothing
        ''' <summary>
        ''' Fallback for the GroupsTable property, kept in step with _websTable by FindTables and
        ''' NoDatabaseSelectedState.
        ''' </summary>
        Private _groupsTable As RichListItem = Nothing
        ''' <summary>
        ''' Server whose databases produced _dbWebsTable. It is compared case-insensitively so that
        ''' the mapping is rebuilt only when a different server is chosen.
        ''' </summary>
        Private _ContentDBListServer As String = ""
        ''' <summary>
        ''' Cursor saved by StartEdit before it switches to the wait cursor.
        ''' </summary>
        Private _currentCursor As Cursor

        ''' <summary>
        ''' Keys are content database names and values are web application names read from the
        ''' Objects table. It becomes Nothing when PopulateContentDBTable finds no suitable table,
        ''' which ProcessDBName treats the same as an empty map.
        ''' </summary>
        Private _dbWebsTable As New Hashtable    'Stores the mapping between Original DB Name to New DB Name. If the DB has no 'Webs' table it is not mapped
        ''' <summary>
        ''' OptionValuePair entries (display = column name) for the groups table. UpdateGroupsFields
        ''' may replace the instance rather than refill it, so callers should re-read GroupsFields
        ''' instead of keeping a reference.
        ''' </summary>
        Private _groupsFieldsArrayList As ArrayList
        ''' <summary>
        ''' Webs counterpart of _groupsFieldsArrayList, filled by UpdateWebsFields and checked by
        ''' ValidateWebsTable.
        ''' </summary>
        Private _websFieldsArrayList As ArrayList

        ''' <summary>
        ''' Snapshot of the selected stored connections, taken in InitializeServerList.
        ''' UpdateSPConnections compares the newly built connections against it to decide its return
        ''' value.
        ''' </summary>
        Private _originalSPConnection As List(Of SPConnection) = Nothing

        Const WEB_APPLICATION_TYPE As String = "Microsoft.SharePoint.Administration.SPWebApplication"
        Const CONTENT_DATABASE_TYPE As String = "Microsoft.SharePoint.Administration.SPContentDatabase"

#End Region

#Region "Internal Properties"
        ''' <summary>
        ''' Returns the item the user has selected when cmbWebsTable has one. Otherwise it returns
        ''' the cached _websTable, which is Nothing after NoDatabaseSelectedState or before
        ''' FindTables has run.
        ''' </summary>
        Public ReadOnly Property WebsTable() As RichListItem
            Get

                If cmbWebsTable.Items.Count > 0 AndAlso cmbWebsTable.SelectedIndex >= 0 Then
                    Return CType(cmbWebsTable.SelectedItem, RichListItem)
                Else
                    Return _websTable
                End If
            End Get
        End Property

        ''' <summary>
        ''' Same selection-first, cache-second lookup as WebsTable, applied to cmbGroupsTable and
        ''' _groupsTable.
        ''' </summary>
        Public ReadOnly Property GroupsTable() As RichListItem
            Get

                If cmbGroupsTable.Items.Count > 0 AndAlso cmbGroupsTable.SelectedIndex >= 0 Then
                    Return CType(cmbGroupsTable.SelectedItem, RichListItem)
                Else
                    Return _groupsTable
                End If
            End Get
        End Property

        ''' <summary>
        ''' Exposes the live mapping table itself, not a copy. It can be Nothing after a server
        ''' whose databases had no Objects table.
        ''' </summary>
        Public ReadOnly Property DBWebsTable() As Hashtable
            Get
                Return _dbWebsTable
            End Get
        End Property

        Friend ReadOnly Property GroupsFields() As ArrayList
            Get
                Return _groupsFieldsArrayList
            End Get
        End Property

        Friend ReadOnly Property WebsFields() As ArrayList
            Get
                Return _websFieldsArrayList
            End Get
        End Property

#End Region

#Region "Internal Methods"

        ''' <summary>
        ''' Rebuilds the server list only when it holds fewer than two items, meaning it is empty or
        ''' holds only the placeholder, so servers added through btnMore survive a second call. On
        ''' later calls it only refreshes the _originalSPConnection snapshot, or sets it to Nothing
        ''' when no connections are stored.
        ''' </summary>
        Friend Sub InitializeServerList()
            If cmbServers.Items.Count < 2 Then
                Try
                    Me.StartEdit()
                    Me.cmbServers.BeginUpdate()
                    Me.cmbServers.Items.Clear()
                    Dim iCurrentIndex As Integer
                    Dim iCurrentRowIndex As Integer
                    Dim itemRichListItem As RichListItem

                    ' The placeholder goes in first, so iCurrentIndex defaults to 0 when no stored
                    ' connection is found or matched.
                    itemRichListItem = New RichListItem(please_select_server, please_select_server, Nothing)
                    iCurrentIndex = cmbServers.Items.Add(itemRichListItem)

                    ' A fresh list replaces one that is missing or empty. Whether any servers are
                    ' listed then depends only on the Count check that follows.
                    If spConnections Is Nothing OrElse spConnections.ConnectionsList Is Nothing OrElse spConnections.ConnectionsList.Count = 0 Then
                        spConnections = New SPConnectionsList()
                    End If

                    iCurrentRowIndex = 0

                    If spConnections.ConnectionsList.Count > 0 Then
                        Dim curSPConnection As SPConnection
                        Dim curConnection As DatabaseConnection
                        Dim iCurrentSelectedRowIndex As Integer
                        Dim curServerName As String

                        ' The currently selected stored connection is added right after the
                        ' placeholder, ahead of the others.
                        curSPConnection = spConnections.GetSelectedSPConnection()
                        _originalSPConnection = spConnections.GetSelectedSPConnections()
                        'we dont need to check if curSPConnection is null because spConnections.ConnectionsList.Count > 0
                        curConnection = curSPConnection.GetDatabaseConnection()

                        itemRichListItem = New RichListItem(curConnection.DatabaseServerDisplayName, curConnection.DatabaseServer, curConnection)
                        cmbServers.Items.Add(itemRichListItem)
                        iCurrentRowIndex = iCurrentRowIndex + 1

                        ' Other stored connections are added only when their display name is not
                        ' already listed. For example, two stored connections on the same server
                        ' produce a single entry.
                        If spConnections.ConnectionsList.Count > 1 Then
                            For Each SPConn As SPConnection In spConnections.ConnectionsList

                                Dim tmpCon As DatabaseConnection = SPConn.GetDatabaseConnection()
                                itemRichListItem = New RichListItem(tmpCon.DatabaseServerDisplayName, tmpCon.DatabaseServer, tmpCon)

                                If cmbServers.FindStringExact(tmpCon.DatabaseServerDisplayName) < 0 Then
                                    'Only add the entry when it is not in the list yet.
                                    cmbServers.Items.Add(itemRichListItem)
                                    iCurrentRowIndex = iCurrentRowIndex + 1
                                End If
                            Next
                        End If

                        ' FindStringExact matches the displayed text, but the search uses
                        ' DatabaseServer. When the display name differs from the server name,
                        ' nothing matches and the placeholder stays selected.
                        curServerName = curConnection.DatabaseServer
                        iCurrentSelectedRowIndex = cmbServers.FindStringExact(curServerName)
                        ' The index must be greater than 0, so a match on the placeholder at index
                        ' 0 never replaces the default.
                        If iCurrentSelectedRowIndex > 0 AndAlso iCurrentSelectedRowIndex < cmbServers.Items.Count Then
                            iCurrentIndex = iCurrentSelectedRowIndex
                        End If
                    End If

                    Me.cmbServers.SelectedIndex = iCurrentIndex

                Catch e As Exception
                Finally
                    ' Runs even after an exception in the list building, so BeginUpdate and
                    ' StartEdit are always balanced.
                    cmbServers.EndUpdate()
                    Me.EndEdit()
                End Try
            Else
                If spConnections IsNot Nothing AndAlso spConnections.ConnectionsList IsNot Nothing AndAlso spConnections.ConnectionsList.Count > 0 Then
                    _originalSPConnection = spConnections.GetSelectedSPConnections()
                Else
                    _originalSPConnection = Nothing
                End If
            End If
        End Sub

        ''' <summary>
        ''' Pairs with EndEdit. SuspendLayout calls nest in WinForms, so the nested
        ''' StartEdit/EndEdit pairs in btnMore_Click and AddServer still resume layout only at the
        ''' outermost EndEdit.
        ''' </summary>
        Private Sub StartEdit()
            _currentCursor = Me.Cursor
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Me.SuspendLayout()
        End Sub

        ''' <summary>
        ''' Restores the Default cursor and resumes layout. Every StartEdit in this class is matched
        ''' by one EndEdit, most of them in Finally blocks.
        ''' </summary>
        Private Sub EndEdit()
            Me.Cursor = System.Windows.Forms.Cursors.Default
            Me.ResumeLayout()
        End Sub

        ''' <summary>
        ''' Appends one server entry with no duplicate check and returns its index. It returns -1
        ''' when the connection is Nothing, which btnMore_Click treats as "nothing added".
        ''' </summary>
        Private Function AddServer(ByVal newConnection As DatabaseConnection) As Integer
            Me.StartEdit()
            Dim newServerIndex As Integer = (-1)
            If Not IsNothing(newConnection) Then

                Dim newServerItem As New RichListItem(newConnection.DatabaseServerDisplayName, newConnection.DatabaseServer, newConnection)

                newServerIndex = cmbServers.Items.Add(newServerItem)
            End If
            Me.EndEdit()
            Return newServerIndex
        End Function

        ''' <summary>
        ''' Selects the server by displayed text and falls back to the placeholder. If the
        ''' placeholder is also absent, pos is -1 and the selection is cleared. Pass True to rebuild
        ''' the database list immediately.
        ''' </summary>
        Private Function SelectServer(ByVal databaseServerDisplayName As String, Optional ByVal handleServerSelectionChanged As Boolean = False) As Integer
            Dim pos As Integer
            pos = cmbServers.FindStringExact(databaseServerDisplayName)
            If pos < 0 Then
                pos = cmbServers.FindStringExact(please_select_server)
            End If
            cmbServers.SelectedIndex = pos

            If handleServerSelectionChanged Then
                Me.OnCmbServer_SelectedIndexChanged()
            End If
            Return pos
        End Function

        ''' <summary>
        ''' Selects a groups table by displayed name and falls back to the placeholder. It returns
        ''' the chosen position, or -1 when neither is present.
        ''' </summary>
        Friend Function SelectGroupsTable(ByVal tableName As String, Optional ByVal handleTableSelectionChanged As Boolean = False) As Integer
            Dim pos As Integer
            pos = cmbGroupsTable.FindStringExact(tableName)
            If pos < 0 Then
                pos = cmbGroupsTable.FindStringExact(please_select_table)
            End If
            cmbGroupsTable.SelectedIndex = pos

            If handleTableSelectionChanged Then
                Me.OnCmbGroupsTable_SelectedIndexChanged()
            End If
            Return pos
        End Function

        ''' <summary>
        ''' Webs-table twin of SelectGroupsTable with the same fallback and return rules.
        ''' </summary>
        Friend Function SelectWebsTable(ByVal tableName As String, Optional ByVal handleTableSelectionChanged As Boolean = False) As Integer
            Dim pos As Integer
            pos = cmbWebsTable.FindStringExact(tableName)
            If pos < 0 Then
                pos = cmbWebsTable.FindStringExact(please_select_table)
            End If
            cmbWebsTable.SelectedIndex = pos

            If handleTableSelectionChanged Then
                Me.OnCmbWebsTable_SelectedIndexChanged()
            End If
            Return pos
        End Function

        ''' <summary>
        ''' Sets the index and then calls the server handler directly, so the database list is
        ''' rebuilt even when the index did not change.
        ''' </summary>
        Friend Function ChangeSelectedIndexForServer(ByVal index As Integer) As Boolean

            If IsNothing(index) Then
                Return False
            Else
                cmbServers.SelectedIndex = index
                Me.OnCmbServer_SelectedIndexChanged()
                Return True
            End If

        End Function

        ''' <summary>
        ''' Acts only on an item with a non-Nothing Info and a non-empty Value. The placeholder has
        ''' Info Nothing, so choosing it clears and disables every later stage.
        ''' </summary>
        Friend Function OnCmbServer_SelectedIndexChanged() As Boolean
            Dim result As Boolean
            If Me._lockForEdit Then
                Return False
            End If

            If Not IsNothing(cmbServers.SelectedItem) AndAlso Not IsNothing(CType(cmbServers.SelectedItem, RichListItem).Info) _
                AndAlso CType(cmbServers.SelectedItem, RichListItem).Value <> "" Then

                Dim serverItem As RichListItem = CType(cmbServers.SelectedItem, RichListItem)
                ' Clears and hides the database and table stages before they are refilled, so no
                ' stale tables stay visible while the databases load.
                Me.ServerSelectedState()
                Dim connection As DatabaseConnection = CType(serverItem.Info, DatabaseConnection)

                ' The license feature flag is the default. A connection counts as new when it has
                ' no name or is named "<New Connection>", and that forces the flag to True.
                Dim showAllDatabases As Boolean = LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.MultipleDB)
                Dim isNewConnection As Boolean = Me.IsNewConnection(connection)
                If isNewConnection Then
                    showAllDatabases = True
                End If
                Me.PopulateDatabasesUsingConnection(cmbDatabase, connection, showAllDatabases)
                result = True
            Else
                Me.NoServerSelectedState()
                result = False
            End If

            Return result
        End Function

        ''' <summary>
        ''' Header rows have Info Nothing and reset the table stages. Any other item is passed to
        ''' FindTables, and preSelectTable controls whether PopulateTables preselects the Webs and
        ''' Groups tables by name.
        ''' </summary>
        Friend Function On_CmbDatabase_SelectedIndexChanged(Optional ByVal preSelectTable As Boolean = True) As Boolean
            Dim result As Boolean
            If Me._lockForEdit Then
                Return False
            End If

            If Not IsNothing(cmbDatabase.SelectedItem) AndAlso Not IsNothing(CType(cmbDatabase.SelectedItem, RichListItem).Info) Then
                Dim dbDetail As RichListItem = CType(cmbDatabase.SelectedItem, RichListItem)
                Me.FindTables(dbDetail, preSelectTable)
                result = True
            Else
                Me.NoDatabaseSelectedState()
                result = False
            End If

            Return result

        End Function

        ''' <summary>
        ''' Clears the cached groups fields before anything else, so validation never sees columns
        ''' from a previously chosen table. With needFields False it only confirms that a real table
        ''' is selected.
        ''' </summary>
        Friend Function OnCmbGroupsTable_SelectedIndexChanged(Optional ByVal needFields As Boolean = True) As Boolean
            If Me._lockForEdit Then
                Return False
            End If
            Try
                Me.StartEdit()
                Me._groupsFieldsArrayList.Clear()

                If Not IsNothing(cmbGroupsTable.SelectedItem) AndAlso Not IsNothing(CType(cmbGroupsTable.SelectedItem, RichListItem).Info) _
                    AndAlso CType(cmbGroupsTable.SelectedItem, RichListItem).Value <> "" Then

                    Dim tableName As String = ""

                    If needFields = True Then
                        ' A Return inside Try still runs the Finally block, so EndEdit restores
                        ' the cursor on every exit path.
                        Return UpdateGroupsFields()
                    Else
                        Return True
                    End If

                Else
                    ' Both branches reselect the placeholder without re-entering this handler (the
                    ' flag is False), which keeps a selection consistent when an invalid item or
                    ' none is chosen.
                    If Not cmbGroupsTable.SelectedItem Is Nothing Then
                        SelectGroupsTable(please_select_table, False)
                        Return False
                    Else
                        SelectGroupsTable(please_select_table, False)
                        Return False
                    End If
                End If
            Catch ex As Exception
                ' After the message the function reaches End Function without a Return, so the
                ' caller receives the default value, False.
                MessageBox.Show(ex.Message, "Unable to access database table", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Me.EndEdit()
            End Try
        End Function

        ''' <summary>
        ''' Webs-table twin of OnCmbGroupsTable_SelectedIndexChanged: it clears
        ''' _websFieldsArrayList, then reloads the fields through UpdateWebsFields or falls back to
        ''' the placeholder.
        ''' </summary>
        Friend Function OnCmbWebsTable_SelectedIndexChanged(Optional ByVal needFields As Boolean = True) As Boolean
            If Me._lockForEdit Then
                Return False
            End If
            Try
                Me.StartEdit()
                Me._websFieldsArrayList.Clear()

                If Not IsNothing(cmbWebsTable.SelectedItem) AndAlso Not IsNothing(CType(cmbWebsTable.SelectedItem, RichListItem).Info) _
                    AndAlso CType(cmbWebsTable.SelectedItem, RichListItem).Value <> "" Then

                    Dim tableName As String = ""

                    If needFields = True Then
                        Return UpdateWebsFields()
                    Else
                        Return True
                    End If

                Else
                    If Not cmbWebsTable.SelectedItem Is Nothing Then
                        SelectWebsTable(please_select_table, False)
                        Return False
                    Else
                        SelectWebsTable(please_select_table, False)
                        Return False
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Unable to access database table", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                Me.EndEdit()
            End Try
        End Function

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Builds the database list in two sections. Databases mapped to a web application are
        ''' inserted directly after the first header, and unmapped ones go after the "other
        ''' databases" header at the end. Mapped databases with the same web application name are
        ''' merged into one entry whose Value is "" and whose Info is a Hashtable of database name
        ''' to connection. They are merged only when both pass ValidateContentDatabase and have the
        ''' same table names.
        ''' </summary>
        Private Function PopulateDatabasesUsingConnection(ByVal databaseList As ComboBoxToolTip, ByVal Con As DatabaseConnection, _
        ByVal showAllDatabases As Boolean) As Boolean

            Try
                Me.StartEdit()
                databaseList.BeginUpdate()
                databaseList.Items.Clear()
                Dim dbcs As DatabaseConnection()
                Dim itemRichListItem As RichListItem
                ' Headers carry Info Nothing, which is what makes selecting them reset the table
                ' stages.
                Dim webAppRichListItem As RichListItem = New RichListItem(web_applications, web_applications, Nothing)
                Dim otherRichListItem As RichListItem = New RichListItem(other_databases, other_databases, Nothing)
                databaseList.Items.Add(webAppRichListItem)

                ' curIndex is the position of the last mapped entry, and itemIndex is the position
                ' of the last entry in the "other" section. Every insertion above the "other"
                ' section moves itemIndex down by one as well.
                Dim curIndex As Integer = 0
                Dim itemIndex As Integer = 1

                ' The second argument is passed as False for every call in this class.
                dbcs = AppWizardUtils.GetDatabaseList(Con, False)

                'Here is to make sure that all the _config_XXX db will not be mapped. And the mapping table is for the current Server only
                If _ContentDBListServer.ToLowerInvariant() <> Con.DatabaseServer.ToLowerInvariant() Then
                    'If the server was changed, re-calculate the mapping table
                    _dbWebsTable = PopulateContentDBTable(dbcs)
                    ' Recorded after the mapping is rebuilt, so reselecting the same server reuses
                    ' _dbWebsTable without querying the config database again.
                    _ContentDBListServer = Con.DatabaseServer

                End If

                For Each db As DatabaseConnection In dbcs

                    ' Returns the web application name for a mapped database and the original name
                    ' otherwise, so an unequal result means the database belongs in the
                    ' web-applications section.
                    Dim newDBName As String = Me.ProcessDBName(db.DatabaseName)

                    ' Marks the connection so that IsNewConnection returns True if it is later
                    ' passed back as a server connection.
                    db.ConnectionName = "<New Connection>"
                    Dim curDbName As String = db.DatabaseName
                    Dim curDbServer As String = db.DatabaseServer

                    If newDBName <> curDbName Then

                        Dim dbAdded As Boolean = False
                        Dim tmpArrayList As ArrayList = New ArrayList()
                        ' Here tmpArrayList is empty, so this call records this database's table
                        ' names into it. The later validation of the already-listed database then
                        ' compares its tables against that record.
                        If Me.ValidateContentDatabase(db, tmpArrayList) AndAlso Not (databaseList Is Nothing) AndAlso Not (databaseList.Items.Count <= 0) Then

                            For j As Integer = 0 To databaseList.Items.Count - 1
                                Dim tmpItem As RichListItem = CType(databaseList.Items.Item(j), RichListItem)

                                If tmpItem.Text = newDBName Then
                                    Dim dbs As New ArrayList()
                                    Dim arr As New ArrayList()

                                    ' An empty Value marks an entry that is already merged. Only
                                    ' its first stored connection (in Hashtable enumeration order)
                                    ' is revalidated against the new database's table names.
                                    If tmpItem.Value = "" Then
                                        ' check if content db is valid
                                        Dim dataList As Hashtable = CType(tmpItem.Info, Hashtable)
                                        Dim dataEnum As IEnumerator = dataList.Values.GetEnumerator()
                                        If Not dataEnum.MoveNext() Then
                                            Continue For
                                        End If
                                        Dim tmpDB As DatabaseConnection = CType(dataEnum.Current, DatabaseConnection)
                                        If Me.ValidateContentDatabase(tmpDB, tmpArrayList) = False Then
                                            Continue For
                                        End If
                                        ' Hashtable.Add throws when the database name is already a
                                        ' key. The exception goes to the method-level Catch, which
                                        ' rebuilds the list only if Con names a database.
                                        dataList.Add(curDbName, db)
                                        itemRichListItem = New RichListItem(newDBName, "", dataList)
                                        databaseList.Items.Item(j) = itemRichListItem
                                        dbAdded = True
                                        Exit For

                                    Else
                                        ' Merges two single entries. The existing database is
                                        ' validated against the table names recorded from the new
                                        ' one, and then both go into a new Hashtable stored under
                                        ' the shared web application name.
                                        If Me.ValidateContentDatabase(CType(tmpItem.Info, DatabaseConnection), tmpArrayList) Then
                                            Dim tmpTable As Hashtable = New Hashtable()
                                            tmpTable.Add(tmpItem.Value, tmpItem.Info)
                                            tmpTable.Add(curDbName, db)
                                            itemRichListItem = New RichListItem(newDBName, "", tmpTable)
                                            databaseList.Items.Item(j) = itemRichListItem
                                            dbAdded = True
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        ' Not merged, so the database gets its own entry at the end of the mapped
                        ' section. Moving itemIndex keeps it pointing at the end of the "other"
                        ' section below.
                        If dbAdded = False Then
                            curIndex = curIndex + 1
                            itemIndex = itemIndex + 1
                            ' Trace: databases A and C mapped to "App1" and B unmapped, in that
                            ' order. A goes in at 1, B's header lands at 2 with B at 3, and C then
                            ' merges with A at index 1 if their tables match.
                            databaseList.Items.Insert(curIndex, New RichListItem(newDBName, curDbName, db))
                        End If
                    Else
                        ' The header is added on the first unmapped database only. Add returns its
                        ' index, which becomes the insertion anchor for the unmapped database that
                        ' follows.
                        If Not databaseList.Items.Contains(otherRichListItem) Then
                            itemIndex = databaseList.Items.Add(otherRichListItem)
                        End If

                        itemIndex = itemIndex + 1
                        db.ConnectionName = "<New Connection>"
                        databaseList.Items.Insert(itemIndex, New RichListItem(newDBName, curDbName, db))
                    End If

                Next

                ' A database named on the connection is preselected by Value or by the keys of
                ' merged entries. If it is not found, FindItemByValue returns -1 and nothing is
                ' selected.
                If Con.DatabaseName IsNot Nothing AndAlso Con.DatabaseName.Trim() <> "" Then
                    curIndex = Me.FindItemByValue(Con.DatabaseName, databaseList)
                Else
                    ' Two items means one header plus exactly one database, so index 1 is that
                    ' database.
                    If databaseList.Items.Count = 2 Then
                        'Only one content database, so preselect it
                        curIndex = 1
                    ElseIf databaseList.Items.Count = 0 Then
                        Dim itemItem As RichListItem = New RichListItem(please_select_database, please_select_database, Nothing)
                        curIndex = databaseList.Items.Add(itemItem)
                    End If
                End If

                databaseList.SelectedIndex = curIndex

            Catch ex As Exception
                ' If listing fails and the connection names a database, the list shrinks to the
                ' placeholder and that database, which is selected so the user can continue. If it
                ' names no database, the list is left as it was when the exception occurred.
                If Con.DatabaseName IsNot Nothing AndAlso Con.DatabaseName.Trim() <> "" Then
                    databaseList.Items.Clear()
                    Dim itemItem As New RichListItem(please_select_database, please_select_database, Nothing)
                    Dim itemIndex As Integer = databaseList.Items.Add(itemItem)
                    Dim itemRichListItem As New RichListItem(Con.DatabaseName, Con.DatabaseName, Con)
                    databaseList.Items.Add(itemRichListItem)
                    databaseList.SelectedIndex = 1
                End If
            Finally
                ' Always closes the BeginUpdate and the StartEdit from the top of the method, even
                ' after the fallback.
                databaseList.EndUpdate()
                Me.EndEdit()

            End Try
        End Function

        ''' <summary>
        ''' Finds the table describing web applications and content databases. Databases whose names
        ''' contain "_config_" are searched first, then every database. The first table named
        ''' "objects" is used as is, while "dbo.objects" must also have Id, Name and Properties
        ''' columns. Any exception, or no match, returns Nothing.
        ''' </summary>
        Private Function PopulateContentDBTable(ByVal dbList() As DatabaseConnection) As Hashtable
            Try
                For Each tmpdb As DatabaseConnection In dbList
                    If tmpdb.DatabaseName.ToLowerInvariant().IndexOf("_config_") >= 0 Then
                        'Only read the config database
                        Dim tableList() As TableItem = AppWizardUtils.GetTables(tmpdb, True)

                        For Each curtbl As TableItem In tableList
                            If curtbl.Name.ToLowerInvariant() = "objects" OrElse (curtbl.Name.ToLowerInvariant() = "dbo.objects" AndAlso (Me.DoesTableHaveContentDatabaseInfo(tmpdb, curtbl))) Then
                                Return Me.PopulateContentDBTable(tmpdb, curtbl)
                            End If
                        Next
                    End If
                Next

                'If No _config_ Database, try other databases
                For Each tmpdb As DatabaseConnection In dbList
                    Dim tableList() As TableItem = AppWizardUtils.GetTables(tmpdb, True)

                    For Each curtbl As TableItem In tableList
                        If curtbl.Name.ToLowerInvariant() = "objects" OrElse (curtbl.Name.ToLowerInvariant() = "dbo.objects" AndAlso (Me.DoesTableHaveContentDatabaseInfo(tmpdb, curtbl))) Then
                            Return Me.PopulateContentDBTable(tmpdb, curtbl)
                        End If
                    Next
                Next

            Catch ex As Exception
            End Try

            Return Nothing

        End Function

        ''' <summary>
        ''' Returns True only when the table has all three columns Id, Name and Properties. Column
        ''' names are compared case-insensitively.
        ''' </summary>
        Private Function DoesTableHaveContentDatabaseInfo(ByVal db As DatabaseConnection, ByVal table As TableItem) As Boolean
            Dim tableDef As SchemaManagement.XmlTableDefinition = ApplicationFunctions.GetTableDefinition(table.Name, db, False)

            Dim fieldList As ArrayList = WizardUtils.GetFieldNamesAndTypes(tableDef)
            Dim idExists As Boolean = False
            Dim nameExists As Boolean = False
            Dim propertiesExists As Boolean = False

            For Each field As OptionValuePair In fieldList
                If field.display.ToLowerInvariant() = "Id".ToLowerInvariant() Then
                    idExists = True
                ElseIf field.display.ToLowerInvariant() = "Name".ToLowerInvariant() Then
                    nameExists = True
                ElseIf field.display.ToLowerInvariant() = "Properties".ToLowerInvariant() Then
                    propertiesExists = True
                End If
            Next

            If idExists AndAlso nameExists AndAlso propertiesExists Then
                Return True
            End If

            Return False

        End Function

        ''' <summary>
        ''' Reads every row and parses its Properties text with ASPXParser. For a web-application
        ''' object row, each content-database "fld" value maps to that row's Name. For a
        ''' content-database object row, the row's Name maps to its Id. The two maps are then joined
        ''' on the id, case-sensitively. Example: the web app row "WA1" lists fld "X" and the
        ''' content row "CDB1" has Id "X", giving {"CDB1": "WA1"}.
        ''' </summary>
        Private Function PopulateContentDBTable(ByVal db As DatabaseConnection, ByVal table As TableItem) As Hashtable
            Dim tableDef As SchemaManagement.XmlTableDefinition = ApplicationFunctions.GetTableDefinition(table.Name, db, False)
            Dim dzTable As DataTable = Me.GetDataTable(tableDef, db)

            If Not dzTable Is Nothing AndAlso Not dzTable.Rows Is Nothing AndAlso dzTable.Rows.Count > 0 Then

                Dim tmptbl As New Hashtable ' the hashtable on SiteProperty tag
                Dim rtntbl As New Hashtable ' return table

                ' One parser instance is reused, and Parse is called again for each row before
                ' GetRoot is read.
                Dim aspxParser As New Parser.ASPXParser()

                For Each tmpRow As DataRow In dzTable.Rows()

                    Dim propertyValue As String = ""

                    If tmpRow("Properties") IsNot Nothing Then
                        propertyValue = tmpRow("Properties").ToString()
                    End If

                    If propertyValue <> "" Then
                        aspxParser.Parse(propertyValue)
                        Dim documentTag As Parser.Tag = aspxParser.GetRoot
                        If Not documentTag Is Nothing AndAlso Not documentTag.ChildTags Is Nothing AndAlso documentTag.ChildTags.Count > 0 Then
                            For Each tag As Parser.Tag In documentTag.ChildTags()
                                If tag.TagType = Parser.TagType.Start AndAlso tag.Name IsNot Nothing AndAlso tag.Name.Trim() <> "" AndAlso tag.Name.ToLower(System.Globalization.CultureInfo.InvariantCulture) = "object" Then
                                    If Not tag.Attributes("type") Is Nothing AndAlso Not tag.Attributes("type").Value Is Nothing Then
                                        'Find out if the 'Object' is pointer to a WebApplication Object
                                        If tag.Attributes("type").Value.ToString().StartsWith("Microsoft.SharePoint.Administration.SPWebApplication,") Then
                                            Dim tmpValue As String = ""
                                            If tmpRow("Name") IsNot Nothing Then
                                                tmpValue = tmpRow("Name").ToString()
                                            End If

                                            Dim dbList As ArrayList = tag.GetAllTagsByNameAndAttribute("fld", "type", "Microsoft.SharePoint.Administration.SPContentDatabase,*")
                                            If dbList IsNot Nothing AndAlso dbList.Count > 0 Then
                                                For Each dbTag As Parser.Tag In dbList
                                                    Dim tmpDB As String = dbTag.GetFullChildTagsValue()

                                                    If tmpDB IsNot Nothing AndAlso tmpDB.Trim() <> "" Then
                                                        ' Hashtable.Add throws on a repeated
                                                        ' content-database id. The exception leaves this
                                                        ' method and is swallowed by the caller's Try, which
                                                        ' then returns Nothing.
                                                        tmptbl.Add(tmpDB, tmpValue)
                                                    End If
                                                Next
                                            End If
                                        ElseIf tag.Attributes("type").Value.ToString().StartsWith("Microsoft.SharePoint.Administration.SPContentDatabase,") Then
                                            Dim tmpId As String = ""
                                            If tmpRow("Id") IsNot Nothing Then
                                                tmpId = tmpRow("Id").ToString()
                                            End If

                                            Dim tmpName As String = ""
                                            If tmpRow("Name") IsNot Nothing Then
                                                tmpName = tmpRow("Name").ToString()
                                            End If
                                            If tmpName IsNot Nothing AndAlso tmpName.Trim() <> "" Then
                                                ' The content database's Name is the key, so two
                                                ' content-database rows with the same Name also
                                                ' throw here.
                                                rtntbl.Add(tmpName, tmpId)
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next

                Dim returnHash As New Hashtable

                ' A content database appears in the result only when its Id was listed by some web
                ' application. Unlisted ones stay out, and ProcessDBName leaves their names
                ' unchanged.
                If tmptbl.Count > 0 And rtntbl.Count > 0 Then

                    For Each key As String In rtntbl.Keys()
                        Dim tmpId As String = rtntbl.Item(key).ToString()
                        If tmptbl.ContainsKey(tmpId) Then
                            returnHash.Add(key, tmptbl.Item(tmpId).ToString())
                        End If
                    Next

                    Return returnHash
                End If

                ' Returns an empty table when either kind of object was missing, while a table
                ' with no rows returns Nothing below. Callers treat both alike.
                Return returnHash
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Lists the tables of the first connection only, skipping query-type items. Every item's
        ''' Info is the whole connection list, so later field loading covers all merged databases.
        ''' The list must be non-empty, or con(0) throws. With exactly one table after the
        ''' placeholder, selectIndex becomes 1.
        ''' </summary>
        Private Sub AddTables(ByVal tableList As ComboBoxToolTip, ByVal con As List(Of DatabaseConnection), ByVal databaseName As String, ByRef selectIndex As Integer, Optional ByVal filterTableWithPrimaryKey As Boolean = False)
            Dim tableDef As TableItem

            Dim tables() As TableItem = AppWizardUtils.GetTables(con(0), True)
            Dim itemName As String
            Dim itemId As String
            Dim index As Integer

            For Each tableDef In tables
                itemName = tableDef.Name
                itemId = tableDef.Name

                If tableDef.TableType = TableItem.TableTypeEnum.Query Then
                    Continue For
                End If

                index = tableList.Items.Add(New RichListItem(itemName, itemId, con))
            Next

            tableList.Sorted = False

            If tableList.Items.Count = 2 Then
                selectIndex = 1
            End If

        End Sub

        ''' <summary>
        ''' Rebuilds one table combo: the placeholder, then the tables. The combo's Name decides
        ''' whether "Webs" or "Groups" is preselected. It returns True only when that named table
        ''' was found and preselected; an exception gives the default False after Finally runs.
        ''' </summary>
        Private Function PopulateTables(ByVal tableList As ComboBoxToolTip, ByVal selectedDatabaseItem As RichListItem, ByVal preSelectTable As Boolean) As Boolean
            Dim tableAdded As Boolean = False

            Try
                Me.StartEdit()
                tableList.BeginUpdate()

                'reset tables list
                tableAdded = False

                tableList.Items.Clear()
                Dim itemItem As New RichListItem(please_select_table, please_select_table, Nothing)
                Dim itemIndex As Integer
                itemIndex = tableList.Items.Add(itemItem)
                Dim selectIndex As Integer = itemIndex

                'Get the tables list and add to database box
                Dim con As New List(Of DatabaseConnection)
                ' A merged database entry supplies every connection in its Hashtable, and a single
                ' entry supplies its one connection.
                If selectedDatabaseItem.Value = "" AndAlso Not selectedDatabaseItem.Info Is Nothing Then
                    ' Content Database
                    For Each tmpCon As DatabaseConnection In CType(selectedDatabaseItem.Info, Hashtable).Values
                        con.Add(tmpCon)
                    Next
                Else
                    If Not selectedDatabaseItem.Info Is Nothing Then
                        con.Add(CType(selectedDatabaseItem.Info, DatabaseConnection))
                    End If
                End If
                Me.AddTables(tableList, con, selectedDatabaseItem.Value, selectIndex, False)

                If preSelectTable Then
                    If tableList.Name = cmbWebsTable.Name Then
                        Dim tmpPos As Integer = Me.FindItemByValue("Webs", tableList)
                        If tmpPos >= 0 Then
                            tableAdded = True
                            selectIndex = tmpPos
                        End If
                    ElseIf tableList.Name = cmbGroupsTable.Name Then
                        Dim tmpPos As Integer = Me.FindItemByValue("Groups", tableList)
                        If tmpPos >= 0 Then
                            tableAdded = True
                            selectIndex = tmpPos
                        End If
                    End If

                    ' selectIndex is the named table, the single table when only one exists, or
                    ' the placeholder at 0.
                    tableList.SelectedIndex = selectIndex
                Else
                    tableList.SelectedIndex = itemIndex
                End If

                Return tableAdded
            Catch ex As Exception
            Finally
                tableList.EndUpdate()
                Me.EndEdit()
            End Try
        End Function

        ''' <summary>
        ''' First tries the stored configuration. SelectConnection is called for the chosen
        ''' database, or for each merged name until one succeeds. A merged entry is accepted only
        ''' when the stored selection has the same number of connections, identical webs and groups
        ''' table names, and the same database names on the same servers. On success both combos
        ''' hold just the stored table names, disabled. Otherwise all tables are listed and the
        ''' combos stay editable unless both preselected tables pass validation.
        ''' </summary>
        Private Function FindTables(ByVal selectedDatabase As RichListItem, ByVal preSelectTable As Boolean) As Boolean

            Try

                _websTable = Nothing
                _groupsTable = Nothing


                Dim tableAdded As Boolean = False

                ' An empty Value with non-Nothing Info means a merged entry whose Info is a
                ' Hashtable keyed by database name.
                If selectedDatabase.Value = "" AndAlso Not selectedDatabase.Info Is Nothing Then
                    Dim dzConnections As Hashtable = CType(selectedDatabase.Info, Hashtable)

                    If Not dzConnections Is Nothing Then
                        For Each tmpDatabaseName As String In dzConnections.Keys
                            tableAdded = Me.spConnections.SelectConnection(CType(dzConnections(tmpDatabaseName), DatabaseConnection).DatabaseServer, tmpDatabaseName)

                            If tableAdded Then
                                Exit For
                            End If
                        Next

                        Dim SPConnList As List(Of SPConnection) = Me.spConnections.GetSelectedSPConnections()

                        ' For example, three merged databases but only two selected stored
                        ' connections means the stored configuration does not cover this web
                        ' application, so the tables are listed instead.
                        If SPConnList.Count <> dzConnections.Count Then
                            tableAdded = False
                        Else
                            Dim tmpWebTable As String = ""
                            Dim tmpGroupTable As String = ""
                            For Each tmpSPConn As SPConnection In SPConnList
                                If tmpWebTable = "" Then
                                    tmpWebTable = tmpSPConn.WebsTableName
                                End If

                                If tmpGroupTable = "" Then
                                    tmpGroupTable = tmpSPConn.GroupsTableName
                                End If

                                If tmpWebTable <> tmpSPConn.WebsTableName Then
                                    tableAdded = False
                                    Exit For
                                End If

                                If tmpGroupTable <> tmpSPConn.GroupsTableName Then
                                    tableAdded = False
                                    Exit For
                                End If

                                Dim tmpDatabaseConnection As DatabaseConnection = tmpSPConn.GetDatabaseConnection
                                Dim tmpDBName As String = tmpDatabaseConnection.DatabaseName

                                If dzConnections.ContainsKey(tmpDBName) Then
                                    ' Server names are compared case-insensitively, and database
                                    ' names through the case-sensitive Hashtable key lookup.
                                    If CType(dzConnections(tmpDBName), DatabaseConnection).DatabaseServer.ToLowerInvariant() <> tmpDatabaseConnection.DatabaseServer.ToLowerInvariant() Then
                                        tableAdded = False
                                        Exit For
                                    End If

                                Else
                                    tableAdded = False
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                Else
                    tableAdded = Me.spConnections.SelectConnection(CType(selectedDatabase.Info, DatabaseConnection).DatabaseServer, selectedDatabase.Value)
                End If

                If (tableAdded = True) Then
                    ' Clears both combos and disables them, so the single stored table added next
                    ' lands at index 0 with no placeholder in front of it.
                    Me.DatabaseSelectedState(False)
                    Dim SPConnList As List(Of SPConnection)
                    Dim dzCons As List(Of DatabaseConnection)

                    SPConnList = Me.spConnections.GetSelectedSPConnections()
                    If SPConnList Is Nothing OrElse SPConnList.Count = 0 Then
                        Return False
                    End If

                    dzCons = New List(Of DatabaseConnection)
                    For Each tmpSPConn As SPConnection In SPConnList
                        dzCons.Add(tmpSPConn.GetDatabaseConnection())
                    Next

                    ' The item carries connections for every selected stored database, which
                    ' UpdateWebsFields and PopulateSitesTable iterate.
                    _websTable = New RichListItem(SPConnList(0).WebsTableName, SPConnList(0).WebsTableName, dzCons)
                    Dim webTableItem As Integer = cmbWebsTable.Items.Add(_websTable)
                    cmbWebsTable.SelectedIndex = 0

                    _groupsTable = New RichListItem(SPConnList(0).GroupsTableName, SPConnList(0).GroupsTableName, dzCons)
                    Dim groupTableItem As Integer = cmbGroupsTable.Items.Add(_groupsTable)
                    cmbGroupsTable.SelectedIndex = 0

                    Me.GroupsWebsVisible(False)
                    Return True
                Else
                    ' Clears and enables both combos before PopulateTables refills them.
                    Me.DatabaseSelectedState(True)

                    Dim addedTable As Boolean = True
                    If Not Me.PopulateTables(cmbGroupsTable, selectedDatabase, preSelectTable) Then
                        addedTable = False
                    End If

                    If Not Me.PopulateTables(cmbWebsTable, selectedDatabase, preSelectTable) Then
                        addedTable = False
                    End If

                    ' The combos are shown but disabled for now, and re-enabled below only when
                    ' the automatic choice is incomplete or fails validation.
                    Me.GroupsWebsVisible(False)

                    If addedTable Then
                        ' Both validations load fields through the selected items, which
                        ' PopulateTables has just set.
                        If Me.ValidateGroupsTable() AndAlso Me.ValidateWebsTable() Then
                            Return True
                        Else
                            Me.GroupsWebsVisible(True)
                            Return False
                        End If
                    Else
                        Me.GroupsWebsVisible(True)
                        Return False
                    End If

                End If

            Catch ex As Exception

            Finally
                ' Runs on every exit path, including the early Return False when no stored
                ' connection is selected.
                Me._lockForEdit = False
            End Try
        End Function

        ''' <summary>
        ''' Returns Nothing when the sites cannot be read. Otherwise it returns a Hashtable keyed by
        ''' the braced SiteId, holding SiteGroupsInfo entries with at most maxItems groups per site
        ''' per connection, filtered by filter.
        ''' </summary>
        Friend Function PopulateSiteGroupsTable(ByVal maxItems As Integer, ByVal filter As String) As Hashtable
            Dim Sites As Hashtable = PopulateSitesTable()
            Dim SiteGroups As Hashtable = PopulateGroupsTable(Sites, maxItems, filter)
            Return SiteGroups
        End Function

        ''' <summary>
        ''' Collects top-level webs, meaning rows whose ParentWebId is blank (a DBNull value gives
        ''' an empty string through ToString). It reads them from every connection of the selected
        ''' webs table and keys them by "{SiteId}". Any connection without a table definition or
        ''' rows makes the whole result Nothing, while a failing row is skipped.
        ''' </summary>
        Private Function PopulateSitesTable() As Hashtable
            Dim Sites As New Hashtable()
            If Me.WebsTable Is Nothing OrElse Me.WebsTable.Value = "" _
            OrElse Me.WebsTable.Info Is Nothing Then
                Return Nothing
            End If

            Dim con As List(Of DatabaseConnection) = CType(Me.WebsTable.Info, List(Of DatabaseConnection))
            If con Is Nothing OrElse con.Count = 0 Then
                Return Nothing
            End If

            For Each currentCon As DatabaseConnection In con
                Dim sitesDT As DataTable
                Dim tableDef As SchemaManagement.XmlTableDefinition = ApplicationFunctions.GetTableDefinition(Me.WebsTable.Value, currentCon, False)

                If tableDef Is Nothing Then
                    Return Nothing
                End If

                sitesDT = GetDataTable(tableDef, currentCon)

                If sitesDT Is Nothing OrElse sitesDT.Rows Is Nothing OrElse sitesDT.Rows.Count = 0 Then
                    Return Nothing
                End If

                For Each sitesDT_Row As System.Data.DataRow In sitesDT.Rows()
                    Try
                        If (sitesDT_Row("ParentWebId") Is Nothing OrElse sitesDT_Row("ParentWebId").ToString().Trim() = "") Then
                            Dim tmpSiteId As String = ""
                            If Not sitesDT_Row("SiteId") Is Nothing Then
                                ' The braces make the key match the one PopulateGroupsTable builds
                                ' for the same SiteId.
                                tmpSiteId = "{" + sitesDT_Row("SiteId").ToString() + "}"
                            End If

                            Dim tmpSiteUrl As String = ""
                            If Not sitesDT_Row("FullUrl") Is Nothing Then
                                tmpSiteUrl = sitesDT_Row("FullUrl").ToString()
                            End If
                            ' Normalises the path, so a FullUrl of "sites\team" becomes
                            ' "/sites/team".
                            tmpSiteUrl = tmpSiteUrl.Replace("\", "/")
                            If Not tmpSiteUrl.StartsWith("/") Then
                                tmpSiteUrl = "/" + tmpSiteUrl
                            End If

                            ' The first top-level web seen for a site wins, and later duplicates
                            ' from any connection are ignored.
                            If tmpSiteId.Trim() <> "" AndAlso Not Sites.ContainsKey(tmpSiteId) Then
                                Sites.Add(tmpSiteId, tmpSiteUrl)
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next
            Next

            Return Sites
        End Function

        ''' <summary>
        ''' Builds site-to-groups lists from the groups table of every selected connection. A group
        ''' is kept only when its title is non-empty, passes RoleMatchesSearchCriteria with filter,
        ''' and is not already listed. A site entry is created with its first kept group. A row
        ''' whose site is missing from sites throws on sites(tmpSiteId) and is skipped by the
        ''' row-level Catch.
        ''' </summary>
        Private Function PopulateGroupsTable(ByVal sites As Hashtable, ByVal maxItems As Integer, ByVal filter As String) As Hashtable
            If sites Is Nothing Then
                Return Nothing
            End If

            If Me.GroupsTable Is Nothing OrElse Me.GroupsTable.Value = "" _
            OrElse Me.GroupsTable.Info Is Nothing Then
                Return Nothing
            End If

            Dim tmpSiteGroups As Hashtable = New Hashtable()
            Dim con As System.Collections.Generic.List(Of DatabaseConnection) = CType(Me.GroupsTable.Info, List(Of DatabaseConnection))
            If con Is Nothing OrElse con.Count = 0 Then
                Return Nothing
            End If

            For Each currentCon As DatabaseConnection In con
                Dim groupsDT As DataTable
                ' Created inside the connection loop, so the maxItems limit counts groups per site
                ' within one connection. With maxItems 2 and two connections, a site can collect
                ' up to four groups.
                Dim maxGroupNumberHash As New Hashtable()
                Dim tableDef As SchemaManagement.XmlTableDefinition = ApplicationFunctions.GetTableDefinition(Me.GroupsTable.Value, currentCon, False)

                If tableDef Is Nothing Then
                    Return Nothing
                End If

                groupsDT = GetDataTable(tableDef, currentCon)

                If groupsDT Is Nothing OrElse groupsDT.Rows Is Nothing OrElse groupsDT.Rows.Count = 0 Then
                    Return Nothing
                End If

                For Each groupsRow As System.Data.DataRow In groupsDT.Rows()
                    Try
                        Dim tmpSiteId As String = ""
                        If Not groupsRow("SiteId") Is Nothing Then
                            tmpSiteId = "{" + groupsRow("SiteId").ToString() + "}"
                        End If

                        If tmpSiteId <> "" Then

                            ' Example with maxItems 2: the first two matching titles for a site
                            ' raise its count to 2, and a third row for that site is skipped here.
                            If maxGroupNumberHash.ContainsKey(tmpSiteId) _
                            AndAlso CInt(maxGroupNumberHash(tmpSiteId)) >= maxItems Then
                                Continue For
                            End If

                            ' The result is keyed by the braced SiteId, not the URL. The URL is
                            ' stored in SiteGroupsInfo.SiteUrl.
                            Dim tmpSiteUrl As String = tmpSiteId
                            Dim tmpGroupName As String = ""
                            If groupsRow("Title") IsNot Nothing Then
                                tmpGroupName = groupsRow("Title").ToString()
                            End If

                            If (tmpSiteGroups.Contains(tmpSiteUrl)) Then
                                ' Rewritten on each row for the site. The value comes from the
                                ' same sites key, so it does not change.
                                CType(tmpSiteGroups.Item(tmpSiteUrl), SiteGroupsInfo).SiteUrl = sites(tmpSiteId).ToString()
                                If (tmpGroupName <> "" AndAlso CommonUtils.RoleMatchesSearchCriteria(tmpGroupName, filter) _
                                AndAlso Not CType(tmpSiteGroups.Item(tmpSiteUrl), SiteGroupsInfo).Groups.Contains(tmpGroupName)) Then
                                    CType(tmpSiteGroups.Item(tmpSiteUrl), SiteGroupsInfo).Groups.Add(tmpGroupName)
                                    If (Not maxGroupNumberHash.ContainsKey(tmpSiteId)) Then
                                        maxGroupNumberHash.Add(tmpSiteId, 1)
                                    Else
                                        maxGroupNumberHash(tmpSiteId) = CInt(maxGroupNumberHash(tmpSiteId)) + 1
                                    End If
                                End If
                            Else
                                Dim SiteGroups As List(Of String) = New List(Of String)
                                Dim tmpSite As SiteGroupsInfo = New SiteGroupsInfo()
                                tmpSite.SiteUrl = sites(tmpSiteId).ToString()
                                If (tmpGroupName <> "" AndAlso CommonUtils.RoleMatchesSearchCriteria(tmpGroupName, filter)) Then
                                    tmpSite.Groups.Add(tmpGroupName)
                                    tmpSiteGroups.Add(tmpSiteUrl, tmpSite)
                                    If (Not maxGroupNumberHash.ContainsKey(tmpSiteId)) Then
                                        maxGroupNumberHash.Add(tmpSiteId, 1)
                                    Else
                                        maxGroupNumberHash(tmpSiteId) = CInt(maxGroupNumberHash(tmpSiteId)) + 1
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next
            Next

            Return tmpSiteGroups
        End Function

        ''' <summary>
        ''' Loads all rows of a table through a subselect on the connection's provider. MySQL uses
        ''' MySqlClient and every other listed server type uses OleDb, with a 30-second command
        ''' timeout. For unlinked tables the XML definition is reloaded under the app short name
        ''' "TempName". If Fill fails, the DataSet has no tables, Tables(0) throws, and Nothing is
        ''' returned.
        ''' </summary>
        Private Function GetDataTable(ByVal tableDef As SchemaManagement.XmlTableDefinition, ByVal connection As DatabaseConnection) As DataTable
            Dim tableName As String = ""
            Dim success As Boolean = True
            Dim dataRowsInTable As Integer = 0
            If (Not tableDef Is Nothing) Then
                Dim resultTable As DataTable
                tableName = tableDef.TableName
                Dim myConnection As IDbConnection
                Dim connectionString As String
                Dim sqlAdapterType As BaseClasses.Data.SqlProvider.AdapterMetaData.SQLAdapterType
                Dim ConstAsKeyword As String
                Select Case connection.TypeOfServer
                    Case DatabaseConnection.ServerType.MS_ACCESS
                        connectionString = connection.ToOleDBConnectionString()
                        sqlAdapterType = BaseClasses.Data.SqlProvider.AdapterMetaData.SQLAdapterType.Access
                        ConstAsKeyword = " AS "
                    Case DatabaseConnection.ServerType.MS_SQL_SERVER, DatabaseConnection.ServerType.MS_SQL_AZURE, DatabaseConnection.ServerType.MS_SQL_SERVER_CE
                        connectionString = connection.ToOleDBConnectionString()
                        sqlAdapterType = BaseClasses.Data.SqlProvider.AdapterMetaData.SQLAdapterType.SqlServer
                        ConstAsKeyword = " AS "
                    Case DatabaseConnection.ServerType.ORACLE
                        connectionString = connection.ToOleDBConnectionString()
                        sqlAdapterType = BaseClasses.Data.SqlProvider.AdapterMetaData.SQLAdapterType.Oracle
                        ' Oracle does not accept AS before a table alias, so only a space
                        ' separates the subselect from its alias.
                        ConstAsKeyword = " "
                    Case DatabaseConnection.ServerType.MySql
                        connectionString = connection.ToConnectionString(DatabaseConnection.ConnectionType.MYSQLCLIENT, False, False)
                        sqlAdapterType = BaseClasses.Data.SqlProvider.AdapterMetaData.SQLAdapterType.MySql
                        ConstAsKeyword = " AS "
                End Select

                Dim tableLoader As GalvaVik.Designer.TableDefinitionLoader = New TableDefinitionLoader()
                Dim tableDefinition As BaseClasses.Data.TableDefinition
                If ApplicationFunctions.IsTableLinked(tableName, connection) = False Then

                    Dim tmpDefinition As Definition
                    Dim strXml As String

                    tmpDefinition = tableDef.Definition
                    tmpDefinition.SetAppShortName("TempName")

                    strXml = tmpDefinition.GetXml()

                    tableDefinition = tableLoader.CreateTableDefinitionForUnlinkedTable(strXml, False, False)
                Else
                    tableDefinition = tableLoader.GetTableDefinition(tableName)
                End If

                Dim tableDefinitionString As String = BaseClasses.Data.SqlProvider.RDbAdapterUtils.Encode(tableDefinition, sqlAdapterType)
                Dim tableNameEnc As String = BaseClasses.Data.SqlProvider.RDbAdapterUtils.EncodeIdentifier("TABLE1", sqlAdapterType)

                Dim sqlForCount As String
                Dim foundDataInTable As DataSet = New DataSet()
                Try

                    ' Produces SELECT * FROM (SELECT * FROM <encoded definition> AS <TABLE1>)
                    ' <TABLE1>, with both identifiers quoted for the chosen adapter type.
                    sqlForCount = "SELECT * FROM (SELECT * FROM " & tableDefinitionString & ConstAsKeyword & tableNameEnc & ") " & tableNameEnc

                    If connection.TypeOfServer = DatabaseConnection.ServerType.MySql Then
                        myConnection = New MySql.Data.MySqlClient.MySqlConnection(connectionString)
                        myConnection.Open()

                        Dim myCommand As MySql.Data.MySqlClient.MySqlCommand = New MySql.Data.MySqlClient.MySqlCommand(sqlForCount, CType(myConnection, MySql.Data.MySqlClient.MySqlConnection))
                        myCommand.CommandTimeout = 30

                        Dim myAdapter As MySql.Data.MySqlClient.MySqlDataAdapter = New MySql.Data.MySqlClient.MySqlDataAdapter
                        myAdapter.SelectCommand = myCommand

                        myAdapter.Fill(foundDataInTable, tableName)
                    Else
                        myConnection = New System.Data.OleDb.OleDbConnection(connectionString)
                        myConnection.Open()

                        Dim myCommand As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand(sqlForCount, CType(myConnection, System.Data.OleDb.OleDbConnection))
                        myCommand.CommandTimeout = 30

                        Dim myAdapter As System.Data.OleDb.OleDbDataAdapter = New System.Data.OleDb.OleDbDataAdapter
                        myAdapter.SelectCommand = myCommand

                        myAdapter.Fill(foundDataInTable, tableName)
                    End If

                Catch ex As Exception

                End Try
                Try
                    ' Tables(0) exists only when Fill succeeded, so this Try/Catch is what turns a
                    ' failed query into a Nothing result.
                    resultTable = foundDataInTable.Tables(0)
                Catch ex As Exception
                    success = False
                    resultTable = Nothing
                    Return Nothing
                End Try

                If Not IsNothing(myConnection) AndAlso myConnection.State = ConnectionState.Open Then
                    myConnection.Close()
                End If

                Return resultTable
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Has two modes driven by the ByRef list. When the list is empty (or Nothing, in which
        ''' case a new list is created and handed back), this database's table names are appended to
        ''' it. When it is non-empty, this database's names must match it as a set,
        ''' case-insensitively. In both modes the database needs a "Webs" table with SiteId, FullUrl
        ''' and ParentWebId columns and a "Groups" table with SiteId and Title. Table names must
        ''' match exactly in case; column names need not.
        ''' </summary>
        Private Function ValidateContentDatabase(ByVal dbCon As DatabaseConnection, ByRef tableList As ArrayList) As Boolean
            Dim createNew As Boolean
            Dim curTableName As ArrayList = New ArrayList
            Dim websValid As Boolean = False
            Dim groupsValid As Boolean = False

            If tableList Is Nothing Then
                tableList = New ArrayList
            End If

            createNew = True
            If tableList.Count = 0 Then
                createNew = False
            End If

            For Each curTable As TableItem In AppWizardUtils.GetTables(dbCon, True)

                If createNew = True Then
                    curTableName.Add(curTable.Name)
                Else
                    tableList.Add(curTable.Name)
                End If

                If curTable.Name = "Webs" Then
                    Dim Id As Boolean = False
                    Dim fullUrl As Boolean = False
                    Dim parentWebId As Boolean = False

                    Dim curTableDef As SchemaManagement.XmlTableDefinition = ApplicationFunctions.GetTableDefinition(curTable.Name, dbCon, False)
                    Dim fieldList As ArrayList = WizardUtils.GetFieldNamesAndTypes(curTableDef)

                    For Each dField As OptionValuePair In fieldList
                        If dField.display.ToLowerInvariant() = "SiteId".ToLowerInvariant() Then
                            Id = True
                        ElseIf dField.display.ToLowerInvariant() = "FullUrl".ToLowerInvariant() Then
                            fullUrl = True
                        ElseIf dField.display.ToLowerInvariant() = "ParentWebId".ToLowerInvariant() Then
                            parentWebId = True
                        End If

                        ' The check runs after each column, so the loop stops as soon as all three
                        ' columns have been seen.
                        If Id AndAlso fullUrl AndAlso parentWebId Then
                            websValid = True
                            Exit For
                        End If
                    Next
                ElseIf curTable.Name = "Groups" Then
                    Dim Id As Boolean = False
                    Dim title As Boolean = False

                    Dim curTableDef As SchemaManagement.XmlTableDefinition = ApplicationFunctions.GetTableDefinition(curTable.Name, dbCon, False)
                    Dim fieldList As ArrayList = WizardUtils.GetFieldNamesAndTypes(curTableDef)

                    For Each dField As OptionValuePair In fieldList
                        If dField.display.ToLowerInvariant() = "SiteId".ToLowerInvariant() Then
                            Id = True
                        ElseIf dField.display.ToLowerInvariant() = "Title".ToLowerInvariant() Then
                            title = True
                        End If

                        If Id AndAlso title Then
                            groupsValid = True
                            Exit For
                        End If
                    Next
                End If
            Next

            ' In first-call mode createNew is False, so only the two table checks decide the
            ' result.
            Return groupsValid AndAlso websValid AndAlso (Not createNew OrElse CompareTwoLists(tableList, curTableName))

        End Function

        ''' <summary>
        ''' Clones both lists so that sorting does not reorder the caller's lists. Equal counts are
        ''' required, and then the sorted entries are compared pairwise, ignoring case.
        ''' </summary>
        Private Function CompareTwoLists(ByVal firstList As ArrayList, ByVal secondList As ArrayList) As Boolean
            Dim first As ArrayList = CType(firstList.Clone(), ArrayList)
            Dim second As ArrayList = CType(secondList.Clone(), ArrayList)

            If first Is Nothing OrElse second Is Nothing OrElse first.Count <> second.Count Then
                Return False
            End If

            first.Sort()
            second.Sort()

            For i As Integer = 0 To (first.Count - 1)
                If CStr(first(i)).ToLowerInvariant() <> CStr(second(i)).ToLowerInvariant() Then
                    Return False
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Returns the web application name mapped to the database, or the name unchanged when no
        ''' map exists or the name is not a key.
        ''' </summary>
        Private Function ProcessDBName(ByVal originalName As String) As String
            If Not Me.DBWebsTable Is Nothing AndAlso Me.DBWebsTable.Count > 0 AndAlso DBWebsTable.ContainsKey(originalName) Then
                Dim newName As String = Me.DBWebsTable(originalName).ToString()
                Return newName
            Else
                Return originalName
            End If
        End Function

        ''' <summary>
        ''' Returns the index of the first item whose Value equals itemValue, ignoring case. Items
        ''' with an empty Value are treated as merged entries whose Info Hashtable keys are
        ''' searched, so a merged entry is found by any member database name. It returns -1 when
        ''' nothing matches.
        ''' </summary>
        Private Function FindItemByValue(ByVal itemValue As String, ByVal cmbBox As ComboBoxToolTip) As Integer
            If IsNothing(cmbBox) OrElse IsNothing(itemValue) Then
                Return -1
            End If

            Dim e As IEnumerator
            e = cmbBox.Items.GetEnumerator
            Dim i As Integer = 0
            While e.MoveNext
                Dim uri As RichListItem
                uri = CType(e.Current, RichListItem)

                If StringUtils.InvariantUCase(uri.Value).Equals(StringUtils.InvariantUCase(itemValue)) Then
                    Return i
                ElseIf uri.Value = "" Then

                    Dim dataList As Hashtable = CType(uri.Info, Hashtable)
                    For Each tmpKey As String In dataList.Keys
                        If StringUtils.InvariantUCase(tmpKey).Equals(StringUtils.InvariantUCase(itemValue)) Then
                            Return i
                        End If
                    Next

                End If

                i = i + 1
            End While
            Return -1
        End Function
#End Region

#Region "Groups & Websites Fields functions"
        ''' <summary>
        ''' Loads the fields once when the cache is empty. The table qualifies only with both SiteId
        ''' and Title columns, compared case-insensitively.
        ''' </summary>
        Friend Function ValidateGroupsTable() As Boolean
            Dim siteFound As Boolean = False
            Dim titleFound As Boolean = False

            Dim ovp As OptionValuePair

            If Me._groupsFieldsArrayList.Count = 0 Then
                Me.UpdateGroupsFields()
            End If

            If Me._groupsFieldsArrayList.Count = 0 Then
                Return False
            End If

            For Each ovp In Me._groupsFieldsArrayList
                If ovp.display.ToLowerInvariant = "SiteId".ToLowerInvariant Then
                    siteFound = True
                ElseIf ovp.display.ToLowerInvariant = "Title".ToLowerInvariant Then
                    titleFound = True
                End If
            Next

            If siteFound AndAlso titleFound Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Loads the cached webs fields when empty, then requires SiteId, FullUrl and ParentWebId
        ''' columns, matched case-insensitively, the same columns ValidateContentDatabase checks.
        ''' </summary>
        Friend Function ValidateWebsTable() As Boolean
            Dim siteFound As Boolean = False
            Dim fullUrlFound As Boolean = False
            Dim parentWebIdFound As Boolean = False

            Dim ovp As OptionValuePair

            If Me._websFieldsArrayList.Count = 0 Then
                Me.UpdateWebsFields()
            End If

            If Me._websFieldsArrayList.Count = 0 Then
                Return False
            End If

            For Each ovp In Me._websFieldsArrayList
                If ovp.display.ToLowerInvariant = "SiteId".ToLowerInvariant Then
                    siteFound = True
                ElseIf ovp.display.ToLowerInvariant = "FullUrl".ToLowerInvariant Then
                    fullUrlFound = True
                ElseIf ovp.display.ToLowerInvariant = "ParentWebId".ToLowerInvariant Then
                    parentWebIdFound = True
                End If
            Next

            If siteFound AndAlso fullUrlFound AndAlso parentWebIdFound Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' When given a table name and a connection, it reads that one definition. Otherwise it
        ''' reads the selected GroupsTable on each of its connections and requires every definition
        ''' to have the same fields as the first. A mismatch clears the list and returns False. A
        ''' missing definition is skipped and still returns True, which leaves the list empty for
        ''' ValidateGroupsTable to reject.
        ''' </summary>
        Private Function UpdateGroupsFields(Optional ByVal tName As String = "", Optional ByVal con As DatabaseConnection = Nothing) As Boolean
            Me._groupsFieldsArrayList.Clear()
            Dim curConnections As List(Of DatabaseConnection)
            Dim curTableName As String
            If tName <> "" AndAlso Not con Is Nothing Then
                curTableName = tName
                Dim dzcon = con
                Dim tableDef As SchemaManagement.XmlTableDefinition = ApplicationFunctions.GetTableDefinition(curTableName, dzcon, False)


                If Not tableDef Is Nothing Then
                    Me._groupsFieldsArrayList = WizardUtils.GetFieldNamesAndTypes(tableDef)
                End If
            Else
                ' Needs GroupsTable to be non-Nothing, and its Info must be a List of connections,
                ' as the items from AddTables and FindTables are.
                curConnections = CType(Me.GroupsTable.Info, List(Of DatabaseConnection))
                curTableName = Me.GroupsTable.Value
                If (Not curConnections Is Nothing) AndAlso (curConnections.Count > 0) Then
                    For Each currentCon As DatabaseConnection In curConnections
                        Dim tableDef As SchemaManagement.XmlTableDefinition = ApplicationFunctions.GetTableDefinition(curTableName, currentCon, False)

                        If Not tableDef Is Nothing Then
                            If Me._groupsFieldsArrayList.Count = 0 Then
                                Me._groupsFieldsArrayList = WizardUtils.GetFieldNamesAndTypes(tableDef)
                            Else
                                Dim tmpGroupsFieldsArrayList As ArrayList = WizardUtils.GetFieldNamesAndTypes(tableDef)
                                If Me.CompareTwoArrayListsOVP(tmpGroupsFieldsArrayList, Me._groupsFieldsArrayList) = False Then
                                    Me._groupsFieldsArrayList.Clear()
                                    Return False
                                End If
                            End If
                        End If
                    Next
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Compares two field lists as sets. Both are cloned, sorted by display name, and then
        ''' display and value are compared pairwise, ignoring case. Lists of different lengths never
        ''' match.
        ''' </summary>
        Private Function CompareTwoArrayListsOVP(ByVal firstList As ArrayList, ByVal secondList As ArrayList) As Boolean
            Dim first As ArrayList = CType(firstList.Clone(), ArrayList)
            Dim second As ArrayList = CType(secondList.Clone(), ArrayList)

            If first Is Nothing OrElse second Is Nothing OrElse first.Count <> second.Count Then
                Return False
            End If

            ' Any consistent ordering works here because both lists are sorted the same way before
            ' the pairwise comparison.
            Dim ovpSorter As IComparer = New OVPComparer

            first.Sort(ovpSorter)
            second.Sort(ovpSorter)

            For i As Integer = 0 To (first.Count - 1)
                If CType(first(i), OptionValuePair).display.ToLowerInvariant <> CType(second(i), OptionValuePair).display.ToLowerInvariant _
                OrElse CType(first(i), OptionValuePair).value.ToLowerInvariant <> CType(second(i), OptionValuePair).value.ToLowerInvariant Then
                    Return False
                End If
            Next

            Return True

        End Function

        ''' <summary>
        ''' Webs-table twin of UpdateGroupsFields, with the same single-definition and
        ''' all-connections modes and the same clear-and-return-False result on mismatched fields.
        ''' </summary>
        Private Function UpdateWebsFields(Optional ByVal tName As String = "", Optional ByVal con As DatabaseConnection = Nothing) As Boolean
            Me._websFieldsArrayList.Clear()
            Dim curConnections As List(Of DatabaseConnection)
            Dim curTableName As String
            If tName <> "" AndAlso Not con Is Nothing Then
                curTableName = tName
                Dim dzcon = con
                Dim tableDef As SchemaManagement.XmlTableDefinition = ApplicationFunctions.GetTableDefinition(curTableName, dzcon, False)


                If Not tableDef Is Nothing Then
                    Me._websFieldsArrayList = WizardUtils.GetFieldNamesAndTypes(tableDef)
                End If
            Else
                curConnections = CType(Me.WebsTable.Info, List(Of DatabaseConnection))
                curTableName = Me.WebsTable.Value
                If (Not curConnections Is Nothing) AndAlso (curConnections.Count > 0) Then
                    For Each currentCon As DatabaseConnection In curConnections
                        Dim tableDef As SchemaManagement.XmlTableDefinition = ApplicationFunctions.GetTableDefinition(curTableName, currentCon, False)

                        If Not tableDef Is Nothing Then
                            If Me._websFieldsArrayList.Count = 0 Then
                                Me._websFieldsArrayList = WizardUtils.GetFieldNamesAndTypes(tableDef)
                            Else
                                Dim tmpWebsFieldsArrayList As ArrayList = WizardUtils.GetFieldNamesAndTypes(tableDef)
                                If Me.CompareTwoArrayListsOVP(tmpWebsFieldsArrayList, Me._websFieldsArrayList) = False Then
                                    Me._websFieldsArrayList.Clear()
                                    Return False
                                End If
                            End If
                        End If
                    Next
                End If
            End If
            Return True
        End Function

#End Region

#Region "Validator functions"
        ''' <summary>
        ''' Rejects a combo with no selection or whose selected Value is the table placeholder,
        ''' compared case-insensitively.
        ''' </summary>
        Friend Function IsSelectedTableValid(ByVal dd As GalvaVik.Designer.ComboBoxToolTip) As Boolean
            If IsNothing(dd.SelectedItem) Then
                Return False
            End If

            Dim tableName As String = CType(dd.SelectedItem, RichListItem).Value
            If StringUtils.InvariantUCase(tableName).Equals(StringUtils.InvariantUCase(SPTableDatabaseGroup.please_select_table)) Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' A connection with no name, or one named "&lt;New Connection&gt;" (the name
        ''' PopulateDatabasesUsingConnection gives listed databases), counts as new.
        ''' </summary>
        Private Function IsNewConnection(ByVal connection As DatabaseConnection) As Boolean
            If IsNothing(connection) OrElse IsNothing(connection.ConnectionName) Then
                Return True
            End If

            If StringUtils.InvariantUCase(connection.ConnectionName).Equals(StringUtils.InvariantUCase("<New Connection>")) Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Empties all three later lists and enables only the database combo. The table controls
        ''' stay hidden until FindTables calls GroupsWebsVisible.
        ''' </summary>
        Private Sub ServerSelectedState()
            Me.cmbDatabase.Items.Clear()
            Me.cmbWebsTable.Items.Clear()
            Me.cmbGroupsTable.Items.Clear()
            cmbDatabase.Enabled = True
            cmbGroupsTable.Enabled = False
            cmbWebsTable.Enabled = False
            cmbGroupsTable.Visible = False
            cmbWebsTable.Visible = False
            InfoTipWebsTable.Visible = False
            InfoTipGroupsTable.Visible = False
            lblWebsTable.Visible = False
            lblGroupsTable.Visible = False
        End Sub

        ''' <summary>
        ''' Same clearing as ServerSelectedState, but the database combo is disabled too, because no
        ''' server is chosen.
        ''' </summary>
        Private Sub NoServerSelectedState()
            Me.cmbDatabase.Items.Clear()
            Me.cmbWebsTable.Items.Clear()
            Me.cmbGroupsTable.Items.Clear()
            cmbDatabase.Enabled = False
            cmbGroupsTable.Enabled = False
            cmbWebsTable.Enabled = False
            cmbGroupsTable.Visible = False
            cmbWebsTable.Visible = False
            InfoTipWebsTable.Visible = False
            InfoTipGroupsTable.Visible = False
            lblWebsTable.Visible = False
            lblGroupsTable.Visible = False
        End Sub

        ''' <summary>
        ''' Also drops the cached table items, so WebsTable and GroupsTable return Nothing until a
        ''' database is chosen again.
        ''' </summary>
        Private Sub NoDatabaseSelectedState()
            Me.cmbWebsTable.Items.Clear()
            Me.cmbGroupsTable.Items.Clear()
            cmbGroupsTable.Enabled = False
            cmbWebsTable.Enabled = False
            cmbGroupsTable.Visible = False
            cmbWebsTable.Visible = False
            InfoTipWebsTable.Visible = False
            InfoTipGroupsTable.Visible = False
            lblWebsTable.Visible = False
            lblGroupsTable.Visible = False
            _groupsTable = Nothing
            _websTable = Nothing
        End Sub

        ''' <summary>
        ''' Clears both table combos and sets their enabled state only. Visibility is left to
        ''' GroupsWebsVisible.
        ''' </summary>
        Friend Sub DatabaseSelectedState(ByVal enable As Boolean)
            Me.cmbWebsTable.Items.Clear()
            Me.cmbGroupsTable.Items.Clear()
            cmbGroupsTable.Enabled = enable
            cmbWebsTable.Enabled = enable
        End Sub

        ''' <summary>
        ''' Always shows the table controls. The argument controls only whether the combos and
        ''' labels are enabled.
        ''' </summary>
        Friend Sub GroupsWebsVisible(ByVal makeVisible As Boolean)
            cmbGroupsTable.Enabled = makeVisible
            cmbWebsTable.Enabled = makeVisible
            cmbGroupsTable.Visible = True
            cmbWebsTable.Visible = True
            InfoTipWebsTable.Visible = True
            InfoTipGroupsTable.Visible = True
            lblWebsTable.Visible = True
            lblGroupsTable.Visible = True
            lblWebsTable.Enabled = makeVisible
            lblGroupsTable.Enabled = makeVisible
        End Sub

#End Region

#Region " SharePoint Connection Methods "

#Region " Update Methods "

        ''' <summary>
        ''' Updates Sharepoint connection list to the current configuration
        ''' </summary>
        ''' <remarks></remarks>
        Friend Function UpdateSPConnections() As Boolean
            ' Builds one SPConnection per chosen database (each member of a merged entry, or the
            ' single database) and passes each to UpdateConnection. It returns True only when
            ' every built connection equals one in the _originalSPConnection snapshot. For a
            ' single database the snapshot must hold exactly one matching entry.
            Dim result As Boolean = True
            Dim connectionStr As String
            Dim selectedDB As RichListItem = CType(Me.cmbDatabase.SelectedItem, RichListItem)
            ' Whether Entity Framework output is generated is passed to every connection-string
            ' build below.
            Dim generateEntityFx As Boolean = AppInfoSettings.Current.GetOptionBoolean(AppInfoSettings.Options.GenerateEntityFramework, Nothing, True)


            ' An empty Value marks a merged entry, whose Info is a Hashtable of member database
            ' connections.
            If selectedDB.Value = "" Then
                Dim databaseHash As Hashtable = CType(selectedDB.Info, Hashtable)
                For Each currentDatabase As DatabaseConnection In databaseHash.Values()
                    Dim currentSPConnection As SPConnection
                    Dim databaseConnection As DatabaseConnection
                    databaseConnection = currentDatabase
                    Select Case databaseConnection.TypeOfServer
                        Case DatabaseConnection.ServerType.MS_SQL_SERVER_CE, DatabaseConnection.ServerType.MS_ACCESS
                            connectionStr = databaseConnection.ToConnectionString(DatabaseConnection.ConnectionType.OLEDB, False, generateEntityFx)
                        Case DatabaseConnection.ServerType.MS_SQL_SERVER
                            connectionStr = databaseConnection.ToConnectionString(DatabaseConnection.ConnectionType.SQLCLIENT, False, generateEntityFx)
                        Case DatabaseConnection.ServerType.MySql
                            connectionStr = databaseConnection.ToConnectionString(DatabaseConnection.ConnectionType.MYSQLCLIENT, False, generateEntityFx)
                        Case DatabaseConnection.ServerType.ORACLE
                            connectionStr = databaseConnection.ToConnectionString(DatabaseConnection.ConnectionType.ORACLECLIENT, False, generateEntityFx)
                        Case DatabaseConnection.ServerType.unknown
                            connectionStr = databaseConnection.ToConnectionString(DatabaseConnection.ConnectionType.unknown, False, generateEntityFx)
                    End Select

                    currentSPConnection = New SPConnection
                    currentSPConnection.ConnStringName = ConnectionKeyName(databaseConnection)
                    currentSPConnection.ConnectionString = connectionStr
                    currentSPConnection.Providername = GetProviderName(databaseConnection)
                    currentSPConnection.Selected = True
                    currentSPConnection.GroupsTableName = Me.GroupsTable.Value
                    currentSPConnection.WebsTableName = Me.WebsTable.Value
                    ' For a mapped database this is the web application name, and for an unmapped
                    ' one it is the database name itself.
                    currentSPConnection.WebAppName = selectedDB.Text

                    If Me._originalSPConnection IsNot Nothing Then
                        Dim tmpBool As Boolean = False
                        For Each tmpOriSPConnection As SPConnection In Me._originalSPConnection
                            If tmpOriSPConnection.EqualsTo(currentSPConnection) Then
                                tmpBool = True
                                Exit For
                            End If
                        Next
                        ' One built connection without a match in the snapshot is enough to make
                        ' the result False, but the loop still updates the remaining connections.
                        If tmpBool = False Then
                            result = False
                        End If
                    Else
                        result = False
                    End If
                    spConnections.UpdateConnection(currentSPConnection)

                Next
            Else
                Dim currentSPConnection As SPConnection
                Dim databaseConnection As DatabaseConnection
                databaseConnection = CType(selectedDB.Info, DatabaseConnection)
                Select Case databaseConnection.TypeOfServer
                    Case DatabaseConnection.ServerType.MS_SQL_SERVER_CE, DatabaseConnection.ServerType.MS_ACCESS
                        connectionStr = databaseConnection.ToConnectionString(DatabaseConnection.ConnectionType.OLEDB, False, generateEntityFx)
                    Case DatabaseConnection.ServerType.MS_SQL_SERVER
                        connectionStr = databaseConnection.ToConnectionString(DatabaseConnection.ConnectionType.SQLCLIENT, False, generateEntityFx)
                    Case DatabaseConnection.ServerType.MySql
                        connectionStr = databaseConnection.ToConnectionString(DatabaseConnection.ConnectionType.MYSQLCLIENT, False, generateEntityFx)
                    Case DatabaseConnection.ServerType.ORACLE
                        connectionStr = databaseConnection.ToConnectionString(DatabaseConnection.ConnectionType.ORACLECLIENT, False, generateEntityFx)
                    Case DatabaseConnection.ServerType.unknown
                        connectionStr = databaseConnection.ToConnectionString(DatabaseConnection.ConnectionType.unknown, False, generateEntityFx)
                End Select

                currentSPConnection = New SPConnection
                currentSPConnection.ConnStringName = ConnectionKeyName(databaseConnection)
                currentSPConnection.ConnectionString = connectionStr
                currentSPConnection.Providername = GetProviderName(databaseConnection)
                currentSPConnection.Selected = True
                currentSPConnection.GroupsTableName = Me.GroupsTable.Value
                currentSPConnection.WebsTableName = Me.WebsTable.Value
                currentSPConnection.WebAppName = selectedDB.Text

                ' A snapshot holding more than one connection can never equal a single database
                ' choice, so it yields False.
                If Me._originalSPConnection IsNot Nothing AndAlso Me._originalSPConnection.Count = 1 Then
                    If Me._originalSPConnection(0).EqualsTo(currentSPConnection) Then
                        result = True
                    Else
                        result = False
                    End If
                Else
                    result = False
                End If

                spConnections.UpdateConnection(currentSPConnection)

            End If

            Return result
        End Function

        ''' <summary>
        ''' Save currently stored Sharepoint connections in external storage
        ''' </summary>
        ''' <remarks></remarks>
        Friend Sub SaveSPConnections()
            ' Does nothing when the list was never created, which happens when
            ' InitializeServerList has not run.
            If spConnections IsNot Nothing Then
                spConnections.Save()
            End If
        End Sub

        ''' <summary>
        ''' The stored key name comes from the server, the database name and the server type.
        ''' </summary>
        Private Function ConnectionKeyName(ByVal connection As DatabaseConnection) As String
            Return TableNamingManager.GetConnectionName(connection.DatabaseServer, connection.DatabaseName, connection.TypeOfServer)
        End Function
#End Region

        ''' <summary>
        ''' SQL Server and Azure share a provider, switching to EntityClient when the connection
        ''' uses Entity Framework. Any server type not listed falls back to OleDb.
        ''' </summary>
        Private Function GetProviderName(ByVal connection As DatabaseConnection) As String
            'Just copy the name of provider from ConnectionDialog
            Dim providerName As String = ""

            Select Case connection.TypeOfServer
                Case DatabaseConnection.ServerType.MS_ACCESS
                    providerName = "System.Data.OleDb"

                Case DatabaseConnection.ServerType.MS_SQL_SERVER, DatabaseConnection.ServerType.MS_SQL_AZURE
                    If connection.UsesEntityFramework Then
                        providerName = "System.Data.EntityClient"
                    Else
                        providerName = "System.Data.SqlClient"
                    End If

                Case DatabaseConnection.ServerType.MS_SQL_SERVER_CE
                    providerName = "System.Data.SqlServerCe"

                Case DatabaseConnection.ServerType.MySql
                    providerName = "MySql.Data.MySqlClient"

                Case DatabaseConnection.ServerType.ORACLE
                    providerName = "System.Data.OracleClient"

                Case Else
                    providerName = "System.Data.OleDb"
            End Select

            Return providerName
        End Function

#End Region

        ''' <summary>
        ''' Keeps the last server dialog so btnMore_Click can dispose it before opening a new one.
        ''' </summary>
        Friend Property AddSvrDlg() As AddServers
            Get
                Return _addSvrDlg
            End Get
            Set(ByVal Value As AddServers)
                _addSvrDlg = Value
            End Set
        End Property

        Private _addSvrDlg As AddServers

        ''' <summary>
        ''' Passes the Values of the listed servers, without the placeholder, to a new AddServers
        ''' dialog. On OK, each returned connection is appended. The last one appended is selected
        ''' and the server handler runs; if none were added, the placeholder is selected, which
        ''' disables the later stages.
        ''' </summary>
        Private Sub btnMore_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMore.Click

            Dim list As New List(Of String)
            For Each item As RichListItem In Me.cmbServers.Items
                If item.Text = please_select_server Then
                    ' don't include this special item.
                Else
                    list.Add(item.Value)
                End If
            Next item

            If Not AddSvrDlg Is Nothing Then
                AddSvrDlg.Dispose()
            End If
            AddSvrDlg = New AddServers(True, True, list)
            Dim result As DialogResult = AddSvrDlg.ShowDialog(Me)

            If result = DialogResult.OK Then
                Me.StartEdit()
                Dim ConnectionEnum As System.Collections.IEnumerator
                ConnectionEnum = AddSvrDlg.ServerList

                Dim itemIndex As Integer = (-1)
                ' The enumerator may be Nothing, in which case no server is added and itemIndex
                ' stays -1.
                While Not IsNothing(ConnectionEnum) AndAlso ConnectionEnum.MoveNext
                    Dim newConnection As DatabaseConnection

                    newConnection = CType(ConnectionEnum.Current, DatabaseConnection)
                    itemIndex = AddServer(newConnection)
                End While

                If itemIndex >= 0 Then
                    ChangeSelectedIndexForServer(itemIndex)
                Else
                    SelectServer(please_select_server, True)
                End If

                Me.EndEdit()
            End If
        End Sub

        ''' <summary>
        ''' Orders OptionValuePair items by display name, ordinal and case-sensitive, in descending
        ''' order because y is compared to x. CompareTwoArrayListsOVP needs only that both lists are
        ''' ordered the same way.
        ''' </summary>
        Private Class OVPComparer
            Implements IComparer

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
                Return String.CompareOrdinal(CType(y, OptionValuePair).display, CType(x, OptionValuePair).display)
            End Function
        End Class

    End Class

End Namespace
