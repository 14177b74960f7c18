Imports System.IO

Namespace Designer.SchemaManagement

    ''' <summary>
    ''' Keeps the application's tables: the definitions linked into it (the files of its data
    ''' access folder) and one TableSchemaManager for each table scanned against its database.
    ''' Tables are scanned, then linked, relinked or unlinked by PerformChanges.
    ''' </summary>
    Friend Class SchemaManager
        Implements IDisposable

        Private _ApplicationName As String
        Private _Linked As Dictionary(Of String, XmlTableDefinition)
        Private _Managers As New TableSchemaManagerCache
        Private _ConnectionMap As New Hashtable
        Private _ReportStatusProc As StatusMessage.ReportStatusCallBack
        Private _GenerateUI As Boolean = True
        Private _IsNeedsRefresh As Boolean = True

        Friend Sub New()
            Me.New(ApplicationFunctions.GetApplicationName())
        End Sub

        Friend Sub New(ByVal applicationName As String)
            _ApplicationName = applicationName
        End Sub

#Region " Properties "

        Friend ReadOnly Property ApplicationName() As String
            Get
                Return _ApplicationName
            End Get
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
                EnsureRefreshed()
                Return _ConnectionMap
            End Get
        End Property

#End Region

#Region " Status "

        Friend Sub ReportStatus(ByVal status As StatusMessage)
            If _ReportStatusProc IsNot Nothing Then _ReportStatusProc.Invoke(status)
        End Sub

#End Region

#Region " Linked definitions "

        ''' <summary>Reloads the linked definitions from the data access folder when they are stale.</summary>
        Friend Sub EnsureRefreshed()
            If Not _IsNeedsRefresh AndAlso _Linked IsNot Nothing Then Return
            _Linked = New Dictionary(Of String, XmlTableDefinition)(StringComparer.InvariantCultureIgnoreCase)
            _ConnectionMap.Clear()
            Dim fromFiles As Dictionary(Of String, XmlTableDefinition) = ApplicationFunctions.GetTableDefinitionsFromFileSystem(False)
            If fromFiles IsNot Nothing Then
                For Each def As XmlTableDefinition In fromFiles.Values
                    If Not _Linked.ContainsKey(def.TableName) Then _Linked.Add(def.TableName, def)
                    If def.Connection IsNot Nothing AndAlso Not _ConnectionMap.ContainsKey(def.ConnectionName) Then
                        _ConnectionMap.Add(def.ConnectionName, def.Connection)
                    End If
                Next
            End If
            _IsNeedsRefresh = False
        End Sub

        ''' <summary>The linked definitions; with inUseOnly, only the tables marked in use.</summary>
        Friend Function GetCurrentlyLinkedTableDefinitions(ByVal inUseOnly As Boolean) As List(Of XmlTableDefinition)
            EnsureRefreshed()
            Dim defs As New List(Of XmlTableDefinition)
            For Each def As XmlTableDefinition In _Linked.Values
                If Not inUseOnly OrElse def.InUse Then defs.Add(def)
            Next
            Return defs
        End Function

        Friend Function GetCurrentlyLinkedTableDefinition(ByVal tableName As String) As XmlTableDefinition
            If tableName Is Nothing Then Return Nothing
            EnsureRefreshed()
            Dim def As XmlTableDefinition = Nothing
            If _Linked.TryGetValue(tableName, def) Then Return def
            Return Nothing
        End Function

        ''' <summary>
        ''' Called as (tableName, connectionName, Nothing) or as (databaseServer, databaseName,
        ''' tableName): the linked table of that name on that connection or database.
        ''' </summary>
        Friend Function GetCurrentlyLinkedTableDefinition(ByVal first As String, ByVal second As String, ByVal third As String) As XmlTableDefinition
            If third Is Nothing Then
                Dim def As XmlTableDefinition = GetCurrentlyLinkedTableDefinition(first)
                If def Is Nothing OrElse second Is Nothing OrElse second = "" OrElse String.Equals(def.ConnectionName, second, StringComparison.InvariantCultureIgnoreCase) Then Return def
                Return Nothing
            End If
            Dim linked As XmlTableDefinition = GetCurrentlyLinkedTableDefinition(third)
            If linked IsNot Nothing AndAlso SameDatabase(linked.Connection, first, second) Then Return linked
            Return Nothing
        End Function

        Friend Function GetCurrentlyLinkedTableDefinitions(ByVal connectionName As String, ByVal inUseOnly As Boolean) As List(Of XmlTableDefinition)
            Dim defs As New List(Of XmlTableDefinition)
            For Each def As XmlTableDefinition In GetCurrentlyLinkedTableDefinitions(inUseOnly)
                If String.Equals(def.ConnectionName, connectionName, StringComparison.InvariantCultureIgnoreCase) Then defs.Add(def)
            Next
            Return defs
        End Function

        Friend Function GetCurrentlyLinkedColumnDefinition(ByVal tableName As String, ByVal columnName As String) As ColumnDefinition
            Dim def As XmlTableDefinition = GetCurrentlyLinkedTableDefinition(tableName)
            If def Is Nothing Then Return Nothing
            Return def.GetColumnByAnyName(columnName)
        End Function

        ''' <summary>The explicit foreign keys of linked tables that point at the given table.</summary>
        Friend Function GetTableLinkedForeignKeyReferences(ByVal databaseServer As String, ByVal databaseName As String, ByVal tableName As String) As ForeignKey()
            Dim refs As New ArrayList
            For Each def As XmlTableDefinition In GetCurrentlyLinkedTableDefinitions(False)
                If Not SameDatabase(def.Connection, databaseServer, databaseName) Then Continue For
                For Each fk As ForeignKey In def.GetForeignKeys(True, ForeignKey.ForeignKeyType.Explicit)
                    If String.Equals(fk.ParentTable, tableName, StringComparison.InvariantCultureIgnoreCase) Then refs.Add(fk)
                Next
            Next
            Return CType(refs.ToArray(GetType(ForeignKey)), ForeignKey())
        End Function

        Private Shared Function SameDatabase(ByVal connection As BaseClasses.Configuration.DatabaseConnection, ByVal databaseServer As String, ByVal databaseName As String) As Boolean
            If connection Is Nothing Then Return True
            Return String.Equals(connection.DatabaseServer, databaseServer, StringComparison.InvariantCultureIgnoreCase) AndAlso _
                   String.Equals(connection.DatabaseName, databaseName, StringComparison.InvariantCultureIgnoreCase)
        End Function

        ''' <summary>Gives the linked tables of the old connection the connection's current name.</summary>
        Friend Sub UpdateConnectionNames(ByVal connection As BaseClasses.Configuration.DatabaseConnection)
            For Each def As XmlTableDefinition In GetCurrentlyLinkedTableDefinitions(False)
                If def.Connection IsNot Nothing AndAlso SameDatabase(connection, def.Connection.DatabaseServer, def.Connection.DatabaseName) _
                   AndAlso def.ConnectionName <> connection.ConnectionName Then
                    def.ConnectionName = connection.ConnectionName
                    def.Connection = connection
                    If def.FilePath <> "" Then def.SaveXML(def.FilePath)
                End If
            Next
        End Sub

#End Region

#Region " Table schema managers "

        Friend Shared Function GetKey(ByVal databaseServer As String, ByVal databaseName As String, ByVal tableName As String) As String
            Return (databaseServer & "<>" & databaseName & "<>" & tableName).ToUpperInvariant()
        End Function

        Private _ManagerKeys As New Dictionary(Of String, TableSchemaManager)

        ''' <summary>The manager of the table if one was made; Nothing otherwise.</summary>
        Friend Function GetCachedTableSchemaManager(ByVal databaseServer As String, ByVal databaseName As String, ByVal tableName As String) As TableSchemaManager
            Dim mgr As TableSchemaManager = Nothing
            If _ManagerKeys.TryGetValue(GetKey(databaseServer, databaseName, tableName), mgr) Then Return mgr
            Return Nothing
        End Function

        ''' <summary>The manager of the table, made (not yet scanned) when there is none.</summary>
        Friend Function GetTableSchemaManager(ByVal databaseServer As String, ByVal databaseName As String, ByVal tableName As String, ByVal connection As BaseClasses.Configuration.DatabaseConnection) As TableSchemaManager
            Dim mgr As TableSchemaManager = GetCachedTableSchemaManager(databaseServer, databaseName, tableName)
            If mgr Is Nothing Then
                mgr = New TableSchemaManager(tableName, connection, GetCurrentlyLinkedTableDefinition(tableName))
                _ManagerKeys.Add(GetKey(databaseServer, databaseName, tableName), mgr)
                _Managers.Add(mgr)
            End If
            Return mgr
        End Function

        Friend Function GetTableSchemaManager(ByVal tableName As String, ByVal connection As BaseClasses.Configuration.DatabaseConnection) As TableSchemaManager
            Return GetTableSchemaManager(connection.DatabaseServer, connection.DatabaseName, tableName, connection)
        End Function

        Friend Function GetTableSchemaManager(ByVal tableName As String, ByVal connectionName As String) As TableSchemaManager
            Dim connection As BaseClasses.Configuration.DatabaseConnection = New DatabaseConnectionList().Item(connectionName)
            If connection Is Nothing Then Return Nothing
            Return GetTableSchemaManager(tableName, connection)
        End Function

        Friend Function GetTableSchemaManagersCount() As Integer
            Return _ManagerKeys.Count
        End Function

        Friend Function GetTableSchemaManagerEnumerator() As IEnumerator
            Return _Managers.Values().GetEnumerator()
        End Function

        Friend Function GetTableSchemaManagersTableNames() As ArrayList
            Dim names As New ArrayList
            For Each mgr As TableSchemaManager In _ManagerKeys.Values
                names.Add(mgr.TableName)
            Next
            Return names
        End Function

        ''' <summary>Number of scanned tables with an action still to perform.</summary>
        Friend Function GetTableSchemaManagersChangesCount() As Integer
            Dim count As Integer = 0
            For Each mgr As TableSchemaManager In _ManagerKeys.Values
                If mgr.TableMigrationAction <> TableSchemaManager.MigrationAction.None Then count += 1
            Next
            Return count
        End Function

        Friend Sub ClearScannedTables()
            _ManagerKeys.Clear()
            _Managers.Clear()
        End Sub

        Friend Sub AddTableToManage(ByVal table As TableToManage)
            Dim mgr As TableSchemaManager = GetTableSchemaManager(table.TableName, table.Connection)
            If table.Action <> TableSchemaManager.MigrationAction.Automatic Then mgr.TableMigrationAction = table.Action
        End Sub

        ''' <summary>Scans each table against its database; the action found is set on each TableToManage.</summary>
        Friend Sub ScanTables(ByVal tablesToManage As ICollection)
            For Each table As TableToManage In tablesToManage
                Dim mgr As TableSchemaManager = GetTableSchemaManager(table.TableName, table.Connection)
                Try
                    mgr.ScanForChanges()
                Catch ex As Exception
                    mgr.TableMigrationAction = TableSchemaManager.MigrationAction.NotSupported
                    ReportStatus(New StatusMessage(ex.Message, StatusMessage.MessageType.InternalError))
                End Try
                If table.Action = TableSchemaManager.MigrationAction.Automatic Then
                    table.Action = mgr.TableMigrationAction
                End If
            Next
        End Sub

        ''' <summary>The table as the database has it now, read afresh.</summary>
        Friend Function GetTableDefinitionAccordingToSchema(ByVal connectionName As String, ByVal tableName As String) As XmlTableDefinition
            Dim mgr As TableSchemaManager = GetTableSchemaManager(tableName, connectionName)
            If mgr Is Nothing Then Return Nothing
            If mgr.TableDefintionAccordingToSchema Is Nothing Then mgr.ScanForChanges()
            Return mgr.TableDefintionAccordingToSchema
        End Function

        Friend Shared Function GetTableSchema(ByVal tableName As String, ByVal databaseName As String, ByVal connection As BaseClasses.Configuration.DatabaseConnection, ByVal skipExtendedSchemaScanning As Boolean) As XmlTableDefinition
            If databaseName IsNot Nothing AndAlso databaseName <> "" Then connection.DatabaseName = databaseName
            Return SchemaLookup.GetTableSchema(tableName, connection, skipExtendedSchemaScanning)
        End Function

#End Region

#Region " Performing changes "

        ''' <summary>
        ''' Carries out the action of each table: Link and ReLink write the definition read from the
        ''' database into the data access folder (keeping the linked file's name and in-use mark),
        ''' UnLink deletes the file. Returns False when any table failed.
        ''' </summary>
        Friend Function PerformChanges(ByVal tablesToManage As ICollection) As Boolean
            Dim ok As Boolean = True
            For Each table As TableToManage In tablesToManage
                Dim mgr As TableSchemaManager = GetTableSchemaManager(table.TableName, table.Connection)
                Dim action As TableSchemaManager.MigrationAction = table.Action
                If action = TableSchemaManager.MigrationAction.Automatic Then action = mgr.TableMigrationAction
                Try
                    Select Case action
                        Case TableSchemaManager.MigrationAction.Link, TableSchemaManager.MigrationAction.ReLink
                            If mgr.TableDefintionAccordingToSchema Is Nothing Then mgr.ScanForChanges()
                            Dim def As XmlTableDefinition = mgr.TableDefintionAccordingToSchema
                            If def Is Nothing Then Throw New Exception("Table " & table.TableName & " was not found in database " & mgr.DatabaseName & ".")
                            Dim path As String = DefinitionFilePath(table.TableName, mgr.CurrentlyLinkedTableDefintion)
                            def.InUse = table.InUse OrElse (mgr.CurrentlyLinkedTableDefintion IsNot Nothing AndAlso mgr.CurrentlyLinkedTableDefintion.InUse)
                            def.SaveXML(path)
                            mgr.CurrentlyLinkedTableDefintion = def
                            ReportStatus(New StatusMessage("Linked table " & table.TableName & ".", StatusMessage.MessageType.Success))
                        Case TableSchemaManager.MigrationAction.UnLink
                            Dim linked As XmlTableDefinition = mgr.CurrentlyLinkedTableDefintion
                            If linked IsNot Nothing AndAlso linked.FilePath <> "" AndAlso File.Exists(linked.FilePath) Then File.Delete(linked.FilePath)
                            mgr.CurrentlyLinkedTableDefintion = Nothing
                            ReportStatus(New StatusMessage("Unlinked table " & table.TableName & ".", StatusMessage.MessageType.Success))
                        Case TableSchemaManager.MigrationAction.Invalid, TableSchemaManager.MigrationAction.NotSupported
                            ok = False
                            ReportStatus(New StatusMessage("Table " & table.TableName & " cannot be linked.", StatusMessage.MessageType.Warning))
                    End Select
                    mgr.TableMigrationAction = TableSchemaManager.MigrationAction.None
                Catch ex As Exception
                    ok = False
                    ReportStatus(New StatusMessage(ex.Message, StatusMessage.MessageType.InternalError))
                End Try
            Next
            _IsNeedsRefresh = True
            Return ok
        End Function

        Private Shared Function DefinitionFilePath(ByVal tableName As String, ByVal linked As XmlTableDefinition) As String
            If linked IsNot Nothing AndAlso linked.FilePath <> "" Then Return linked.FilePath
            Dim fileName As String = tableName
            For Each c As Char In Path.GetInvalidFileNameChars()
                fileName = fileName.Replace(c, "_"c)
            Next
            Dim folder As String = CommonUtils.GetDataAccessPath("", "")
            If Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
            Return Path.Combine(folder, fileName & ".xml")
        End Function

#End Region

        Friend Sub Dispose() Implements IDisposable.Dispose
            ClearScannedTables()
            If _Linked IsNot Nothing Then _Linked.Clear()
            _ConnectionMap.Clear()
            _IsNeedsRefresh = True
        End Sub

    End Class

End Namespace
