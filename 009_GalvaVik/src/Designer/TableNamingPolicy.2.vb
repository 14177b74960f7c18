' Keeps the designer's naming registry for tables: it maps each table's unique name (connection
' name, "%", then schema.table) to its definition file, class code name, folder, menu name and
' quick selector page path, and it builds display text for tables and fields. Restart rebuilds the
' registry. It reloads known connections into the nested ConnectionNameDT, reads table definitions
' from disk and feeds each one through Add. Add fills two Shared DataTables: _NamingDT gets one
' row per call, and _Naming2DT keeps one row per unique name. When a lookup finds an empty code
' name, folder, menu or path, it calls InitializeNames to derive a unique default and then reads
' that value back. MultiDBInfoManager caches whether schema, database or server must appear in
' display text, and it recomputes after Add marks the cache stale.
Imports BaseClasses.Data
Imports BaseClasses.Configuration
Imports System.Collections.Generic
Imports System.Reflection
Imports System.Data.SqlClient

Namespace Designer

    ''' <summary>
    ''' To centralize the table, file naming.
    ''' </summary>
    Friend Class TableNamingPolicy
        Implements BaseClasses.Data.ITableNamingPolicy


#Region "Variables"
        ''' <summary>
        ''' Contains internal information about multiple databases
        ''' </summary>
        Private _MultiDBInfoMgr As New TableNamingPolicy.MultiDBInfoManager

        ''' <summary>
        ''' Column names used by _NamingDT, _Naming2DT and the connection table. The Select filter
        ''' strings below repeat the same names as literals (for example "TableUniqueName='...'"),
        ''' so renaming a constant also means editing those filters.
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
        ''' These three are used only by the nested ConnectionNameDT table; a nested class can read
        ''' the outer class's private members, so Private is enough.
        ''' </summary>
        Private Const _ServerColumn As String = "ServerName"
        Private Const _DatabaseColumn As String = "DatabaseName"
        Private Const _ServerTypeColumn As String = "ServerType"
        Friend Const _TypeColumn As String = "Type"

        ''' <summary>
        ''' One connection registry is shared by every instance of the class; it is cleared and
        ''' reloaded from the application's connection list on each Restart.
        ''' </summary>
        Private Shared _ConnectionNamingDT As New ConnectionNameDT

        ''' <summary>
        ''' Holds one row per Add call: schema, bare table name, unique name, definition file name,
        ''' connection name and table type. It is made case-sensitive on the first Restart, so file
        ''' and table lookups must match the stored casing exactly.
        ''' </summary>
        Private Shared _NamingDT As New DataTable("Naming")

        ''' <summary>
        ''' Contains user changeable items. All names capitalized, not including the parameters when it's a SP.
        ''' </summary>
        Private Shared _Naming2DT As New DataTable("Naming2")

#End Region


        ''' <summary>
        ''' Start or restart
        ''' Should be called every time necessary to update the file naming/tnames information.
        ''' </summary>
        Friend Sub Restart()
            ' The tables are Shared and outlive any single call, so their columns are created only
            ' on the first Restart; later calls only empty the rows.
            If _Naming2DT.Columns.Count = 0 Then
                _Naming2DT.Columns.Add(New DataColumn(_FolderNameColumn, GetType(String)))
                _Naming2DT.Columns.Add(New DataColumn(_MenuNameColumn, GetType(String)))
                _Naming2DT.Columns.Add(New DataColumn(_QSPathColumn, GetType(String)))
                _Naming2DT.Columns.Add(New DataColumn(_QSLowerCaseFileNameColumn, GetType(String)))
                _Naming2DT.Columns.Add(New DataColumn(_QSPathColumnWithParams, GetType(String)))
                _Naming2DT.Columns.Add(New DataColumn(_TableCodeNameColumn, GetType(String)))
                _Naming2DT.Columns.Add(New DataColumn(_TableUniqueNameColumn, GetType(String)))
            End If

            ' Clearing _Naming2DT drops every folder, menu and path set so far; the Add loop below
            ' restores them from the definitions on disk.
            _Naming2DT.Clear()

            ' Connections are reloaded before any definition is added because Add resolves each
            ' definition's server and database to a connection name through this registry. A pair
            ' missing from the registry at that point would get a freshly generated name instead
            ' of its configured one.
            _ConnectionNamingDT.Clear()
            _ConnectionNamingDT.Start()

            ' Get the table definitions from the file system.
            Dim tdfs As Dictionary(Of String, SchemaManagement.XmlTableDefinition) = ApplicationFunctions.GetTableDefinitionsFromFileSystem(True)

            ' The same one-time column setup as above; the Type column stores the TABLETYPES enum
            ' value itself.
            If _NamingDT.Columns.Count = 0 Then
                _NamingDT.Columns.Add(New DataColumn(_SchemaColumn, GetType(String)))
                _NamingDT.Columns.Add(New DataColumn(_TableColumn, GetType(String)))
                _NamingDT.Columns.Add(New DataColumn(_FileNameColumn, GetType(String)))
                _NamingDT.Columns.Add(New DataColumn(_TableUniqueNameColumn, GetType(String)))
                _NamingDT.Columns.Add(New DataColumn(_ConnectionNameColumn, GetType(String)))
                _NamingDT.Columns.Add(New DataColumn(_TypeColumn, GetType(Definition.TABLETYPES)))
                ' DataTable.CaseSensitive defaults to False, so this makes every Select on
                ' _NamingDT compare strings with case, unlike _Naming2DT and the connection table,
                ' which keep the default.
                _NamingDT.CaseSensitive = True
            End If

            _NamingDT.Clear()

            ' The dictionary key is the definition's file name or path and the value is the parsed
            ' definition; a Nothing result leaves the naming table empty.
            If Not tdfs Is Nothing Then
                For Each pair As KeyValuePair(Of String, SchemaManagement.XmlTableDefinition) In tdfs
                    Add(pair.Value, pair.Key)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Interface members like this one only forward to the Friend method with the same purpose,
        ''' so behaviour changes belong in the Friend versions.
        ''' </summary>
        Sub RestartITableNamingPolicy() Implements BaseClasses.Data.ITableNamingPolicy.Restart
            Restart()
        End Sub

        ''' <summary>
        ''' After we read the table definitions, add them to this class.
        ''' </summary>
        Friend Sub Add(ByVal tdf As SchemaManagement.XmlTableDefinition, ByVal filename As String)
            ' A Nothing definition is ignored, so callers may pass it without checking.
            If tdf Is Nothing Then
                Return
            End If
            ' Keys from the file system may be full paths, but only the bare file name is stored:
            ' "...\Orders.xml" becomes "Orders.xml". That bare name is what
            ' GetTableUniqueNameFromFileName and TbfCreated match against.
            If filename.Contains("\") Then
                filename = (New System.IO.FileInfo(filename)).Name
            End If
            ' Add the information to the _NamingDT
            Dim dr As DataRow = _NamingDT.NewRow()
            ' Nothing server or database names become "". An empty server or database produces no
            ' hash key in the registry, so such a definition reaches the name-generating path
            ' rather than finding an existing connection.
            Dim server As String = If(tdf.Connection.DatabaseServer Is Nothing, "", tdf.Connection.DatabaseServer)
            Dim db As String = If(tdf.Connection.DatabaseName Is Nothing, "", tdf.Connection.DatabaseName)
            dr(_SchemaColumn) = If(tdf.Owner Is Nothing, "", tdf.Owner)
            ' The definition's TableName already holds the unique name, and the bare table part is
            ' split out for TableColumn. If the unique name's connection prefix is not registered,
            ' the whole unique name is stored as the table name.
            dr(_TableColumn) = GetTableNameFromTableUniqueName(tdf.TableName)
            dr(_TableUniqueNameColumn) = tdf.TableName
            dr(_FileNameColumn) = filename
            ' Passing the real server type lets an unregistered server/database pair be registered
            ' here. The lookups that pass -1 would throw for such a pair instead.
            dr(_ConnectionNameColumn) = _ConnectionNamingDT.GetConnectionName(server, db, tdf.Connection.TypeOfServer)
            dr(_TypeColumn) = tdf.Type
            ' Rows are appended without a duplicate check: adding the same definition twice leaves
            ' two rows, and the lookups below take the first match.
            _NamingDT.Rows.Add(dr)

            ' Next, add to the _Naming2DT
            Dim rowsDr() As DataRow = _Naming2DT.Select("TableUniqueName='" + SharedUtils.CorrectSQL(tdf.TableName) + "'")
            If rowsDr.Length = 0 Then
                dr = _Naming2DT.NewRow()
                _Naming2DT.Rows.Add(dr)
            Else
                dr = rowsDr(0)
            End If
            dr(_FolderNameColumn) = tdf.FolderName
            dr(_MenuNameColumn) = tdf.MenuName
            dr(_QSPathColumn) = tdf.QSPath
            ' Derives the lowercase page name without folder or extension. For
            ' "../Orders/OrdersQuickSelector.aspx", the start is just after the last "/", and the
            ' length is the total length minus that slash position minus 6, which drops the
            ' five-character ".aspx" and gives "ordersquickselector". The path must end in a
            ' five-character extension for this to hold.
            dr(_QSLowerCaseFileNameColumn) = tdf.QSPath.ToLowerInvariant.Substring(tdf.QSPath.LastIndexOf("/"c) + 1, tdf.QSPath.Length - tdf.QSPath.LastIndexOf("/"c) - 6)
            dr(_TableCodeNameColumn) = tdf.TableCodeName
            dr(_TableUniqueNameColumn) = tdf.TableName

            ' A new definition can change whether schema, database or server must be shown, so the
            ' cached display flags are marked stale and recomputed on the next read.
            _MultiDBInfoMgr.Reset()
        End Sub

        ''' <summary>
        ''' Returns the possible tableUniqueName for the given column name and value.
        ''' </summary>
        ''' <param name="columnName">name of a column in _NamingDT.</param>
        ''' <param name="value">The value for the columnName.</param>
        ''' <returns>Possible tableUniqueName given the value and columnName</returns>
        Friend Function GetDataTableValue(ByVal columnName As String, ByVal value As String) As String
            ' Empty column or value returns "" without querying. columnName is placed into the
            ' filter unquoted, so it must be a real _NamingDT column name; the value goes through
            ' CorrectSQL before being quoted. Matching is case-sensitive and the first matching
            ' row wins.
            If columnName <> "" AndAlso value <> "" Then
                Dim rows() As DataRow = _NamingDT.Select(columnName & "='" & SharedUtils.CorrectSQL(value) & "'")
                If rows.Count > 0 Then
                    Return rows(0)(_TableUniqueNameColumn).ToString
                End If
            End If
            Return ""
        End Function

        Function GetDataTableValueITableNamingPolicy(ByVal columnName As String, ByVal value As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetDataTableValue
            Return GetDataTableValue(columnName, value)
        End Function

        ''' <summary>
        ''' Removes every row for the unique name from both tables. A later code-name, folder, menu
        ''' or path lookup for the same name creates a new _Naming2DT row with fresh defaults
        ''' through InitializeNames.
        ''' </summary>
        Friend Sub RemoveTable(ByVal tableUniqueName As String)
            Dim rows() As DataRow = _NamingDT.Select("TableUniqueName='" & SharedUtils.CorrectSQL(tableUniqueName) & "'")
            For Each dr As DataRow In rows
                _NamingDT.Rows.Remove(dr)
            Next

            rows = _Naming2DT.Select("TableUniqueName='" & SharedUtils.CorrectSQL(tableUniqueName) & "'")
            For Each dr As DataRow In rows
                _Naming2DT.Rows.Remove(dr)
            Next
        End Sub

        ''' <summary>
        ''' Returns only the file name (eg "tablename.xml"); Does not guarantee that the file does not exists. Upuntil we edit the file naming policies
        ''' or fix a bug in this method, use this method to name the tbf file names.
        ''' </summary>
        ''' <returns>A string file name</returns>
        Private Function GetTbfFileNameByNamingPolicy(ByVal tableName As String) As String
            ' A table named AppInfo gets a 1 appended, so its definition file is AppInfo1.xml
            ' rather than AppInfo.xml.
            If BaseClasses.Utils.StringUtils.InvariantEquals(tableName, "AppInfo", True) Then
                tableName = tableName & "1"
            End If
            ' The helper replaces characters in the table name using "_" as the substitute. This
            ' name is not checked against the disk; GetTbfFileName adds the numbering that does
            ' that.
            Return NamingPolicy.SubstituteNonAlphaNumericSpace(tableName, "_"c) & ".xml"
        End Function

        ''' <returns>file name. Returns "" if unknown.</returns>
        Friend Function GetTbfFileName(ByVal tableUniqueName As String) As String
            ' Splits the unique name back into server, database, schema and table for the
            ' four-part overload. An unrecognised prefix yields an empty server and database,
            ' which makes that overload's connection lookup throw.
            Dim server As String = GetServerNameFromTableUniqueName(tableUniqueName)
            Dim db As String = GetDatabaseNameFromTableUniqueName(tableUniqueName)
            Dim schema As String = GetSchemaNameFromTableUniqueName(tableUniqueName)
            Dim table As String = GetTableNameFromTableUniqueName(tableUniqueName)
            Return GetTbfFileName(server, db, schema, table)
        End Function

        Function GetTbfFileNameITableNamingPolicy(ByVal tableUniqueName As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetTbfFileName
            Return GetTbfFileName(tableUniqueName)
        End Function

        ''' <summary>
        ''' Returns whether the TBF file is created for this table
        ''' </summary>
        Friend Function TbfCreated(ByVal tableUniqueName As String) As Boolean
            ' True only when the table has a row in _NamingDT and its recorded file is present in
            ' the data access folder. A table whose definition was never added returns False even
            ' if a file with the policy name exists. The same -1 lookup means an unregistered pair
            ' throws.
            Dim server As String = GetServerNameFromTableUniqueName(tableUniqueName)
            Dim db As String = GetDatabaseNameFromTableUniqueName(tableUniqueName)
            Dim schema As String = GetSchemaNameFromTableUniqueName(tableUniqueName)
            Dim table As String = GetTableNameFromTableUniqueName(tableUniqueName)
            Dim connName As String = _ConnectionNamingDT.GetConnectionName(server, db, -1)
            ' Lookup is by connection, schema and bare table name rather than by unique name, and
            ' it compares with case because _NamingDT is case-sensitive.
            Dim drs() As DataRow = _NamingDT.Select("ConnectionName='" + SharedUtils.CorrectSQL(connName) + "' and SchemaName='" + SharedUtils.CorrectSQL(schema) + "' and TableName='" + SharedUtils.CorrectSQL(table) + "'")
            If drs.Count > 0 Then
                Dim filename As String = drs(0)(_FileNameColumn).ToString
                If System.IO.File.Exists(CommonUtils.GetDataAccessPath("", filename)) Then
                    Return True
                End If
            End If
            Return False
        End Function

        Function TbfCreatedITableNamingPolicy(ByVal tableUniqueName As String) As Boolean Implements BaseClasses.Data.ITableNamingPolicy.TbfCreated
            Return TbfCreated(tableUniqueName)
        End Function

        ''' <summary>
        ''' Returns only the file name (eg "tablename.xml"); Guarantees that the file does not exists yet.
        ''' </summary>
        ''' <returns>file name. Returns "" if unknown.</returns>
        Friend Function GetTbfFileName(ByVal server As String, ByVal database As String, ByVal schema As String, ByVal table As String) As String
            ' Passing -1 means no connection is created here: the server/database pair must
            ' already be registered, otherwise GetConnectionName throws "Unknown server type!".
            Dim connName As String = _ConnectionNamingDT.GetConnectionName(server, database, -1)
            Dim drs() As DataRow = _NamingDT.Select("ConnectionName='" + SharedUtils.CorrectSQL(connName) + "' and SchemaName='" + SharedUtils.CorrectSQL(schema) + "' and TableName='" + SharedUtils.CorrectSQL(table) + "'")
            ' A table with a recorded definition keeps its existing file name, and the disk is not
            ' checked in that case.
            If drs.Count > 0 Then
                Return drs(0)(_FileNameColumn).ToString
            Else
                Dim tbfFileName As String = GetTbfFileNameByNamingPolicy(table)

                ' Probes the data access folder for the policy name and then for numbered
                ' variants: if Orders.xml exists it tries Orders1.xml, then Orders2.xml, and
                ' returns the first name that has no file on disk.
                Dim count As Integer = 1
                While System.IO.File.Exists(CommonUtils.GetDataAccessPath("", tbfFileName))
                    tbfFileName = GetTbfFileNameByNamingPolicy(table).Replace(".xml", count.ToString & ".xml")
                    count += 1
                End While
                Return tbfFileName
            End If
        End Function

        Function GetTbfFileNameITableNamingPolicy(ByVal server As String, ByVal database As String, ByVal schema As String, ByVal table As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetTbfFileName
            Return GetTbfFileName(server, database, schema, table)
        End Function

        ''' <summary>
        ''' _Naming2DT keeps the default case-insensitive comparison, so code names that differ only
        ''' in case match the same row. The first match wins, and "" means no table uses that code
        ''' name.
        ''' </summary>
        Friend Function GetTableUniqueNameFromTableCodeName(ByVal tableCodeName As String) As String
            Dim rows() As DataRow = _Naming2DT.Select("TableCodeName='" & SharedUtils.CorrectSQL(tableCodeName) & "'")
            If rows.Count > 0 Then
                Return rows(0)(_TableUniqueNameColumn).ToString
            End If

            Return ""
        End Function

        Function GetTableUniqueNameFromTableCodeName1(ByVal tableCodeName As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetTableUniqueNameFromTableCodeName
            Return GetTableUniqueNameFromTableCodeName(tableCodeName)
        End Function

        Friend Function GetTableUniqueNameFromFileName(ByVal filename As String) As String
            ' Accepts a name with or without the extension, so "Orders" and "Orders.xml" both look
            ' up "Orders.xml". The EndsWith check is case-sensitive, so "Orders.XML" becomes
            ' "Orders.XML.xml".
            If Not filename.EndsWith(".xml") Then
                filename = filename + ".xml"
            End If
            Dim rows() As DataRow = _NamingDT.Select("FileName='" & SharedUtils.CorrectSQL(filename) & "'")
            If rows.Count > 0 Then
                Return rows(0)(_TableUniqueNameColumn).ToString
            End If

            Return ""
        End Function

        Function GetTableUniqueNameFromFileNameITableNamingPolicy(ByVal filename As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetTableUniqueNameFromFileName
            Return GetTableUniqueNameFromFileName(filename)
        End Function

        ''' <summary>
        ''' Returns the full path for a table file
        ''' </summary>
        ''' <param name="server">Server name</param>
        ''' <param name="database">Database name</param>
        ''' <param name="schema">Schema name</param>
        ''' <param name="table">Table name</param>
        ''' <returns>Returns "" if the file is not found</returns>
        Friend Function GetTbfFilePath(ByVal server As String, ByVal database As String, ByVal schema As String, ByVal table As String) As String
            ' An unknown table gets a new, unused name from GetTbfFileName, so the returned path
            ' may not exist yet.
            Dim tbfFile As String = GetTbfFileName(server, database, schema, table)

            Return CommonUtils.GetDataAccessPath("", tbfFile)
        End Function

        Function GetTbfFilePathITableNamingPolicy(ByVal server As String, ByVal database As String, ByVal schema As String, ByVal table As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetTbfFilePath
            Return GetTbfFilePath(server, database, schema, table)
        End Function

        Friend Function GetTableUniqueName(ByVal server As String, ByVal database As String, ByVal schema As String, ByVal table As String) As String
            ' Resolves the pair through the registry with -1, so an unregistered server/database
            ' throws instead of creating a connection.
            Dim connectionName As String = _ConnectionNamingDT.GetConnectionName(server, database, -1)

            Return GetTableUniqueName(connectionName, schema, table)
        End Function

        Function GetTableUniqueName1(ByVal server As String, ByVal database As String, ByVal schema As String, ByVal table As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetTableUniqueName
            Return GetTableUniqueName(server, database, schema, table)
        End Function

        ''' <summary>
        ''' Builds connection%schema.table: "DatabaseShop", "dbo", "Orders" gives
        ''' "DatabaseShop%dbo.Orders". An empty schema drops the dot ("DatabaseShop%Orders"). An
        ''' empty connection drops both prefix and "%", and the parsing methods below then do not
        ''' treat the result as a unique name.
        ''' </summary>
        Friend Function GetTableUniqueName(ByVal connectionName As String, ByVal schema As String, ByVal table As String) As String
            Dim result As String = ""
            If connectionName <> "" Then
                result = connectionName + "%"
            End If
            If connectionName <> "" Then
                result = connectionName + "%"
            End If

            If schema = "" Then
                result = result + table
            Else
                result = result + schema + "." + table
            End If
            Return result
        End Function

        Function GetTableUniqueName1(ByVal connectionName As String, ByVal schema As String, ByVal table As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetTableUniqueName
            Return GetTableUniqueName(connectionName, schema, table)
        End Function

        ''' <summary>
        ''' Fills any empty code name, folder, menu or quick selector path for the unique name with
        ''' a default that no other _Naming2DT row already uses, creating the row first if needed.
        ''' Values already set are kept. The folder is settled before the path because the path is
        ''' built from it.
        ''' </summary>
        Private Sub InitializeNames(ByVal tableUniqueName As String)
            Dim rows() As DataRow = _Naming2DT.Select("TableUniqueName='" & SharedUtils.CorrectSQL(tableUniqueName) & "'")
            Dim dr As DataRow
            If rows.Count = 0 Then
                dr = _Naming2DT.NewRow()
                dr(_TableUniqueNameColumn) = tableUniqueName
                _Naming2DT.Rows.Add(dr)
            Else
                dr = rows(0)
            End If
            ' Defaults derive from the bare table name, or from the whole input when its
            ' connection prefix is not registered.
            Dim tableName As String = GetTableNameFromTableUniqueName(tableUniqueName)
            ' Table code name
            If Not dr(_TableCodeNameColumn) Is Nothing AndAlso dr(_TableCodeNameColumn).ToString <> "" Then
            Else
                ' A code name must differ from every other row's and from the reserved words
                ' roles, table and base, which are compared in lower case. On a clash the smallest
                ' free suffix from 1 is added: if Orders and Orders1 are both taken the result is
                ' Orders2, and Table becomes Table1 when that is free. The _Naming2DT checks
                ' ignore case.
                Dim tableCodeName As String = GetTableCodeNameByNamingPolicy(tableName)
                Dim reserved() As String = New String() {"roles", "table", "base"}
                If _Naming2DT.Select("TableCodeName='" & SharedUtils.CorrectSQL(tableCodeName) & "'").Length > 0 OrElse reserved.Contains(GetTableCodeNameByNamingPolicy(tableName).ToLower) Then
                    Dim i As Integer = 1
                    While _Naming2DT.Select("TableCodeName='" & SharedUtils.CorrectSQL(GetTableCodeNameByNamingPolicy(tableName) + i.ToString) & "'").Length > 0
                        i += 1
                    End While
                    tableCodeName = GetTableCodeNameByNamingPolicy(tableName) + i.ToString
                End If
                dr(_TableCodeNameColumn) = tableCodeName
            End If

            ' Folder Name
            If Not dr(_FolderNameColumn) Is Nothing AndAlso dr(_FolderNameColumn).ToString <> "" Then
            Else
                ' Folder names follow the same numbering without a reserved list: the first free
                ' name of Name, Name1, Name2 and so on, checked case-insensitively against
                ' _Naming2DT.
                Dim folderName As String = GetFolderNameByNamingPolicy(tableName)
                If _Naming2DT.Select("FolderName='" & SharedUtils.CorrectSQL(folderName) & "'").Length > 0 Then
                    Dim i As Integer = 1
                    While _Naming2DT.Select("FolderName='" & SharedUtils.CorrectSQL(GetFolderNameByNamingPolicy(tableName) + i.ToString) & "'").Length > 0
                        i += 1
                    End While
                    folderName = GetFolderNameByNamingPolicy(tableName) + i.ToString
                End If
                dr(_FolderNameColumn) = folderName
            End If

            ' Menu Name
            If Not dr(_MenuNameColumn) Is Nothing AndAlso dr(_MenuNameColumn).ToString <> "" Then
            Else
                ' Menu names use the same first-free numbering, based on the UI form of the table
                ' name.
                Dim menuName As String = GetMenuNameByNamingPolicy(tableName)
                If _Naming2DT.Select("MenuName='" & SharedUtils.CorrectSQL(menuName) & "'").Length > 0 Then
                    Dim i As Integer = 1
                    While _Naming2DT.Select("MenuName='" & SharedUtils.CorrectSQL(GetMenuNameByNamingPolicy(tableName) + i.ToString) & "'").Length > 0
                        i += 1
                    End While
                    menuName = GetMenuNameByNamingPolicy(tableName) + i.ToString
                End If
                dr(_MenuNameColumn) = menuName
            End If

            ' QSPath
            If Not dr(_QSPathColumn) Is Nothing AndAlso dr(_QSPathColumn).ToString <> "" Then
            Else
                ' The table is passed in so the page name avoids quick selector names other rows
                ' already hold. The full path, query string included, is stored first; QSPath then
                ' keeps only the part up to ".aspx", so "../Orders/X.aspx?a=1" stores
                ' "../Orders/X.aspx".
                Dim qsPathWithParams As String = GetQSPathByNamingPolicy(tableName, dr(_FolderNameColumn).ToString, _Naming2DT)
                dr(_QSPathColumnWithParams) = qsPathWithParams
                If qsPathWithParams.Contains(".aspx?") Then
                    qsPathWithParams = qsPathWithParams.Substring(0, qsPathWithParams.IndexOf(".aspx?"))
                    qsPathWithParams += ".aspx"
                End If
                dr(_QSPathColumn) = qsPathWithParams
                ' The same five-character-extension arithmetic as in Add, giving the lowercase
                ' page name that GetTableUniqueNameFromQSFileName searches.
                dr(_QSLowerCaseFileNameColumn) = qsPathWithParams.ToLowerInvariant.Substring(qsPathWithParams.LastIndexOf("/"c) + 1, qsPathWithParams.Length - qsPathWithParams.LastIndexOf("/"c) - 6)
            End If
        End Sub

        ''' <returns>"" when not set.</returns>
        Friend Function GetTableCodeNameFromTableUniqueName(ByVal tableUniqueName As String) As String
            ' Only a unique name whose text before the first "%" is a registered connection is
            ' accepted; anything else returns "" without creating a row.
            If tableUniqueName <> "" AndAlso tableUniqueName.Contains("%") AndAlso _ConnectionNamingDT.ConnectionNameExist(tableUniqueName.Substring(0, tableUniqueName.IndexOf("%"))) Then
            Else
                Return ""
            End If

            Dim tableCodeName As String
            Dim rows() As DataRow = _Naming2DT.Select("TableUniqueName='" & SharedUtils.CorrectSQL(tableUniqueName) & "'")
            If rows.Count > 0 Then
                tableCodeName = rows(0)(_TableCodeNameColumn).ToString
            End If

            ' An empty or missing code name makes InitializeNames store a default, and the
            ' recursive call then reads that stored value.
            If tableCodeName = "" Then
                InitializeNames(tableUniqueName)
                Return GetTableCodeNameFromTableUniqueName(tableUniqueName)
            End If

            Return tableCodeName
        End Function

        Function GetTableCodeNameFromTableUniqueName1(ByVal tableUniqueName As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetTableCodeNameFromTableUniqueName
            Return GetTableCodeNameFromTableUniqueName(tableUniqueName)
        End Function

        ''' <summary>
        ''' Returns the QS Path with .aspx without the possible query string parameters.
        ''' </summary>
        Friend Function GetQSPathFromTableUniqueName(ByVal tableUniqueName As String) As String
            ' Uses the same validity guard and lazy fill as GetTableCodeNameFromTableUniqueName.
            ' InitializeNames and SetQSPath store QSPath without the query string, while Add
            ' stores the definition's QSPath as given.
            If tableUniqueName <> "" AndAlso tableUniqueName.Contains("%") AndAlso _ConnectionNamingDT.ConnectionNameExist(tableUniqueName.Substring(0, tableUniqueName.IndexOf("%"))) Then
            Else
                Return ""
            End If

            Dim out As String
            Dim rows() As DataRow = _Naming2DT.Select("TableUniqueName='" & SharedUtils.CorrectSQL(tableUniqueName) & "'")
            If rows.Count > 0 Then
                out = rows(0)(_QSPathColumn).ToString
            End If

            If out = "" Then
                InitializeNames(tableUniqueName)
                Return GetQSPathFromTableUniqueName(tableUniqueName)
            End If

            Return out
        End Function

        Function GetQSPathFromTableUniqueName1(ByVal tableUniqueName As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetQSPathFromTableUniqueName
            Return GetQSPathFromTableUniqueName(tableUniqueName)
        End Function

        Friend Function GetFolderNameFromTableUniqueName(ByVal tableUniqueName As String) As String
            ' Same guard and lazy fill as the code-name lookup, returning the folder stored or
            ' derived for the table.
            If tableUniqueName <> "" AndAlso tableUniqueName.Contains("%") AndAlso _ConnectionNamingDT.ConnectionNameExist(tableUniqueName.Substring(0, tableUniqueName.IndexOf("%"))) Then
            Else
                Return ""
            End If

            Dim out As String
            Dim rows() As DataRow = _Naming2DT.Select("TableUniqueName='" & SharedUtils.CorrectSQL(tableUniqueName) & "'")
            If rows.Count > 0 Then
                out = rows(0)(_FolderNameColumn).ToString
            End If

            If out = "" Then
                InitializeNames(tableUniqueName)
                Return GetFolderNameFromTableUniqueName(tableUniqueName)
            End If

            Return out
        End Function

        Function GetFolderNameFromTableUniqueName1(ByVal tableUniqueName As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetFolderNameFromTableUniqueName
            Return GetFolderNameFromTableUniqueName(tableUniqueName)
        End Function

        Friend Function GetMenuNameFromTableUniqueName(ByVal tableUniqueName As String) As String
            ' Same guard and lazy fill as the code-name lookup, returning the menu name stored or
            ' derived for the table.
            If tableUniqueName <> "" AndAlso tableUniqueName.Contains("%") AndAlso _ConnectionNamingDT.ConnectionNameExist(tableUniqueName.Substring(0, tableUniqueName.IndexOf("%"))) Then
            Else
                Return ""
            End If

            Dim out As String
            Dim rows() As DataRow = _Naming2DT.Select("TableUniqueName='" & SharedUtils.CorrectSQL(tableUniqueName) & "'")
            If rows.Count > 0 Then
                out = rows(0)(_MenuNameColumn).ToString
            End If
            If out = "" Then
                InitializeNames(tableUniqueName)
                Return GetMenuNameFromTableUniqueName(tableUniqueName)
            End If

            Return out
        End Function

        Function GetMenuNameFromTableUniqueName1(ByVal tableUniqueName As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetMenuNameFromTableUniqueName
            Return GetMenuNameFromTableUniqueName(tableUniqueName)
        End Function


        Friend Function GetTbfFileNameFromTableUniqueName(ByVal tableUniqueName As String) As String
            ' Unlike GetTbfFileName(tableUniqueName), an unrecognised unique name returns "" here
            ' rather than reaching the lookup that throws.
            If tableUniqueName <> "" AndAlso tableUniqueName.Contains("%") AndAlso _ConnectionNamingDT.ConnectionNameExist(tableUniqueName.Substring(0, tableUniqueName.IndexOf("%"))) Then
            Else
                Return ""
            End If

            Dim server As String = GetServerNameFromTableUniqueName(tableUniqueName)
            Dim db As String = GetDatabaseNameFromTableUniqueName(tableUniqueName)
            Dim schema As String = GetSchemaNameFromTableUniqueName(tableUniqueName)
            Dim table As String = GetTableNameFromTableUniqueName(tableUniqueName)
            Return GetTbfFileName(server, db, schema, table)
        End Function

        Function GetTbfFileNameFromTableUniqueName1(ByVal tableUniqueName As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetTbfFileNameFromTableUniqueName
            Return GetTbfFileNameFromTableUniqueName(tableUniqueName)
        End Function

        ''' <returns>"" if tableUniqueName is invalid</returns>
        Friend Function GetConnectionNameFromTableUniqueName(ByVal tableUniqueName As String) As String
            ' Returns the text before the first "%": "DatabaseShop%dbo.Orders" gives
            ' "DatabaseShop". Split with a limit of 2 leaves any later "%" inside the table part.
            If tableUniqueName <> "" AndAlso tableUniqueName.Contains("%") AndAlso _ConnectionNamingDT.ConnectionNameExist(tableUniqueName.Substring(0, tableUniqueName.IndexOf("%"))) Then
            Else
                Return ""
            End If

            Dim tempStrs() As String
            tempStrs = tableUniqueName.Split(New [String]() {"%"}, 2, StringSplitOptions.RemoveEmptyEntries)

            If tempStrs.Length > 1 Then
                Return tempStrs(0)
            End If
            Return ""
        End Function

        Function GetConnectionNameFromTableUniqueName1(ByVal tableUniqueName As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetConnectionNameFromTableUniqueName
            Return GetConnectionNameFromTableUniqueName(tableUniqueName)
        End Function

        ''' <summary>
        ''' The server comes from the registry row for the connection prefix; an invalid unique name
        ''' gives "" without a registry lookup.
        ''' </summary>
        Friend Function GetServerNameFromTableUniqueName(ByVal tableUniqueName As String) As String
            Dim connName As String = GetConnectionNameFromTableUniqueName(tableUniqueName)
            If connName = "" Then
                Return ""
            End If
            Return _ConnectionNamingDT.GetServerName(connName)
        End Function

        Function GetServerNameFromTableUniqueName1(ByVal tableUniqueName As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetServerNameFromTableUniqueName
            Return GetServerNameFromTableUniqueName(tableUniqueName)
        End Function

        Friend Function GetServerNameFromConnectionName(ByVal connectionName As String) As String
            If connectionName = "" Then
                Return ""
            End If
            Return _ConnectionNamingDT.GetServerName(connectionName)
        End Function

        Function GetServerNameFromConnectionNameITableNamingPolicy(ByVal connectionName As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetServerNameFromConnectionName
            Return GetServerNameFromConnectionName(connectionName)
        End Function

        Friend Function GetDatabaseNameFromConnectionName(ByVal connectionName As String) As String
            If connectionName = "" Then
                Return ""
            End If
            Return _ConnectionNamingDT.GetDatabaseName(connectionName)
        End Function

        Function GetDatabaseNameFromConnectionName1(ByVal connectionName As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetDatabaseNameFromConnectionName
            Return GetDatabaseNameFromConnectionName(connectionName)
        End Function

        ''' <summary>
        ''' The database comes from the registry row for the connection prefix; an invalid unique
        ''' name gives "".
        ''' </summary>
        Friend Function GetDatabaseNameFromTableUniqueName(ByVal tableUniqueName As String) As String
            Dim connName As String = GetConnectionNameFromTableUniqueName(tableUniqueName)
            If connName = "" Then
                Return ""
            End If
            Return _ConnectionNamingDT.GetDatabaseName(connName)
        End Function

        Function GetDatabaseNameFromTableUniqueName1(ByVal tableUniqueName As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetDatabaseNameFromTableUniqueName
            Return GetDatabaseNameFromTableUniqueName(tableUniqueName)
        End Function

        ''' <summary>
        ''' -1 stands for an unknown server type, the same value the registry returns for names it
        ''' does not hold.
        ''' </summary>
        Friend Function GetServerTypeFromConnectionName(ByVal connectionName As String) As DatabaseConnection.ServerType
            If connectionName = "" Then
                Return -1
            End If
            Return _ConnectionNamingDT.GetServerType(connectionName)
        End Function

        Function GetServerTypeFromConnectionNameITableNamingPolicy(ByVal connectionName As String) As DatabaseConnection.ServerType Implements BaseClasses.Data.ITableNamingPolicy.GetServerTypeFromConnectionName
            Return GetServerTypeFromConnectionName(connectionName)
        End Function

        Friend Function GetServerTypeFromTableUniqueName(ByVal tableUniqueName As String) As DatabaseConnection.ServerType
            Dim connName As String = GetConnectionNameFromTableUniqueName(tableUniqueName)
            If connName = "" Then
                Return -1
            End If
            Return _ConnectionNamingDT.GetServerType(connName)
        End Function

        Function GetServerTypeFromTableUniqueName1(ByVal tableUniqueName As String) As DatabaseConnection.ServerType Implements BaseClasses.Data.ITableNamingPolicy.GetServerTypeFromTableUniqueName
            Return GetServerTypeFromTableUniqueName(tableUniqueName)
        End Function

        ''' <returns>Depending on the database connections, returns either the database name or "database on server"</returns>
        Friend Function GetDatabaseAndServerDisplayText(ByVal server As String, ByVal database As String) As String
            ' Returns only the database name unless another registered connection has the same
            ' database name on a different server; then the server is added. With connections to
            ' Shop on SQL1 and on SQL2, asking for SQL1 gives "Shop on SQL1". The connection's own
            ' row never sets the flag because its server matches. The pair is resolved with -1, so
            ' it must be registered.
            Dim conns() As String = _ConnectionNamingDT.GetConnectionNames()
            Dim servers() As String = _ConnectionNamingDT.GetServerNames()

            Dim seenDuplicates As Boolean

            Dim connName As String = _ConnectionNamingDT.GetConnectionName(server, database, -1)
            Dim sv As String = _ConnectionNamingDT.GetServerName(connName)
            Dim db As String = _ConnectionNamingDT.GetDatabaseName(connName)
            seenDuplicates = False
            For Each conn As String In conns
                If db = _ConnectionNamingDT.GetDatabaseName(conn) Then
                    If sv <> _ConnectionNamingDT.GetServerName(conn) Then
                        seenDuplicates = True
                    End If
                End If
            Next

            If seenDuplicates Then
                Return database + " on " + server
            End If
            Return database
        End Function

        Function GetDatabaseAndServerDisplayText1(ByVal server As String, ByVal database As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetDatabaseAndServerDisplayText
            Return GetDatabaseAndServerDisplayText(server, database)
        End Function

        Friend Function GetSchemaNameFromTableUniqueName(ByVal tableUniqueName As String) As String
            If tableUniqueName <> "" AndAlso tableUniqueName.Contains("%") AndAlso _ConnectionNamingDT.ConnectionNameExist(tableUniqueName.Substring(0, tableUniqueName.IndexOf("%"))) Then
            Else
                Return ""
            End If

            ' Splits after the first "%" and then on every ".", returning the first piece only
            ' when there are at least two: "DatabaseShop%dbo.Orders" gives "dbo", and
            ' "DatabaseShop%Orders" gives "".
            Dim tempStrs(), tblNameAndBelow As String
            tempStrs = tableUniqueName.Split(New [String]() {"%"}, 2, StringSplitOptions.RemoveEmptyEntries)
            If tempStrs.Length > 1 Then
                tblNameAndBelow = tempStrs(tempStrs.Length - 1)
                tempStrs = tblNameAndBelow.Split(New [Char]() {"."c})
                If tempStrs.Length > 1 Then
                    Return tempStrs(0)
                End If
            End If

            Return ""
        End Function

        Function GetSchemaNameFromTableUniqueName1(ByVal tableUniqueName As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetSchemaNameFromTableUniqueName
            Return GetSchemaNameFromTableUniqueName(tableUniqueName)
        End Function

        ''' <summary>
        ''' True when there is text both before and after a "%" and the part before is a registered
        ''' connection. "DatabaseShop%" alone is False because RemoveEmptyEntries drops the empty
        ''' remainder and leaves one piece.
        ''' </summary>
        Friend Function IsTableUniqueName(ByVal name As String) As Boolean
            If name = "" Then
                Return False
            End If

            Dim tempStrs() As String
            Dim connName As String = ""
            tempStrs = name.Split(New [String]() {"%"}, 2, StringSplitOptions.RemoveEmptyEntries)
            If tempStrs.Length > 1 Then
                connName = tempStrs(0)
                Return _ConnectionNamingDT.ConnectionNameExist(connName)
            End If
            Return False
        End Function

        Function IsTableUniqueName1(ByVal name As String) As Boolean Implements BaseClasses.Data.ITableNamingPolicy.IsTableUniqueName
            Return IsTableUniqueName(name)
        End Function

        ''' <summary>
        ''' Unlike the other parsers, an invalid unique name is returned unchanged rather than as
        ''' "", so plain table names pass straight through.
        ''' </summary>
        Friend Function GetTableNameFromTableUniqueName(ByVal tableUniqueName As String) As String
            If tableUniqueName <> "" AndAlso tableUniqueName.Contains("%") AndAlso _ConnectionNamingDT.ConnectionNameExist(tableUniqueName.Substring(0, tableUniqueName.IndexOf("%"))) Then
            Else
                Return tableUniqueName
            End If

            Dim tempStrs(), tblNameAndBelow, tblAndFieldName As String
            tempStrs = tableUniqueName.Split(New [String]() {"%"}, 2, StringSplitOptions.RemoveEmptyEntries)
            If tempStrs.Length > 1 Then
                tblNameAndBelow = tempStrs(tempStrs.Length - 1)
                ' Only the first "." separates schema from table, so
                ' "DatabaseShop%dbo.Order.Items" gives "Order.Items" and "DatabaseShop%Orders"
                ' gives "Orders".
                tempStrs = tblNameAndBelow.Split(New [String]() {"."}, 2, StringSplitOptions.RemoveEmptyEntries)
                tblAndFieldName = tempStrs(tempStrs.Length - 1)
                Return tblAndFieldName
            End If

            Return ""
        End Function

        Function GetTableNameFromTableUniqueName1(ByVal tableUniqueName As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetTableNameFromTableUniqueName
            Return GetTableNameFromTableUniqueName(tableUniqueName)
        End Function

        Friend Function GetTableAndFieldNameFromTableUniqueName(ByVal tableUniqueName As String) As String
            If tableUniqueName <> "" AndAlso tableUniqueName.Contains("%") AndAlso _ConnectionNamingDT.ConnectionNameExist(tableUniqueName.Substring(0, tableUniqueName.IndexOf("%"))) Then
            Else
                Return tableUniqueName
            End If

            Dim tempStrs(), tblNameAndBelow, tblAndFieldName As String
            tempStrs = tableUniqueName.Split(New [String]() {"%"}, 2, StringSplitOptions.RemoveEmptyEntries)
            If tempStrs.Length > 1 Then
                tblNameAndBelow = tempStrs(tempStrs.Length - 1)
                ' Splits on every "." and joins the last two pieces, so
                ' "DatabaseShop%dbo.Orders.Id" gives "Orders.Id". The part after "%" needs at
                ' least one dot.
                tempStrs = tblNameAndBelow.Split(New [Char]() {"."c})
                tblAndFieldName = tempStrs(tempStrs.Length - 2) + "." + tempStrs(tempStrs.Length - 1)
                Return tblAndFieldName
            End If

            Return ""
        End Function

        Function GetTableAndFieldNameFromTableUniqueName1(ByVal tableUniqueName As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetTableAndFieldNameFromTableUniqueName
            Return GetTableAndFieldNameFromTableUniqueName(tableUniqueName)
        End Function

        ''' <summary>
        ''' Get display text for Schema.Table (correct case).
        ''' </summary>
        ''' <param name="tableUniqueName">Takes the table unique name to find the schema and table name.</param>
        ''' <param name="omitSchemaNameIfPossible">Tells it to omit schema name (eg dbo.) if there is no conflicting table names.</param>
        Friend Function GetSchemaAndTableDisplayText(ByVal tableUniqueName As String, Optional ByVal omitSchemaNameIfPossible As Boolean = False) As String
            ' Invalid unique names are returned as given. Valid ones go through the batch method
            ' as a one-element array, and the text of that single result is returned.
            If tableUniqueName <> "" AndAlso tableUniqueName.Contains("%") AndAlso _ConnectionNamingDT.ConnectionNameExist(tableUniqueName.Substring(0, tableUniqueName.IndexOf("%"))) Then
            Else
                Return tableUniqueName
            End If

            Dim connName As String = TableNamingManager.GetConnectionNameFromTableUniqueName(tableUniqueName)
            Return GetSchemaAndTablesDisplayText(connName, New String() {tableUniqueName}, omitSchemaNameIfPossible)(0).DisplayText
        End Function

        Function GetSchemaAndTableDisplayText1(ByVal tableUniqueName As String, Optional ByVal omitSchemaNameIfPossible As Boolean = False) As String Implements BaseClasses.Data.ITableNamingPolicy.GetSchemaAndTableDisplayText
            Return GetSchemaAndTableDisplayText(tableUniqueName, omitSchemaNameIfPossible)
        End Function

        ''' <summary>
        ''' Get display text for Schema.Table (correct case) in batch (not possible to have full schema names).
        ''' </summary>
        ''' <param name="tableUniqueNames">Takes the table unique names to find the schema and table names.</param>
        ''' <param name="omitSchemaNameIfPossible">Tells it to omit schema name (eg dbo.) if there is no conflicting table names.</param>
        Friend Function GetSchemaAndTablesDisplayText(ByVal connectionName As String, ByVal tableUniqueNames() As String, Optional ByVal omitSchemaNameIfPossible As Boolean = False) As NameAndDisplay()
            ' The result array matches the input length. Entries that fail the unique-name check
            ' stay Nothing, so callers reading the array must allow for nulls.
            If tableUniqueNames Is Nothing Then
                Return Nothing
            End If

            Dim schema, table As String
            Dim seenDuplicates As Boolean

            Dim result(tableUniqueNames.Length - 1) As NameAndDisplay
            Dim i As Integer
            Dim tableUniqueName As String
            Dim connName As String
            For i = 0 To tableUniqueNames.Length - 1
                tableUniqueName = tableUniqueNames(i)
                If tableUniqueName <> "" AndAlso tableUniqueName.Contains("%") AndAlso _ConnectionNamingDT.ConnectionNameExist(tableUniqueName.Substring(0, tableUniqueName.IndexOf("%"))) Then
                Else
                    Continue For
                End If
                table = GetTableNameFromTableUniqueName(tableUniqueName)
                schema = GetSchemaNameFromTableUniqueName(tableUniqueName)
                connName = GetConnectionNameFromTableUniqueName(tableUniqueName)
                seenDuplicates = False
                ' With omitSchemaNameIfPossible, the schema becomes a candidate for display only
                ' if some table on the same connection in _NamingDT has a different schema.
                ' Without it, the schema is always a candidate.
                If omitSchemaNameIfPossible Then
                    Dim drs() As DataRow = _NamingDT.Select("ConnectionName='" + SharedUtils.CorrectSQL(connName) + "'")
                    For Each dr As DataRow In drs
                        If schema <> dr(_SchemaColumn).ToString Then
                            seenDuplicates = True
                        End If
                    Next
                Else
                    seenDuplicates = True
                End If

                ' The server type checked here comes from the connectionName argument, not from
                ' each entry's own prefix; for the MsAccess type the schema is never shown.
                If _ConnectionNamingDT.GetServerType(connectionName) = BaseClasses.Configuration.DatabaseConnection.ServerType.MsAccess Then
                    seenDuplicates = False
                End If

                ' When the schema is shown, dbo is still hidden unless the table name itself
                ' contains a dot, in which case the schema is kept so the dotted name stays
                ' unambiguous. With a clash, "DatabaseShop%sales.Orders" shows "sales.Orders"
                ' while "DatabaseShop%dbo.Orders" shows "Orders".
                If schema <> "" Then
                    If seenDuplicates Then
                        If table.Contains(".") Then
                            table = schema + "." + table
                        ElseIf schema <> "dbo" Then
                            table = schema + "." + table
                        End If
                    End If
                End If

                result(i) = New NameAndDisplay(tableUniqueName, table)
            Next

            Return result
        End Function

        Function GetSchemaAndTablesDisplayText1(ByVal connectionName As String, ByVal tableUniqueNames() As String, Optional ByVal omitSchemaNameIfPossible As Boolean = False) As NameAndDisplay() Implements BaseClasses.Data.ITableNamingPolicy.GetSchemaAndTablesDisplayText
            Return GetSchemaAndTablesDisplayText(connectionName, tableUniqueNames, omitSchemaNameIfPossible)
        End Function

        ''' <summary>
        ''' Only updates an existing row, so for a unique name that was never added or initialised
        ''' the call does nothing. The folder is stored as given, with no uniqueness check.
        ''' </summary>
        Friend Sub SetFolderName(ByVal tableUniqueName As String, ByVal folder As String)
            Dim rows() As DataRow = _Naming2DT.Select("TableUniqueName='" & SharedUtils.CorrectSQL(tableUniqueName) & "'")
            If rows.Count = 0 Then
                Return
            End If
            For Each dr As DataRow In rows
                dr(_FolderNameColumn) = folder
            Next
        End Sub

        Sub SetFolderName1(ByVal tableUniqueName As String, ByVal folder As String) Implements BaseClasses.Data.ITableNamingPolicy.SetFolderName
            SetFolderName(tableUniqueName, folder)
        End Sub

        ''' <summary>
        ''' Same as SetFolderName: an existing row only, stored as given, with no uniqueness check
        ''' against other menu names.
        ''' </summary>
        Friend Sub SetMenuName(ByVal tableUniqueName As String, ByVal menu As String)
            Dim rows() As DataRow = _Naming2DT.Select("TableUniqueName='" & SharedUtils.CorrectSQL(tableUniqueName) & "'")
            If rows.Count = 0 Then
                Return
            End If
            For Each dr As DataRow In rows
                dr(_MenuNameColumn) = menu
            Next
        End Sub

        Sub SetMenuName1(ByVal tableUniqueName As String, ByVal menu As String) Implements BaseClasses.Data.ITableNamingPolicy.SetMenuName
            SetMenuName(tableUniqueName, menu)
        End Sub


        ''' <summary>
        ''' Stores three values: the path with its query string in QSPathColumnWithParams, the path
        ''' cut at ".aspx?" in QSPath, and the lowercase page name. "../Orders/OrdersQS.aspx?id=1"
        ''' gives "../Orders/OrdersQS.aspx" and "ordersqs". Rows that do not exist are not created.
        ''' </summary>
        Friend Sub SetQSPath(ByVal tableUniqueName As String, ByVal qsPathWithParams As String)
            Dim rows() As DataRow = _Naming2DT.Select("TableUniqueName='" & SharedUtils.CorrectSQL(tableUniqueName) & "'")
            If rows.Count = 0 Then
                Return
            End If
            Dim qsPath As String = qsPathWithParams
            If qsPath.Contains(".aspx?") Then
                qsPath = qsPath.Substring(0, qsPath.IndexOf(".aspx?"))
                qsPath += ".aspx"
            End If
            For Each dr As DataRow In rows
                dr(_QSPathColumnWithParams) = qsPathWithParams
                dr(_QSPathColumn) = qsPath
                dr(_QSLowerCaseFileNameColumn) = qsPath.ToLowerInvariant.Substring(qsPath.LastIndexOf("/"c) + 1, qsPath.Length - qsPath.LastIndexOf("/"c) - 6)
            Next
        End Sub

        Sub SetQSPath1(ByVal tableUniqueName As String, ByVal qsPathWithParams As String) Implements BaseClasses.Data.ITableNamingPolicy.SetQSPath
            SetQSPath(tableUniqueName, qsPathWithParams)
        End Sub

        Friend Function GetTableUniqueNameFromQSFileName(ByVal filename As String) As String()
            Dim out As New List(Of String)
            If filename = "" Then
                Return out.ToArray
            End If
            ' The argument is lowercased before matching, and several unique names can share one
            ' page name, so every match is returned. An empty name returns an empty array without
            ' querying.
            Dim rows() As DataRow = _Naming2DT.Select("QSLowerCaseFileName='" & SharedUtils.CorrectSQL(filename.ToLower()) & "'")
            For Each dr As DataRow In rows
                out.Add(dr(_TableUniqueNameColumn).ToString)
            Next
            Return out.ToArray
        End Function

        Function GetTableUniqueNameFromQSFileName1(ByVal filename As String) As String() Implements BaseClasses.Data.ITableNamingPolicy.GetTableUniqueNameFromQSFileName
            Return GetTableUniqueNameFromQSFileName(filename)
        End Function

        ''' <summary>
        ''' Gets the database and table display text using correct casing instead of the original case when the table was first created
        ''' </summary>
        Friend Function GetDatabaseAndTableDisplayText(ByVal tableUniqueName As String, ByVal tableToMans() As SchemaManagement.TableToManage) As String
            ' Decides what to show by comparing every entry of tableToMans with the first, so the
            ' array must have at least one element. Schema, database and server each appear only
            ' if they vary across that set. The text is then built for tableUniqueName from
            ' registry values.
            Dim showSchema As Boolean = False
            Dim showDatabase As Boolean = False
            Dim showServer As Boolean = False
            Dim database As String = tableToMans(0).Connection.DatabaseName
            Dim server As String = tableToMans(0).Connection.DatabaseServer
            Dim schema As String = GetSchemaNameFromTableUniqueName(tableToMans(0).TableName)

            For Each tblToMan As SchemaManagement.TableToManage In tableToMans
                If schema <> GetSchemaNameFromTableUniqueName(tblToMan.TableName) Then
                    showSchema = True
                End If
                If database <> tblToMan.Connection.DatabaseName Then
                    showDatabase = True
                End If
                If server <> tblToMan.Connection.DatabaseServer Then
                    showServer = True
                End If
            Next

            Dim showServerString As String = If(showServer, GetServerNameFromTableUniqueName(tableUniqueName), "")
            Dim showDatabaseString As String = If(showDatabase, GetDatabaseNameFromTableUniqueName(tableUniqueName), "")
            Dim showSchemaString As String = If(showSchema, GetSchemaNameFromTableUniqueName(tableUniqueName), "")
            Dim realTableName As String = GetTableNameFromTableUniqueName(tableUniqueName)
            ' For a connection of the MsAccess type the schema is dropped even when it varies
            ' across the set.
            Dim connName As String = _ConnectionNamingDT.GetConnectionName(GetServerNameFromTableUniqueName(tableUniqueName), GetDatabaseNameFromTableUniqueName(tableUniqueName), -1)

            If (_ConnectionNamingDT.GetServerType(connName) = BaseClasses.Configuration.DatabaseConnection.ServerType.MsAccess) Then
                showSchemaString = ""
            End If
            Return GetDatabaseAndTableDisplayText(showServerString, showDatabaseString, showSchemaString, realTableName)
        End Function

        ''' <summary>
        ''' Gets the database and table display text using correct casing instead of the original case when the table was first created
        ''' </summary>
        ''' <param name="tableUniqueName">the table unique name to use for schema and table name</param>
        ''' <returns>the full database and table text, including schema name if necessary</returns>
        Friend Function GetDatabaseAndTableDisplayText(ByVal tableUniqueName As String) As String
            ' Uses the flags cached by MultiDBInfoManager, which are recomputed after any Add, so
            ' the text reflects all loaded tables rather than a chosen subset.
            Dim showSchema As Boolean = _MultiDBInfoMgr.ShowSchema
            Dim connName As String = _ConnectionNamingDT.GetConnectionName(GetServerNameFromTableUniqueName(tableUniqueName), GetDatabaseNameFromTableUniqueName(tableUniqueName), -1)
            If (_ConnectionNamingDT.GetServerType(connName) = BaseClasses.Configuration.DatabaseConnection.ServerType.MsAccess) Then
                showSchema = False
            End If

            Dim showServer As String = If(_MultiDBInfoMgr.ShowServer, GetServerNameFromTableUniqueName(tableUniqueName), "")
            Dim showDatabase As String = If(_MultiDBInfoMgr.ShowDatabase, GetDatabaseNameFromTableUniqueName(tableUniqueName), "")
            Dim showSchemaString As String = If(showSchema, GetSchemaNameFromTableUniqueName(tableUniqueName), "")
            Dim realTableName As String = GetTableNameFromTableUniqueName(tableUniqueName)

            Return GetDatabaseAndTableDisplayText(showServer, showDatabase, showSchemaString, realTableName)
        End Function

        Function GetDatabaseAndTableDisplayTextITableNamingPolicy(ByVal tableUniqueName As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetDatabaseAndTableDisplayText
            Return GetDatabaseAndTableDisplayText(tableUniqueName)
        End Function

        ''' <summary>
        ''' Formats schema.table (database on server). Schema sales, table Orders, database Shop and
        ''' server SQL1 give "sales.Orders (Shop on SQL1)"; with only a server it is "sales.Orders
        ''' (SQL1)"; a bare "dbo.Orders" becomes "Orders".
        ''' </summary>
        Private Function GetDatabaseAndTableDisplayText(ByVal server As String, ByVal database As String, ByVal schema As String, ByVal table As String) As String
            Dim result As String = ""
            If schema <> "" Then
                result = schema + "."
            End If
            result = result + table

            If database <> "" OrElse server <> "" Then
                result = result + " ("
            End If

            If database <> "" Then
                result = result + database
                If server <> "" Then
                    result = result + " on "
                End If
            End If

            If server <> "" Then
                result = result + server
            End If

            If database <> "" OrElse server <> "" Then
                result = result + ")"
            End If

            If result.StartsWith("dbo.") Then
                result = result.Replace("dbo.", "")
            End If

            Return result
        End Function

        ''' <summary>
        ''' Same layout as the display text, except that a table name containing a space is
        ''' bracketed, so "Order Details" becomes "[Order Details]". Empty input returns "" before
        ''' any registry lookup.
        ''' </summary>
        Friend Function GetFROMTableForProforma(ByVal tableUniqueName As String) As String
            If tableUniqueName = "" Then
                Return ""
            End If
            Dim connName As String = _ConnectionNamingDT.GetConnectionName(GetServerNameFromTableUniqueName(tableUniqueName), GetDatabaseNameFromTableUniqueName(tableUniqueName), -1)
            Dim showSchema As Boolean = _MultiDBInfoMgr.ShowSchema
            If (_ConnectionNamingDT.GetServerType(connName) = BaseClasses.Configuration.DatabaseConnection.ServerType.MsAccess) Then
                showSchema = False
            End If

            Dim showServer As String = If(_MultiDBInfoMgr.ShowServer, GetServerNameFromTableUniqueName(tableUniqueName), "")
            Dim showDatabase As String = If(_MultiDBInfoMgr.ShowDatabase, GetDatabaseNameFromTableUniqueName(tableUniqueName), "")
            Dim showSchemaString As String = If(showSchema, GetSchemaNameFromTableUniqueName(tableUniqueName), "")
            Dim realTableName As String = GetTableNameFromTableUniqueName(tableUniqueName)

            Dim result As String = ""
            If showSchemaString <> "" Then
                result = showSchemaString + "."
            End If
            If realTableName.Contains(" ") Then
                result = result + "[" + realTableName + "]"
            Else
                result = result + realTableName
            End If

            If showDatabase <> "" OrElse showServer <> "" Then
                result = result + " ("
            End If

            If showDatabase <> "" Then
                result = result + showDatabase
                If showServer <> "" Then
                    result = result + " on "
                End If
            End If

            If showServer <> "" Then
                result = result + showServer
            End If

            If showDatabase <> "" OrElse showServer <> "" Then
                result = result + ")"
            End If

            If result.StartsWith("dbo.") Then
                result = result.Replace("dbo.", "")
            End If

            Return result
        End Function

        Function GetFROMTableForProformaITableNamingPolicy(ByVal tableUniqueName As String) As String Implements BaseClasses.Data.ITableNamingPolicy.GetFROMTableForProforma
            Return GetFROMTableForProforma(tableUniqueName)
        End Function

        ''' <summary>
        ''' Gets the database, table and display text using correct casing instead of the original case when the table was first created
        ''' </summary>
        Function GetFieldDisplayText(ByVal tableUniqueName As String, ByVal field As String) As String Implements ITableNamingPolicy.GetFieldDisplayText
            ' An empty field gives "". Otherwise the text of the single result from
            ' GetFieldsDisplayText is returned.
            If field = "" Then
                Return ""
            End If
            Dim result() As NameAndDisplay = GetFieldsDisplayText(tableUniqueName, New String() {field})
            If result.Length > 0 Then
                Return result(0).DisplayText
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Gets the database, table and display text using correct casing instead of the original case when the table was first created
        ''' </summary>
        Friend Function GetFieldsDisplayText(ByVal tableUniqueName As String, ByVal fields() As String) As NameAndDisplay()
            ' Works out which parts to show from the cached flags and the MsAccess check, then
            ' formats each field with the five-argument overload.
            Dim connName As String = _ConnectionNamingDT.GetConnectionName(GetServerNameFromTableUniqueName(tableUniqueName), GetDatabaseNameFromTableUniqueName(tableUniqueName), -1)
            Dim showSchema As Boolean = _MultiDBInfoMgr.ShowSchema
            If (_ConnectionNamingDT.GetServerType(connName) = BaseClasses.Configuration.DatabaseConnection.ServerType.MsAccess) Then
                showSchema = False
            End If

            Dim showServer As String = If(_MultiDBInfoMgr.ShowServer, GetServerNameFromTableUniqueName(tableUniqueName), "")
            Dim showDatabase As String = If(_MultiDBInfoMgr.ShowDatabase, GetDatabaseNameFromTableUniqueName(tableUniqueName), "")
            Dim showSchemaString As String = If(showSchema, GetSchemaNameFromTableUniqueName(tableUniqueName), "")
            Dim realTableName As String = GetTableNameFromTableUniqueName(tableUniqueName)

            Return GetFieldsDisplayText1(showServer, showDatabase, showSchemaString, realTableName, fields)
        End Function

        Function GetFieldsDisplayText1(ByVal tableUniqueName As String, ByVal fields() As String) As NameAndDisplay() Implements ITableNamingPolicy.GetFieldsDisplayText
            Return GetFieldsDisplayText(tableUniqueName, fields)
        End Function

        ''' <summary>
        ''' Takes fields and builds their unique name and display text pairs.
        ''' </summary>
        ''' <returns>NameAndDisplay()</returns>
        Function GetFieldsDisplayText1(ByVal server As String, ByVal database As String, ByVal schema As String, ByVal table As String, ByVal fields() As String) As NameAndDisplay() Implements ITableNamingPolicy.GetFieldsDisplayText
            ' Each field becomes schema.table.field plus the same "(database on server)" suffix,
            ' paired with the bare field name. Schema dbo, table Orders and field Id with no
            ' database or server give "Orders.Id". A Nothing list gives an empty array.
            Dim result As New List(Of NameAndDisplay)
            If fields Is Nothing Then
                Return result.ToArray
            End If
            Dim fullTableName As String

            For Each field As String In fields
                fullTableName = ""
                If schema <> "" Then
                    fullTableName = schema + "."
                End If
                fullTableName = fullTableName + table + "." + field

                If database <> "" OrElse server <> "" Then
                    fullTableName = fullTableName + " ("
                End If

                If database <> "" Then
                    fullTableName = fullTableName + database
                    If server <> "" Then
                        fullTableName = fullTableName + " on "
                    End If
                End If

                If server <> "" Then
                    fullTableName = fullTableName + server
                End If

                If database <> "" OrElse server <> "" Then
                    fullTableName = fullTableName + ")"
                End If

                If fullTableName.StartsWith("dbo.") Then
                    fullTableName = fullTableName.Replace("dbo.", "")
                End If
                result.Add(New NameAndDisplay(field, fullTableName))
            Next

            Return result.ToArray
        End Function

        Friend Function GetConnectionName(ByVal serverName As String, ByVal databaseName As String, ByVal type As BaseClasses.Configuration.DatabaseConnection.ServerType) As String
            Return _ConnectionNamingDT.GetConnectionName(serverName, databaseName, type)
        End Function

        Function GetConnectionName1(ByVal serverName As String, ByVal databaseName As String, ByVal type As DatabaseConnection.ServerType) As String Implements ITableNamingPolicy.GetConnectionName
            Return GetConnectionName(serverName, databaseName, type)
        End Function

        ''' <summary>
        ''' Registers the pair only if it is unknown; an existing pair keeps its name, and a type of
        ''' -1 for an unknown pair throws.
        ''' </summary>
        Friend Sub AddConnection(ByVal serverName As String, ByVal databaseName As String, ByVal type As BaseClasses.Configuration.DatabaseConnection.ServerType)
            _ConnectionNamingDT.AddConnection(serverName, databaseName, type)
        End Sub

        Friend Function ConnectionNameExist(ByVal connectionName As String) As Boolean
            Return _ConnectionNamingDT.ConnectionNameExist(connectionName)
        End Function

        ''' <summary>
        ''' Get the QSPath of the quick selector page
        ''' </summary>
        Private Function GetQSPathByNamingPolicy(ByVal tableName As String, ByVal folder As String, ByVal dataTable As DataTable) As String
            ' Default file name / page name
            Dim rootPath As String = SharedUtils.GetApplicationDirectory

            ' Load the quick selector XML template of the theme
            Dim quickSelectorTemplate As String = SharedUtils.GetCombinedPath("Design Themes", AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", Cdf.Constants.DeviceSizeEnum.RegularWeb), "QuickSelector.xml")
            ' The theme's QuickSelector.xml template must exist. If it is missing, an exception
            ' naming the path stops InitializeNames and every path lookup that needs a default.
            If IO.File.Exists(quickSelectorTemplate) = False Then
                Throw New Exception(quickSelectorTemplate + " is missing.")
            End If
            Dim themeDefinition As String = BaseClasses.Utils.FileUtils.ReadTextFile(quickSelectorTemplate, False)

            Dim postFix As String
            ' Applications whose original version is below 10.0.0 use the pattern
            ' "{TABLE_NAME}QuickSelector"; newer ones use "{TABLE_NAME}-QuickSelector".
            If AppInfoSettings.Current.GetOriginalVersionAsVersion < New System.Version(10, 0, 0) Then
                postFix = ""
            Else
                postFix = "-"
            End If
            Dim pageName As String = NamingPolicy.GetPageName(tableName, ("{TABLE_NAME}" & postFix & "QuickSelector"))
            Dim folderInfo As New IO.DirectoryInfo(rootPath + "\" + folder)
            Dim i As Integer = 1
            Dim folderFilesLowercase As New List(Of String)
            ' Collects the lowercase names of XML files, found by FindFiles under the application
            ' directory, whose names start with the page name. Only files that
            ' Cdf.ComponentDefinition.IsFileOK accepts are kept.
            For Each fi As IO.FileInfo In BaseClasses.Utils.FileUtils.FindFiles(New IO.DirectoryInfo(SharedUtils.GetApplicationDirectory), pageName & "*.xml", True)
                If Cdf.ComponentDefinition.IsFileOK(fi) Then
                    folderFilesLowercase.Add(fi.Name.ToLower)
                End If
            Next

            ' A name is rejected if it is a reserved word, matches a collected file, or is already
            ' another row's quick selector page. Each retry strips trailing digits and appends the
            ' next counter: OrdersQuickSelector, then OrdersQuickSelector1, then
            ' OrdersQuickSelector2.
            While ReservedWords.Instance.IsReserved(pageName) OrElse folderFilesLowercase.Contains(pageName.ToLower + ".xml") OrElse dataTable.Select("QSLowerCaseFileName='" & SharedUtils.CorrectSQL(pageName.ToLowerInvariant()) & "'").Length > 0
                pageName = pageName.TrimEnd(CChar("1"), CChar("2"), CChar("3"), CChar("4"), CChar("5"), CChar("6"), CChar("7"), CChar("8"), CChar("9"), CChar("0"))
                pageName = pageName & i.ToString
                i += 1
            End While

            ' If the resulting path fails validation, the page name falls back to QuickSelector,
            ' and the loop below makes that name unique too. The counter carries on from the first
            ' loop, so after two retries above the fallback may become QuickSelector3 rather than
            ' QuickSelector1.
            Try
                DeploymentTools.ValidateQuickSelectorFilePath("../" & folder & "/" & pageName & ".aspx", "", False)
            Catch ex As Exception
                pageName = "QuickSelector"
            End Try

            While ReservedWords.Instance.IsReserved(pageName) OrElse folderFilesLowercase.Contains(pageName.ToLower + ".xml") OrElse dataTable.Select("QSLowerCaseFileName='" & SharedUtils.CorrectSQL(pageName.ToLowerInvariant()) & "'").Length > 0
                pageName = pageName.TrimEnd(CChar("1"), CChar("2"), CChar("3"), CChar("4"), CChar("5"), CChar("6"), CChar("7"), CChar("8"), CChar("9"), CChar("0"))
                pageName = pageName & i.ToString
                i += 1
            End While
            ' The returned path is relative, with a leading "../", then the folder and the page:
            ' "../Orders/OrdersQuickSelector.aspx".
            Return "../" & folder & "/" & pageName & ".aspx"
        End Function

        ''' <summary>
        ''' The default naming policy for the UIComponent classname. This is called only when the tblNames.tableCodeName
        ''' is not set (i.e. don't modify to get the recommended value). This is used for enforcing unique table codeNames.
        ''' Since the default name is chosen without considering uniqueness, it'll be caught as a conflict and tblNames.tableCodeName
        ''' won't be set for that tblName, so it'll rename it to something else manually and the tblNames.tableCodeName
        ''' will be set. If the name hasn't been conflicting up until then, it'll use this name by default.
        ''' </summary>
        ''' <param name="tableName">Table name</param>
        ''' <returns>String</returns>
        ''' <remarks>Capitalized table name with non alpha-numeric character split</remarks>
        Private Function GetTableCodeNameByNamingPolicy(ByVal tableName As String) As String
            ' Names longer than 50 characters are cut to their first 50 before conversion, so two
            ' long names that share that prefix get the same base and are numbered apart by
            ' InitializeNames.
            If tableName <> "" AndAlso tableName.Length > 50 Then
                tableName = tableName.Substring(0, 50)
            End If
            Return NamingPolicy.GetClassName(tableName)
        End Function

        ''' <summary>
        ''' The default naming policy for the Folder name. This is called only when the tblNames.folderName is not set
        ''' (i.e. don't modify to get the recommended value). This is used for enforcing unique folder names. Since
        ''' the default name is chosen without considering uniqueness, it'll be caught as a conflict and tblNames.folderName
        ''' won't be set for that tblName, so it'll rename it to something else manually and the tblNames.folderName
        ''' will be set. If the name hasn't been conflicting up until then, it'll use this name by default.
        ''' </summary>
        ''' <param name="tableName">tableName</param>
        ''' <returns>String</returns>
        ''' <remarks>non alpha-numeric character replaced with _ for old versions</remarks>
        Private Function GetFolderNameByNamingPolicy(ByVal tableName As String) As String
            ' Older applications substitute "_" in the table name; newer ones substitute "-" and
            ' also turn spaces into "-".
            If AppInfoSettings.Current.GetOriginalVersionAsVersion < New System.Version(10, 0, 0) Then
                Return NamingPolicy.SubstituteNonAlphaNumericSpace(TableNamingManager.GetTableNameFromTableUniqueName(tableName), "_"c)
            End If

            Dim result As String = NamingPolicy.SubstituteNonAlphaNumericSpace(TableNamingManager.GetTableNameFromTableUniqueName(tableName), "-"c).Replace(" ", "-")
            ' Leading and trailing hyphens are trimmed unless trimming would leave nothing, so a
            ' name made only of hyphens is kept as it is.
            If result.Trim(CChar("-")) <> "" Then
                result = result.Trim(CChar("-"))
            End If
            Return result
        End Function

        ''' <summary>
        ''' The default naming policy for the MenuName. This is called only when the tblNames.menuCodeName is not set
        ''' (i.e. don't modify to get the recommended value). This is used for enforcing unique menu names.
        ''' </summary>
        ''' <remarks>Capitalized table name with non alpha-numeric character split</remarks>
        Private Function GetMenuNameByNamingPolicy(ByVal tableName As String) As String
            Return CommonUtils.ConvertDBNameToUIName(tableName, True)
        End Function

#Region "Inner Classes"
        ''' <summary>
        ''' Class that knows about "All" Connections, databases, etc. - based on original information.
        ''' This is the on disk copy of what was loaded into make tbf data on start.
        ''' </summary>
        Private Class ConnectionNameDT

#Region "Variables"
            ''' <summary>
            ''' One row per registered connection, holding server, database, connection name and
            ''' server type. Its lookups by connection name use the DataTable's default
            ''' case-insensitive comparison.
            ''' </summary>
            Private _ConnectionNameDT As New DataTable("Connection")
            Private _ConnectionNameHT As New Dictionary(Of String, String)      ' key is [server][db], value is name.
            Private _ServerTypeHT As New Dictionary(Of String, DatabaseConnection.ServerType)   ' key is name, value is server type.
#End Region

            Public Sub New()
                ' A new instance always starts with no columns, so this block runs on every
                ' construction.
                If _ConnectionNameDT.Columns.Count = 0 Then
                    _ConnectionNameDT.Columns.Add(New DataColumn(_ServerColumn, GetType(String)))
                    _ConnectionNameDT.Columns.Add(New DataColumn(_DatabaseColumn, GetType(String)))
                    _ConnectionNameDT.Columns.Add(New DataColumn(_ConnectionNameColumn, GetType(String)))
                    _ConnectionNameDT.Columns.Add(New DataColumn(_ServerTypeColumn, GetType(BaseClasses.Configuration.DatabaseConnection.ServerType)))
                End If
            End Sub

            Public Sub Start()
                ' While no application is open, no connections are loaded. Later -1 lookups then
                ' throw, and only calls that pass a real server type create connection names.
                If Not ApplicationFunctions.IsApplicationOpen Then
                    Return
                End If
                Dim db As New DatabaseConnectionList
                For Each conn As BaseClasses.Configuration.DatabaseConnection In db.GetArrayList
                    Add(conn)
                Next
            End Sub

            Public Sub Clear()
                _ConnectionNameDT.Clear()
                _ConnectionNameHT.Clear()
                _ServerTypeHT.Clear()
            End Sub

            Public Sub Add(ByVal conn As BaseClasses.Configuration.DatabaseConnection)
                ' A connection whose name is already registered is skipped, which also keeps the
                ' server-type dictionary's Add from meeting a duplicate key.
                If _ConnectionNameDT.Select("ConnectionName='" & SharedUtils.CorrectSQL(conn.ConnectionName) & "'").Count = 0 Then
                    Add(conn.ConnectionName, conn.DatabaseServer, conn.DatabaseName, conn.TypeOfServer)
                End If
            End Sub

            Public Sub Add(ByVal connectionName As String, ByVal server As String, ByVal database As String, ByVal type As BaseClasses.Configuration.DatabaseConnection.ServerType)
                Dim dr As DataRow = _ConnectionNameDT.NewRow
                dr(_ServerColumn) = If(server Is Nothing, "", server)
                dr(_DatabaseColumn) = If(database Is Nothing, "", database)
                dr(_ConnectionNameColumn) = If(connectionName Is Nothing, "", connectionName)
                dr(_ServerTypeColumn) = type
                _ConnectionNameDT.Rows.Add(dr)
                ' The first connection registered for a server/database pair keeps the hash entry.
                ' Later names for the same pair are stored as rows, but lookups by pair return the
                ' first name.
                Dim hashKey As String = GetHashKey(server, database)

                If hashKey <> "" AndAlso Not _ConnectionNameHT.ContainsKey(hashKey) Then
                    _ConnectionNameHT.Add(hashKey, connectionName)
                End If

                ' Dictionary.Add throws on a duplicate key, so callers must pass names not yet
                ' used; Add(conn) and GetConnectionName both check the table first.
                If connectionName <> "" Then
                    _ServerTypeHT.Add(connectionName, type)
                End If
            End Sub

            ''' <summary>
            ''' The key is "[server][database]", for example "[SQL1][Shop]". An empty part gives "",
            ''' which is never stored and never found.
            ''' </summary>
            Private Function GetHashKey(ByVal server As String, ByVal database As String) As String
                If server = "" OrElse database = "" Then
                    Return ""
                End If
                Return "[" & server & "][" & database & "]"
            End Function

            Public Function GetConnectionNames() As String()
                Dim drs() As DataRow = _ConnectionNameDT.Select()
                Dim out As New List(Of String)
                For Each dr As DataRow In drs
                    out.Add(dr(_ConnectionNameColumn).ToString)
                Next
                Return out.ToArray
            End Function

            ''' <summary>
            ''' Distinct values in row order, compared with case by List.Contains.
            ''' </summary>
            Public Function GetDatabaseNames() As String()
                Dim drs() As DataRow = _ConnectionNameDT.Select()
                Dim out As New List(Of String)
                For Each dr As DataRow In drs
                    If Not out.Contains(dr(_DatabaseColumn).ToString) Then
                        out.Add(dr(_DatabaseColumn).ToString)
                    End If
                Next
                Return out.ToArray
            End Function

            Public Function GetServerNames() As String()
                Dim drs() As DataRow = _ConnectionNameDT.Select()
                Dim out As New List(Of String)
                For Each dr As DataRow In drs
                    If Not out.Contains(dr(_ServerColumn).ToString) Then
                        out.Add(dr(_ServerColumn).ToString)
                    End If
                Next
                Return out.ToArray
            End Function

            ''' <summary>
            ''' A known pair returns its stored name. For an unknown pair, -1 throws. Otherwise a
            ''' name is generated as "Database" plus the database name, with apostrophes replaced by
            ''' "_" and a number from 1 added if taken (Shop gives DatabaseShop, then
            ''' DatabaseShop1), and it is registered before being returned.
            ''' </summary>
            Public Function GetConnectionName(ByVal server As String, ByVal database As String, ByVal type As BaseClasses.Configuration.DatabaseConnection.ServerType) As String
                Dim hashKey As String = GetHashKey(server, database)
                If hashKey <> "" AndAlso _ConnectionNameHT.ContainsKey(hashKey) Then
                    Return _ConnectionNameHT(hashKey)
                End If
                If type = -1 Then
                    Throw New Exception("Unknown server type!")
                End If

                Dim uniqueIndex As Integer = 0
                Dim disallowedKeywords() As String = New String() {"'"}
                Dim connName As String = [String].Format("Database{0}{1}", database, "")
                For Each keyword As String In disallowedKeywords
                    connName = connName.Replace(keyword, "_")
                Next
                ' This check uses the table's case-insensitive comparison, so an existing name
                ' differing only in case also forces a numeric suffix.
                If _ConnectionNameDT.Select("ConnectionName='" & SharedUtils.CorrectSQL(connName) & "'").Length > 0 Then
                    Do
                        uniqueIndex += 1
                    Loop Until _ConnectionNameDT.Select("ConnectionName='" & SharedUtils.CorrectSQL(connName + uniqueIndex.ToString) & "'").Length = 0
                    connName += uniqueIndex.ToString
                End If

                Add(connName, server, database, type)
                Return connName
            End Function

            Public Sub AddConnection(ByVal server As String, ByVal database As String, ByVal type As BaseClasses.Configuration.DatabaseConnection.ServerType)
                GetConnectionName(server, database, type)
            End Sub

            Public Function ConnectionNameExist(ByVal connectionName As String) As Boolean
                Dim rows() As DataRow = _ConnectionNameDT.Select("ConnectionName='" & SharedUtils.CorrectSQL(connectionName) & "'")
                Return rows.Length > 0
            End Function

            Public Function GetServerName(ByVal connectionName As String) As String
                Dim rows() As DataRow = _ConnectionNameDT.Select("ConnectionName='" & SharedUtils.CorrectSQL(connectionName) & "'")
                If rows.Length > 0 Then
                    Return rows(0)(_ServerColumn).ToString
                End If
                Return ""
            End Function

            Public Function GetDatabaseName(ByVal connectionName As String) As String
                Dim rows() As DataRow = _ConnectionNameDT.Select("ConnectionName='" & SharedUtils.CorrectSQL(connectionName) & "'")
                If rows.Length > 0 Then
                    Return rows(0)(_DatabaseColumn).ToString
                End If
                Return ""
            End Function

            ''' <summary>
            ''' An exact-case dictionary lookup, unlike the row lookups above; empty or unknown
            ''' names give -1.
            ''' </summary>
            Public Function GetServerType(ByVal connectionName As String) As BaseClasses.Configuration.DatabaseConnection.ServerType
                If connectionName <> "" AndAlso _ServerTypeHT.ContainsKey(connectionName) Then
                    Return _ServerTypeHT(connectionName)
                End If

                Return -1
            End Function

            ''' <summary>
            ''' Exposes the live row collection so MultiDBInfoManager can scan connections in
            ''' registration order.
            ''' </summary>
            Public Function Rows() As DataRowCollection
                Return _ConnectionNameDT.Rows
            End Function
        End Class

        ''' <summary>
        ''' Class contains information about multiple databases
        ''' </summary>
        Public Class MultiDBInfoManager
            ''' <summary>
            ''' The cached flags start stale (_reset is True), so the first property read computes
            ''' them.
            ''' </summary>
            Private _showSchema As Boolean = False
            Private _showDatabase As Boolean = False
            Private _showServer As Boolean = False
            Private _reset As Boolean = True

            Friend ReadOnly Property ShowSchema() As Boolean
                Get
                    ' Each getter first recomputes all three flags if Reset has been called since
                    ' the last computation.
                    ExecuteReset()
                    Return Me._showSchema
                End Get
            End Property

            Friend ReadOnly Property ShowDatabase() As Boolean
                Get
                    ExecuteReset()
                    Return Me._showDatabase
                End Get
            End Property

            Friend ReadOnly Property ShowServer() As Boolean
                Get
                    ExecuteReset()
                    Return Me._showServer
                End Get
            End Property

            ''' <summary>
            ''' Only marks the cache stale; the work happens in ExecuteReset on the next property
            ''' read.
            ''' </summary>
            Friend Sub Reset()
                Me._reset = True
            End Sub

            Private Sub ExecuteReset()
                If Me._reset Then
                    ' init it
                    Me._showSchema = False
                    Me._showDatabase = False
                    Me._showServer = False

                    ' With no table definitions loaded, schema, database and server are all shown.
                    If _NamingDT.Rows.Count = 0 Then
                        Me._showSchema = True
                        Me._showDatabase = True
                        Me._showServer = True
                    Else
                        ' Every Add resolves a connection, so a non-empty _NamingDT implies at
                        ' least one connection row. The first row is the reference that every
                        ' other connection is compared with.
                        Dim connName As String = _ConnectionNamingDT.Rows()(0)(_ConnectionNameColumn).ToString
                        Dim databaseName As String = _ConnectionNamingDT.Rows()(0)(_DatabaseColumn).ToString
                        Dim serverName As String = _ConnectionNamingDT.Rows()(0)(_ServerColumn).ToString

                        ' This first pass sets a flag when any connection's database, or any
                        ' connection's server, differs from the reference's.
                        For Each dr As DataRow In _ConnectionNamingDT.Rows()
                            If databaseName <> dr(_DatabaseColumn).ToString Then
                                Me._showDatabase = True
                            End If
                            If serverName <> dr(_ServerColumn).ToString Then
                                Me._showServer = True
                            End If
                        Next

                        ' When both differ somewhere, the flags are recomputed. Database is set if
                        ' some connection shares the reference server but not its database; server
                        ' is set if one shares the database but not the server; database is also
                        ' set once any row leaves server unset. Example: with Shop on S1 and Hr on
                        ' S2, the reference row sets only database, so database is True and server
                        ' is False.
                        If Me._showDatabase AndAlso Me._showServer Then
                            Me._showDatabase = False
                            Me._showServer = False

                            For Each dr As DataRow In _ConnectionNamingDT.Rows()

                                If databaseName <> dr(_DatabaseColumn).ToString AndAlso serverName = dr(_ServerColumn).ToString Then
                                    Me._showDatabase = True
                                End If
                                If databaseName = dr(_DatabaseColumn).ToString AndAlso serverName <> dr(_ServerColumn).ToString Then
                                    Me._showServer = True
                                End If

                                If Not Me._showServer Then
                                    Me._showDatabase = True
                                End If
                            Next
                        End If

                        ' The schema is shown when any loaded table's schema differs from the
                        ' first table's.
                        Dim schemaName As String = _NamingDT.Rows(0)(_SchemaColumn).ToString
                        For Each dr As DataRow In _NamingDT.Rows()
                            If schemaName <> dr(_SchemaColumn).ToString Then
                                Me._showSchema = True
                            End If
                        Next
                    End If

                    ' The flag is cleared only after every flag is computed, so the next reads
                    ' reuse the values until Reset is called again.
                    Me._reset = False
                End If
            End Sub

        End Class

#End Region

    End Class

End Namespace
