' Reads the schema of an Access file through OLE DB and reshapes each result into the column
' layout that SchemaReaderBase documents for its MustOverride members. The base class calls each
' Read method with the table's plain name, so every rowset here is narrowed by table name alone.
' The connection comes from CreateConnection when the base Open runs, and every rowset call needs
' that open connection. Column rows come from two sources: the Columns rowset, and the key
' information of an empty SELECT, which flags autonumber columns.
Imports System.Data.Common
Imports System.Data.OleDb

Namespace Designer.SchemaManagement

    ''' <summary>
    ''' Reads tables, queries (views), columns, keys, indexes and check constraints of a
    ''' Microsoft Access file through the OLE DB schema rowsets. The file path is the
    ''' connection's DatabaseServer; Access has no schemas.
    ''' </summary>
    Friend Class SchemaReaderAccess
        Inherits SchemaReaderBase

        Friend Sub New(ByVal connection As BaseClasses.Configuration.DatabaseConnection)
            MyBase.New(connection)
        End Sub

        Protected Overrides Function CreateConnection() As DbConnection
            ' The base Open creates this once and opens it, so the OleDb property below only works
            ' after Open.
            Return New OleDbConnection(Connection.ToOleDBConnectionString())
        End Function

        Private ReadOnly Property OleDb() As OleDbConnection
            Get
                ' The cast always succeeds because CreateConnection only ever creates an
                ' OleDbConnection. It is Nothing before the first Open.
                Return CType(DbConnection, OleDbConnection)
            End Get
        End Property

        ''' <summary>One OLE DB schema rowset, narrowed to the table when one is given.</summary>
        Private Function Rowset(ByVal schema As Guid, ByVal tableName As String, ByVal tableRestriction As Integer, ByVal restrictionCount As Integer) As DataTable
            ' The array length must equal the rowset's number of restrictions. Entries left as
            ' Nothing do not restrict. For example, Tables takes 4 restrictions (catalog, schema,
            ' table, type), with the table name at index 2.
            Dim restrictions(restrictionCount - 1) As Object
            ' A Nothing table name leaves every entry empty, so the rowset covers the whole file.
            ' GetTables relies on this through ReadTables(Nothing, Nothing).
            If tableName IsNot Nothing Then restrictions(tableRestriction) = tableName
            Return OleDb.GetOleDbSchemaTable(schema, restrictions)
        End Function

        Friend Overrides Function GetDatabaseVersion() As String
            Return DbConnection.ServerVersion
        End Function

        ''' <summary>A file that cannot be written is a read-only database.</summary>
        Friend Overrides Function IsReadOnlyDatabase() As Boolean
            Dim path As String = Connection.DatabaseServer
            ' A path that does not exist yields False rather than read-only. Only the file's
            ' ReadOnly attribute bit is tested.
            Return System.IO.File.Exists(path) AndAlso (System.IO.File.GetAttributes(path) And System.IO.FileAttributes.ReadOnly) <> 0
        End Function

        ''' <summary>An Access file holds one database.</summary>
        Friend Overrides Function GetDatabases() As ArrayList
            Dim names As New ArrayList
            names.Add(Connection.DatabaseName)
            Return names
        End Function

        ''' <summary>Type names as the OLE DB type mapping knows them ("integer", "wchar", ...).</summary>
        Private Shared Function TypeName(ByVal dataType As Object) As String
            ' DATA_TYPE holds a numeric OLE DB type code that is cast to OleDbType. For example, 3
            ' gives Integer and so "integer", and 130 gives WChar and so "wchar".
            Return CType(CInt(dataType), OleDbType).ToString().ToLowerInvariant()
        End Function

        Protected Overrides Function IsMoneyType(ByVal dbType As String) As Boolean
            ' This matches the lowercase name that TypeName produces for OleDbType.Currency, so
            ' those columns become Currency in GetAppType.
            Return dbType = "currency"
        End Function

        ''' <summary>User tables and queries; the system and hidden Access tables are left out.</summary>
        Protected Overrides Function ReadTables(ByVal schemaName As String, ByVal tableName As String) As DataTable
            Dim result As New DataTable
            For Each name As String In New String() {"TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "TABLE_TYPE"}
                result.Columns.Add(name)
            Next
            ' The table name is restriction 2 of 4. Rows of any type other than TABLE or VIEW are
            ' dropped below.
            For Each row As DataRow In Rowset(OleDbSchemaGuid.Tables, tableName, 2, 4).Rows
                Dim type As String = Text(row("TABLE_TYPE"))
                If type = "TABLE" OrElse type = "VIEW" Then
                    ' The column order must stay catalog, schema, name, type, because callers read
                    ' the owner as column 1.
                    result.Rows.Add(Text(row("TABLE_CATALOG")), Text(row("TABLE_SCHEMA")), Text(row("TABLE_NAME")), type)
                End If
            Next
            Return result
        End Function

        ''' <summary>Autonumber columns are found from the key information of the table's rows.</summary>
        Protected Overrides Function ReadColumns(ByVal schemaName As String, ByVal tableName As String) As DataTable
            Dim result As New DataTable
            For Each name As String In New String() {"COLUMN_NAME", "DATA_TYPE", "CHARACTER_MAXIMUM_LENGTH", "NUMERIC_PRECISION", "NUMERIC_SCALE", _
                                                     "DATETIME_PRECISION", "COLUMN_DEFAULT", "IS_NULLABLE", "IS_IDENTITY", "IS_COMPUTED", "COLLATION_NAME"}
                ' The columns are typed Object so DBNull and numeric values reach ParseColumn
                ' unchanged, where Text and Number handle them.
                result.Columns.Add(name, GetType(Object))
            Next
            Dim autoNumbers As New List(Of String)
            Using cmd As OleDbCommand = OleDb.CreateCommand()
                ' Doubling "]" keeps the bracket quoting intact. For example, a]b becomes [a]]b].
                ' With SchemaOnly, no rows are read.
                cmd.CommandText = "SELECT * FROM [" & tableName.Replace("]", "]]") & "]"
                Using rdr As OleDbDataReader = cmd.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
                    For Each info As DataRow In rdr.GetSchemaTable().Rows
                        ' IsAutoIncrement comes from the provider's schema table. Autonumber names
                        ' are collected here and matched by name below.
                        If CBool(info("IsAutoIncrement")) Then autoNumbers.Add(Text(info("ColumnName")))
                    Next
                End Using
            End Using
            Dim columns As DataTable = Rowset(OleDbSchemaGuid.Columns, tableName, 2, 4)
            ' An empty filter with an ORDINAL_POSITION sort returns the columns in table order,
            ' which GetColumns promises.
            For Each row As DataRow In columns.Select("", "ORDINAL_POSITION")
                Dim isNullable As String = "YES"
                ' The rowset gives a Boolean, which is turned into the "YES"/"NO" text that
                ' ParseColumn compares against.
                If Not CBool(row("IS_NULLABLE")) Then isNullable = "NO"
                Dim identity As Integer = 0
                ' IS_IDENTITY is 1 only for names found above. IS_COMPUTED is always written as 0.
                If autoNumbers.Contains(Text(row("COLUMN_NAME"))) Then identity = 1
                result.Rows.Add(row("COLUMN_NAME"), TypeName(row("DATA_TYPE")), row("CHARACTER_MAXIMUM_LENGTH"), row("NUMERIC_PRECISION"), _
                    row("NUMERIC_SCALE"), row("DATETIME_PRECISION"), row("COLUMN_DEFAULT"), isNullable, identity, 0, row("COLLATION_NAME"))
            Next
            Return result
        End Function

        Protected Overrides Function ReadPrimaryKeyColumns(ByVal schemaName As String, ByVal tableName As String) As List(Of String)
            Dim names As New List(Of String)
            ' The Primary_Keys rowset takes 3 restrictions, with the table at index 2. Sorting by
            ' ORDINAL keeps the key columns in key order.
            For Each row As DataRow In Rowset(OleDbSchemaGuid.Primary_Keys, tableName, 2, 3).Select("", "ORDINAL")
                names.Add(Text(row("COLUMN_NAME")))
            Next
            Return names
        End Function

        Protected Overrides Function ReadForeignKeys(ByVal schemaName As String, ByVal tableName As String) As DataTable
            Dim result As New DataTable
            For Each name As String In New String() {"FK_NAME", "FK_COLUMN_NAME", "PK_TABLE_SCHEMA", "PK_TABLE_NAME", "PK_COLUMN_NAME"}
                result.Columns.Add(name)
            Next
            ' The foreign table is the sixth restriction of the Foreign_Keys rowset.
            For Each row As DataRow In Rowset(OleDbSchemaGuid.Foreign_Keys, tableName, 5, 6).Select("", "FK_NAME, ORDINAL")
                ' Sorting by FK_NAME and ORDINAL puts the columns of one key together and in
                ' order. GetForeignKeys then groups them by name.
                result.Rows.Add(Text(row("FK_NAME")), Text(row("FK_COLUMN_NAME")), Text(row("PK_TABLE_SCHEMA")), _
                    Text(row("PK_TABLE_NAME")), Text(row("PK_COLUMN_NAME")))
            Next
            Return result
        End Function

        ''' <summary>A column is unique when a unique index holds it alone.</summary>
        Protected Overrides Function ReadIndexedColumns(ByVal schemaName As String, ByVal tableName As String) As DataTable
            Dim result As New DataTable
            result.Columns.Add("COLUMN_NAME")
            result.Columns.Add("IS_UNIQUE", GetType(Integer))
            ' This returns one row per column of each index. The Indexes rowset has 5
            ' restrictions, with the table at index 4.
            Dim indexes As DataTable = Rowset(OleDbSchemaGuid.Indexes, tableName, 4, 5)
            For Each row As DataRow In indexes.Rows
                ' Quotes are doubled for the Select filter below. For example, ix'a becomes
                ' 'ix''a'.
                Dim indexName As String = Text(row("INDEX_NAME")).Replace("'", "''")
                Dim isUnique As Integer = 0
                ' Counting an index's rows tells single-column indexes from multi-column ones. A
                ' unique index on (A, B) gives both A and B the value 0. A column can appear in
                ' several rows, and GetIndexes marks it Unique if any of them is 1.
                If CBool(row("UNIQUE")) AndAlso indexes.Select("INDEX_NAME = '" & indexName & "'").Length = 1 Then isUnique = 1
                result.Rows.Add(Text(row("COLUMN_NAME")), isUnique)
            Next
            Return result
        End Function

        ''' <summary>Check constraints with the columns each one uses; those on one column apply to it.</summary>
        Protected Overrides Function ReadCheckConstraints(ByVal schemaName As String, ByVal tableName As String) As DataTable
            Dim result As New DataTable
            result.Columns.Add("COLUMN_NAME")
            result.Columns.Add("CHECK_CLAUSE")
            ' Check constraints are read for the whole file, unrestricted. The usage rowset below
            ' ties each one to this table's columns.
            Dim checks As DataTable = OleDb.GetOleDbSchemaTable(OleDbSchemaGuid.Check_Constraints, Nothing)
            ' Constraint_Column_Usage is narrowed to this table at restriction 2 of 4. Constraints
            ' of other tables therefore find no users and are skipped.
            Dim usage As DataTable = Rowset(OleDbSchemaGuid.Constraint_Column_Usage, tableName, 2, 4)
            For Each check As DataRow In checks.Rows
                Dim users() As DataRow = usage.Select("CONSTRAINT_NAME = '" & Text(check("CONSTRAINT_NAME")).Replace("'", "''") & "'")
                ' A constraint is kept only when exactly one column of this table uses it.
                ' Constraints that span several columns are left out.
                If users.Length = 1 Then result.Rows.Add(Text(users(0)("COLUMN_NAME")), Text(check("CHECK_CLAUSE")))
            Next
            Return result
        End Function

        ''' <summary>The Description of each column in the table design.</summary>
        Protected Overrides Function ReadColumnDescriptions(ByVal schemaName As String, ByVal tableName As String) As DataTable
            Dim result As New DataTable
            result.Columns.Add("COLUMN_NAME")
            result.Columns.Add("DESCRIPTION")
            ' The DESCRIPTION value may be Nothing. GetExtendedSchema skips blank descriptions.
            For Each row As DataRow In Rowset(OleDbSchemaGuid.Columns, tableName, 2, 4).Rows
                result.Rows.Add(Text(row("COLUMN_NAME")), Text(row("DESCRIPTION")))
            Next
            Return result
        End Function

    End Class

End Namespace
