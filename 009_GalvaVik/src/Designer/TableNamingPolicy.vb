' Keeps the designer's naming registry for database tables: each table's connection, schema, table
' and definition file, plus its generated code name, folder, menu name and quick-selector page
' path. Three Shared tables hold this: a connection registry mapping server and database to a
' connection name, _NamingDT for physical names and files, and _Naming2DT for generated names.
' Restart rebuilds them from the definition files, Add and RemoveTable change them, and generated
' names that are still empty are computed on first request. Table unique names read
' connectionName%schema.table, and most lookups first require the text before the % to be a
' registered connection.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.CommonUtils
Imports GalvaVik.Designer.SharedUtils
Imports GalvaVik.Designer.Cdf
Imports BaseClasses.Data
Imports BaseClasses.Configuration
Imports BaseClasses.Utils
Imports GalvaVik.Designer.SchemaManagement
Imports XmlTableDefinition = GalvaVik.Designer.SchemaManagement.XmlTableDefinition
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Runtime.CompilerServices

Namespace Designer
Partial Friend Class TableNamingPolicy
    Implements ITableNamingPolicy

    ''' <summary>
    ''' Column names for the Shared tables. The Select filters in this class spell several of them
    ''' as literals, such as TableUniqueName='...', so renaming a constant also needs those filter
    ''' strings changed.
    ''' </summary>
    Friend Const _SchemaColumn As String = "SchemaName"
    Friend Const _TableColumn As String = "TableName"
    Friend Const _FileNameColumn As String = "FileName"
    Friend Const _ConnectionNameColumn As String = "ConnectionName"
    Friend Const _TableCodeNameColumn As String = "TableCodeName"
    Friend Const _FolderNameColumn As String = "FolderName"
    Friend Const _QSPathColumn As String = "QSPath"
    Friend Const _QSLowerCaseFileNameColumn As String = "QSLowerCaseFileName"
    Friend Const _QSPathColumnWithParams As String = "QSPathColumnWithParams"
    Friend Const _MenuNameColumn As String = "MenuName"
    Friend Const _TableUniqueNameColumn As String = "TableUniqueName"
    ''' <summary>
    ''' Columns of the connection registry only; ConnectionNameDT and MultiDBInfoManager read them.
    ''' </summary>
    Private Const _ServerColumn As String = "ServerName"
    Private Const _DatabaseColumn As String = "DatabaseName"
    Private Const _ServerTypeColumn As String = "ServerType"
    Friend Const _TypeColumn As String = "Type"

    ''' <summary>
    ''' Shared by every instance. It must be filled before rows are added to _NamingDT, because Add
    ''' resolves each table's connection name through it.
    ''' </summary>
    Private Shared _ConnectionNamingDT As ConnectionNameDT = New ConnectionNameDT()
    ''' <summary>
    ''' One row per added table definition: schema, table, unique name, file name, connection name
    ''' and table type. Restart makes its string comparisons case-sensitive.
    ''' </summary>
    Private Shared _NamingDT As System.Data.DataTable = New System.Data.DataTable("Naming")
    ''' <summary>
    ''' One row per table unique name holding the generated names. It keeps the DataTable default of
    ''' case-insensitive comparison, so the uniqueness checks in InitializeNames treat Orders and
    ''' ORDERS as the same name.
    ''' </summary>
    Private Shared _Naming2DT As System.Data.DataTable = New System.Data.DataTable("Naming2")
    ''' <summary>
    ''' Per instance; caches whether display text needs schema, database and server, and is marked
    ''' stale whenever this instance's Add or RemoveTable runs.
    ''' </summary>
    Private _MultiDBInfoMgr As MultiDBInfoManager

    Sub New()
        _MultiDBInfoMgr = New MultiDBInfoManager()
    End Sub

    ''' <summary>
    ''' Rebuilds everything in a fixed order. Columns are defined only on the first call. Generated
    ''' names and connections are then cleared, connections are reloaded, and every definition found
    ''' on disk is re-added through Add. Connections must come first, since Add maps each
    ''' definition's server and database to a connection name.
    ''' </summary>
    Friend Sub Restart(ByRef errs() As String) Implements ITableNamingPolicy.Restart

        '***********************
        'TableCodeName
        'QSPath
        'MenuName
        'QSLowerCaseFileName
        'QSPathColumnWithParams
        'TableUniqueName
        'FolderName
        '----------------------
        ' This table remembers all table code names and query selector path to table.
        If _Naming2DT.Columns.Count = 0 Then
            _Naming2DT.Columns.Add(New System.Data.DataColumn(_FolderNameColumn, GetType(System.String)))
            _Naming2DT.Columns.Add(New System.Data.DataColumn(_MenuNameColumn, GetType(System.String)))
            _Naming2DT.Columns.Add(New System.Data.DataColumn(_QSPathColumn, GetType(System.String)))
            _Naming2DT.Columns.Add(New System.Data.DataColumn(_QSLowerCaseFileNameColumn, GetType(System.String)))
            _Naming2DT.Columns.Add(New System.Data.DataColumn(_QSPathColumnWithParams, GetType(System.String)))
            _Naming2DT.Columns.Add(New System.Data.DataColumn(_TableCodeNameColumn, GetType(System.String)))
            _Naming2DT.Columns.Add(New System.Data.DataColumn(_TableUniqueNameColumn, GetType(System.String)))
        End If

        ' Clear removes rows but keeps the columns, so the column check above stays false on later
        ' calls.
        _Naming2DT.Clear()
        ' clean up connection naming
        _ConnectionNamingDT.Clear()
        ' Start loads connections only while the application is open. Otherwise the registry stays
        ' empty here, and Add registers a generated name for each definition's server and database
        ' as it goes.
        _ConnectionNamingDT.Start()

        ' Here we get all TableDefintion. Since when app is closed, we pass in the flag app is closed,
        ' GetTableDefinitionsFromFileSystem will handle it correctly by reading in the files in the
        ' apptabledata folder and ignore all xx.dd.xx.Prod files and xx.tbf.xx files.
        Dim tableDefs As Dictionary(Of String, XmlTableDefinition) = ApplicationFunctions.GetTableDefinitionsFromFileSystem(True)

        '***********************
        'TypeColumn
        'TableUniqueName
        'TableColumn
        'FileName
        'SchemaColumn
        'ConnectionNameColumn
        '----------------------
        ' This table remembers all table names in all connections
        If _NamingDT.Columns.Count = 0 Then
            _NamingDT.Columns.Add(New System.Data.DataColumn(_SchemaColumn, GetType(System.String)))
            _NamingDT.Columns.Add(New System.Data.DataColumn(_TableColumn, GetType(System.String)))
            _NamingDT.Columns.Add(New System.Data.DataColumn(_FileNameColumn, GetType(System.String)))
            _NamingDT.Columns.Add(New System.Data.DataColumn(_TableUniqueNameColumn, GetType(System.String)))
            _NamingDT.Columns.Add(New System.Data.DataColumn(_ConnectionNameColumn, GetType(System.String)))
            _NamingDT.Columns.Add(New System.Data.DataColumn(_TypeColumn, GetType(Definition.TABLETYPES)))
            ' Filters on _NamingDT, such as the file name, schema and table lookups, match case
            ' exactly from here on.
            _NamingDT.CaseSensitive = True
        End If

        _NamingDT.Clear()

        If Not tableDefs Is Nothing Then
            Dim e As Dictionary(Of String, XmlTableDefinition).Enumerator = tableDefs.GetEnumerator()
            While e.MoveNext()
                ' Each key is the definition's file name, which Add reduces to the bare name when
                ' it holds a path.
                Add(e.Current.Value, e.Current.Key)
            End While
        End If
    End Sub

    ''' <summary>
    ''' Registers one definition in both tables. The _NamingDT row is always appended, so adding the
    ''' same definition twice leaves two rows there. The _Naming2DT row keyed by the table unique
    ''' name is reused and overwritten with the definition's folder, menu, quick-selector path and
    ''' code name.
    ''' </summary>
    Friend Sub Add(ByVal tdf As XmlTableDefinition, ByVal filename As String)
        If tdf Is Nothing Then
            Return
        End If
        ' A value such as folder\Orders.xml is reduced to Orders.xml, the form that GetTbfFileName
        ' and GetTableUniqueNameFromFileName look up.
        If filename.Contains("\") Then
            Dim fileInfo As System.IO.FileInfo = New FileInfo(filename)
            filename = fileInfo.Name
        End If
        Dim database As String
        Dim dr As System.Data.DataRow = _NamingDT.NewRow()
        Dim drs As System.Data.DataRow()

        ' A missing server or database becomes an empty string. The connection lookup then has no
        ' server and database key, so it takes the naming branch of GetConnectionName, which
        ' throws for an UNKNOWN server type.
        Dim server As String = If(tdf.Connection.DatabaseServer Is Nothing, "", tdf.Connection.DatabaseServer)
        database = If(tdf.Connection.DatabaseName Is Nothing, "", tdf.Connection.DatabaseName)

        dr(TableNamingPolicy._SchemaColumn) = If(tdf.Owner Is Nothing, "", tdf.Owner)
        ' tdf.TableName is stored as the unique name, and only its bare table part goes into the
        ' table column. A name without a registered connection prefix is stored unchanged in both
        ' columns.
        dr(TableNamingPolicy._TableColumn) = Me.GetTableNameFromTableUniqueName(tdf.TableName)
        dr(TableNamingPolicy._TableUniqueNameColumn) = tdf.TableName
        dr(TableNamingPolicy._FileNameColumn) = filename
        ' May register a new connection name as a side effect when this server and database pair
        ' is not mapped yet.
        dr(TableNamingPolicy._ConnectionNameColumn) = TableNamingPolicy._ConnectionNamingDT.GetConnectionName(server, database, tdf.Connection.TypeOfServer)
        dr(TableNamingPolicy._TypeColumn) = tdf.Type

        _NamingDT.Rows.Add(dr)

        ' The names below are asked for by the table's unique name.
        Dim tableUniqueName As String = TableNamingManager.GetTableUniqueName(tdf)
        ' Looks up the existing generated-name row, so a re-added definition updates that row
        ' instead of creating a second one.
        drs = TableNamingPolicy._Naming2DT.Select("TableUniqueName='" & SharedUtils.CorrectSQL(tableUniqueName) & "'")
        If (drs.Length = 0) Then
            dr = TableNamingPolicy._Naming2DT.NewRow()
            TableNamingPolicy._Naming2DT.Rows.Add(dr)
        Else
            dr = drs(0)
        End If

        Dim folderName As String = tdf.FolderName
        Dim menuName As String = tdf.MenuName
        Dim qsPath As String = tdf.QSPath
        dr(_FolderNameColumn) = folderName
        dr(_MenuNameColumn) = menuName
        dr(_QSPathColumn) = qsPath
        ' When qsPath is empty, the lower-cased file name keeps any value that a reused row
        ' already had.
        If Not String.IsNullOrEmpty(qsPath) Then
            ' Keeps only the page file name, lower-cased and without its last five characters:
            ' ../Orders/Orders-QuickSelector.aspx gives orders-quickselector. The path needs at
            ' least five characters after its last slash, as a name ending in .aspx has.
            dr(_QSLowerCaseFileNameColumn) = qsPath.ToLowerInvariant().Substring(qsPath.LastIndexOf("/"c) + 1, qsPath.Length - qsPath.LastIndexOf("/"c) - 6)
        End If
        ' Values copied from the definition may be empty. The getters below then fill them through
        ' InitializeNames on first request.
        dr(_TableCodeNameColumn) = tdf.TableCodeName
        dr(_TableUniqueNameColumn) = tableUniqueName

        ' reset MultiDBInfoMgr so it will be refreshed next time.
        _MultiDBInfoMgr.Reset()

    End Sub


    ' These are for fall back. Get the fist tableUniqueName with given value on given column name.
    ' If there are multiple tables with the same name, and we just use the first one met. This
    '      is not per 100% accurate. To be complete, we need to find all table names match. In current
    '      galvavik implementation, only one table will be selected. To find out all unique names matched,
    '      multiple method need to be added, such as GetTableUniqueNamesFromTableCodeName which returns
    '      string[] of matched table unique names.
    Friend Function GetDataTableValue(ByVal columnName As String, ByVal value As String) As String Implements ITableNamingPolicy.GetDataTableValue
        ' Both arguments must be non-empty, otherwise "" is returned. columnName goes into the
        ' filter as written, so it must name a _NamingDT column such as FileName, and the value
        ' must match case exactly.
        If columnName <> "" AndAlso value <> "" Then
            Dim drs As System.Data.DataRow() = _NamingDT.Select(columnName & "='" & SharedUtils.CorrectSQL(value) & "'")
            If drs.Count > 0 Then
                Return drs(0)(_TableUniqueNameColumn).ToString()
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Deletes every row with this unique name from both tables. The connection stays registered,
    ''' and the display flags are recomputed on their next use.
    ''' </summary>
    Friend Sub RemoveTable(ByVal tableUniqueName As String)
        Dim drs As System.Data.DataRow() = _NamingDT.Select("TableUniqueName='" & SharedUtils.CorrectSQL(tableUniqueName) & "'")
        Dim dr As System.Data.DataRow
        For Each dr In drs
            _NamingDT.Rows.Remove(dr)
        Next
        drs = _Naming2DT.Select("TableUniqueName='" & SharedUtils.CorrectSQL(tableUniqueName) & "'")
        Dim dr2 As System.Data.DataRow
        For Each dr2 In drs
            _Naming2DT.Rows.Remove(dr2)
        Next

        ' reset MultiDBInfoMgr so it will be refreshed next time.
        _MultiDBInfoMgr.Reset()
    End Sub

    ''' <summary>
    ''' Builds the default definition file name from a table name. When StringUtils.InvariantEquals
    ''' matches AppInfo, a 1 is appended first, so the file becomes AppInfo1.xml rather than
    ''' AppInfo.xml.
    ''' </summary>
    Private Function GetTbfFileNameByNamingPolicy(ByVal tableName As String) As String
        If StringUtils.InvariantEquals(tableName, "AppInfo", True) Then
            tableName += "1"
        End If
        GetTbfFileNameByNamingPolicy = NamingPolicy.SubstituteNonAlphaNumericSpace(tableName, "_"c) & ".xml"
        'will look like User_xyz.xml
    End Function

    ' Get a file name for the table to save
    Friend Function GetTbfFileName(ByVal tableUniqueName As String) As String Implements ITableNamingPolicy.GetTbfFileName
        ' A registered table returns its recorded file name. Otherwise the default name is probed
        ' in the data access folder and suffixed until free: if Orders.xml exists it tries
        ' Orders1.xml, then Orders2.xml, and so on. Only files on disk are checked.
        Dim drs As System.Data.DataRow() = _NamingDT.Select("TableUniqueName='" & SharedUtils.CorrectSQL(tableUniqueName) & "'")
        If drs.Count > 0 Then
            Return drs(0)(TableNamingPolicy._FileNameColumn).ToString()
        End If

        Dim tableName As String = Me.GetTableNameFromTableUniqueName(tableUniqueName)
        Dim filename As String = Me.GetTbfFileNameByNamingPolicy(tableName)
        Dim i As Integer = 1
        While System.IO.File.Exists(CommonUtils.GetDataAccessPath("", filename))
            filename = Me.GetTbfFileNameByNamingPolicy(tableName).Replace(".xml", i.ToString() + ".xml")
            i += 1
        End While
        Return filename
    End Function

    ''' <summary>
    ''' True only when _NamingDT has a row for the connection, schema and table in the unique name
    ''' and that row's file exists in the data access folder. The connection name is derived again
    ''' from server and database with an UNKNOWN type, so an unmapped pair, including the empty
    ''' parts returned for an unregistered prefix, makes GetConnectionName throw.
    ''' </summary>
    Friend Function TbfCreated(ByVal tableUniqueName As String) As Boolean Implements ITableNamingPolicy.TbfCreated
        Dim server As String = Me.GetServerNameFromTableUniqueName(tableUniqueName)
        Dim database As String = Me.GetDatabaseNameFromTableUniqueName(tableUniqueName)
        Dim schema As String = Me.GetSchemaNameFromTableUniqueName(tableUniqueName)
        Dim table As String = Me.GetTableNameFromTableUniqueName(tableUniqueName)
        Dim connName As String = TableNamingPolicy._ConnectionNamingDT.GetConnectionName(server, database, DatabaseConnection.ServerType.UNKNOWN)
        ' Schema and table are matched as stored: a unique name without a schema gives "" here,
        ' which matches only rows whose Owner was empty.
        Dim drs As System.Data.DataRow() = _NamingDT.Select("ConnectionName='" & SharedUtils.CorrectSQL(connName) & "' and " & _
                                                                "SchemaName='" & SharedUtils.CorrectSQL(schema) & "' and " & _
                                                                "TableName='" & SharedUtils.CorrectSQL(table) & "'")

        If drs.Count > 0 Then
            Dim fileName As String = drs(0)(TableNamingPolicy._FileNameColumn).ToString()
            If System.IO.File.Exists(CommonUtils.GetDataAccessPath("", fileName)) Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Looks up by connection, schema and table. A miss builds a free file name from the table name
    ''' alone, ignoring schema and database, so tables named Orders in two connections get
    ''' Orders.xml and Orders1.xml. The same UNKNOWN-type rule applies: the server and database pair
    ''' must already be mapped.
    ''' </summary>
    Friend Function GetTbfFileName(ByVal server As String, ByVal database As String, ByVal schema As String, ByVal table As String) As String Implements ITableNamingPolicy.GetTbfFileName
        Dim connName As String = TableNamingPolicy._ConnectionNamingDT.GetConnectionName(server, database, DatabaseConnection.ServerType.UNKNOWN)
        Dim drs As System.Data.DataRow() = TableNamingPolicy._NamingDT.Select("ConnectionName='" & SharedUtils.CorrectSQL(connName) & "' and " & _
                                                                "SchemaName='" & SharedUtils.CorrectSQL(schema) & "' and " & _
                                                                "TableName='" & SharedUtils.CorrectSQL(table) & "'")

        If drs.Count > 0 Then
            Return drs(0)(_FileNameColumn).ToString()
        Else
            Dim filename As String = GetTbfFileNameByNamingPolicy(table)

            Dim i As Integer = 1
            While System.IO.File.Exists(CommonUtils.GetDataAccessPath("", filename))
                filename = GetTbfFileNameByNamingPolicy(table).Replace(".xml", i.ToString() & ".xml")
                i += 1
            End While

            Return filename
        End If
    End Function

    ''' <summary>
    ''' Reverse lookup in _Naming2DT. The match ignores case, and the first row wins if two tables
    ''' share a code name. A miss returns "" without computing any names.
    ''' </summary>
    Friend Function GetTableUniqueNameFromTableCodeName(ByVal tableCodeName As String) As String Implements ITableNamingPolicy.GetTableUniqueNameFromTableCodeName
        Dim drs As System.Data.DataRow() = _Naming2DT.Select("TableCodeName='" & SharedUtils.CorrectSQL(tableCodeName) & "'")
        If drs.Length > 0 Then
            Return drs(0)(_TableUniqueNameColumn).ToString()
        End If
        Return ""
    End Function

    ''' <summary>
    ''' A bare name gets .xml appended, so Orders and Orders.xml find the same row. The extension
    ''' check and the _NamingDT match are case-sensitive, so Orders.XML becomes Orders.XML.xml and
    ''' is not found.
    ''' </summary>
    Friend Function GetTableUniqueNameFromFileName(ByVal filename As String) As String Implements ITableNamingPolicy.GetTableUniqueNameFromFileName
        If Not filename.EndsWith(".xml") Then
            filename += ".xml"
        End If
        Dim drs As System.Data.DataRow() = _NamingDT.Select("FileName='" & SharedUtils.CorrectSQL(filename) & "'")
        If drs.Length > 0 Then
            Return drs(0)(_TableUniqueNameColumn).ToString()
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Full path of the definition file in the data access folder, whether or not that file exists
    ''' yet.
    ''' </summary>
    Friend Function GetTbfFilePath(ByVal server As String, ByVal database As String, ByVal schema As String, ByVal table As String) As String Implements ITableNamingPolicy.GetTbfFilePath
        Dim filename As String = Me.GetTbfFileName(server, database, schema, table)
        Return CommonUtils.GetDataAccessPath("", filename)
    End Function

    ''' <summary>
    ''' Resolves the connection name with an UNKNOWN type, so the pair must already be registered or
    ''' GetConnectionName throws.
    ''' </summary>
    Friend Function GetTableUniqueName(ByVal server As String, ByVal database As String, ByVal schema As String, ByVal table As String) As String Implements ITableNamingPolicy.GetTableUniqueName
        Return Me.GetTableUniqueName(_ConnectionNamingDT.GetConnectionName(server, database, DatabaseConnection.ServerType.UNKNOWN), schema, table)
    End Function

    ''' <summary>
    ''' Builds connection%schema.table: (DatabaseNorthwind, dbo, Orders) gives
    ''' DatabaseNorthwind%dbo.Orders, and an empty schema gives DatabaseNorthwind%Orders. An empty
    ''' connection name gives no %, and the methods below then do not treat the result as a unique
    ''' name.
    ''' </summary>
    Friend Function GetTableUniqueName(ByVal connectionName As String, ByVal schema As String, ByVal table As String) As String Implements ITableNamingPolicy.GetTableUniqueName
        Dim serverType As DatabaseConnection.ServerType
        Dim name As String = ""
        If connectionName <> "" Then
            name = connectionName + "%"
        End If

        serverType = _ConnectionNamingDT.GetServerType(connectionName)
        If connectionName <> "" Then
            name = connectionName + "%"
        End If

        If schema = "" Then
            name += table
        Else
            name += schema + "." + table
        End If
        Return name
    End Function

    ''' <summary>
    ''' Fills every generated name that is still empty in the table's _Naming2DT row and leaves
    ''' filled values alone, so a single call fills all four. The folder must be settled before the
    ''' quick-selector path, because the path is built under that folder.
    ''' </summary>
    Private Sub InitializeNames(ByVal tableUniqueName As String)
        '************************************************************
        '*        Here we get a Table drs in _Naming2DT              
        '*              that must exist
        '************************************************************
        Dim drs As System.Data.DataRow() = _Naming2DT.Select("TableUniqueName='" & SharedUtils.CorrectSQL(tableUniqueName) & "'")
        Dim dr As System.Data.DataRow
        If drs.Length = 0 Then
            'table existance means that this name did not exist and is not in javadatatable either
            dr = _Naming2DT.NewRow()
            ' The new row starts with empty names, so it cannot match itself in the uniqueness
            ' checks that follow.
            dr(_TableUniqueNameColumn) = tableUniqueName
            _Naming2DT.Rows.Add(dr)
        Else
            dr = drs(0)
        End If

        '************************************************************
        '*        Compute TableCodeName
        '************************************************************

        ' Get TableCodeName for this TableUniqueName, if not exist, get a new one
        Dim reservedWordsSql As String() = New String() {"roles", "table", "base"}
        ' For a unique name this is the bare table part, so connection and schema never enter the
        ' generated names.
        Dim tableName As String = Me.GetTableNameFromTableUniqueName(tableUniqueName)

        If dr(_TableCodeNameColumn) Is Nothing OrElse dr(_TableCodeNameColumn).ToString() = "" Then
            ' A name already used by another row (compared without case) or lower-casing to roles,
            ' table or base gets the smallest free numeric suffix. If Orders is taken and Orders1
            ' is free, the code name is Orders1; a code name Table becomes Table1 even when no
            ' other table uses Table.
            Dim newTableCodeName As String = Me.GetTableCodeNameByNamingPolicy(tableName)
            ' Make Sure This TableCodeName not already taken:
            If TableNamingPolicy._Naming2DT.Select("TableCodeName='" & SharedUtils.CorrectSQL(newTableCodeName) & "'").Length > 0 OrElse _
                    reservedWordsSql.Contains(Me.GetTableCodeNameByNamingPolicy(tableName).ToLower()) Then
                Dim i As Integer = 1
                While TableNamingPolicy._Naming2DT.Select("TableCodeName='" & SharedUtils.CorrectSQL(Me.GetTableCodeNameByNamingPolicy(tableName) & i.ToString()) & "'").Length > 0
                    i += 1
                End While
                newTableCodeName = Me.GetTableCodeNameByNamingPolicy(tableName) + i.ToString()
            End If
            dr(_TableCodeNameColumn) = newTableCodeName

        End If

        '************************************************************
        '*        Compute FolderName
        '************************************************************

        ' Get FolderName for this TableUniqueName, if not exist, get a new one    
        If dr(_FolderNameColumn) Is Nothing OrElse dr(_FolderNameColumn).ToString() = "" Then

            ' Folder names that lower-case to reports or apikeys are reserved, in addition to
            ' names other rows already use.
            Dim reservedWordsPage As String() = New String() {"reports", "apikeys"}

            ' Same suffix scheme as the code name: with folder Orders already assigned, the next
            ' table named Orders gets Orders1, then Orders2.
            Dim newFolderName As String = Me.GetFolderNameByNamingPolicy(tableName)
            ' Make Sure This FolderName not already taken:
            If TableNamingPolicy._Naming2DT.Select("FolderName='" & SharedUtils.CorrectSQL(newFolderName) & "'").Length > 0 OrElse _
                    reservedWordsPage.Contains(newFolderName.ToLower()) Then
                Dim i As Integer = 1
                While TableNamingPolicy._Naming2DT.Select("FolderName='" & SharedUtils.CorrectSQL(Me.GetFolderNameByNamingPolicy(tableName) & i.ToString()) & "'").Length > 0
                    i += 1
                End While
                newFolderName = Me.GetFolderNameByNamingPolicy(tableName) + i.ToString()
            End If
            dr(_FolderNameColumn) = newFolderName
        End If

        '************************************************************
        '*        Compute MenuName
        '************************************************************

        ' Get MenuName for this TableUniqueName, if not exist, get a new one
        If dr(_MenuNameColumn) Is Nothing OrElse dr(_MenuNameColumn).ToString() = "" Then

            ' Menu names have no reserved words; only a name used by another row forces a suffix.
            Dim newMenuName As String = Me.GetMenuNameByNamingPolicy(tableName)

            ' Make Sure This MenuName not already taken:
            If TableNamingPolicy._Naming2DT.Select("MenuName='" & SharedUtils.CorrectSQL(newMenuName) & "'").Length > 0 Then
                Dim i As Integer = 1
                While TableNamingPolicy._Naming2DT.Select("MenuName='" & SharedUtils.CorrectSQL(Me.GetMenuNameByNamingPolicy(tableName) & i.ToString()) & "'").Length > 0
                    i += 1
                End While
                newMenuName = Me.GetMenuNameByNamingPolicy(tableName) + i.ToString()
            End If
            dr(_MenuNameColumn) = newMenuName

        End If

        '************************************************************
        '*        Compute QSPath
        '************************************************************

        'Get QuerySelectorPath for this TableUniqueName, if not exist, get a new one
        ' Make Sure This QSPath not already taken:
        If dr(_QSPathColumn) Is Nothing OrElse dr(_QSPathColumn).ToString() = "" Then
            ' GetQSPathByNamingPolicy returns ../folder/name.aspx with no query string, so the
            ' strip below leaves it unchanged and both path columns hold the same value. Query
            ' strings reach these columns only through SetQSPath.
            Dim qsPathWithParams As String = Me.GetQSPathByNamingPolicy(tableName, dr(_FolderNameColumn).ToString(), TableNamingPolicy._Naming2DT)
            dr(_QSPathColumnWithParams) = qsPathWithParams
            Dim qsPath As String = qsPathWithParams
            If qsPath.Contains(".aspx?") Then
                qsPath = qsPath.Substring(0, qsPath.IndexOf(".aspx?"))
                qsPath = qsPath + ".aspx"
            End If
            dr(_QSPathColumn) = qsPath
            ' Stored for GetTableUniqueNameFromQSFileName and for the collision check in
            ' GetQSPathByNamingPolicy, which compares against this column.
            dr(_QSLowerCaseFileNameColumn) = qsPath.ToLowerInvariant().Substring(qsPath.LastIndexOf("/"c) + 1, qsPath.Length - qsPath.LastIndexOf("/"c) - 6)
        End If
    End Sub

    ''' <summary>
    ''' Returns "" unless the text before the first % is a registered connection name. An empty
    ''' stored code name triggers InitializeNames, which creates the row if needed, and one
    ''' recursive lookup then reads the value it filled in.
    ''' </summary>
    Friend Function GetTableCodeNameFromTableUniqueName(ByVal tableUniqueName As String) As String Implements ITableNamingPolicy.GetTableCodeNameFromTableUniqueName
        If tableUniqueName = "" OrElse _
                Not (tableUniqueName.Contains("%") AndAlso TableNamingPolicy._ConnectionNamingDT.ConnectionNameExist(tableUniqueName.Substring(0, tableUniqueName.IndexOf("%")))) Then
            Return ""
        End If

        GetTableCodeNameFromTableUniqueName = ""
        Dim drs As System.Data.DataRow() = TableNamingPolicy._Naming2DT.Select("TableUniqueName='" & SharedUtils.CorrectSQL(tableUniqueName) & "'")
        If drs.Count > 0 Then
            GetTableCodeNameFromTableUniqueName = drs(0)(TableNamingPolicy._TableCodeNameColumn).ToString()
        End If
        If GetTableCodeNameFromTableUniqueName = "" Then
            Me.InitializeNames(tableUniqueName)
            Return Me.GetTableCodeNameFromTableUniqueName(tableUniqueName)
        Else
            Return GetTableCodeNameFromTableUniqueName
        End If
    End Function

    ''' <summary>
    ''' Same guard and fill-on-demand pattern, returning the quick-selector path without its query
    ''' string.
    ''' </summary>
    Friend Function GetQSPathFromTableUniqueName(ByVal tableUniqueName As String) As String Implements ITableNamingPolicy.GetQSPathFromTableUniqueName
        If tableUniqueName = "" OrElse _
                Not (tableUniqueName.Contains("%") AndAlso TableNamingPolicy._ConnectionNamingDT.ConnectionNameExist(tableUniqueName.Substring(0, tableUniqueName.IndexOf("%")))) Then
            Return ""
        End If

        GetQSPathFromTableUniqueName = ""
        Dim drs As System.Data.DataRow() = TableNamingPolicy._Naming2DT.Select("TableUniqueName='" & SharedUtils.CorrectSQL(tableUniqueName) & "'")
        If drs.Count > 0 Then
            GetQSPathFromTableUniqueName = drs(0)(TableNamingPolicy._QSPathColumn).ToString()
        End If
        If GetQSPathFromTableUniqueName = "" Then
            Me.InitializeNames(tableUniqueName)
            Return Me.GetQSPathFromTableUniqueName(tableUniqueName)
        Else
            Return GetQSPathFromTableUniqueName
        End If
    End Function

    ''' <summary>
    ''' Same pattern for the folder name. Whichever of these getters runs first for a table fills
    ''' all its generated names at once.
    ''' </summary>
    Friend Function GetFolderNameFromTableUniqueName(ByVal tableUniqueName As String) As String Implements ITableNamingPolicy.GetFolderNameFromTableUniqueName
        If tableUniqueName = "" OrElse _
                Not (tableUniqueName.Contains("%") AndAlso TableNamingPolicy._ConnectionNamingDT.ConnectionNameExist(tableUniqueName.Substring(0, tableUniqueName.IndexOf("%")))) Then
            Return ""
        End If

        GetFolderNameFromTableUniqueName = ""
        Dim drs As System.Data.DataRow() = TableNamingPolicy._Naming2DT.Select("TableUniqueName='" & SharedUtils.CorrectSQL(tableUniqueName) & "'")
        If drs.Count > 0 Then
            GetFolderNameFromTableUniqueName = drs(0)(TableNamingPolicy._FolderNameColumn).ToString()
        End If
        If GetFolderNameFromTableUniqueName = "" Then
            Me.InitializeNames(tableUniqueName)
            Return Me.GetFolderNameFromTableUniqueName(tableUniqueName)
        Else
            Return GetFolderNameFromTableUniqueName
        End If
    End Function

    ''' <summary>
    ''' Same pattern for the menu name.
    ''' </summary>
    Friend Function GetMenuNameFromTableUniqueName(ByVal tableUniqueName As String) As String Implements ITableNamingPolicy.GetMenuNameFromTableUniqueName
        If tableUniqueName = "" OrElse _
                Not (tableUniqueName.Contains("%") AndAlso TableNamingPolicy._ConnectionNamingDT.ConnectionNameExist(tableUniqueName.Substring(0, tableUniqueName.IndexOf("%")))) Then
            Return ""
        End If

        GetMenuNameFromTableUniqueName = ""
        Dim drs As System.Data.DataRow() = TableNamingPolicy._Naming2DT.Select("TableUniqueName='" & SharedUtils.CorrectSQL(tableUniqueName) & "'")
        If drs.Count > 0 Then
            GetMenuNameFromTableUniqueName = drs(0)(TableNamingPolicy._MenuNameColumn).ToString()
        End If
        If GetMenuNameFromTableUniqueName = "" Then
            Me.InitializeNames(tableUniqueName)
            Return Me.GetMenuNameFromTableUniqueName(tableUniqueName)
        Else
            Return GetMenuNameFromTableUniqueName
        End If
    End Function

    ''' <summary>
    ''' Splits the unique name into server, database, schema and table and delegates. A table not
    ''' yet in _NamingDT therefore gets a fresh free file name instead of "". The connection is
    ''' resolved again from the server and database stored for it, which gives the name mapped to
    ''' that pair.
    ''' </summary>
    Friend Function GetTbfFileNameFromTableUniqueName(ByVal tableUniqueName As String) As String Implements ITableNamingPolicy.GetTbfFileNameFromTableUniqueName
        If tableUniqueName = "" OrElse _
               Not (tableUniqueName.Contains("%") AndAlso TableNamingPolicy._ConnectionNamingDT.ConnectionNameExist(tableUniqueName.Substring(0, tableUniqueName.IndexOf("%")))) Then
            Return ""
        End If

        Dim server As String = Me.GetServerNameFromTableUniqueName(tableUniqueName)
        Dim database As String = Me.GetDatabaseNameFromTableUniqueName(tableUniqueName)
        Dim schema As String = Me.GetSchemaNameFromTableUniqueName(tableUniqueName)
        Dim table As String = Me.GetTableNameFromTableUniqueName(tableUniqueName)

        Return Me.GetTbfFileName(server, database, schema, table)

    End Function

    ''' <summary>
    ''' Returns the part before the first %: DatabaseNorthwind%dbo.Orders gives DatabaseNorthwind. A
    ''' name with nothing after the % passes the guard, but Split then yields one part, so "" is
    ''' returned.
    ''' </summary>
    Friend Function GetConnectionNameFromTableUniqueName(ByVal tableUniqueName As String) As String Implements ITableNamingPolicy.GetConnectionNameFromTableUniqueName
        If tableUniqueName = "" OrElse _
                Not (tableUniqueName.Contains("%") AndAlso TableNamingPolicy._ConnectionNamingDT.ConnectionNameExist(tableUniqueName.Substring(0, tableUniqueName.IndexOf("%")))) Then
            Return ""
        End If


        Dim s() As String = tableUniqueName.Split(New String() {"%"}, 2, StringSplitOptions.RemoveEmptyEntries)
        If s.Length > 1 Then
            Return s(0)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Empty for names that fail the guard in GetConnectionNameFromTableUniqueName; otherwise the
    ''' server stored for that connection.
    ''' </summary>
    Friend Function GetServerNameFromTableUniqueName(ByVal tableUniqueName As String) As String Implements ITableNamingPolicy.GetServerNameFromTableUniqueName
        Dim connectionName As String = Me.GetConnectionNameFromTableUniqueName(tableUniqueName)
        If connectionName = "" Then
            Return ""
        End If
        Return _ConnectionNamingDT.GetServerName(connectionName)
    End Function

    ''' <summary>
    ''' Empty for an empty name; an unregistered name also gives "", from GetServerName.
    ''' </summary>
    Friend Function GetServerNameFromConnectionName(ByVal connectionName As String) As String Implements ITableNamingPolicy.GetServerNameFromConnectionName
        If connectionName = "" Then
            Return ""
        End If
        Return _ConnectionNamingDT.GetServerName(connectionName)
    End Function

    Friend Function GetDatabaseNameFromConnectionName(ByVal connectionName As String) As String Implements ITableNamingPolicy.GetDatabaseNameFromConnectionName
        If connectionName = "" Then
            Return ""
        End If
        Return _ConnectionNamingDT.GetDatabaseName(connectionName)
    End Function

    ''' <summary>
    ''' Empty for names that fail the connection guard; otherwise the database stored for that
    ''' connection.
    ''' </summary>
    Friend Function GetDatabaseNameFromTableUniqueName(ByVal tableUniqueName As String) As String Implements ITableNamingPolicy.GetDatabaseNameFromTableUniqueName
        Dim connectionName As String = Me.GetConnectionNameFromTableUniqueName(tableUniqueName)
        If connectionName = "" Then
            Return ""
        End If
        Return _ConnectionNamingDT.GetDatabaseName(connectionName)
    End Function

    ''' <summary>
    ''' Empty or unregistered names give UNKNOWN.
    ''' </summary>
    Friend Function GetServerTypeFromConnectionName(ByVal connectionName As String) As BaseClasses.Configuration.DatabaseConnection.ServerType Implements ITableNamingPolicy.GetServerTypeFromConnectionName
        If connectionName = "" Then
            Return BaseClasses.Configuration.DatabaseConnection.ServerType.UNKNOWN
        End If
        Return _ConnectionNamingDT.GetServerType(connectionName)
    End Function

    Friend Function GetServerTypeFromTableUniqueName(ByVal tableUniqueName As String) As DatabaseConnection.ServerType Implements ITableNamingPolicy.GetServerTypeFromTableUniqueName
        Dim connectionName As String = Me.GetConnectionNameFromTableUniqueName(tableUniqueName)
        If connectionName = "" Then
            Return BaseClasses.Configuration.DatabaseConnection.ServerType.UNKNOWN
        End If
        Return _ConnectionNamingDT.GetServerType(connectionName)
    End Function
    
    ''' <summary>
    ''' Adds the server only when another connection has the same database name on a different
    ''' server. With Northwind on SRV1 and Northwind on SRV2, (SRV1, Northwind) gives Northwind on
    ''' SRV1; otherwise just Northwind. The output uses the arguments as passed, and the pair must
    ''' be mapped, since an UNKNOWN type makes an unmapped lookup throw.
    ''' </summary>
    Friend Function GetDatabaseAndServerDisplayText(ByVal server As String, ByVal database As String) As String Implements ITableNamingPolicy.GetDatabaseAndServerDisplayText
        Dim connectionNames As String() = _ConnectionNamingDT.GetConnectionNames()
        Dim serverNames As String() = _ConnectionNamingDT.GetServerNames()
        Dim connectionName As String = _ConnectionNamingDT.GetConnectionName(server, database, BaseClasses.Configuration.DatabaseConnection.ServerType.UNKNOWN)
        Dim serverName As String = _ConnectionNamingDT.GetServerName(connectionName)
        Dim databaseName As String = _ConnectionNamingDT.GetDatabaseName(connectionName)
        Dim multDBsInSameDB As Boolean = False

        For Each cn As String In connectionNames
            If databaseName = _ConnectionNamingDT.GetDatabaseName(cn) AndAlso serverName <> _ConnectionNamingDT.GetServerName(cn) Then
                multDBsInSameDB = True
            End If
        Next

        If multDBsInSameDB Then
            Return database & " on " & server
        End If
        Return database
    End Function

    ''' <summary>
    ''' The schema is the text before the first dot after the %. DatabaseNorthwind%dbo.Orders gives
    ''' dbo, DatabaseNorthwind%sales.Order.Items gives sales, and DatabaseNorthwind%Orders gives "".
    ''' </summary>
    Friend Function GetSchemaNameFromTableUniqueName(ByVal tableUniqueName As String) As String Implements ITableNamingPolicy.GetSchemaNameFromTableUniqueName
        If tableUniqueName = "" OrElse _
                Not (tableUniqueName.Contains("%") AndAlso TableNamingPolicy._ConnectionNamingDT.ConnectionNameExist(tableUniqueName.Substring(0, tableUniqueName.IndexOf("%")))) Then
            Return ""
        End If


        Dim s() As String = tableUniqueName.Split(New String() {"%"}, 2, StringSplitOptions.RemoveEmptyEntries)
        Dim qualifiedName As String
        If s.Length > 1 Then
            qualifiedName = s(s.Length - 1)
            Dim nameParts As String() = qualifiedName.Split(New Char() {CType(".", Char)})
            If nameParts.Length > 1 Then
                Return nameParts(0)
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Stricter than the guard in the getters: it also needs non-empty text after the %, so a
    ''' registered connection followed by a bare % gives False here while the getters accept it.
    ''' </summary>
    Friend Function IsTableUniqueName(ByVal name As String) As Boolean Implements ITableNamingPolicy.IsTableUniqueName
        If name = "" Then
            Return False
        End If
        Dim s() As String = name.Split(New String() {"%"}, 2, StringSplitOptions.RemoveEmptyEntries)
        If s.Length > 1 Then
            Dim connectionName As String = s(0)
            Return TableNamingPolicy._ConnectionNamingDT.ConnectionNameExist(connectionName)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Names that fail the guard come back unchanged, so a plain table name passes through.
    ''' Otherwise the part after the first dot is returned: sales.Order.Items gives Order.Items,
    ''' Orders gives Orders, and a bare connection% gives "".
    ''' </summary>
    Friend Function GetTableNameFromTableUniqueName(ByVal tableUniqueName As String) As String Implements ITableNamingPolicy.GetTableNameFromTableUniqueName
        If tableUniqueName = "" OrElse Not (tableUniqueName.Contains("%") AndAlso TableNamingPolicy._ConnectionNamingDT.ConnectionNameExist(tableUniqueName.Substring(0, tableUniqueName.IndexOf("%")))) Then
            Return tableUniqueName
        End If

        Dim s() As String = tableUniqueName.Split(New String() {"%"}, 2, StringSplitOptions.RemoveEmptyEntries)
        Dim qualifiedName As String
        If s.Length > 1 Then
            qualifiedName = s(s.Length - 1)
            Dim nameParts As String() = qualifiedName.Split(New Char() {CType(".", Char)}, 2, StringSplitOptions.RemoveEmptyEntries)
            Return nameParts(nameParts.Length - 1)
        End If
        Return ""

    End Function

    ''' <summary>
    ''' Returns the last two dot-separated parts: DatabaseNorthwind%dbo.Orders.Id gives Orders.Id.
    ''' The text after the % needs at least one dot, otherwise the index nameParts.Length - 2 is out
    ''' of range.
    ''' </summary>
    Friend Function GetTableAndFieldNameFromTableUniqueName(ByVal tableUniqueName As String) As String Implements ITableNamingPolicy.GetTableAndFieldNameFromTableUniqueName
        If tableUniqueName = "" OrElse Not (tableUniqueName.Contains("%") AndAlso TableNamingPolicy._ConnectionNamingDT.ConnectionNameExist(tableUniqueName.Substring(0, tableUniqueName.IndexOf("%")))) Then
            Return tableUniqueName
        End If


        Dim s() As String = tableUniqueName.Split(New String() {"%"}, 2, StringSplitOptions.RemoveEmptyEntries)
        Dim qualifiedName As String
        If s.Length > 1 Then
            qualifiedName = s(s.Length - 1)
            Dim nameParts As String() = qualifiedName.Split(New Char() {CType(".", Char)})
            Return nameParts(nameParts.Length - 2) + "." + nameParts(nameParts.Length - 1)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Names that fail the guard are returned before the wrapper call, and the loop applies the
    ''' same guard, so result(0) is always filled here.
    ''' </summary>
    Friend Function GetSchemaAndTableDisplayText(ByVal tableUniqueName As String, Optional ByVal omitSchemaNameIfPossible As Boolean = False) As String Implements ITableNamingPolicy.GetSchemaAndTableDisplayText
        If tableUniqueName = "" OrElse Not (tableUniqueName.Contains("%") AndAlso TableNamingPolicy._ConnectionNamingDT.ConnectionNameExist(tableUniqueName.Substring(0, tableUniqueName.IndexOf("%")))) Then
            Return tableUniqueName
        End If

        Dim connectionName As String = TableNamingManager.GetConnectionNameFromTableUniqueName(tableUniqueName)
        Dim result As NameAndDisplay() = GetSchemaAndTablesDisplayText(connectionName, New String() {tableUniqueName}, omitSchemaNameIfPossible)

        Return result(0).DisplayText

    End Function

    ''' <summary>
    ''' Returns an array as long as the input, in the same order. Entries that fail the connection
    ''' guard stay Nothing, and an empty input array gives an empty array.
    ''' </summary>
    Friend Function GetSchemaAndTablesDisplayText(ByVal connectionName As String, ByVal tableUniqueNames As String(), Optional ByVal omitSchemaNameIfPossible As Boolean = False) As NameAndDisplay() Implements ITableNamingPolicy.GetSchemaAndTablesDisplayText
        If tableUniqueNames Is Nothing Then
            Return Nothing
        End If

        Dim result As NameAndDisplay() = New NameAndDisplay(tableUniqueNames.Length - 1) {}
        For i As Integer = 0 To tableUniqueNames.Length - 1
            Dim tableUniqueName As String = tableUniqueNames(i)
            '***********************************************************
            If tableUniqueName = "" OrElse Not (tableUniqueName.Contains("%") AndAlso TableNamingPolicy._ConnectionNamingDT.ConnectionNameExist(tableUniqueName.Substring(0, tableUniqueName.IndexOf("%")))) Then
                Continue For
            End If

            Dim table As String = Me.GetTableNameFromTableUniqueName(tableUniqueName)
            Dim schema As String = Me.GetSchemaNameFromTableUniqueName(tableUniqueName)
            Dim connName As String = Me.GetConnectionNameFromTableUniqueName(tableUniqueName)

            Dim showSchema As Boolean = False
            ' With omitSchemaNameIfPossible, the schema is shown only if some table of the same
            ' connection in _NamingDT has a different schema.
            If omitSchemaNameIfPossible Then
                Dim drs As System.Data.DataRow() = TableNamingPolicy._NamingDT.Select("ConnectionName='" & SharedUtils.CorrectSQL(connName) & "'")
                For Each dr As System.Data.DataRow In drs
                    If schema <> dr(_SchemaColumn).ToString() Then
                        showSchema = True
                    End If
                Next dr
            Else
                showSchema = True
            End If
            ' Uses the connectionName argument for every entry; when it is an Oracle connection,
            ' schemas are hidden for all entries.
            If _ConnectionNamingDT.GetServerType(connectionName) = DatabaseConnection.ServerType.Oracle Then
                showSchema = False
            End If

            ' A table part holding a dot always gets its schema; otherwise dbo is left off. Schema
            ' sales with Orders gives sales.Orders, and dbo with Orders gives Orders.
            If schema <> "" AndAlso showSchema Then
                If table.Contains(".") Then
                    table = schema & "." & table
                ElseIf schema <> "dbo" Then
                    table = schema & "." & table
                End If
            End If
            result(i) = New BaseClasses.Data.NameAndDisplay(tableUniqueName, table)
            '***********************************************************

        Next

        Return result
    End Function

    ''' <summary>
    ''' Overwrites the folder of an existing row without any uniqueness check. When the table has no
    ''' _Naming2DT row the value is not stored.
    ''' </summary>
    Friend Sub SetFolderName(ByVal tableUniqueName As String, ByVal folder As String) Implements ITableNamingPolicy.SetFolderName
        Dim drs As System.Data.DataRow() = TableNamingPolicy._Naming2DT.Select("TableUniqueName='" & SharedUtils.CorrectSQL(tableUniqueName) & "'")
        If drs.Count = 0 Then
            Return
        End If

        Dim dr As System.Data.DataRow
        For Each dr In drs
            dr(_FolderNameColumn) = folder
        Next
    End Sub

    ''' <summary>
    ''' Same as SetFolderName, for the menu name.
    ''' </summary>
    Friend Sub SetMenuName(ByVal tableUniqueName As String, ByVal menu As String) Implements ITableNamingPolicy.SetMenuName
        Dim drs As System.Data.DataRow() = TableNamingPolicy._Naming2DT.Select("TableUniqueName='" & SharedUtils.CorrectSQL(tableUniqueName) & "'")
        If drs.Count = 0 Then
            Return
        End If

        Dim dr As System.Data.DataRow
        For Each dr In drs
            dr(_MenuNameColumn) = menu
        Next
    End Sub

    ''' <summary>
    ''' Stores the value with parameters and the stripped .aspx path side by side:
    ''' ../Orders/List.aspx?mode=1 gives ../Orders/List.aspx and file name list. Tables without a
    ''' row are left untouched.
    ''' </summary>
    Friend Sub SetQSPath(ByVal tableUniqueName As String, ByVal qsPathWithParams As String) Implements ITableNamingPolicy.SetQSPath
        Dim drs As System.Data.DataRow() = TableNamingPolicy._Naming2DT.Select("TableUniqueName='" & SharedUtils.CorrectSQL(tableUniqueName) & "'")
        If drs.Count = 0 Then
            Return
        End If

        Dim qsPath As String = qsPathWithParams

        If qsPath.Contains(".aspx?") Then
            qsPath = qsPath.Substring(0, qsPath.IndexOf(".aspx?"))
            qsPath = qsPath + ".aspx"
        End If

        Dim dr As System.Data.DataRow
        For Each dr In drs
            dr(_QSPathColumnWithParams) = qsPathWithParams
            dr(_QSPathColumn) = qsPath
            dr(_QSLowerCaseFileNameColumn) = qsPath.ToLowerInvariant().Substring(qsPath.LastIndexOf("/"c) + 1, qsPath.Length - qsPath.LastIndexOf("/"c) - 6)
        Next
    End Sub

    ''' <summary>
    ''' Matches the bare lower-cased page name, without folder or extension, such as
    ''' orders-quickselector, and returns every table using it. An empty name gives an empty array.
    ''' </summary>
    Friend Function GetTableUniqueNameFromQSFileName(ByVal filename As String) As String() Implements ITableNamingPolicy.GetTableUniqueNameFromQSFileName
        Dim drs As System.Data.DataRow()
        Dim tableUniqueNames As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String)

        If filename = "" Then
            Return tableUniqueNames.ToArray()
        End If

        drs = TableNamingPolicy._Naming2DT.Select("QSLowerCaseFileName='" & SharedUtils.CorrectSQL(filename.ToLower()) & "'")
        Dim dr As System.Data.DataRow
        For Each dr In drs
            tableUniqueNames.Add(dr(_TableUniqueNameColumn).ToString())
        Next

        Return tableUniqueNames.ToArray()

    End Function

    ''' <summary>
    ''' Each qualifier is shown only when some entry of tableToMans differs from the first in it; if
    ''' all entries share server and database, only the schema can appear. tableToMans must hold at
    ''' least one entry.
    ''' </summary>
    Friend Function GetDatabaseAndTableDisplayText(ByVal tableUniqueName As String, ByVal tableToMans As TableToManage()) As String
        Dim databaseNeeded As Boolean = False
        Dim serverNeeded As Boolean = False
        Dim schemaNeeded As Boolean = False

        Dim firstSchema As String
        Dim firstDatabase As String = tableToMans(0).Connection.DatabaseName
        Dim firstServer As String = tableToMans(0).Connection.DatabaseServer

        firstSchema = GetSchemaNameFromTableUniqueName(tableToMans(0).TableName)

        For Each ttm As TableToManage In tableToMans
            If firstSchema <> GetSchemaNameFromTableUniqueName(ttm.TableName) Then
                schemaNeeded = True
            End If

            If firstDatabase <> ttm.Connection.DatabaseName Then
                databaseNeeded = True
            End If

            If firstServer <> ttm.Connection.DatabaseServer Then
                serverNeeded = True
            End If
        Next

        Dim server As String = If(serverNeeded, GetServerNameFromTableUniqueName(tableUniqueName), "")
        Dim database As String = If(databaseNeeded, GetDatabaseNameFromTableUniqueName(tableUniqueName), "")
        Dim schema As String = If(schemaNeeded, GetSchemaNameFromTableUniqueName(tableUniqueName), "")
        Dim table As String = GetTableNameFromTableUniqueName(tableUniqueName)
        ' The server type comes from the connection mapped to the unique name's server and
        ' database. An unregistered prefix yields empty parts, for which GetConnectionName throws
        ' with an UNKNOWN type.
        Dim connectionName As String = _ConnectionNamingDT.GetConnectionName(GetServerNameFromTableUniqueName(tableUniqueName), GetDatabaseNameFromTableUniqueName(tableUniqueName), BaseClasses.Configuration.DatabaseConnection.ServerType.UNKNOWN)
        If _ConnectionNamingDT.GetServerType(connectionName) = DatabaseConnection.ServerType.Oracle Then
            schema = ""
        End If
        Return GetDatabaseAndTableDisplayText(server, database, schema, table)
    End Function

    ''' <summary>
    ''' Same formatting, with the qualifiers chosen by _MultiDBInfoMgr from all loaded connections
    ''' and tables rather than from a given list.
    ''' </summary>
    Friend Function GetDatabaseAndTableDisplayText(ByVal tableUniqueName As String) As String Implements ITableNamingPolicy.GetDatabaseAndTableDisplayText
        Dim showSchema As Boolean = _MultiDBInfoMgr.ShowSchema
        Dim connectionName As String = _ConnectionNamingDT.GetConnectionName(GetServerNameFromTableUniqueName(tableUniqueName), GetDatabaseNameFromTableUniqueName(tableUniqueName), BaseClasses.Configuration.DatabaseConnection.ServerType.UNKNOWN)
        If _ConnectionNamingDT.GetServerType(connectionName) = DatabaseConnection.ServerType.Oracle Then
            showSchema = False
        End If
        Dim server As String = If(_MultiDBInfoMgr.ShowServer, GetServerNameFromTableUniqueName(tableUniqueName), "")
        Dim database As String = If(_MultiDBInfoMgr.ShowDatabase, GetDatabaseNameFromTableUniqueName(tableUniqueName), "")
        Dim schema As String = If(showSchema, GetSchemaNameFromTableUniqueName(tableUniqueName), "")
        Dim table As String = GetTableNameFromTableUniqueName(tableUniqueName)
        Return GetDatabaseAndTableDisplayText(server, database, schema, table)
    End Function

    ''' <summary>
    ''' Formats schema.table (database on server) and leaves out empty parts. sales, Orders,
    ''' Northwind, SRV1 gives sales.Orders (Northwind on SRV1); only a database gives Orders
    ''' (Northwind); only a server gives Orders (SRV1).
    ''' </summary>
    Private Function GetDatabaseAndTableDisplayText(ByVal server As String, ByVal database As String, ByVal schema As String, ByVal table As String) As String
        Dim displayText As String = ""
        If schema <> "" Then
            displayText = schema + "."
        End If
        displayText += table
        If database <> "" OrElse server <> "" Then
            displayText += " ("
        End If
        If database <> "" Then
            displayText += database
            If server <> "" Then
                displayText += " on "
            End If
        End If
        If server <> "" Then
            displayText += server
        End If
        If database <> "" OrElse server <> "" Then
            displayText += ")"
        End If
        ' Text starting with dbo. has dbo. removed by Replace, so dbo.Orders (Northwind) shows as
        ' Orders (Northwind).
        If displayText.StartsWith("dbo.") Then
            displayText = displayText.Replace("dbo.", "")
        End If

        Return displayText
    End Function

    ''' <summary>
    ''' Builds the same text as GetDatabaseAndTableDisplayText but wraps a table name containing a
    ''' space in brackets, so Order Details gives [Order Details]. An empty unique name gives ""
    ''' before any lookup.
    ''' </summary>
    Friend Function GetFROMTableForProforma(ByVal tableUniqueName As String) As String Implements ITableNamingPolicy.GetFROMTableForProforma
        If tableUniqueName = "" Then
            Return ""
        End If
        Dim connectionName As String = _ConnectionNamingDT.GetConnectionName(GetServerNameFromTableUniqueName(tableUniqueName), GetDatabaseNameFromTableUniqueName(tableUniqueName), BaseClasses.Configuration.DatabaseConnection.ServerType.UNKNOWN)
        Dim showSchema As Boolean = _MultiDBInfoMgr.ShowSchema
        If _ConnectionNamingDT.GetServerType(connectionName) = DatabaseConnection.ServerType.Oracle Then
            showSchema = False
        End If
        Dim server As String = If(_MultiDBInfoMgr.ShowServer, GetServerNameFromTableUniqueName(tableUniqueName), "")
        Dim database As String = If(_MultiDBInfoMgr.ShowDatabase, GetDatabaseNameFromTableUniqueName(tableUniqueName), "")
        Dim schema As String = If(showSchema, GetSchemaNameFromTableUniqueName(tableUniqueName), "")
        Dim table As String = GetTableNameFromTableUniqueName(tableUniqueName)
        Dim result As String = ""
        If schema <> "" Then
            result = schema + "."
        End If
        If table.Contains(" ") Then
            result += "[" & table & "]"
        Else
            result += table
        End If

        If database <> "" OrElse server <> "" Then
            result += " ("
        End If
        If database <> "" Then
            result += database
            If server <> "" Then
                result += " on "
            End If
        End If
        If server <> "" Then
            result += server
        End If
        If database <> "" OrElse server <> "" Then
            result += ")"
        End If
        If result.StartsWith("dbo.") Then
            result = result.Replace("dbo.", "")
        End If

        Return result
    End Function

    ''' <summary>
    ''' An empty field gives "". Otherwise the single display text from GetFieldsDisplayText, such
    ''' as sales.Orders.Id (Northwind).
    ''' </summary>
    Public Function GetFieldDisplayText(ByVal tableUniqueName As String, ByVal field As String) As String Implements ITableNamingPolicy.GetFieldDisplayText
        If field = "" Then
            Return ""
        End If
        Dim result As NameAndDisplay() = GetFieldsDisplayText(tableUniqueName, New String() {field})
        If result.Length > 0 Then
            Return result(0).DisplayText
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Settles server, database and schema visibility for the table once, then formats every field
    ''' with the same choice.
    ''' </summary>
    Friend Function GetFieldsDisplayText(ByVal tableUniqueName As String, ByVal fields As String()) As NameAndDisplay() Implements ITableNamingPolicy.GetFieldsDisplayText
        Dim showSchema As Boolean = _MultiDBInfoMgr.ShowSchema
        Dim connectionName As String = _ConnectionNamingDT.GetConnectionName(GetServerNameFromTableUniqueName(tableUniqueName), GetDatabaseNameFromTableUniqueName(tableUniqueName), BaseClasses.Configuration.DatabaseConnection.ServerType.UNKNOWN)
        If _ConnectionNamingDT.GetServerType(connectionName) = DatabaseConnection.ServerType.Oracle Then
            showSchema = False
        End If
        Dim server As String = If(_MultiDBInfoMgr.ShowServer, GetServerNameFromTableUniqueName(tableUniqueName), "")
        Dim database As String = If(_MultiDBInfoMgr.ShowDatabase, GetDatabaseNameFromTableUniqueName(tableUniqueName), "")
        Dim schema As String = If(showSchema, GetSchemaNameFromTableUniqueName(tableUniqueName), "")
        Dim table As String = GetTableNameFromTableUniqueName(tableUniqueName)
        Return GetFieldsDisplayText(server, database, schema, table, fields)
    End Function

    ''' <summary>
    ''' Each entry pairs the field name with schema.table.field plus the optional (database on
    ''' server) part, with a leading dbo. removed. A Nothing field list gives an empty array.
    ''' </summary>
    Private Function GetFieldsDisplayText(ByVal server As String, ByVal database As String, ByVal schema As String, ByVal table As String, ByVal fields As String()) As NameAndDisplay() Implements ITableNamingPolicy.GetFieldsDisplayText
        Dim result As List(Of NameAndDisplay) = New List(Of NameAndDisplay)
        If fields Is Nothing Then
            Return result.ToArray()
        End If

        For Each field As String In fields
            Dim displayText As String = ""
            If schema <> "" Then
                displayText = schema + "."
            End If
            displayText += table + "." + field
            If database <> "" OrElse server <> "" Then
                displayText += " ("
            End If
            If database <> "" Then
                displayText += database
                If server <> "" Then
                    displayText += " on "
                End If
            End If
            If server <> "" Then
                displayText += server
            End If
            If database <> "" OrElse server <> "" Then
                displayText += ")"
            End If
            If displayText.StartsWith("dbo.") Then
                displayText = displayText.Replace("dbo.", "")
            End If
            result.Add(New BaseClasses.Data.NameAndDisplay(field, displayText))
        Next
        Return result.ToArray()
    End Function

    Friend Function GetConnectionName(ByVal serverName As String, ByVal databaseName As String, ByVal type As DatabaseConnection.ServerType) As String Implements ITableNamingPolicy.GetConnectionName
        Return _ConnectionNamingDT.GetConnectionName(serverName, databaseName, type)
    End Function

    ''' <summary>
    ''' Registers the pair under a generated name if it is not mapped yet; an UNKNOWN type throws
    ''' for an unmapped pair.
    ''' </summary>
    Friend Sub AddConnection(ByVal serverName As String, ByVal databaseName As String, ByVal type As DatabaseConnection.ServerType)
        _ConnectionNamingDT.AddConnection(serverName, databaseName, type)
    End Sub

    Friend Function ConnectionNameExist(ByVal connectionName As String) As Boolean
        Return _ConnectionNamingDT.ConnectionNameExist(connectionName)
    End Function

#Region "Static"

    ''' <summary>
    ''' Chooses a free quick-selector page name for a table and returns ../folder/name.aspx. The
    ''' theme's QuickSelector.xml under Design Themes must exist, otherwise this throws. A name
    ''' counts as taken if ReservedWords marks it, if a matching .xml file passing
    ''' ComponentDefinition.IsFileOK exists anywhere under the application directory, or if a row of
    ''' dataTable already uses it as its lower-cased file name.
    ''' </summary>
    Private Function GetQSPathByNamingPolicy(ByVal tableName As String, ByVal folder As String, ByVal dataTable As System.Data.DataTable) As String

        Dim newname As String

        Dim applicationDir As String = SharedUtils.GetApplicationDirectory()
        Dim filename As String
        Dim fi As System.IO.DirectoryInfo
        Dim fileNames As List(Of String)
        Dim i As Integer

        Dim quickSelectorAstx As String = SharedUtils.GetCombinedPath("Design Themes", AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large), "QuickSelector.xml")

        If Not System.IO.File.Exists(quickSelectorAstx) Then
            Throw New System.Exception(quickSelectorAstx + " is missing.")
        End If
        filename = BaseClasses.Utils.FileUtils.ReadTextFile(quickSelectorAstx, False)

        Dim shortName As String
        Dim aspName As String
        Dim delim As String
        ' Applications whose original version is below 10.0.0 use the template
        ' {TABLE_NAME}QuickSelector; later ones use {TABLE_NAME}-QuickSelector.
        If AppInfoSettings.Current.GetOriginalVersionAsVersion() < New Version(10, 0, 0) Then
            delim = ""
        Else
            delim = "-"
        End If
        shortName = NamingPolicy.GetPageName(tableName, "{TABLE_NAME}" + delim + "QuickSelector")
        fi = New System.IO.DirectoryInfo(applicationDir + "\" + folder)
        i = 1
        fileNames = New List(Of String)
        ' Candidate file names are collected once, lower-cased and recursively, before the loops;
        ' both loops compare against this list.
        For Each f As System.IO.FileInfo In BaseClasses.Utils.FileUtils.FindFiles(New System.IO.DirectoryInfo(SharedUtils.GetApplicationDirectory()), shortName + "*.xml", True)
            If Cdf.ComponentDefinition.IsFileOK(f) Then
                fileNames.Add(f.Name.ToLower())
            End If
        Next

        ' Each clash strips trailing digits and appends the next counter value: a taken
        ' Orders-QuickSelector becomes Orders-QuickSelector1, and if that is taken too,
        ' Orders-QuickSelector2.
        While (ReservedWords.Instance.IsReserved(shortName) OrElse _
                fileNames.Contains(shortName.ToLower() & ".xml") OrElse _
                (dataTable.Select("QSLowerCaseFileName='" & SharedUtils.CorrectSQL(shortName.ToLowerInvariant()) & "'").Length > 0))
            shortName = shortName.TrimEnd(New Char() {"1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c, "0"c})
            shortName = shortName & i.ToString()
            i = i + 1
        End While

        ' If the page path fails validation, the generic name QuickSelector is used and checked by
        ' the loop below. The counter continues from its current value, so after two clashes
        ' above, a taken QuickSelector becomes QuickSelector3. The fallback name is not validated
        ' again.
        Try
            DeploymentTools.ValidateQuickSelectorFilePath(("../" + folder + "/" + shortName + ".aspx"), "", False)
        Catch ex As System.Exception
            shortName = "QuickSelector"
        End Try
        While (ReservedWords.Instance.IsReserved(shortName) OrElse _
                fileNames.Contains(shortName.ToLower() & ".xml") OrElse _
                (dataTable.Select("QSLowerCaseFileName='" & SharedUtils.CorrectSQL(shortName.ToLowerInvariant()) & "'").Length > 0))
            shortName = shortName.TrimEnd(New Char() {"1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c, "0"c})
            shortName = shortName & i.ToString()
            i = i + 1
        End While

        aspName = "../" + folder + "/" + shortName + ".aspx"


        newname = "../" + folder + "/" + shortName + ".aspx"

        Return newname

    End Function


    ''' <summary>
    ''' Table names longer than 50 characters are cut before NamingPolicy.GetClassName runs, so two
    ''' long names sharing their first 50 characters give it the same input, and InitializeNames
    ''' then suffixes the later one.
    ''' </summary>
    Private Function GetTableCodeNameByNamingPolicy(ByVal tableName As String) As String

        Dim newname As String
        If tableName <> "" AndAlso tableName.Length > 50 Then
            tableName = tableName.Substring(0, 50)
        End If
        newname = NamingPolicy.GetClassName(tableName)

        Return newname


    End Function

    ''' <summary>
    ''' Below version 10.0.0 the name goes through NamingPolicy.SubstituteNonAlphaNumericSpace with
    ''' underscores. Otherwise it uses dashes, remaining spaces become dashes, and outer dashes are
    ''' trimmed unless nothing would remain, so a name made only of dashes keeps them.
    ''' </summary>
    Private Function GetFolderNameByNamingPolicy(ByVal tableName As String) As String
        Dim newname As String
        If AppInfoSettings.Current.GetOriginalVersionAsVersion() < New Version(10, 0, 0) Then
            'from old version
            newname = NamingPolicy.SubstituteNonAlphaNumericSpace(TableNamingManager.GetTableNameFromTableUniqueName(tableName), "_"c)
        Else
            newname = NamingPolicy.SubstituteNonAlphaNumericSpace(TableNamingManager.GetTableNameFromTableUniqueName(tableName), "-"c).Replace(" ", "-")
            If newname.Trim("-"c) <> "" Then
                newname = newname.Trim("-"c)
            End If
        End If

        Return newname


    End Function
    Private Function GetMenuNameByNamingPolicy(ByVal tableName As String) As String
        Return CommonUtils.ConvertDBNameToUIName(tableName, True)

    End Function


#End Region

#Region "Private Inner Classes"

    ''' <summary>
    ''' Connection registry kept three ways: a DataTable with every added row, a dictionary from a
    ''' server and database key to the first connection name given for that pair, and a dictionary
    ''' from connection name to server type. Clear empties all three together.
    ''' </summary>
    Private Class ConnectionNameDT

        Sub New()

            _ConnectionNameDT = New System.Data.DataTable("Connection")
            _ConnectionNameHT = New Dictionary(Of String, String)
            _ServerTypeHT = New Dictionary(Of String, DatabaseConnection.ServerType)

            If _ConnectionNameDT.Columns.Count = 0 Then
                _ConnectionNameDT.Columns.Add(New System.Data.DataColumn(_ServerColumn, GetType(System.String)))
                _ConnectionNameDT.Columns.Add(New System.Data.DataColumn(_DatabaseColumn, GetType(System.String)))
                _ConnectionNameDT.Columns.Add(New System.Data.DataColumn(_ConnectionNameColumn, GetType(System.String)))
                _ConnectionNameDT.Columns.Add(New System.Data.DataColumn(_ServerTypeColumn, GetType(DatabaseConnection.ServerType)))
            End If

        End Sub

        ''' <summary>
        ''' Reads the configured connection list only while the application is open.
        ''' </summary>
        Public Sub Start()
            ' Only bring back the table if the application is open
            If ApplicationFunctions.IsApplicationOpen() Then
                Dim dcl As DatabaseConnectionList = New DatabaseConnectionList()
                For Each dc As DatabaseConnection In dcl.GetArrayList()
                    Add(dc)
                Next
            End If
        End Sub

        Public Sub Clear()
            _ConnectionNameDT.Clear()
            _ConnectionNameHT.Clear()
            _ServerTypeHT.Clear()
        End Sub

        ''' <summary>
        ''' Ignores a connection whose name already has a row in the table.
        ''' </summary>
        Public Sub Add(ByVal conn As DatabaseConnection)
            If _ConnectionNameDT.Select("ConnectionName='" & SharedUtils.CorrectSQL(conn.ConnectionName) & "'").Count = 0 Then
                Me.Add(conn.ConnectionName, conn.DatabaseServer, conn.DatabaseName, conn.TypeOfServer)
            End If
        End Sub

        ''' <summary>
        ''' Dictionary.Add throws if the connection name is already mapped; a server and database
        ''' pair already mapped keeps its first name. A pair with an empty part, and an empty
        ''' connection name, are stored as rows only, so GetServerType returns InvalidValue for "".
        ''' </summary>
        Public Sub Add(ByVal connectionName As String, ByVal server As String, ByVal database As String, ByVal type As DatabaseConnection.ServerType)

            Dim dr As System.Data.DataRow
            Dim hashKey As String

            dr = _ConnectionNameDT.NewRow()

            dr(_ServerColumn) = If(server Is Nothing, "", server)
            dr(_DatabaseColumn) = If(database Is Nothing, "", database)
            dr(_ConnectionNameColumn) = If(connectionName Is Nothing, "", connectionName)
            dr(_ServerTypeColumn) = type

            _ConnectionNameDT.Rows.Add(dr)

            hashKey = GetHashKey(server, database)
            If hashKey <> "" AndAlso Not _ConnectionNameHT.ContainsKey(hashKey) Then
                _ConnectionNameHT.Add(hashKey, connectionName)
            End If

            If connectionName <> "" Then
                _ServerTypeHT.Add(connectionName, type)
            End If

        End Sub

        ''' <summary>
        ''' Key such as [SRV1][Northwind]. The dictionary uses the default ordinal comparer, so
        ''' server and database case must match. Either part empty gives "", which means the pair
        ''' has no key.
        ''' </summary>
        Private Function GetHashKey(ByVal server As String, ByVal database As String) As String
            If server = "" OrElse database = "" Then
                Return ""
            End If

            Return "[" & server & "][" & database & "]"
        End Function

        ''' <summary>
        ''' One entry per row in insertion order, including empty names.
        ''' </summary>
        Public Function GetConnectionNames() As String()
            Dim dra() As System.Data.DataRow = _ConnectionNameDT.Select()
            Dim connectionNames As List(Of String) = New List(Of String)

            Dim dr As System.Data.DataRow
            For Each dr In dra
                connectionNames.Add(dr(_ConnectionNameColumn).ToString())
            Next

            Return connectionNames.ToArray()

        End Function

        ''' <summary>
        ''' Distinct database names in first-seen order.
        ''' </summary>
        Public Function GetDatabaseNames() As String()
            Dim dra() As System.Data.DataRow = _ConnectionNameDT.Select()
            Dim databaseNames As List(Of String) = New List(Of String)

            Dim dr As System.Data.DataRow
            For Each dr In dra
                If Not databaseNames.Contains(dr(_DatabaseColumn).ToString()) Then
                    databaseNames.Add(dr(_DatabaseColumn).ToString())
                End If
            Next

            Return databaseNames.ToArray()

        End Function

        ''' <summary>
        ''' Distinct server names in first-seen order.
        ''' </summary>
        Public Function GetServerNames() As String()
            Dim dra() As System.Data.DataRow = _ConnectionNameDT.Select()
            Dim severNames As List(Of String) = New List(Of String)

            Dim dr As System.Data.DataRow
            For Each dr In dra
                If Not severNames.Contains(dr(_ServerColumn).ToString()) Then
                    severNames.Add(dr(_ServerColumn).ToString())
                End If
            Next

            Return severNames.ToArray()

        End Function

        ''' <summary>
        ''' Returns the name mapped to the pair if there is one. Otherwise it invents and registers
        ''' a name: database Northwind gives DatabaseNorthwind, or DatabaseNorthwind1 and upward if
        ''' that name already has a row, with apostrophes turned into underscores. An UNKNOWN type
        ''' throws instead, so lookups made with UNKNOWN succeed only for mapped pairs.
        ''' </summary>
        Public Function GetConnectionName(ByVal server As String, ByVal database As String, ByVal type As DatabaseConnection.ServerType) As String
            Dim newname As String
            Dim i As Integer
            Dim connectionNameHashKey As String = GetHashKey(server, database)

            If connectionNameHashKey <> "" Then
                If _ConnectionNameHT.ContainsKey(connectionNameHashKey) Then
                    Return _ConnectionNameHT(connectionNameHashKey)
                End If
            End If

            ' here we make name for connection
            If type = BaseClasses.Configuration.DatabaseConnection.ServerType.UNKNOWN Then
                Throw New System.Exception("Unknown server type!")
            Else

                i = 0

                Dim reservedChars As String() = New String() {"'"}
                newname = String.Format("Database{0}{1}", database, "")

                For Each s As String In reservedChars
                    newname = newname.Replace(s, "_")
                Next s

                If _ConnectionNameDT.Select("ConnectionName='" & SharedUtils.CorrectSQL(newname) & "'").Length > 0 Then
                    Do
                        i += 1
                    Loop While _ConnectionNameDT.Select("ConnectionName='" & SharedUtils.CorrectSQL(newname & CStr(i)) & "'").Length <> 0
                    newname = newname + CStr(i)
                End If
                ' With an empty server or database there is no key to find later, so each such
                ' call registers another name.
                Me.Add(newname, server, database, type)
                Return newname
            End If

        End Function

        Public Sub AddConnection(ByVal server As String, ByVal database As String, ByVal type As DatabaseConnection.ServerType)
            ' Registration happens inside GetConnectionName; the returned name is not used.
            Dim connectionName As String = GetConnectionName(server, database, type)
        End Sub

        Public Function ConnectionNameExist(ByVal connectionName As String) As Boolean
            Dim drs As System.Data.DataRow() = _ConnectionNameDT.Select("ConnectionName='" & SharedUtils.CorrectSQL(connectionName) & "'")
            Return drs.Length > 0
        End Function

        ''' <summary>
        ''' The first matching row wins; an unknown name gives "".
        ''' </summary>
        Public Function GetServerName(ByVal connectionName As String) As String
            Dim server As String
            server = ""
            Dim drs As System.Data.DataRow() = _ConnectionNameDT.Select("ConnectionName='" & SharedUtils.CorrectSQL(connectionName) & "'")
            If drs.Length > 0 Then
                server = drs(0)(_ServerColumn).ToString()
            End If
            Return server
        End Function

        ''' <summary>
        ''' The first matching row wins; an unknown name gives "".
        ''' </summary>
        Public Function GetDatabaseName(ByVal connectionName As String) As String
            Dim database As String
            database = ""
            Dim drs As System.Data.DataRow() = _ConnectionNameDT.Select("ConnectionName='" & SharedUtils.CorrectSQL(connectionName) & "'")
            If drs.Length > 0 Then
                database = drs(0)(_DatabaseColumn).ToString()
            End If
            Return database
        End Function

        ''' <summary>
        ''' Reads the type dictionary, so a row added with an empty connection name has no type here
        ''' and UNKNOWN is returned.
        ''' </summary>
        Public Function GetServerType(ByVal connectionName As String) As DatabaseConnection.ServerType
            If connectionName <> "" AndAlso _ServerTypeHT.ContainsKey(connectionName) Then
                Return _ServerTypeHT(connectionName)
            End If
            Return BaseClasses.Configuration.DatabaseConnection.ServerType.UNKNOWN
        End Function

        ''' <summary>
        ''' Exposes the live row collection, which MultiDBInfoManager reads directly.
        ''' </summary>
        Public Function Rows() As System.Data.DataRowCollection
            Return _ConnectionNameDT.Rows
        End Function

        ' DataTable storing information Server, Database, ConnectionName
        Private _ConnectionNameDT As System.Data.DataTable
        Private _ConnectionNameHT As Dictionary(Of String, String)
        Private _ServerTypeHT As Dictionary(Of String, DatabaseConnection.ServerType)

    End Class

#End Region

    ''' <summary>
    ''' Decides lazily whether display text needs schema, database and server. Each flag getter
    ''' recomputes all three from the Shared tables when Reset has been called since the last
    ''' computation, and otherwise returns the cached value.
    ''' </summary>
    Public Class MultiDBInfoManager

        Friend ReadOnly Property ShowSchema As Boolean
            Get
                ExecuteReset()
                Return _showSchema
            End Get
        End Property

        Friend ReadOnly Property ShowDatabase As Boolean
            Get
                ExecuteReset()
                Return _showDatabase
            End Get
        End Property

        Friend ReadOnly Property ShowServer As Boolean
            Get
                ExecuteReset()
                Return _showServer
            End Get
        End Property

        Friend Sub Reset()
            _reset = True
        End Sub

        Private _showSchema As Boolean = False
        Private _showDatabase As Boolean = False
        Private _showServer As Boolean = False

        ' _reset will be True after each change to the _NamingDT and such as add table, remove table, etc.
        Private _reset As Boolean = True

        ''' <summary>
        ''' With no tables loaded, every qualifier is shown. Otherwise each connection row is
        ''' compared with the first: a different database sets _showDatabase, and a different server
        ''' sets _showServer.
        ''' </summary>
        Private Sub ExecuteReset()

            Dim prevRow As System.Data.DataRow
            Dim prevConnectionName As String
            Dim prevDatabase As String
            Dim prevServer As String

            If Not _reset Then
                Return
            End If

            _showSchema = False
            _showDatabase = False
            _showServer = False

            ' We shouldn't have to loop through the tables in a naming table to find out if it's multi db, etc.
            ' This should be done in the naming manager itself since the data may come from multiple sources.
            If _NamingDT.Rows.Count = 0 Then
                _showSchema = True
                _showDatabase = True
                _showServer = True
                _reset = False
                Return
            End If

            ' A _NamingDT row is added only after Add has resolved its connection name, which
            ' registers one when needed, so row 0 of the registry exists here.
            prevRow = _ConnectionNamingDT.Rows()(0)
            prevConnectionName = prevRow(_ConnectionNameColumn).ToString()
            prevDatabase = prevRow(_DatabaseColumn).ToString()
            prevServer = prevRow(_ServerColumn).ToString()

            For Each dr As System.Data.DataRow In _ConnectionNamingDT.Rows()
                If prevDatabase <> dr(_DatabaseColumn).ToString() Then
                    _showDatabase = True
                End If

                If prevServer <> dr(_ServerColumn).ToString() Then
                    _showServer = True
                End If
            Next dr

            ' When both differ, the flags are rebuilt row by row against the first connection.
            ' Northwind on SRV1 and Sales on SRV2 share neither part, so no row sets _showServer
            ' and only the database is shown. Adding Northwind on SRV2 sets _showServer as well.
            If _showDatabase AndAlso _showServer Then
                _showDatabase = False
                _showServer = False

                ' need to check if there is a diff database in the same server or diff server with the same database
                For Each dr As System.Data.DataRow In _ConnectionNamingDT.Rows()
                    If prevDatabase <> dr(_DatabaseColumn).ToString() AndAlso prevServer = dr(_ServerColumn).ToString() Then
                        _showDatabase = True
                    End If
                    If prevDatabase = dr(_DatabaseColumn).ToString() AndAlso prevServer <> dr(_ServerColumn).ToString() Then
                        _showServer = True
                    End If
                    ' Until some row has set _showServer, every row visited sets _showDatabase,
                    ' including the first row compared with itself.
                    If Not _showServer Then
                        _showDatabase = True
                    End If
                Next
            End If

            ' The schema is shown when any table's schema differs from the first table's.
            Dim prevSch As String = _NamingDT.Rows(0)(_SchemaColumn).ToString()
            For Each dr As System.Data.DataRow In _NamingDT.Rows
                If prevSch <> dr(_SchemaColumn).ToString() Then
                    _showSchema = True
                End If
            Next

            _reset = False

        End Sub

    End Class

End Class

End Namespace
