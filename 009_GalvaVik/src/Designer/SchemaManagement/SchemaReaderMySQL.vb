' Supplies the MySQL side of SchemaReaderBase: a MySQL connection that resets its result character
' set each time it opens, and one information_schema query for each kind of metadata. Each Read
' method passes its schema and table names, in that order, as @p0 and @p1. A Nothing schema falls
' back to the connection's current database. Every query renames or recodes MySQL's columns into
' the same result names the Oracle reader returns, such as TABLE_TYPE, IS_IDENTITY, IS_COMPUTED,
' IS_UNIQUE and FK_NAME.
Imports System.Data.Common

Namespace Designer.SchemaManagement

    ''' <summary>
    ''' Reads tables, views, columns, keys and indexes of a MySQL (or MariaDB) database from its
    ''' information_schema. The schema of a table is its database; a table passed without one is
    ''' looked up in the connection's database.
    ''' </summary>
    Friend Class SchemaReaderMySQL
        Inherits SchemaReaderBase

        Friend Sub New(ByVal connection As BaseClasses.Configuration.DatabaseConnection)
            MyBase.New(connection)
        End Sub

        ''' <summary>MySql.Data reads information_schema's utf8mb3 text (MariaDB) only as utf8mb4, so the results come as that.</summary>
        Protected Overrides Function CreateConnection() As DbConnection
            Dim result As New MySql.Data.MySqlClient.MySqlConnection( _
                Connection.ToConnectionString(BaseClasses.Configuration.DatabaseConnection.ConnectionType.MYSQLCLIENT, False, False))
            ' The handler fires on every change to Open, including a reopen of the same object, so
            ' each new session gets the setting before any metadata query runs on it; the command
            ' runs on the connection being opened.
            AddHandler result.StateChange, Sub(sender, e) If e.CurrentState = ConnectionState.Open Then Call New MySql.Data.MySqlClient.MySqlCommand("SET character_set_results=utf8mb4", result).ExecuteNonQuery()
            Return result
        End Function

        ''' <summary>
        ''' Example: schemaName "shop" matches TABLE_SCHEMA = 'shop'; schemaName Nothing makes
        ''' COALESCE return DATABASE(), the connection's default database.
        ''' </summary>
        Private Const SchemaFilter As String = "TABLE_SCHEMA = COALESCE(@p0, DATABASE())"

        Friend Overrides Function GetDatabaseVersion() As String
            Return Text(Scalar("SELECT VERSION()"))
        End Function

        Friend Overrides Function IsReadOnlyDatabase() As Boolean
            ' @@read_only reads as 0 or 1, and any nonzero value counts as read-only.
            Return Number(Scalar("SELECT @@read_only")) <> 0
        End Function

        Friend Overrides Function GetDatabases() As ArrayList
            Dim names As New ArrayList
            For Each row As DataRow In Query("SELECT SCHEMA_NAME FROM information_schema.SCHEMATA ORDER BY SCHEMA_NAME").Rows
                names.Add(Text(row(0)))
            Next
            Return names
        End Function

        Protected Overrides Function ReadTables(ByVal schemaName As String, ByVal tableName As String) As DataTable
            ' Any TABLE_TYPE other than exactly 'VIEW', such as 'BASE TABLE', reads as 'TABLE'. A
            ' Nothing table name makes @p1 IS NULL true, which lists every table and view of the
            ' schema.
            Return Query("SELECT TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, " & _
                "CASE WHEN TABLE_TYPE = 'VIEW' THEN 'VIEW' ELSE 'TABLE' END AS TABLE_TYPE " & _
                "FROM information_schema.TABLES WHERE " & SchemaFilter & " AND (@p1 IS NULL OR TABLE_NAME = @p1) " & _
                "ORDER BY TABLE_NAME", schemaName, tableName)
        End Function

        ''' <summary>
        ''' Unsigned types read as "int unsigned" and so on, and tinyint(1) and bit(1) as bit
        ''' (Boolean), as the MySQL type mapping names them.
        ''' </summary>
        Protected Overrides Function ReadColumns(ByVal schemaName As String, ByVal tableName As String) As DataTable
            ' Worked cases: COLUMN_TYPE 'int(10) unsigned' with DATA_TYPE 'int' gives 'int
            ' unsigned'. 'tinyint(1)' is tested first and gives 'bit'. 'tinyint(1) unsigned' is
            ' not in the list, so it gives 'tinyint unsigned'. A default stored as the text 'NULL'
            ' becomes a real NULL, so it is not taken as a literal default. Identity and computed
            ' flags come from words in EXTRA, and ORDINAL_POSITION keeps the declared column
            ' order.
            Return Query("SELECT COLUMN_NAME, " & _
                "CASE WHEN COLUMN_TYPE IN ('tinyint(1)', 'bit(1)') THEN 'bit' " & _
                "WHEN COLUMN_TYPE LIKE '%unsigned%' THEN CONCAT(DATA_TYPE, ' unsigned') ELSE DATA_TYPE END AS DATA_TYPE, " & _
                "CHARACTER_MAXIMUM_LENGTH, NUMERIC_PRECISION, NUMERIC_SCALE, DATETIME_PRECISION, " & _
                "CASE WHEN COLUMN_DEFAULT = 'NULL' THEN NULL ELSE COLUMN_DEFAULT END AS COLUMN_DEFAULT, IS_NULLABLE, " & _
                "CASE WHEN EXTRA LIKE '%auto_increment%' THEN 1 ELSE 0 END AS IS_IDENTITY, " & _
                "CASE WHEN EXTRA LIKE '%GENERATED%' OR EXTRA LIKE '%VIRTUAL%' OR EXTRA LIKE '%PERSISTENT%' OR EXTRA LIKE '%STORED%' THEN 1 ELSE 0 END AS IS_COMPUTED, " & _
                "COLLATION_NAME FROM information_schema.COLUMNS WHERE " & SchemaFilter & " AND TABLE_NAME = @p1 " & _
                "ORDER BY ORDINAL_POSITION", schemaName, tableName)
        End Function

        Protected Overrides Function ReadPrimaryKeyColumns(ByVal schemaName As String, ByVal tableName As String) As List(Of String)
            Dim names As New List(Of String)
            ' MySQL always names a primary key PRIMARY, and ORDINAL_POSITION returns a composite
            ' key's columns in key order.
            For Each row As DataRow In Query("SELECT COLUMN_NAME FROM information_schema.KEY_COLUMN_USAGE WHERE " & SchemaFilter & _
                " AND TABLE_NAME = @p1 AND CONSTRAINT_NAME = 'PRIMARY' ORDER BY ORDINAL_POSITION", schemaName, tableName).Rows
                names.Add(Text(row(0)))
            Next
            Return names
        End Function

        Protected Overrides Function ReadForeignKeys(ByVal schemaName As String, ByVal tableName As String) As DataTable
            ' Only rows with a referenced table are foreign-key columns. Sorting by constraint and
            ' position keeps the rows of a multi-column key together and in order, each pairing
            ' one local column with its referenced column.
            Return Query("SELECT CONSTRAINT_NAME AS FK_NAME, COLUMN_NAME AS FK_COLUMN_NAME, REFERENCED_TABLE_SCHEMA AS PK_TABLE_SCHEMA, " & _
                "REFERENCED_TABLE_NAME AS PK_TABLE_NAME, REFERENCED_COLUMN_NAME AS PK_COLUMN_NAME " & _
                "FROM information_schema.KEY_COLUMN_USAGE WHERE " & SchemaFilter & " AND TABLE_NAME = @p1 " & _
                "AND REFERENCED_TABLE_NAME IS NOT NULL ORDER BY CONSTRAINT_NAME, ORDINAL_POSITION", schemaName, tableName)
        End Function

        ''' <summary>A column is unique when a unique index holds it alone.</summary>
        Protected Overrides Function ReadIndexedColumns(ByVal schemaName As String, ByVal tableName As String) As DataTable
            ' STATISTICS has one row per index column, so the subquery counts the columns of each
            ' index. Example: with unique index (a) and unique index (a, b), column a scores 1 and
            ' 0, and MAX gives 1; column b scores only 0. GROUP BY leaves one row per column.
            Return Query("SELECT s.COLUMN_NAME, MAX(CASE WHEN s.NON_UNIQUE = 0 AND (SELECT COUNT(*) FROM information_schema.STATISTICS s2 " & _
                "WHERE s2.TABLE_SCHEMA = s.TABLE_SCHEMA AND s2.TABLE_NAME = s.TABLE_NAME AND s2.INDEX_NAME = s.INDEX_NAME) = 1 " & _
                "THEN 1 ELSE 0 END) AS IS_UNIQUE FROM information_schema.STATISTICS s " & _
                "WHERE s.TABLE_SCHEMA = COALESCE(@p0, DATABASE()) AND s.TABLE_NAME = @p1 GROUP BY s.COLUMN_NAME", schemaName, tableName)
        End Function

        ''' <summary>
        ''' Column check constraints (MariaDB names them after their column). Servers without a
        ''' CHECK_CONSTRAINTS view carrying TABLE_NAME have none to read.
        ''' </summary>
        Protected Overrides Function ReadCheckConstraints(ByVal schemaName As String, ByVal tableName As String) As DataTable
            Try
                ' The constraint name is returned as COLUMN_NAME because MariaDB names a column
                ' check after its column.
                Return Query("SELECT CONSTRAINT_NAME AS COLUMN_NAME, CHECK_CLAUSE FROM information_schema.CHECK_CONSTRAINTS " & _
                    "WHERE CONSTRAINT_SCHEMA = COALESCE(@p0, DATABASE()) AND TABLE_NAME = @p1", schemaName, tableName)
            Catch ex As MySql.Data.MySqlClient.MySqlException
                ' The empty table has the same two columns as a successful read, so callers see no
                ' rows instead of an error.
                Dim none As New DataTable
                none.Columns.Add("COLUMN_NAME")
                none.Columns.Add("CHECK_CLAUSE")
                Return none
            End Try
        End Function

        Protected Overrides Function ReadColumnDescriptions(ByVal schemaName As String, ByVal tableName As String) As DataTable
            Return Query("SELECT COLUMN_NAME, COLUMN_COMMENT AS DESCRIPTION FROM information_schema.COLUMNS WHERE " & SchemaFilter & _
                " AND TABLE_NAME = @p1", schemaName, tableName)
        End Function

        Friend Overrides Function IsUpdatableView(ByVal tableDef As XmlTableDefinition) As Boolean
            Dim owner As String = tableDef.Owner
            ' An empty owner becomes Nothing so COALESCE falls back to DATABASE(); an empty string
            ' would match no schema.
            If owner = "" Then owner = Nothing
            ' Only a YES in any letter case counts. When no view row matches, the value cannot
            ' equal "YES", so the result is False.
            Return String.Equals(Text(Scalar("SELECT IS_UPDATABLE FROM information_schema.VIEWS WHERE " & SchemaFilter & _
                " AND TABLE_NAME = @p1", owner, PlainTableName(tableDef.TableName))), "YES", StringComparison.InvariantCultureIgnoreCase)
        End Function

        ''' <summary>MySQL collations ending in _bin or _cs compare case.</summary>
        Protected Overrides Function IsCaseSensitiveCollation(ByVal collation As String) As Boolean
            ' Lowercasing makes upper-case names match too. Examples: 'latin1_bin' and
            ' 'utf8mb4_0900_as_cs' give True, and 'utf8mb4_general_ci' gives False.
            Dim c As String = collation.ToLowerInvariant()
            Return c.EndsWith("_bin") OrElse c.EndsWith("_cs")
        End Function

    End Class

End Namespace
