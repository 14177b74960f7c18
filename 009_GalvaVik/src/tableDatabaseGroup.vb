Imports GalvaVik.DesignerUI.TableProperties
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Designer
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Configuration
Imports GalvaVik.Designer.SchemaManagement
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports System.Drawing
Imports GalvaVik.DesignerUI
Imports GalvaVik.Designer.ApplicationFunctions
Imports XmlTableDefinition = GalvaVik.Designer.SchemaManagement.XmlTableDefinition



Friend Class tableDatabaseGroup
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        _fieldsArrayList = New ArrayList
        InfoTipTable.AutomaticDelay = 500
        InfoTipTable.AutoPopDelay = 5000
        InfoTipTable.InitialDelay = 500
        InfoTipTable.InfoText = infoTipTableText
    End Sub

#End Region

    Friend Const please_select_server As String = "<Please select a server>"
    Friend Const please_select_database As String = "<Please select a database>"
    Friend Const please_select_table As String = "<Please select a table>"
    Friend Const infoTipTableText As String = "Select a table"

#Region "Server related variables"
    ' The following variables store the servers that were passed as arguement in the 
    ' method "InitializeServerList".
    Private _preselectedDBConns() As DatabaseConnection
    Private _preselectedServerMap As Hashtable
    Private _schemaManager As SchemaManager
#End Region

#Region "Values for the preSelectDB optimization"
    ' The following three variables are used when we're trying to initialize the SLTG
    ' control. While initializing the control, if we already know the database and table
    ' then don't put up the dialogs, but just initialize the control. Also check some 
    ' references to these variables to see how they are used.
    Private _preSelectGivenDB As Boolean = False
    Private _databaseToPreSelect As RichListItem
    Private _tableToPreSelect As String
#End Region

    ' List of valid tables for a relationship (the left table already in the list)
    ' Used in data relationship and binder wizard pages
    Private _validTablesForLeft As ArrayList

    ' Set to the name of the data source (table or query) which has
    ' already been selected and must be used in the lookup or the detail form
    ' This is set when we cannot delete a data source (only used when the LU, DP 
    ' datasource is a query or if a Master Detail datasource is an LU or DP)
    Private _dataSource As String
    ' Set to a list of fields in the data source (only used when the LU, DP 
    ' datasource is a query or if a Master Detail datasource is an LU or DP)
    Private _dataSourceFields As ArrayList

    Private ReadOnly Property PreSelectGivenDB() As Boolean
        Get
            Return _preSelectGivenDB
        End Get
    End Property

    Private ReadOnly Property DatabaseToPreSelect() As RichListItem
        Get
            Return _databaseToPreSelect
        End Get
    End Property

    Private ReadOnly Property TableToPreSelect() As String
        Get
            Return _tableToPreSelect
        End Get
    End Property

    Private ReadOnly Property ValidTablesForLeft() As ArrayList
        Get
            Return _validTablesForLeft
        End Get
    End Property

    Friend Property DataSource() As String
        Get
            Return _dataSource
        End Get
        Set(ByVal Value As String)
            _dataSource = Value
        End Set
    End Property

    Friend Property DataSourceFields() As ArrayList
        Get
            Return _dataSourceFields
        End Get
        Set(ByVal Value As ArrayList)
            _dataSourceFields = Value
        End Set
    End Property

#Region "Start/EndEdit()"

    Private _currentCursor As Cursor

    ''' <summary>
    ''' Every StartEdit must be followed by EndEdit, normally in a Finally block. SuspendLayout
    ''' calls nest, and layout stays suspended until each one has its ResumeLayout.
    ''' </summary>
    Private Sub StartEdit()
        ' Store the current cursor, otherwise the change to wait cursor seems to
        ' trigger repaint and the cursor reverts to the arrow, even though
        ' Cursor property is set
        _currentCursor = Me.Cursor

        Me.Cursor = Cursors.WaitCursor
        Me.SuspendLayout()
    End Sub

    Private Sub EndEdit()
        Me.Cursor = Cursors.Default
        Me.ResumeLayout()
    End Sub

#End Region


#Region "CurrentDatabase, CurrentServer, CurrentTable and other setters and getters"

    Private _currentDatabase As String = ""

    Friend ReadOnly Property CurrentDatabase() As String
        Get
            Return _currentDatabase
        End Get
    End Property

    Private _lastServer As String = ""

    Friend ReadOnly Property LastServer() As String
        Get
            Return _lastServer
        End Get
    End Property

    Private _currentServer As String = ""

    Friend ReadOnly Property CurrentServer() As String
        Get
            Return _currentServer
        End Get
    End Property

    Private _lastDatabase As String = ""

    Friend ReadOnly Property LastDatabase() As String
        Get
            Return _lastDatabase
        End Get
    End Property

    Private _currentTable As String = ""

    Friend ReadOnly Property CurrentTable() As String
        Get
            Return _currentTable
        End Get
    End Property

    Private _lastTable As String = ""

    Friend ReadOnly Property LastTable() As String
        Get
            Return _lastTable
        End Get
    End Property

    Friend Function SetLastServer(ByVal databaseServerDisplayName As String) As Boolean
        _lastServer = databaseServerDisplayName
    End Function

    Friend Function SetLastDatabase(ByVal databaseName As String) As Boolean
        _lastDatabase = databaseName
    End Function

    Friend Function SetCurrentDatabase(ByVal databaseName As String) As Boolean
        _currentDatabase = databaseName
    End Function

    Friend Function SetLastTable(ByVal tableName As String) As Boolean
        _lastTable = tableName
    End Function

    Friend Function SetCurrentTable(ByVal tableName As String) As Boolean
        _currentTable = tableName
    End Function

#End Region

#Region "Select a Server"

    Friend Function SelectServer(ByVal databaseServerDisplayName As String, Optional ByVal handleServerSelectionChanged As Boolean = False) As Integer
        Dim index As Integer

        ' FindStringExact matches the display text and ignores case. If neither the name nor the
        ' placeholder is in the list, index is -1 and the selection is cleared.
        index = Me.cmbServers.FindStringExact(databaseServerDisplayName)
        If index < 0 Then
            index = Me.cmbServers.FindStringExact(please_select_server)
        End If
        Me.cmbServers.SelectedIndex = index

        If handleServerSelectionChanged Then
            OnCmbServer_SelectedIndexChanged()
        End If

        Return index
    End Function

#End Region

#Region "Select a database"

    Friend Function SelectDatabase(ByVal databaseName As String, Optional ByVal handleDatabaseSelectionChanged As Boolean = False) As Integer
        Dim index As Integer

        index = Me.cmbDatabase.FindStringExact(databaseName)
        If index < 0 Then
            index = Me.cmbDatabase.FindStringExact(please_select_database)
        End If
        Me.cmbDatabase.SelectedIndex = index

        If handleDatabaseSelectionChanged Then
            Me.On_CmbDatabase_SelectedIndexChanged()
        End If

        Return index
    End Function

#End Region

#Region "Select a table"

    Friend Function SelectTable(ByVal tableName As String, Optional ByVal handleTableSelectionChanged As Boolean = False) As Integer
        Dim index As Integer

        ' Tables are matched by unique name, which never returns index 0. In lists built by
        ' PopulateTables, that position holds the placeholder.
        index = FindItemByTableUniqueName(tableName, cmbTable)
        If index < 0 Then
            index = Me.cmbTable.FindStringExact(please_select_table)
        End If
        Me.cmbTable.SelectedIndex = index

        If handleTableSelectionChanged Then
            Me.OnCmbTable_SelectedIndexChanged()
        End If

        Return index
    End Function

#End Region

#Region "Change Selected index"

    Friend Function ChangeSelectedIndexForDatabase(ByVal index As Integer) As Boolean
        If IsNothing(index) Then
            Return False
        End If
        ' The handler is run explicitly after the index change.
        Me.cmbDatabase.SelectedIndex = index
        Me.On_CmbDatabase_SelectedIndexChanged()
        Return True
    End Function

    Friend Function ChangeSelectedIndexForServer(ByVal index As Integer) As Boolean
        If IsNothing(index) Then
            Return False
        End If
        Me.cmbServers.SelectedIndex = index
        Me.OnCmbServer_SelectedIndexChanged()
        Return True
    End Function

    Private Function ChangeSelectedIndexForTable(ByVal index As Integer) As Boolean
        If IsNothing(index) Then
            Return False
        End If
        Me.cmbTable.SelectedIndex = index
        Me.OnCmbTable_SelectedIndexChanged()
        Return True
    End Function

#End Region

#Region "Enable or Disable Edition specific controls"

    Friend Function EnableOrDisableEditionSpecificControls() As Boolean

        ' Without the MultipleDB feature, More stays enabled only while the server list has no
        ' items at all.
        If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.MultipleDB) Then
            ' We don't care how many servers are linked when multidatabase support is on.
            btnMore.Enabled = True
        Else
            If cmbServers.Items.Count >= 1 Then
                btnMore.Enabled = False
            Else
                btnMore.Enabled = True
            End If
        End If

    End Function

    ' Disables the server related controls. Does not affect the database related controls.
    ' These settings can only be changed from outside this class becos the numbers chanage
    ' depending on the number of servers associated with the app, not on the number of databases.
    Friend Sub DisableServers()
        btnMore.Enabled = False
        cmbServers.Enabled = False
    End Sub

#End Region

#Region "Populate Databases"

    Private Function PopulateDatabasesUsingConnection(ByVal databaseList As ComboBoxToolTip, _
        ByVal Con As DatabaseConnection, _
        ByVal showAllDatabases As Boolean) As Boolean

        Try
            StartEdit()
            databaseList.BeginUpdate()

            ' Clear the list -- important because of Autocomplete feature
            databaseList.Items.Clear()

            ' Add the "Select Database" as the first item.
            Dim selectDBListItem As New RichListItem(please_select_database, _
                                                     please_select_database, _
                                                     Nothing)

            Dim selectDBIndex As Integer = databaseList.Items.Add(selectDBListItem)

            Dim dbList As DatabaseConnection() = AppWizardUtils.GetDatabaseList(Con, False)

            ' This counter keeps track of the databases in the list.
            Dim dbCount As Integer = 0

            ' Initialize the indices to select 
            Dim dbIndex2Select As Integer = -1

            Dim conList As New DatabaseConnectionList(SharedUtils.GetApplicationDirectory, _
                                                          DatabaseConnectionList.RetrievalType.ByDirectory)

            For Each dbConn As DatabaseConnection In dbList
                Dim dbName As String = dbConn.DatabaseName
                Dim dispDBName As String = dbConn.DatabaseName
                Dim server As String = dbConn.DatabaseServer

                Dim ExistingconnectionWithSameDB As DatabaseConnection = conList.Item(server, dbName)

                ' Databases with an existing connection count toward the automatic selection.
                ' Others appear only when showAllDatabases is set.
                If Not IsNothing(ExistingconnectionWithSameDB) Then
                    ' Add only databases for whom a database connection already exists.
                    dbIndex2Select = databaseList.Items.Add(New RichListItem(dbName, dispDBName, ExistingconnectionWithSameDB))
                    dbCount += 1
                Else
                    If showAllDatabases AndAlso Not conList Is Nothing Then
                        ' The "<New Connection>" name marks the connection as unsaved;
                        ' IsNewConnection checks for exactly this text.
                        dbConn.ConnectionName = "<New Connection>"
                        databaseList.Items.Add(New RichListItem(dbName, dispDBName, dbConn))
                    End If
                End If
            Next dbConn

            ' A preselected database that is not in the list gives -1, which leaves the combo with
            ' no selection. dbIndex2Select holds the last counted database and is used only when
            ' exactly one was counted.
            If Me.PreSelectGivenDB Then
                selectDBIndex = Me.FindItemByValue(Me.DatabaseToPreSelect.Value, databaseList)
            ElseIf dbCount = 1 Then
                selectDBIndex = dbIndex2Select
            ElseIf (databaseList.Items.Count = 2) Then
                ' We always show "Select database" in the list if there are two or more databases.
                ' If we have a situation where there are only two items in the list, it means that
                ' "Select Database" and another database item are present and we select the second item.
                selectDBIndex = 1
            End If

            databaseList.SelectedIndex = selectDBIndex

        Catch ex As System.Exception
            MessageBox.Show(ex.Message, "Unable to access database server", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            databaseList.EndUpdate()
            EndEdit()
        End Try

    End Function
    Private Function PopulateDatabasesUsingDBSelection(ByVal databaseList As ComboBoxToolTip, _
                                                   ByVal connection As DatabaseConnection) As Boolean

        Try
            StartEdit()
            databaseList.BeginUpdate()

            ' Clear the list -- important because of Autocomplete feature
            databaseList.Items.Clear()

            ' Add the "Select Database" as the first item.
            Dim selectDBListItem As New RichListItem(please_select_database, _
                                                     please_select_database, _
                                                     Nothing)

            Dim selectDBIndex As Integer = databaseList.Items.Add(selectDBListItem)
            Dim conn As DatabaseConnection

            ' This counter keeps track of the databases in the list.
            Dim dbCount As Integer = 0
            ' Initialize the indices to select 
            Dim dbIndex2Select As Integer = -1

            For Each conn In _preselectedDBConns
                ' Only stored connections on the selected server are offered, each as its own
                ' database item.
                If (BaseClasses.Utils.StringUtils.InvariantEquals(connection.DatabaseServerDisplayName, conn.DatabaseServerDisplayName, True)) Then
                    Dim dbName As String = conn.DatabaseName
                    Dim dispDBName As String = conn.DatabaseName
                    dbIndex2Select = databaseList.Items.Add(New RichListItem(dbName, dispDBName, conn))
                    dbCount += 1
                End If
            Next

            If Me.PreSelectGivenDB Then
                selectDBIndex = Me.FindItemByValue(Me.DatabaseToPreSelect.Value, databaseList)
            ElseIf dbCount = 1 Then
                selectDBIndex = dbIndex2Select
            ElseIf (databaseList.Items.Count = 2) Then
                selectDBIndex = 1
            End If

            databaseList.SelectedIndex = selectDBIndex

        Catch ex As System.Exception

        Finally
            databaseList.EndUpdate()
            EndEdit()
        End Try

    End Function

    Private Function GetDBConn(ByVal serverName As String, ByVal databaseName As String) As DatabaseConnection
        Dim conn As DatabaseConnection

        For Each conn In _preselectedDBConns
            If conn.DatabaseServer = serverName Then
                Return conn
            End If
        Next

        Return Nothing

    End Function


#End Region

#Region "Add Tables"

    ''' <summary>
    ''' indexOfFoundItem is reset to -1 first so it never keeps an earlier value when no item
    ''' matches. Matching ignores case.
    ''' </summary>
    Private Function IsRichListItemPresent(ByVal list As ComboBoxToolTip, ByVal displayText As String, ByRef indexOfFoundItem As Integer) As Boolean
        indexOfFoundItem = -1
        Dim counter As Integer = 0
        For Each item As RichListItem In list.Items
            If StringUtils.InvariantUCase(item.Text).Equals(StringUtils.InvariantUCase(displayText)) Then
                indexOfFoundItem = counter
                Return True
            End If
            counter += 1
        Next
        Return False
    End Function


    Private Sub AddTables(ByVal tableList As ComboBoxToolTip, _
                                ByVal con As DatabaseConnection, _
                                ByVal databaseName As String, _
                                ByVal addQuery As Boolean, _
                            ByRef selectIndex As Integer, _
                            Optional ByVal filterTableWithPrimaryKey As Boolean = False)

        Dim tableCount As Integer = 0
        ' Initialize the indices to select 
        Dim tableIndex2Select As Integer = -1
        Dim addLinkedTables As Boolean = True

        ' Inside a group whose grandparent is named dbTblFieldGrpLHS, linked and server tables are
        ' left out. The list then holds only alias, valid-table and data source items.
        If Not IsNothing(tableList.Parent) AndAlso _
                    Not IsNothing(tableList.Parent.Parent) AndAlso _
                    tableList.Parent.Parent.Name = "dbTblFieldGrpLHS" Then
            addLinkedTables = False
        End If

        If addLinkedTables Then

            ' Add the linked tables first
            Dim schemaMgr As SchemaManager = Common.SchemaMgr
            If Not _schemaManager Is Nothing Then
                schemaMgr = _schemaManager ' for Click & Create the schemaMgr is one which is passed in.
            End If

            ' Linked tables are listed only when InitializeServerList or
            ' InitializeWithGivenSvrAndDB stored a connection array.
            If Not _preselectedDBConns Is Nothing Then
                Dim linkedTableDefsList As List(Of XmlTableDefinition) = _
                                schemaMgr.GetCurrentlyLinkedTableDefinitions(False)

                For Each tdef As XmlTableDefinition In linkedTableDefsList
                    If tdef.Connection.DatabaseName = databaseName Then
                        If tdef.Connection.DatabaseServer = con.DatabaseServer Then
                            Dim index As Integer
                            index = tableList.Items.Add(New RichListItem(TableNamingManager.GetTableUniqueName(tdef), tdef.TableName, con))
                            ' tableCount only needs to tell none, one and several linked tables
                            ' apart, so it stops at 2. tableIndex2Select is used only when exactly
                            ' one was found.
                            If tableCount < 2 Then
                                tableCount += 1
                                tableIndex2Select = index
                            End If
                        End If
                    End If
                Next
            End If

            ' The server's own table list is read only when no linked table of this database and
            ' server was found.
            If tableCount = 0 Then

                Const includeDesignTimeTables As Boolean = True

                Dim tables() As TableItem = AppWizardUtils.GetTables(con, includeDesignTimeTables)

                For Each tbl As TableItem In tables
                    Dim name As String = TableNamingManager.GetTableUniqueName(con.ConnectionName, "", tbl.Name)
                    Dim disp As String = tbl.Name
                    If tbl.TableType <> TableItem.TableTypeEnum.Query OrElse addQuery Then
                        Dim index As Integer = tableList.Items.Add(New RichListItem(name, disp, con))
                        If tableCount < 2 Then
                            ' Only linked tables count toward the automatic selection. Unlinked
                            ' ones are listed but never chosen by default.
                            If ApplicationFunctions.IsTableLinked(tbl.Name, con) Then
                                tableCount += 1
                                tableIndex2Select = index
                            End If
                        End If


                    End If

                Next
            End If
        End If

        ' add alias tables from the conn passed to the routine
        If _AliasList IsNot Nothing Then
            ' Alias entries keep their own Text and Value but take con as Info.
            For Each aliasEntry As RichListItem In _AliasList
                ' only want to add a tablet once, so look for dups
                Dim existingIndex As Integer = Me.FindItemByTableUniqueName(aliasEntry.Text, tableList, -1)
                If existingIndex < 0 Then
                    ' Not found, so don't have one. Now create one and add
                    Dim newItem As New RichListItem(aliasEntry.Text, aliasEntry.Value, con)
                    tableList.Items.Add(newItem)
                End If
            Next
        End If

        ' If Valid Tables array exists, then add only tables in that array
        ' used in the wizard page for relationships and binder wizard aliases
        If Not IsNothing(_validTablesForLeft) Then
            For Each tablename As String In _validTablesForLeft
                Dim tableDef As XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(tablename, con)
                ' A page names a table by its own name; the item, as the linked tables', takes the unique name.
                Dim displayText As String = TableNamingManager.GetTableUniqueName(tablename)
                Dim TableUniqueName As String = tablename
                If IsNothing(tableDef) Then
                    Continue For
                Else
                    TableUniqueName = tableDef.TableName
                    ' -1 lets the duplicate check include index 0, since no placeholder has been
                    ' added yet.
                    If Me.FindItemByTableUniqueName(displayText, tableList, -1) < 0 Then
                        ' A valid table is added only under the connection whose name is encoded
                        ' in its unique name. Its text is that unique name, and its Value is the
                        ' definition's TableName.
                        If con.ConnectionName = TableNamingManager.GetConnectionNameFromTableUniqueName(displayText) Then
                            Dim item As New RichListItem(displayText, TableUniqueName, con)
                            tableList.Items.Add(item)
                        End If
                    End If
                End If
            Next
        End If

        ' Setting Sorted to True sorts the items added so far. Switching it back to False keeps
        ' later inserts where they are put, including the placeholder added by PopulateTables.
        Dim tableItem2Select As Object = Nothing
        If tableIndex2Select >= 0 Then tableItem2Select = tableList.Items(tableIndex2Select)
        tableList.Sorted = True

        ' The fixed data source is added whether or not it is a table of this database, so it can
        ' always be chosen.
        If Not IsNothing(_dataSource) Then
            Dim item As New RichListItem(_dataSource, _dataSource, con)
            tableList.Items.Insert(1, item)
        End If
        tableList.Sorted = False

        If Me.FindItemByTableUniqueName(_tableToPreSelect, tableList) >= 0 Then

            selectIndex = FindItemByTableUniqueName(_tableToPreSelect, tableList)
        ElseIf (tableCount = 1) Then
            ' Looked up after sorting; the placeholder inserted by PopulateTables moves it down by one.
            selectIndex = tableList.Items.IndexOf(tableItem2Select) + 1
        ElseIf (tableList.Items.Count = 2) Then
            selectIndex = 1
        End If

    End Sub

    Private Sub AddTablesFromPreselectServersMap(ByVal tableList As ComboBoxToolTip, _
                                ByVal con As DatabaseConnection, _
                                ByVal databaseName As String, _
                                ByVal addQuery As Boolean, _
                            ByRef selectIndex As Integer)

        ' Unlike AddTables, this always reads the server's tables, and alias entries are added
        ' without looking for duplicates.
        Dim tables() As TableItem = AppWizardUtils.GetTables(con, True)

        Dim tableCount As Integer = 0
        ' Initialize the indices to select 
        Dim tableIndex2Select As Integer = -1

        For Each tbl As TableItem In tables
            Dim name As String = tbl.Name
            Dim disp As String = tbl.Name
            If tbl.TableType <> TableItem.TableTypeEnum.Query OrElse addQuery Then
                Dim index As Integer = tableList.Items.Add(New RichListItem(name, disp, con))
                If tableCount < 2 Then
                    If ApplicationFunctions.IsTableLinked(tbl.Name, con) Then
                        tableCount += 1
                        tableIndex2Select = index
                    End If
                End If
            End If
        Next

        ' add alias tables from the conn passed to the routine
        If _AliasList IsNot Nothing Then
            For Each aliasEntry As RichListItem In _AliasList
                Dim newItem As New RichListItem(aliasEntry.Text, aliasEntry.Value, con)
                tableList.Items.Add(newItem)
            Next
        End If

        tableList.Sorted = False
        If tableCount = 1 Then
            selectIndex = tableIndex2Select
        ElseIf (tableList.Items.Count = 2) Then
            selectIndex = 1
        End If

    End Sub


    Private Sub PopulateTables(ByVal tableList As ComboBoxToolTip, _
                               ByVal selectedDatabaseItem As RichListItem, _
                               ByVal addQuery As Boolean, _
                               ByVal preSelectTable As Boolean)
        Try
            StartEdit()
            tableList.BeginUpdate()

            ' Clear the list -- important because of Autocomplete feature
            tableList.Items.Clear()

            ' Add the "Select Table" as the first item.
            Dim selectTableListItem As New RichListItem(please_select_table, _
                                                        please_select_table, _
                                                        Nothing)
            Dim selectIndex As Integer = 0

            Dim initialIndex As Integer = 0

            Dim con As DatabaseConnection = CType(selectedDatabaseItem.Info, DatabaseConnection)
            AddTables(tableList, con, selectedDatabaseItem.Value, addQuery, selectIndex)
            ' The placeholder goes in after AddTables has sorted the list, so it stays at index 0
            ' and every table item moves down by one. The preselected table is therefore looked up
            ' again after the insert.
            tableList.Items.Insert(initialIndex, selectTableListItem)

            If preSelectTable Then
                If Me.FindItemByTableUniqueName(_tableToPreSelect, tableList) >= 0 Then
                    selectIndex = FindItemByTableUniqueName(_tableToPreSelect, tableList)
                End If

                tableList.SelectedIndex = selectIndex
            Else
                tableList.SelectedIndex = initialIndex
            End If

        Catch ex As System.Exception
            MessageBox.Show(ex.Message, "Unable to access database tables", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            tableList.EndUpdate()
            EndEdit()
        End Try

    End Sub

#End Region

#Region "Find an item based on display text or value."

    ' I had to write functions to search for the item because the combobox searches 
    ' for items by the *display text* property. This improvement is specific to the 
    ' requirements of for SLTG.

    Public Function FindItemByValue(ByVal itemValue As String, ByVal cmbBox As ComboBoxToolTip) As Integer
        If IsNothing(cmbBox) OrElse IsNothing(itemValue) Then
            Return -1
        End If
        Dim counter As Integer = 0

        For Each item As RichListItem In cmbBox.Items

            ' This compares Value rather than display text, ignores case, and starts at index 0,
            ' so the placeholder can match its own text.
            If StringUtils.InvariantUCase(item.Value).Equals(StringUtils.InvariantUCase(itemValue)) Then
                Return counter
            End If
            counter += 1
        Next
        Return -1
    End Function

    ' This function gets called from this class.
    Private Function FindItemByTableUniqueName(ByVal itemText As String, ByVal cmbBox As ComboBoxToolTip, Optional ByVal startIndex As Integer = 0) As Integer
        If IsNothing(cmbBox) OrElse IsNothing(itemText) Then
            Return -1
        End If

        Dim counter As Integer = 0

        ' Only items whose index is strictly greater than startIndex match. The default of 0
        ' therefore never returns the placeholder row at index 0, and -1 is needed to include
        ' index 0. Text matches are tried over the whole list before ToString matches.
        For Each item As RichListItem In cmbBox.Items
            ' Table unique name.
            If item.Text.Equals(itemText) AndAlso counter > startIndex Then
                Return counter
            End If
            counter += 1
        Next

        counter = 0
        For Each item As RichListItem In cmbBox.Items
            ' This condition check is needed for views that already have a connection name associated with them.
            If item.ToString().Equals(itemText) AndAlso counter > startIndex Then
                Return counter
            End If
            counter += 1
        Next

        Return -1
    End Function

#End Region

#Region "On Change of database selected index"

    Private _addQuery As Boolean

    Private Property NeedToAddQuery() As Boolean
        Get
            Return Me._addQuery
        End Get
        Set(ByVal Value As Boolean)
            Me._addQuery = Value
        End Set
    End Property

    ' Handler for event when user chooses a different item in the database combobox.
    ' The preSelectTable parameter is just a hack for the Relationships page, where
    ' the tables popup needs to be set up silently.
    Friend Function On_CmbDatabase_SelectedIndexChanged(Optional ByVal preSelectTable As Boolean = True) As Boolean
        ' Placeholder rows carry Nothing as Info, which is how they are told apart from real
        ' databases. An empty Value is treated the same way.
        If IsNothing(cmbDatabase.SelectedItem) OrElse _
           IsNothing(CType(cmbDatabase.SelectedItem, RichListItem).Info) OrElse _
           CType(cmbDatabase.SelectedItem, RichListItem).Value = "" Then
            NoDatabaseSelectedState()
            Return False
        Else
            Dim database As RichListItem = CType(cmbDatabase.SelectedItem, RichListItem)
            DatabaseSelectedState()
            PopulateTables(Me.cmbTable, database, Me.NeedToAddQuery, preSelectTable)
            SetCurrentDatabase(database.Value)
            Return True
        End If
    End Function

#End Region

#Region "Get Fields"

    Private _fieldsArrayList As ArrayList
    ' AliasList stores a list of tables in the specified database - 
    ' for putting alias tables in the drop down.
    Private _AliasList As ArrayList
    Friend ReadOnly Property Fields() As ArrayList
        Get
            Return Me._fieldsArrayList
        End Get
    End Property

    Private Function UpdateFields() As Boolean
        _fieldsArrayList = New ArrayList
        Dim selectedTable As String = (CType(cmbTable.SelectedItem, RichListItem)).Value

        Dim selectedConn As DatabaseConnection = _
             CType(CType(cmbDatabase.SelectedItem, RichListItem).Info, DatabaseConnection)
        If Not IsNothing(_dataSource) AndAlso selectedTable = _dataSource Then
            If Not IsNothing(_dataSourceFields) Then _fieldsArrayList.AddRange(_dataSourceFields)
        ElseIf Me.IsSelectedTableLinked Then
            _fieldsArrayList = WizardUtils.GetFieldNamesAndTypes(selectedTable)
        Else
            Dim tdef As XmlTableDefinition = ApplicationFunctions.GetTableDefinition(selectedTable, selectedConn, False)
            ' When no definition is found for the exact name, the lookup is retried with the last
            ' character removed and then the last two. For example, "Orders12" tries "Orders1" and
            ' then "Orders". The length guards keep at least two characters in the shortened name.
            If IsNothing(tdef) AndAlso selectedTable.Length > 2 Then
                Dim newselTable As String = selectedTable.Substring(0, selectedTable.Length - 1)
                tdef = ApplicationFunctions.GetTableDefinition(newselTable, selectedConn, False)

                If IsNothing(tdef) AndAlso selectedTable.Length > 3 Then
                    newselTable = selectedTable.Substring(0, selectedTable.Length - 2)
                    tdef = ApplicationFunctions.GetTableDefinition(newselTable, selectedConn, False)
                End If
            End If
            _fieldsArrayList = WizardUtils.GetFieldNamesAndTypes(tdef)
        End If
    End Function

    ' This function returns the type of table chosen in the cmbTable dropdown.
    Friend Function GetTypeOfSelectedTable() As String

        Dim selectedTable As String = (CType(cmbTable.SelectedItem, RichListItem)).Value
        Dim selectedConn As DatabaseConnection = _
             CType(CType(cmbDatabase.SelectedItem, RichListItem).Info, DatabaseConnection)
        Dim tdef As XmlTableDefinition

        ' IsSelectedTableLinked reflects the last UpdateIsTableLinkedFlag call, so that call must
        ' have run for the current selection.
        If Me.IsSelectedTableLinked Then
            tdef = ApplicationFunctions.GetTableData(selectedTable, False)
        Else
            tdef = ApplicationFunctions.GetTableDefinitionForNonLinkedTable(selectedTable, selectedConn, False)
        End If

        If Not IsNothing(tdef) Then
            Return tdef.GetTableType
        End If

        Return ""
    End Function

    Friend Function GetColumnsForSelectedTable() As ColumnDefinition()
        Dim selectedTable As String = (CType(cmbTable.SelectedItem, RichListItem)).Value
        Dim selectedConn As DatabaseConnection = _
             CType(CType(cmbDatabase.SelectedItem, RichListItem).Info, DatabaseConnection)
        Dim tdef As XmlTableDefinition

        If Me.IsSelectedTableLinked Then
            tdef = ApplicationFunctions.GetTableData(selectedTable, False)
        Else
            tdef = ApplicationFunctions.GetTableDefinitionForNonLinkedTable(selectedTable, selectedConn, False)
        End If

        If Not IsNothing(tdef) Then
            Return tdef.GetColumns
        End If

        Return Nothing
    End Function

    Friend Function GetDefForTableInDropDown(ByVal tableName As String, ByVal tableAliasName As String) As XmlTableDefinition

        If StringUtils.InvariantUCase(tableName).Equals(StringUtils.InvariantUCase(please_select_table)) Then
            Return Nothing
        End If

        Dim previousindex As Integer = -1
        Dim tdef As XmlTableDefinition = Nothing
        ' previousindex starts at -1 so index 0 is searched too, and each match that is not the
        ' wanted alias becomes the new lower bound. With same-named items at 2 and 5, the searches
        ' return 2, then 5, then -1, and the loop exits with tdef Nothing.
        While previousindex <= Me.cmbTable.Items.Count
            ' Here we try to look for the table in the drop down. 
            ' Ideally, there should be just one table with that name (either a database table or a view definition)
            ' But it is possible that there are more than one tables with the same name. (This situation arises
            ' if the table is present in more than one database. If the selected table was present in more than one
            ' database, we use the drop down and select the DatabaseConnection from where we want to select the table)
            ' If there are more than one tables with the same name in the drop down, we loop through all of them
            ' until we find the one that we want, We store the index of the previously found item, so that when another item is found,
            ' we can check if it is not the same as one found before.
            Dim index As Integer = FindItemByTableUniqueName(tableName, cmbTable, previousindex)
            If index < 0 Then
                Exit While
            End If
            tdef = Nothing
            ' Check if there are two items with the same table name in the drop down and this is the item which represents a view with
            ' a connection name associated with it.
            If (CType(cmbTable.Items.Item(index), RichListItem).Text) = tableAliasName Then
                Dim con As DatabaseConnection = CType(cmbTable.Items.Item(index), RichListItem).Info
                ' An empty ConnectionName, or one under which the table is not linked yet, means
                ' the definition is read from the server instead of from the linked tables.
                If con.ConnectionName = "" OrElse _
                            Not TabUtils.IsTableAlreadyLinked(tableName, con.ConnectionName) Then
                    ' If the table is not already linked, get the definition of the not yet linked table.
                    tdef = ApplicationFunctions.GetTableDefinitionForNonLinkedTable(tableName, con, False)
                Else
                    ' If the table is already linked, the connection name will be the name of the datastore where the table exists.
                    ' Get the linked table.
                    tdef = ApplicationFunctions.GetTableData(tableName, False)
                End If
                Exit While
            Else
                ' If the item is not found, loop iteration will end.
                previousindex = index
            End If
        End While


        Return tdef
    End Function

    Friend Function GetDefForTableInDropDown(ByVal tableName As String) As XmlTableDefinition

        If StringUtils.InvariantUCase(tableName).Equals(StringUtils.InvariantUCase(please_select_table)) Then
            Return Nothing
        End If

        ' The default start index skips the placeholder at index 0, and the first match wins.
        Dim index As Integer = FindItemByTableUniqueName(tableName, cmbTable)
        Dim tdef As XmlTableDefinition = Nothing
        If index >= 0 Then
            Dim con As DatabaseConnection = CType(cmbTable.Items.Item(index), RichListItem).Info
            If con.ConnectionName = "" OrElse _
                      Not TabUtils.IsTableAlreadyLinked(tableName, con.ConnectionName) Then
                tdef = ApplicationFunctions.GetTableDefinitionForNonLinkedTable(tableName, con, False)
            Else
                tdef = ApplicationFunctions.GetTableData(tableName, False)
            End If
        End If
        Return tdef

    End Function

    ' This function is used for linking a new table to the connection to which is already associated with it.
    Friend Function GetDBConnectionForSpecifiedTableInDropDown(ByVal tableName As String) As DatabaseConnection
        ' The lookup is by Value, ignores case, and returns the first match's connection, or
        ' Nothing when no item matches.
        Dim index As Integer = FindItemByValue(tableName, cmbTable)
        If index >= 0 Then
            Dim con As DatabaseConnection = CType(cmbTable.Items.Item(index), RichListItem).Info
            Return con
        End If
        Return Nothing
    End Function

    Private _isSelectedTableLinked As Boolean
    Friend ReadOnly Property IsSelectedTableLinked() As Boolean
        Get
            Return _isSelectedTableLinked
        End Get
    End Property

    Friend Function IsSelectedTableValid() As Boolean
        If IsNothing(cmbTable.SelectedItem) Then
            Return False
        End If
        Dim selectedTable As String = (CType(cmbTable.SelectedItem, RichListItem)).Value
        ' The comparison ignores case, so any casing of the placeholder text counts as no table.
        If StringUtils.InvariantUCase(selectedTable).Equals(StringUtils.InvariantUCase(please_select_table)) Then
            Return False
        End If
        Return True
    End Function

    Friend Sub UpdateIsTableLinkedFlag()
        Dim item As RichListItem = CType(cmbTable.SelectedItem, RichListItem)
        Dim selectedTable As String = item.Value
        Dim selectedConn As DatabaseConnection = item.Info
        Dim tdef As XmlTableDefinition
        Try
            Dim schemaMgr As SchemaManager = Common.SchemaMgr
            If Not _schemaManager Is Nothing Then
                schemaMgr = _schemaManager ' for Click & Create the schemaMgr is one which is passed in.
            End If
            ' Any failure while looking up the linked definition counts as not linked.
            tdef = schemaMgr.GetCurrentlyLinkedTableDefinition(selectedConn.DatabaseServer, selectedConn.DatabaseName, selectedTable)
        Catch ex As Exception
            tdef = Nothing
        End Try
        If Not tdef Is Nothing Then
            _isSelectedTableLinked = True
        Else
            _isSelectedTableLinked = False
        End If
    End Sub

#End Region

#Region "On change of table selected index"

    Private Function IsNewConnection(ByVal connection As DatabaseConnection) As Boolean
        If IsNothing(connection) OrElse IsNothing(connection.ConnectionName) Then
            Return True
        End If

        ' This marker is the ConnectionName given to unsaved connections in
        ' PopulateDatabasesUsingConnection.
        If StringUtils.InvariantUCase(connection.ConnectionName).Equals(StringUtils.InvariantUCase("<New Connection>")) Then
            Return True
        End If
        Return False
    End Function

#End Region

#Region "OnSelectedIndexChange: Servers  &  Table"

    ' Handler for event when user chooses a different server in the list
    Friend Function OnCmbServer_SelectedIndexChanged() As Boolean
        ' A placeholder or empty selection clears and disables both the database and table lists.
        If IsNothing(cmbServers.SelectedItem) OrElse _
           IsNothing(CType(cmbServers.SelectedItem, RichListItem).Info) OrElse _
           CType(cmbServers.SelectedItem, RichListItem).Value = "" Then
            NoServerSelectedState()
            Return False
        Else
            Dim server As RichListItem = CType(cmbServers.SelectedItem, RichListItem)
            ServerSelectedState()
            Dim connection As DatabaseConnection = CType(server.Info, DatabaseConnection)

            Dim EnableMoreDbInDialog As Boolean = LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.MultipleDB)
            Dim newConnection As Boolean = IsNewConnection(connection)
            ' A connection not yet saved always shows every database on the server, whatever the
            ' license.
            If newConnection Then
                EnableMoreDbInDialog = True
            End If

            ' If there are databases offline, then disable this element
            If Not GalvaVik.DesignerUI.Main.MainForm.Instance Is Nothing AndAlso _
                    Not GalvaVik.DesignerUI.Main.MainForm.Instance.objTreeView Is Nothing AndAlso _
                    GalvaVik.DesignerUI.Main.MainForm.Instance.objTreeView.IsDatabaseOffline(connection) Then
                ' ServerSelectedState has already emptied both lists, so an offline server leaves
                ' an empty, enabled database list and no tables.
                Return False
            End If

            ' With no stored connection array, the databases are read from the server itself.
            ' Otherwise only stored connections with a matching server display name are listed.
            If _preselectedDBConns Is Nothing Then
                PopulateDatabasesUsingConnection(Me.cmbDatabase, connection, EnableMoreDbInDialog)
            Else
                PopulateDatabasesUsingDBSelection(Me.cmbDatabase, connection)
            End If
            Return True
        End If
    End Function

    Friend Function OnCmbTable_SelectedIndexChanged(Optional ByVal needFields As Boolean = True) As Boolean

        Try
            StartEdit()

            If Not IsNothing(Me.cmbTable.SelectedItem) AndAlso _
                        Not IsNothing(CType(Me.cmbTable.SelectedItem, RichListItem).Info) AndAlso _
                        CType(Me.cmbTable.SelectedItem, RichListItem).Value <> "" Then

                Dim table As RichListItem = CType(Me.cmbTable.SelectedItem, RichListItem)
                ' The linked flag must be refreshed before UpdateFields, which uses it to choose
                ' how fields are read.
                UpdateIsTableLinkedFlag()

                Dim tableInfoText As String = ""
                If needFields Then
                    UpdateFields()
                End If
                _currentTable = CType(cmbTable.SelectedItem, RichListItem).Value
                Return True
            Else
                If Not Me.cmbTable.SelectedItem Is Nothing Then
                    ' SelectTable is called without its handler flag, so this does not re-enter
                    ' this method.
                    SelectTable(please_select_table)
                    ' _currentTable becomes the placeholder's Value here, but "" when nothing is
                    ' selected.
                    _currentTable = CType(cmbTable.SelectedItem, RichListItem).Value
                    _isSelectedTableLinked = False
                    _fieldsArrayList.Clear()
                    Return False
                Else
                    SelectTable(please_select_table)
                    _currentTable = ""
                    _isSelectedTableLinked = False
                    _fieldsArrayList.Clear()
                    Return False
                End If

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Unable to access database table", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            EndEdit()
        End Try


    End Function

    Private Sub ServerSelectedState()
        cmbDatabase.Items.Clear()
        cmbTable.Items.Clear()

        cmbDatabase.Enabled = True
        cmbTable.Enabled = False
    End Sub

    Private Sub NoServerSelectedState()
        cmbDatabase.Items.Clear()
        cmbTable.Items.Clear()

        cmbDatabase.Enabled = False
        cmbTable.Enabled = False
    End Sub

    Private Sub NoDatabaseSelectedState()
        cmbTable.Items.Clear()
        cmbTable.Enabled = False
    End Sub

    Private Sub DatabaseSelectedState()
        cmbTable.Items.Clear()
        cmbTable.Enabled = True
    End Sub

#End Region

#Region " GenerateDALayer If Necessary "

    ' This method is no longer used by SLTG or other Wizards. But is used by past forms. 
    Friend Function LinkNewServer(Optional ByVal generateDALayer As Boolean = False) As Boolean

        ' This function will add a database connection
        ' and link the currently selected table

        If Not Me.IsSelectedTableLinked Then
            If IsNothing(cmbTable.SelectedItem) OrElse IsNothing(cmbDatabase.SelectedItem) Then
                ' No selection made, nothing to link, flag error
                Return False
            End If

            Dim i As RichListItem = CType(cmbTable.SelectedItem, RichListItem)
            Dim selectedTable As String = i.Value
            Dim connection As DatabaseConnection = CType(i.Info, DatabaseConnection)

            ' If the selected connection is new, create a DAB and link the selected
            ' table.
            Dim existingconn As DatabaseConnection
            Dim conList As New DatabaseConnectionList()
            ' Tables are linked only when no saved connection exists for this server and database.
            ' In that case every table of that database is linked, not only the selected one, and
            ' the first error stops the loop and is shown.
            existingconn = conList.Item(connection.DatabaseServer, connection.DatabaseName)
            If existingconn Is Nothing Then

                Dim tables() As TableItem = AppWizardUtils.GetTables(connection, True)

                For Each tbl As TableItem In tables
                    Dim errors As ArrayList = Nothing
                    ApplicationFunctions.LinkTableUsingConnection(tbl.Name, connection, generateDALayer, False, errors)
                    If Not IsNothing(errors) AndAlso errors.Count > 0 Then
                        MessageBox.Show(errors(0).ToString(), "Unable to link", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                    End If
                Next

            End If
        End If


        ' The result is also True when the selected table was already linked or a connection
        ' already existed.
        Return True
    End Function

#End Region


#Region "code for preselecting the database and table when initializing the SLT group control"

    ' This function initializes SLTG when we know the server that we want to 
    ' put in the list. This ensures that the server dialog is not shown when
    ' selecting tables in Relationships.
    Friend Function InitializeWithGivenSvrAndDB(ByVal server As RichListItem, _
        ByVal database As RichListItem, _
        ByVal needQuery As Boolean, _
        ByVal aliasList As ArrayList, _
        ByVal tableToPreSelect As String, _
        ByVal validTablesForLeft As ArrayList, _
        ByVal dataSource As String, _
        ByVal dataSourceFields As ArrayList) As Boolean

        Me.NeedToAddQuery = needQuery
        Me._AliasList = aliasList

        Try
            StartEdit()
            cmbServers.BeginUpdate()

            ' Clear the list -- important because of Autocomplete feature
            cmbServers.Items.Clear()

            ' Add the "Select Server" as the first item.
            Dim selectServerListItem As New RichListItem(please_select_server, _
                                                         please_select_server, _
                                                         Nothing)

            Dim selectServerIndex As Integer
            selectServerIndex = cmbServers.Items.Add(selectServerListItem)

            Dim selServerIndex As Integer = cmbServers.Items.Add(server)
            EnableOrDisableEditionSpecificControls()

            ' _preSelectGivenDB must be set before the SelectedIndex assignment below and cleared
            ' after it. While it is True, database population reads DatabaseToPreSelect.Value, so
            ' database must not be Nothing.
            Me._preSelectGivenDB = True
            Me._databaseToPreSelect = database
            Me._dataSource = dataSource
            Me._dataSourceFields = dataSourceFields

            Me._tableToPreSelect = tableToPreSelect
            Me._validTablesForLeft = validTablesForLeft

            ' All saved connections of the application go into _preselectedDBConns. Later server
            ' changes therefore take the PopulateDatabasesUsingDBSelection path, and AddTables
            ' lists linked tables.
            Dim conList As New DatabaseConnectionList(SharedUtils.GetApplicationDirectory, _
                                                          DatabaseConnectionList.RetrievalType.ByDirectory)
            ' Store the dbconns list on the server selection
            _preselectedDBConns = CType(conList.GetArrayList.ToArray(GetType(DatabaseConnection)), _
                                  DatabaseConnection())

            Me.cmbServers.SelectedIndex = selServerIndex

            ' These two fields hold their values only during the SelectedIndex assignment above,
            ' so the given database is preselected only by database population that runs inside
            ' that assignment. _tableToPreSelect is not reset here and keeps steering every later
            ' table list.
            Me._preSelectGivenDB = False
            Me._databaseToPreSelect = Nothing

        Catch ex As Exception
        Finally
            cmbServers.EndUpdate()
            EndEdit()
        End Try

    End Function

#End Region

#Region "Get Current Connection list"
    ' Get the list of strings for the servers in the drop down (except "Select a server..."
    ' This is needed to show the databases which we haven't linked to. This is needed in the tables
    ' page and SLTG (To show the disabled databases)
    ' If the flag is set, just the server name is added to the list. If the flag is not set (it is set to 
    ' True by default, actual connection objects are added to the list (for a *new* connection, the server
    ' name is the dbconn.ConnectionName.
    Friend Function GetCurrentConnectionList(ByVal getListOfNames As Boolean) As ArrayList
        Dim curList As ArrayList = New ArrayList
        For Each item As RichListItem In cmbServers.Items
            ' The placeholder is skipped by its text. Names give each item's Value, which is the
            ' DatabaseServer; otherwise its DatabaseConnection is added.
            If Not StringUtils.InvariantUCase(item.Text).Equals(StringUtils.InvariantUCase(please_select_server)) Then
                If getListOfNames Then
                    Dim server As String = item.Value
                    curList.Add(server)
                Else
                    Dim connection As DatabaseConnection = CType(item.Info, DatabaseConnection)
                    curList.Add(connection)
                End If
            End If
        Next

        Return curList
    End Function

    ' Add a server to the list - returns the index of the added server
    Private Function AddServer(ByVal newConnection As DatabaseConnection) As Integer

        StartEdit()

        Dim addedIndex As Integer = -1
        ' A Nothing connection adds no item and returns -1, but the More button state is still
        ' refreshed.
        If Not IsNothing(newConnection) Then
            Dim server As New RichListItem(newConnection.DatabaseServerDisplayName, _
                                           newConnection.DatabaseServer, _
                                           newConnection)
            addedIndex = cmbServers.Items.Add(server)
        End If
        EnableOrDisableEditionSpecificControls()
        EndEdit()

        Return addedIndex
    End Function

#End Region


#Region "Code to initialize the server list with databases"

    Friend Sub InitializeServerList(ByVal schemaManager As SchemaManager, _
        ByVal needToAddQuery As Boolean, _
        Optional ByVal dbconns() As DatabaseConnection = Nothing, _
        Optional ByVal serversMap As Hashtable = Nothing)

        Me.NeedToAddQuery = needToAddQuery
        _preSelectGivenDB = False

        Try
            StartEdit()
            cmbServers.BeginUpdate()

            ' Clear the list -- important because of Autocomplete feature
            cmbServers.Items.Clear()

            ' Add the "Select Server" as the first item.
            Dim selectServerListItem As New RichListItem(please_select_server, _
                                                         please_select_server, _
                                                         Nothing)

            Dim selectServerIndex As Integer
            selectServerIndex = cmbServers.Items.Add(selectServerListItem)
            _schemaManager = schemaManager
            ' Whether dbconns is Nothing decides later which database population path runs and
            ' whether linked tables are listed.
            _preselectedDBConns = dbconns
            _preselectedServerMap = serversMap


            Dim list As ArrayList

            If dbconns Is Nothing Then
                ' This else is called in the case of Click and Create. In this case, servers map is null and the dbconns
                ' list is null.
                Dim conList As New DatabaseConnectionList(SharedUtils.GetApplicationDirectory, _
                                                          DatabaseConnectionList.RetrievalType.ByDirectory)
                list = conList.GetArrayList
            Else
                ' ArrayList.Adapter wraps the array rather than copying it.
                list = ArrayList.Adapter(dbconns)
            End If

            Dim counter As Integer = 0
            For Each connection As DatabaseConnection In list
                Dim i As RichListItem = New RichListItem(connection.DatabaseServerDisplayName, connection.DatabaseServer, connection)
                ' Add the server only if it has not been added as yet. This could happen while 
                ' initializing DataRdr page, where there could be more than one database connections
                ' with the same server.
                If cmbServers.FindStringExact(connection.DatabaseServerDisplayName) < 0 Then
                    cmbServers.Items.Add(i)
                    counter += 1
                End If
            Next
            EnableOrDisableEditionSpecificControls()
            ' counter counts the distinct servers added. When there is exactly one, it is selected
            ' at index 1, right after the placeholder.
            If counter = 1 Then
                ' If there is only one connection to a server, disabled, then initialize
                ' the list allowing this sever to be chosen. 
                selectServerIndex = 1
            End If
            cmbServers.SelectedIndex = selectServerIndex

        Catch ex As Exception
        Finally
            cmbServers.EndUpdate()
            EndEdit()

        End Try

    End Sub

#End Region

#Region "More Button Click Handler"

    Friend Property AddSvrDlg() As AddServers

    ' hides the labels in DBTableGrp and moves the combo box positions accordingly
    Friend Sub HideLabelsInDBTblGrp(ByVal DBTableGrp As tableDatabaseGroup, _
                                    ByVal hideLabels As Boolean, ByVal hideMoreButton As Boolean, _
                                    ByVal hideInfoTips As Boolean)
        If hideLabels Then
            ' Each combo box takes its label's position, moving to the left edge on the same row.
            ' This acts on DBTableGrp, not on Me.
            Dim comboBoxPoint As Drawing.Point = DBTableGrp.lblServers.Location

            Dim cmbBoxDatabasePoint As Drawing.Point = DBTableGrp.lblDatabase.Location
            Dim cmbBoxTablePoint As Drawing.Point = DBTableGrp.lblTable.Location
            DBTableGrp.lblServers.Visible = False
            DBTableGrp.lblDatabase.Visible = False
            DBTableGrp.lblTable.Visible = False

            DBTableGrp.cmbServers.Location = comboBoxPoint
            DBTableGrp.cmbDatabase.Location = cmbBoxDatabasePoint
            DBTableGrp.cmbTable.Location = cmbBoxTablePoint
        End If

        If hideMoreButton Then
            DBTableGrp.btnMore.Visible = False
        End If

        If hideInfoTips Then
            DBTableGrp.InfoTipTable.Visible = False
        End If
    End Sub

    Private Sub btnMore_Click(sender As System.Object, e As System.EventArgs) Handles btnMore.Click
        ' The dialog is created once and reused on later clicks. Dispose only drops the reference.
        If IsNothing(AddSvrDlg) Then
            AddSvrDlg = New AddServers(True, False, Nothing)
        End If
        Dim result As System.Windows.Forms.DialogResult = _
            AddSvrDlg.ShowDialog(CType(Me, IWin32Window))
        If result = Windows.Forms.DialogResult.OK Then

            StartEdit()

            ' Always re-init list after adding server/db
            Me.cmbServers.Items.Clear()

            Dim dbconn As DatabaseConnection
            Dim slist As IEnumerator = AddSvrDlg.ServerList
            Dim selServerIndex As Integer = -1
            While Not IsNothing(slist) AndAlso slist.MoveNext
                dbconn = CType(slist.Current, DatabaseConnection)
                selServerIndex = Me.AddServer(dbconn)
            End While
            ' selServerIndex holds the index of the last server added, so the last connection
            ' returned by the dialog becomes selected.
            If selServerIndex >= 0 Then
                ChangeSelectedIndexForServer(selServerIndex)
            Else
                ' The list was cleared without a placeholder, so this finds nothing and sets index
                ' -1. The handler then puts the panel into the no-server state.
                SelectServer(please_select_server, True)
            End If
            EndEdit()
        End If
    End Sub
#End Region

End Class
