' Keeps two caches for the designer's tables: the linked definitions, loaded lazily from the data
' access folder into a case-insensitive dictionary with a connection-name map beside it, and a
' TableSchemaManager for each table, keyed by server, database and table. Any read of the linked
' definitions goes through EnsureRefreshed, which reloads from disk only while IsNeedsRefresh is
' set. PerformChanges sets that flag after every run, so files written or deleted there are seen
' by the next read. The usual order is: create managers, scan them so each holds a migration
' action, then Process or PerformChanges, which writes or deletes the definition files and resets
' each action to None. Status and errors go to the ReportStatusProc callback; without one they are
' dropped.
Imports System.IO

Namespace Designer.SchemaManagement

    ''' <summary>
    ''' Keeps the application's tables: the definitions linked into it (the files of its data
    ''' access folder) and one TableSchemaManager for each table scanned against its database.
    ''' Tables are scanned, then linked, relinked or unlinked by PerformChanges.
    ''' </summary>
    Friend Class SchemaManager
        Implements IDisposable

        ''' <summary>
        ''' Passed to SetAppShortName on each definition PerformChanges writes, and used as the
        ''' caption of the warning box in EnsureTableIsLinked.
        ''' </summary>
        Private _ApplicationName As String
        ''' <summary>
        ''' Nothing until the first EnsureRefreshed. Keys are table names compared without regard to
        ''' case, so "Orders" and "ORDERS" are the same entry.
        ''' </summary>
        Private _Linked As Dictionary(Of String, XmlTableDefinition)
        ''' <summary>
        ''' Rebuilt together with _Linked. Unlike _Linked, a Hashtable with its default comparer
        ''' matches connection names with case taken into account.
        ''' </summary>
        Private _ConnectionMap As New Hashtable
        Private _ReportStatusProc As StatusMessage.ReportStatusCallBack
        Private _GenerateUI As Boolean = True
        ''' <summary>
        ''' Starts as True, so the first read of the linked definitions loads them from disk.
        ''' </summary>
        Private _IsNeedsRefresh As Boolean = True

        ''' <summary>
        ''' Takes the application name from ApplicationFunctions at construction; later changes
        ''' there are not picked up.
        ''' </summary>
        Friend Sub New()
            Me.New(ApplicationFunctions.GetApplicationName())
        End Sub

        Friend Sub New(ByVal applicationName As String)
            _ApplicationName = applicationName
        End Sub

#Region " Properties "

        Friend Property ApplicationName() As String
            Get
                Return _ApplicationName
            End Get
            Set(ByVal value As String)
                _ApplicationName = value
            End Set
        End Property

        Friend Property ReportStatusProc() As StatusMessage.ReportStatusCallBack
            Get
                Return _ReportStatusProc
            End Get
            Set(ByVal value As StatusMessage.ReportStatusCallBack)
                _ReportStatusProc = value
            End Set
        End Property

        ''' <summary>Whether pages are generated for tables linked by PerformChanges.</summary>
        Friend Property GenerateUI() As Boolean
            Get
                Return _GenerateUI
            End Get
            Set(ByVal value As Boolean)
                _GenerateUI = value
            End Set
        End Property

        ''' <summary>Set when the linked definitions on disk changed; the next read reloads them.</summary>
        Friend Property IsNeedsRefresh() As Boolean
            Get
                Return _IsNeedsRefresh
            End Get
            Set(ByVal value As Boolean)
                _IsNeedsRefresh = value
            End Set
        End Property

        ''' <summary>Connection name to DatabaseConnection, for the connections of linked tables.</summary>
        Friend ReadOnly Property ConnectionMap() As Hashtable
            Get
                ' Refreshing first keeps the map in step with the files behind _Linked.
                EnsureRefreshed()
                Return _ConnectionMap
            End Get
        End Property

#End Region

#Region " Status "

        Friend Sub ReportStatus(ByVal status As StatusMessage)
            ' With no callback set, the status is dropped without any error.
            If _ReportStatusProc IsNot Nothing Then _ReportStatusProc.Invoke(status)
        End Sub

#End Region

#Region " Linked definitions "

        ''' <summary>Reloads the linked definitions from the data access folder when they are stale.</summary>
        Friend Sub EnsureRefreshed()
            ' Returns early only when the flag is clear and a load has already happened.
            If Not _IsNeedsRefresh AndAlso _Linked IsNot Nothing Then Return
            ' The new dictionary replaces the old one. If the load below throws, the flag stays
            ' set, so the next call tries again.
            _Linked = New Dictionary(Of String, XmlTableDefinition)(StringComparer.InvariantCultureIgnoreCase)
            _ConnectionMap.Clear()
            ' A Nothing result is treated as an empty folder, which leaves no linked tables.
            Dim fromFiles As Dictionary(Of String, XmlTableDefinition) = ApplicationFunctions.GetTableDefinitionsFromFileSystem(False)
            If fromFiles IsNot Nothing Then
                For Each def As XmlTableDefinition In fromFiles.Values
                    ' When two files give the same table name, the first one enumerated is kept
                    ' and later ones are skipped.
                    If Not _Linked.ContainsKey(def.TableName) Then _Linked.Add(def.TableName, def)
                    ' Only definitions that have a connection add to the map, and the first
                    ' connection found for each name is the one kept.
                    If def.Connection IsNot Nothing AndAlso Not _ConnectionMap.ContainsKey(def.ConnectionName) Then
                        _ConnectionMap.Add(def.ConnectionName, def.Connection)
                    End If
                Next
            End If
            ' Cleared only after the whole load has succeeded.
            _IsNeedsRefresh = False
        End Sub

        ''' <summary>The linked definitions; with inUseOnly, only the tables marked in use.</summary>
        Friend Function GetCurrentlyLinkedTableDefinitions(ByVal inUseOnly As Boolean) As List(Of XmlTableDefinition)
            EnsureRefreshed()
            Dim defs As New List(Of XmlTableDefinition)
            For Each def As XmlTableDefinition In _Linked.Values
                ' With inUseOnly False, every linked definition is returned.
                If Not inUseOnly OrElse def.InUse Then defs.Add(def)
            Next
            Return defs
        End Function

        Friend Function GetCurrentlyLinkedTableDefinition(ByVal tableName As String) As XmlTableDefinition
            If tableName Is Nothing Then Return Nothing
            ' _Linked is keyed by plain table name, so a unique name is reduced to that name
            ' before the lookup.
            If TableNamingManager.IsTableUniqueName(tableName) Then tableName = TableNamingManager.GetTableNameFromTableUniqueName(tableName)
            EnsureRefreshed()
            Dim def As XmlTableDefinition = Nothing
            ' TryGetValue fills def only when the key exists; otherwise the result is Nothing.
            If _Linked.TryGetValue(tableName, def) Then Return def
            Return Nothing
        End Function

        ''' <summary>
        ''' Called as (tableName, connectionName, Nothing) or as (databaseServer, databaseName,
        ''' tableName): the linked table of that name on that connection or database.
        ''' </summary>
        Friend Function GetCurrentlyLinkedTableDefinition(ByVal first As String, ByVal second As String, ByVal third As String) As XmlTableDefinition
            ' A missing third argument selects the (tableName, connectionName) form.
            If third Is Nothing Then
                Dim def As XmlTableDefinition = GetCurrentlyLinkedTableDefinition(first)
                ' An empty or Nothing connection name accepts any connection. For example,
                ' ("Orders", "Sales", Nothing) returns a linked Orders on "sales", but returns
                ' Nothing when Orders is linked on "Main".
                If def Is Nothing OrElse second Is Nothing OrElse second = "" OrElse String.Equals(def.ConnectionName, second, StringComparison.InvariantCultureIgnoreCase) Then Return def
                Return Nothing
            End If
            Dim linked As XmlTableDefinition = GetCurrentlyLinkedTableDefinition(third)
            ' SameDatabase matches a definition that has no connection against any server and
            ' database.
            If linked IsNot Nothing AndAlso SameDatabase(linked.Connection, first, second) Then Return linked
            Return Nothing
        End Function

        ''' <summary>
        ''' Walks the linked list and keeps the definitions whose connection name equals the given
        ''' one, ignoring case. Definitions with no connection name match only when connectionName
        ''' is also Nothing.
        ''' </summary>
        Friend Function GetCurrentlyLinkedTableDefinitions(ByVal connectionName As String, ByVal inUseOnly As Boolean) As List(Of XmlTableDefinition)
            Dim defs As New List(Of XmlTableDefinition)
            For Each def As XmlTableDefinition In GetCurrentlyLinkedTableDefinitions(inUseOnly)
                If String.Equals(def.ConnectionName, connectionName, StringComparison.InvariantCultureIgnoreCase) Then defs.Add(def)
            Next
            Return defs
        End Function

        Friend Function GetCurrentlyLinkedColumnDefinition(ByVal tableName As String, ByVal columnName As String) As ColumnDefinition
            Dim def As XmlTableDefinition = GetCurrentlyLinkedTableDefinition(tableName)
            ' A table that is not linked gives Nothing rather than failing.
            If def Is Nothing Then Return Nothing
            Return def.GetColumnByAnyName(columnName)
        End Function

        ''' <summary>The explicit foreign keys of linked tables that point at the given table.</summary>
        Friend Function GetTableLinkedForeignKeyReferences(ByVal databaseServer As String, ByVal databaseName As String, ByVal tableName As String) As ForeignKey()
            ' Collects the keys in an ArrayList and returns a typed array. The result is empty,
            ' never Nothing, when no key matches.
            Dim refs As New ArrayList
            For Each def As XmlTableDefinition In GetCurrentlyLinkedTableDefinitions(False)
                ' Definitions with no connection pass this check, because SameDatabase returns
                ' True for them.
                If Not SameDatabase(def.Connection, databaseServer, databaseName) Then Continue For
                ' Only explicit keys are looked at. A key counts when its parent table name equals
                ' tableName, ignoring case.
                For Each fk As ForeignKey In def.GetForeignKeys(True, ForeignKey.ForeignKeyType.Explicit)
                    If String.Equals(fk.ParentTable, tableName, StringComparison.InvariantCultureIgnoreCase) Then refs.Add(fk)
                Next
            Next
            Return CType(refs.ToArray(GetType(ForeignKey)), ForeignKey())
        End Function

        Private Shared Function SameDatabase(ByVal connection As BaseClasses.Configuration.DatabaseConnection, ByVal databaseServer As String, ByVal databaseName As String) As Boolean
            ' A missing connection counts as a match, so callers never reach the member accesses
            ' below with Nothing.
            If connection Is Nothing Then Return True
            ' Both server and database must be equal, each compared without regard to case.
            Return String.Equals(connection.DatabaseServer, databaseServer, StringComparison.InvariantCultureIgnoreCase) AndAlso _
                   String.Equals(connection.DatabaseName, databaseName, StringComparison.InvariantCultureIgnoreCase)
        End Function

        ''' <summary>
        ''' Gives the linked tables of the old connection, and the tables scanned from its database (which
        ''' PerformChanges links), the connection's current name.
        ''' </summary>
        Friend Sub UpdateConnectionNames(ByVal connection As BaseClasses.Configuration.DatabaseConnection)
            ' Linked tables on the same server and database under a different connection name are
            ' given the new name and connection object.
            For Each def As XmlTableDefinition In GetCurrentlyLinkedTableDefinitions(False)
                If def.Connection IsNot Nothing AndAlso SameDatabase(connection, def.Connection.DatabaseServer, def.Connection.DatabaseName) _
                   AndAlso def.ConnectionName <> connection.ConnectionName Then
                    def.ConnectionName = connection.ConnectionName
                    def.Connection = connection
                    ' A definition without a file path is changed in memory only.
                    If def.FilePath <> "" Then def.SaveXML(def.FilePath)
                End If
            Next
            ' Scanned definitions are only changed in memory here. They reach disk when
            ' PerformChanges later links or relinks their table.
            For Each mgr As TableSchemaManager In _ManagerKeys.Values
                Dim scanned As XmlTableDefinition = mgr.TableDefinitionInDatabase
                If scanned IsNot Nothing AndAlso mgr.Connection IsNot Nothing AndAlso SameDatabase(connection, mgr.Connection.DatabaseServer, mgr.DatabaseName) Then
                    scanned.ConnectionName = connection.ConnectionName
                    scanned.Connection = connection
                End If
            Next
        End Sub

#End Region

#Region " Table schema managers "

        Friend Shared Function GetKey(ByVal databaseServer As String, ByVal databaseName As String, ByVal tableName As String) As String
            ' Upper-casing makes the key ignore case, and reducing unique names makes both name
            ' forms share one manager. For example, ("srv", "Shop", "Orders") gives
            ' "SRV<>SHOP<>ORDERS".
            Return (databaseServer & "<>" & databaseName & "<>" & TableNamingManager.GetTableNameFromTableUniqueName(tableName)).ToUpperInvariant()
        End Function

        ''' <summary>
        ''' Filled only by the four-argument GetTableSchemaManager. It is emptied by
        ''' ClearScannedTables and Dispose, and RefreshScannedTables removes single entries.
        ''' </summary>
        Private _ManagerKeys As New Dictionary(Of String, TableSchemaManager)

        ''' <summary>The manager of the table if one was made; Nothing otherwise.</summary>
        Friend Function GetCachedTableSchemaManager(ByVal databaseServer As String, ByVal databaseName As String, ByVal tableName As String) As TableSchemaManager
            Dim mgr As TableSchemaManager = Nothing
            ' Looks the manager up without ever creating one.
            If _ManagerKeys.TryGetValue(GetKey(databaseServer, databaseName, tableName), mgr) Then Return mgr
            Return Nothing
        End Function

        ''' <summary>The manager of the table, made (not yet scanned) when there is none.</summary>
        Friend Function GetTableSchemaManager(ByVal databaseServer As String, ByVal databaseName As String, ByVal tableName As String, ByVal connection As BaseClasses.Configuration.DatabaseConnection) As TableSchemaManager
            Dim mgr As TableSchemaManager = GetCachedTableSchemaManager(databaseServer, databaseName, tableName)
            If mgr Is Nothing Then
                ' The new manager is given the definition linked at this moment, which may trigger
                ' a reload through EnsureRefreshed. It is stored under the server and database
                ' passed in, not those of connection.
                mgr = New TableSchemaManager(TableNamingManager.GetTableNameFromTableUniqueName(tableName), connection, GetCurrentlyLinkedTableDefinition(tableName))
                _ManagerKeys.Add(GetKey(databaseServer, databaseName, tableName), mgr)
            End If
            Return mgr
        End Function

        ''' <summary>
        ''' The manager of a table named by its server and database; the connection is the one the
        ''' application has for that database. Nothing when it has none.
        ''' </summary>
        Friend Function GetTableSchemaManager(ByVal databaseServer As String, ByVal databaseName As String, ByVal tableName As String) As TableSchemaManager
            Dim mgr As TableSchemaManager = GetCachedTableSchemaManager(databaseServer, databaseName, tableName)
            If mgr IsNot Nothing Then Return mgr
            ' Finds the connection by server and database in a fresh DatabaseConnectionList. When
            ' there is none, no manager is created and the result is Nothing.
            Dim connection As BaseClasses.Configuration.DatabaseConnection = New DatabaseConnectionList().Item(databaseServer, databaseName)
            If connection Is Nothing Then Return Nothing
            Return GetTableSchemaManager(databaseServer, databaseName, tableName, connection)
        End Function

        Friend Function GetTableSchemaManager(ByVal tableName As String, ByVal connection As BaseClasses.Configuration.DatabaseConnection) As TableSchemaManager
            ' Builds the key from the connection's own server and database, so connection must not
            ' be Nothing.
            Return GetTableSchemaManager(connection.DatabaseServer, connection.DatabaseName, tableName, connection)
        End Function

        Friend Function GetTableSchemaManager(ByVal tableName As String, ByVal connectionName As String) As TableSchemaManager
            ' Looks the connection up by name; an unknown name gives Nothing.
            Dim connection As BaseClasses.Configuration.DatabaseConnection = New DatabaseConnectionList().Item(connectionName)
            If connection Is Nothing Then Return Nothing
            Return GetTableSchemaManager(tableName, connection)
        End Function

        Friend Function GetTableSchemaManagersCount() As Integer
            Return _ManagerKeys.Count
        End Function

        Friend Function GetTableSchemaManagerEnumerator() As IEnumerator
            Return _ManagerKeys.Values.GetEnumerator()
        End Function

        Friend Function GetTableSchemaManagersTableNames(ByVal action As TableSchemaManager.MigrationAction) As ArrayList
            Dim names As New ArrayList
            For Each mgr As TableSchemaManager In _ManagerKeys.Values
                ' Lists the table names of managers whose pending action equals the one given.
                If mgr.TableMigrationAction = action Then names.Add(mgr.TableName)
            Next
            Return names
        End Function

        ''' <summary>Number of scanned tables with an action still to perform.</summary>
        Friend Function GetTableSchemaManagersChangesCount() As Integer
            Dim count As Integer = 0
            For Each mgr As TableSchemaManager In _ManagerKeys.Values
                ' None is the only action not counted. For example, managers holding Link, None
                ' and UnLink give 2.
                If mgr.TableMigrationAction <> TableSchemaManager.MigrationAction.None Then count += 1
            Next
            Return count
        End Function

        Friend Sub ClearScannedTables()
            ' Drops the managers and their scans; the linked files on disk are left as they are.
            _ManagerKeys.Clear()
        End Sub

        Friend Sub AddTableToManage(ByVal table As TableToManage)
            ' Gets or creates the manager without scanning it.
            Dim mgr As TableSchemaManager = GetTableSchemaManager(table.TableName, table.Connection)
            ' Automatic keeps whatever action the manager already holds, such as one from an
            ' earlier scan. Any other action replaces it.
            If table.Action <> TableSchemaManager.MigrationAction.Automatic Then mgr.TableMigrationAction = table.Action
        End Sub

        ''' <summary>Scans each table against its database; the action found is set on each TableToManage.</summary>
        Friend Sub ScanTables(ByVal tablesToManage As ICollection)
            For Each table As TableToManage In tablesToManage
                Dim mgr As TableSchemaManager = GetTableSchemaManager(table.TableName, table.Connection)
                Try
                    ' ScanForChanges sets the manager's migration action and the schema read from
                    ' the database.
                    mgr.ScanForChanges()
                Catch ex As Exception
                    ' A failed scan marks the table NotSupported and reports the message. The loop
                    ' then goes on to the next table.
                    mgr.TableMigrationAction = TableSchemaManager.MigrationAction.NotSupported
                    ReportStatus(New StatusMessage(ex.Message, StatusMessage.MessageType.InternalError))
                End Try
                ' Only Automatic requests are given the scanned action; an explicit choice stays
                ' on the TableToManage, while the manager keeps its scanned action.
                If table.Action = TableSchemaManager.MigrationAction.Automatic Then
                    table.Action = mgr.TableMigrationAction
                End If
            Next
        End Sub

        ''' <summary>The table as the database has it now, read afresh.</summary>
        Friend Function GetTableDefinitionAccordingToSchema(ByVal connectionName As String, ByVal tableName As String) As XmlTableDefinition
            Dim mgr As TableSchemaManager = GetTableSchemaManager(tableName, connectionName)
            If mgr Is Nothing Then Return Nothing
            ' An earlier scan is reused when the manager already holds a schema; ScanForChanges
            ' runs only when it holds none.
            If mgr.TableDefintionAccordingToSchema Is Nothing Then mgr.ScanForChanges()
            Return mgr.TableDefintionAccordingToSchema
        End Function

        ''' <summary>The table as its database has it; without a connection, the one of that name is used.</summary>
        Friend Shared Function GetTableSchema(ByVal tableName As String, ByVal connectionName As String, ByVal connection As BaseClasses.Configuration.DatabaseConnection, ByVal skipExtendedSchemaScanning As Boolean) As XmlTableDefinition
            ' Shared and uncached. Without a connection object, the name-based lookup is used.
            If connection Is Nothing Then Return SchemaLookup.GetTableSchema(tableName, connectionName, skipExtendedSchemaScanning)
            Return SchemaLookup.GetTableSchema(tableName, connection, skipExtendedSchemaScanning)
        End Function

#End Region

#Region " Scanning the linked tables "

        ''' <summary>Scans every linked table against its database; returns the error messages.</summary>
        Friend Function ScanAllTables() As ArrayList
            Dim errors As New ArrayList
            For Each def As XmlTableDefinition In GetCurrentlyLinkedTableDefinitions(False)
                ' Definitions with no connection, and virtual tables, are skipped, since there is
                ' no database table to scan for them.
                If def.Connection Is Nothing OrElse def.Type = Definition.TABLETYPES.VIRTUAL Then Continue For
                Try
                    GetTableSchemaManager(def.TableName, def.Connection).ScanForChanges()
                Catch ex As Exception
                    ' A failure only records its message, so the rest of the tables are still
                    ' scanned.
                    errors.Add(ex.Message)
                End Try
            Next
            Return errors
        End Function

        ''' <summary>Scans every linked table and reports what could not be read.</summary>
        Friend Sub ScanForSchemaChanges()
            For Each message As String In ScanAllTables()
                ' Sends one InternalError status for each table that could not be scanned.
                ReportStatus(New StatusMessage(message, StatusMessage.MessageType.InternalError))
            Next
        End Sub

        ''' <summary>Forgets the earlier scans of these tables and scans them again.</summary>
        Friend Sub RefreshScannedTables(ByVal tablesToManage As ICollection)
            For Each table As TableToManage In tablesToManage
                ' Removing the cached manager makes ScanTables create a new one that starts from
                ' the current linked definition. Each table must have a connection here.
                _ManagerKeys.Remove(GetKey(table.Connection.DatabaseServer, table.Connection.DatabaseName, table.TableName))
            Next
            ScanTables(tablesToManage)
        End Sub

        ''' <summary>A warning for each scanned table the designer cannot use.</summary>
        Friend Function GetNotSupportWarning() As List(Of String)
            Dim warnings As New List(Of String)
            For Each mgr As TableSchemaManager In _ManagerKeys.Values
                ' Lists every manager marked NotSupported, including those marked after a failed
                ' scan in ScanTables.
                If mgr.TableMigrationAction = TableSchemaManager.MigrationAction.NotSupported Then
                    warnings.Add("Table " & mgr.TableName & " in database " & mgr.DatabaseName & " is not supported and was not linked.")
                End If
            Next
            Return warnings
        End Function

        ''' <summary>Carries out the actions the last scan found for every scanned table.</summary>
        Friend Function Process() As Boolean
            Dim tables As New ArrayList
            For Each mgr As TableSchemaManager In _ManagerKeys.Values
                If mgr.TableMigrationAction <> TableSchemaManager.MigrationAction.None Then
                    ' The request carries the manager's resolved action rather than Automatic,
                    ' with inUse False. PerformChanges still keeps the in-use mark of an already
                    ' linked table.
                    tables.Add(New TableToManage(mgr.TableName, mgr.Connection, mgr.TableMigrationAction, False))
                End If
            Next
            ' PerformChanges resets each processed manager to None, so calling Process again does
            ' nothing unless a new scan is made.
            Return PerformChanges(tables)
        End Function

        Friend Function Process(ByVal tablesToManage As ICollection) As Boolean
            Return PerformChanges(tablesToManage)
        End Function

        ''' <summary>Links the table when it is not linked yet; False when linking failed.</summary>
        Friend Function EnsureTableIsLinked(ByVal connection As BaseClasses.Configuration.DatabaseConnection, ByVal tableName As String, ByVal inUse As Boolean, ByVal owner As IWin32Window) As Boolean
            ' A table that is already linked returns True without touching the database; a unique
            ' name is accepted as well.
            If GetCurrentlyLinkedTableDefinition(tableName) IsNot Nothing Then Return True
            Dim tables As New ArrayList
            tables.Add(New TableToManage(tableName, connection, TableSchemaManager.MigrationAction.Link, inUse))
            ' Any failure details have already gone out through ReportStatus; the box only tells
            ' the user that linking failed.
            If PerformChanges(tables) Then Return True
            MessageBox.Show(owner, "The table " & tableName & " could not be added to the application.", ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Function

        ''' <summary>Advances the progress of the build dialog that follows the work.</summary>
        Friend Property IncrementCounter() As BuildStatusDialog.IncrementCounterDelegate
            Get
                Return _IncrementCounter
            End Get
            Set(ByVal value As BuildStatusDialog.IncrementCounterDelegate)
                _IncrementCounter = value
            End Set
        End Property
        Private _IncrementCounter As BuildStatusDialog.IncrementCounterDelegate

#End Region

#Region " Columns of linked tables "

        ''' <summary>A rich text editor can edit text columns only.</summary>
        Friend Function IsValidDataTypeForRTE(ByVal tableName As String, ByVal columnName As String) As Boolean
            Dim col As ColumnDefinition = GetCurrentlyLinkedColumnDefinition(tableName, columnName)
            ' The check compares the two designer type strings exactly, with case taken into
            ' account.
            Return col IsNot Nothing AndAlso (col.Type = "String" OrElse col.Type = "Very Large String")
        End Function

        Friend Function IsPrimaryKeyColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
            Dim col As ColumnDefinition = GetCurrentlyLinkedColumnDefinition(tableName, columnName)
            ' A virtual primary key set by the user counts as a primary key too.
            Return col IsNot Nothing AndAlso (col.PrimaryKey OrElse col.VirtualPrimayKey)
        End Function

        Friend Function GetColumnLengthSet(ByVal tableName As String, ByVal columnName As String) As String
            Dim col As ColumnDefinition = GetCurrentlyLinkedColumnDefinition(tableName, columnName)
            If col Is Nothing Then Return ""
            Return col.LengthSet
        End Function

        ''' <summary>The designer type of the column ("String", "Number", ...), "" when unknown.</summary>
        Friend Function GetColumnType(ByVal tableName As String, ByVal columnName As String) As String
            Dim col As ColumnDefinition = GetCurrentlyLinkedColumnDefinition(tableName, columnName)
            If col Is Nothing Then Return ""
            Return col.Type
        End Function

        ''' <summary>"Orders.Total" and "[Orders].[Total]" give "Orders"; a bare field gives "".</summary>
        Friend Shared Function ExtractTableAliasFromLeftOperand(ByVal leftOperand As String) As String
            ' Brackets are removed first. Since the last dot splits alias from field,
            ' "dbo.Orders.Total" gives "dbo.Orders".
            Dim plain As String = leftOperand.Replace("[", "").Replace("]", "")
            Dim i As Integer = plain.LastIndexOf("."c)
            If i < 0 Then Return ""
            Return plain.Substring(0, i)
        End Function

        ''' <summary>"Orders.Total" and "[Orders].[Total]" give "Total".</summary>
        Friend Shared Function ExtractFieldFromLeftOperand(ByVal leftOperand As String) As String
            Dim plain As String = leftOperand.Replace("[", "").Replace("]", "")
            ' With no dot, LastIndexOf gives -1 and the substring starts at 0, so "Total" gives
            ' "Total".
            Return plain.Substring(plain.LastIndexOf("."c) + 1)
        End Function

        ''' <summary>The field of a "[Alias].[Field]" operand value (see ImlUtils).</summary>
        Friend Shared Function ExtractFieldValueFromOperandValue(ByVal operandValue As String) As String
            Return CodeGenerator.ImlUtils.ExtractFieldValueFromOperandValue(operandValue)
        End Function

        ''' <summary>The alias of a "[Alias].[Field]" operand value (see ImlUtils).</summary>
        Friend Shared Function ExtractUniqueFieldValueAliasFromOperandValue(ByVal operandValue As String) As String
            Return CodeGenerator.ImlUtils.ExtractUniqueFieldValueAliasFromOperandValue(operandValue)
        End Function

#End Region

#Region " Foreign keys between linked tables "

        ''' <summary>The explicit foreign keys of linked tables in use that point at the table.</summary>
        Friend Function GetInUseTableLinkedForeignKeyReferences(ByVal databaseServer As String, ByVal databaseName As String, ByVal tableName As String) As ForeignKey()
            Dim refs As New ArrayList
            For Each fk As ForeignKey In GetTableLinkedForeignKeyReferences(databaseServer, databaseName, tableName)
                ' Keys whose child table object is missing are left out, as are keys whose child
                ' is not in use.
                If fk.ChildTable IsNot Nothing AndAlso fk.ChildTable.InUse Then refs.Add(fk)
            Next
            Return CType(refs.ToArray(GetType(ForeignKey)), ForeignKey())
        End Function

        ''' <summary>
        ''' The foreign keys of the junction tables in use that join the table to another table
        ''' (tables with explicit keys to the table and to at least one other). With
        ''' includeKeysToTable the junction tables' keys to the table itself are listed as well.
        ''' </summary>
        Friend Function GetInUseTableLinkedManyToManyKeyReferences(ByVal databaseServer As String, ByVal databaseName As String, ByVal tableName As String, ByVal includeKeysToTable As Boolean) As ArrayList
            Dim refs As New ArrayList
            ' Each in-use child that points at the table is a candidate junction; all of its
            ' explicit keys are then examined.
            For Each toTable As ForeignKey In GetInUseTableLinkedForeignKeyReferences(databaseServer, databaseName, tableName)
                For Each fk As ForeignKey In toTable.ChildTable.GetForeignKeys(True, ForeignKey.ForeignKeyType.Explicit)
                    Dim isToTable As Boolean = String.Equals(fk.ParentTable, tableName, StringComparison.InvariantCultureIgnoreCase)
                    ' Contains uses the key's Equals to skip keys already listed. For example, for
                    ' OrderProducts with keys to Orders and Products and table Orders, the result
                    ' is the key to Products, plus the key to Orders when includeKeysToTable is
                    ' set.
                    If (includeKeysToTable OrElse Not isToTable) AndAlso Not refs.Contains(fk) AndAlso IsJunction(toTable.ChildTable, tableName) Then refs.Add(fk)
                Next
            Next
            Return refs
        End Function

        Private Shared Function IsJunction(ByVal def As XmlTableDefinition, ByVal tableName As String) As Boolean
            For Each fk As ForeignKey In def.GetForeignKeys(True, ForeignKey.ForeignKeyType.Explicit)
                ' Returns True at the first key whose parent is not the given table.
                If Not String.Equals(fk.ParentTable, tableName, StringComparison.InvariantCultureIgnoreCase) Then Return True
            Next
            Return False
        End Function

        ''' <summary>Every foreign key in the database that points at the table, linked or not.</summary>
        Friend Function GetTableAllForeignKeyReferences(ByVal tableName As String, ByVal connection As BaseClasses.Configuration.DatabaseConnection) As ForeignKey()
            ' Reads the database through SchemaLookup, so tables that are not linked are included.
            Return SchemaLookup.GetChildTablesInfo(tableName, connection)
        End Function

        ''' <summary>
        ''' The child table of the key can take records added with its parent: it has a primary
        ''' key and the key's columns can be written.
        ''' </summary>
        Friend Function CanBeUsedInOneToManyWithoutProblems(ByVal fk As ForeignKey) As Boolean
            Dim child As XmlTableDefinition = fk.ChildTable
            ' When the key carries no child definition, the linked one is looked up by name.
            If child Is Nothing Then child = GetCurrentlyLinkedTableDefinition(fk.ChildTableName)
            If child Is Nothing OrElse Not child.HasPrimayKey() Then Return False
            ' Every key column must exist in the child and must not be read-only; one failing
            ' column is enough to reject the key.
            For Each fkc As ForeignKeyColumn In fk.Columns
                Dim col As ColumnDefinition = child.GetColumnByAnyName(fkc.InternalName)
                If col Is Nothing OrElse col.ReadOnlyColumn Then Return False
            Next
            Return True
        End Function

        ''' <summary>The other parent of a many-to-many join has a primary key and can be viewed.</summary>
        Friend Function CanBeUsedInManyToManyWithoutProblems(ByVal otherParent As XmlTableDefinition) As Boolean
            ' A Nothing parent gives False before any member is read.
            Return otherParent IsNot Nothing AndAlso otherParent.HasPrimayKey() AndAlso otherParent.CanViewRecords
        End Function

#End Region

#Region " Performing changes "

        ''' <summary>
        ''' Carries out the action of each table: Link and ReLink write the definition read from the
        ''' database into the data access folder (keeping the linked file's name and in-use mark),
        ''' UnLink deletes the file. Returns False when any table failed.
        ''' </summary>
        Friend Function PerformChanges(ByVal tablesToManage As ICollection) As Boolean
            ' A failure clears ok, but the loop carries on with the remaining tables.
            Dim ok As Boolean = True
            For Each table As TableToManage In tablesToManage
                Try
                    ' The exception is caught below, reported, and counted as a failure like any
                    ' other.
                    If table.Connection Is Nothing Then Throw New Exception("Table " & table.TableName & " has no database connection.")
                    Dim mgr As TableSchemaManager = GetTableSchemaManager(table.TableName, table.Connection)
                    Dim action As TableSchemaManager.MigrationAction = table.Action
                    ' Automatic becomes the action the last scan left on the manager.
                    If action = TableSchemaManager.MigrationAction.Automatic Then action = mgr.TableMigrationAction
                    Select Case action
                        Case TableSchemaManager.MigrationAction.Link, TableSchemaManager.MigrationAction.ReLink
                            ' A table that was never scanned is scanned here, so Link works
                            ' without calling ScanTables first.
                            If mgr.TableDefintionAccordingToSchema Is Nothing Then mgr.ScanForChanges()
                            Dim def As XmlTableDefinition = mgr.TableDefintionAccordingToSchema
                            If def Is Nothing Then Throw New Exception("Table " & table.TableName & " was not found in database " & mgr.DatabaseName & ".")
                            ' A relinked table is rewritten to its existing file; a new link gets
                            ' a file named after the table.
                            Dim path As String = DefinitionFilePath(table.TableName, mgr.CurrentlyLinkedTableDefintion)
                            ' The in-use mark is set when requested or when the old definition had
                            ' it, so relinking never clears it.
                            def.InUse = table.InUse OrElse (mgr.CurrentlyLinkedTableDefintion IsNot Nothing AndAlso mgr.CurrentlyLinkedTableDefintion.InUse)
                            def.Definition.SetAppShortName(ApplicationName)
                            ' User settings are carried over only when a definition was linked
                            ' before.
                            If mgr.CurrentlyLinkedTableDefintion IsNot Nothing Then KeepUserSettings(mgr.CurrentlyLinkedTableDefintion, def, mgr)
                            def.SaveXML(path)
                            ' Only a new link is registered with TableNamingManager, under the
                            ' name of its file.
                            If mgr.CurrentlyLinkedTableDefintion Is Nothing Then TableNamingManager.Add(def, IO.Path.GetFileName(path))
                            ' Later actions on this manager see the definition just written as the
                            ' linked one.
                            mgr.CurrentlyLinkedTableDefintion = def
                            ReportStatus(New StatusMessage(action.ToString() & " table " & table.TableName & ".", StatusMessage.MessageType.Success))
                        Case TableSchemaManager.MigrationAction.UnLink
                            Dim linked As XmlTableDefinition = mgr.CurrentlyLinkedTableDefintion
                            ' The file is deleted only if it exists. A table that is not linked
                            ' just has its manager cleared.
                            If linked IsNot Nothing AndAlso linked.FilePath <> "" AndAlso File.Exists(linked.FilePath) Then File.Delete(linked.FilePath)
                            mgr.CurrentlyLinkedTableDefintion = Nothing
                            ReportStatus(New StatusMessage("Unlinked table " & table.TableName & ".", StatusMessage.MessageType.Success))
                        ' Invalid and NotSupported write nothing; they only count as a failure and
                        ' are reported as a warning.
                        Case TableSchemaManager.MigrationAction.Invalid, TableSchemaManager.MigrationAction.NotSupported
                            ok = False
                            ReportStatus(New StatusMessage("Table " & table.TableName & " cannot be linked.", StatusMessage.MessageType.Warning))
                    End Select
                    ' The action is reset even for tables that cannot be linked. A thrown
                    ' exception skips this line, leaving the action in place for a retry.
                    mgr.TableMigrationAction = TableSchemaManager.MigrationAction.None
                Catch ex As Exception
                    ok = False
                    ReportStatus(New StatusMessage(ex.Message, StatusMessage.MessageType.InternalError))
                End Try
            Next
            ' Set whether or not the run succeeded, so the next read reloads the data access
            ' folder.
            _IsNeedsRefresh = True
            Return ok
        End Function

        ''' <summary>
        ''' A relinked table keeps what the user set on the linked one: its names, menu and folder,
        ''' concurrency, and for each column still there (or renamed) its label, format, width,
        ''' default, formulas and a virtual primary key.
        ''' </summary>
        Private Shared Sub KeepUserSettings(ByVal linked As XmlTableDefinition, ByVal fresh As XmlTableDefinition, ByVal mgr As TableSchemaManager)
            fresh.TableCodeName = linked.TableCodeName
            fresh.TableAliasName = linked.TableAliasName
            fresh.TableStoredProcPrefix = linked.TableStoredProcPrefix
            fresh.FolderName = linked.FolderName
            fresh.MenuName = linked.MenuName
            fresh.QSPath = linked.QSPath
            fresh.ConcurrencyMethod = linked.ConcurrencyMethod
            For Each col As ColumnDefinition In fresh.GetColumns()
                ' The manager gives the old name of a renamed column; Nothing means the column
                ' kept its name.
                Dim oldName As String = mgr.GetRenamedFrom(col.DisplayName)
                If oldName Is Nothing Then oldName = col.DisplayName
                Dim was As ColumnDefinition = linked.GetColumnByDisplayName(oldName)
                ' Columns new to the table keep the values read from the database.
                If was Is Nothing Then Continue For
                col.DefaultUiName = was.DefaultUiName
                col.ApplyLabelText = was.ApplyLabelText
                col.Format = was.Format
                col.VisibleWidth = was.VisibleWidth
                col.DefaultValue = was.DefaultValue
                col.ApplyDefaultValue = was.ApplyDefaultValue
                col.ExcludeFromPage = was.ExcludeFromPage
                col.ApplyInitializeReadingRecord = was.ApplyInitializeReadingRecord
                col.ApplyInitializeInsertingRecord = was.ApplyInitializeInsertingRecord
                col.ApplyInitializeUpdatingRecord = was.ApplyInitializeUpdatingRecord
                col.ApplyValidateInsertingRecord = was.ApplyValidateInsertingRecord
                col.ApplyValidateUpdatingRecord = was.ApplyValidateUpdatingRecord
                col.InitializeReadingRecordFormula = was.InitializeReadingRecordFormula
                col.InitializeInsertingRecordFormula = was.InitializeInsertingRecordFormula
                col.InitializeUpdatingRecordFormula = was.InitializeUpdatingRecordFormula
                col.ValidateInsertingRecordFormula = was.ValidateInsertingRecordFormula
                col.ValidateUpdatingRecordFormula = was.ValidateUpdatingRecordFormula
                ' A virtual key is copied only onto a column that is not already a real primary
                ' key, and it is marked as set by the user.
                If was.VirtualPrimayKey AndAlso Not col.PrimaryKey Then col.VirtualPrimayKey(XmlDefinition.DataSources.User) = True
            Next
        End Sub

        Private Shared Function DefinitionFilePath(ByVal tableName As String, ByVal linked As XmlTableDefinition) As String
            ' An existing file path is reused as it is.
            If linked IsNot Nothing AndAlso linked.FilePath <> "" Then Return linked.FilePath
            Dim fileName As String = tableName
            ' Characters not allowed in a file name become underscores; for example, "A:B" gives
            ' "A_B.xml".
            For Each c As Char In Path.GetInvalidFileNameChars()
                fileName = fileName.Replace(c, "_"c)
            Next
            Dim folder As String = CommonUtils.GetDataAccessPath("", "")
            ' The data access folder is created when it does not exist yet.
            If Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
            Return Path.Combine(folder, fileName & ".xml")
        End Function

#End Region

        Friend Sub Dispose() Implements IDisposable.Dispose
            ' Clears both caches and sets the refresh flag, so a later read reloads from disk
            ' instead of failing on a Nothing dictionary.
            ClearScannedTables()
            If _Linked IsNot Nothing Then _Linked.Clear()
            _ConnectionMap.Clear()
            _IsNeedsRefresh = True
        End Sub

    End Class

End Namespace
