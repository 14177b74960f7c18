' Reads the schema of a SQL Server or SQL Azure database through SqlClient, using
' INFORMATION_SCHEMA queries and, for indexes and column descriptions, the sys catalog views. Each
' Read method passes the schema as @p0 and the table as @p1. Where @p0 is NULL, the
' INFORMATION_SCHEMA queries match the table in any schema. The catalog queries instead resolve it
' through ObjectId in the caller's default schema. The version check chooses which permission
' query CanCreateStoredProcedures runs.
Imports System.Data.Common

Namespace Designer.SchemaManagement

    ''' <summary>
    ''' Reads tables, views, columns, keys, indexes, check constraints and column descriptions of
    ''' a SQL Server (or SQL Azure) database from INFORMATION_SCHEMA and the catalog views. A
    ''' table passed without a schema is looked up in every schema of the database.
    ''' </summary>
    Friend Class SchemaReaderSqlServer
        Inherits SchemaReaderBase

        Friend Sub New(ByVal connection As BaseClasses.Configuration.DatabaseConnection)
            MyBase.New(connection)
        End Sub

        Protected Overrides Function CreateConnection() As DbConnection
            Return New System.Data.SqlClient.SqlConnection( _
                Connection.ToConnectionString(BaseClasses.Configuration.DatabaseConnection.ConnectionType.SQLCLIENT, False, False))
        End Function

        ''' <summary>The object id of the table, schema defaulting to the user's own.</summary>
        Private Const ObjectId As String = "OBJECT_ID(QUOTENAME(COALESCE(@p0, SCHEMA_NAME())) + '.' + QUOTENAME(@p1))"

        Friend Overrides Function GetDatabaseVersion() As String
            ' @@VERSION returns the whole banner text, which IsSql2005OrGreater then parses.
            Return Text(Scalar("SELECT @@VERSION"))
        End Function

        ''' <summary>"Microsoft SQL Server 2005" and later, and SQL Azure.</summary>
        Friend Overrides Function IsSql2005OrGreater() As Boolean
            Dim ver As String = GetDatabaseVersion()
            If ver Is Nothing Then Return False
            ' Spaces are dropped and case is folded so banner spacing does not matter. "Microsoft
            ' SQL Server 2008 R2" becomes "MICROSOFTSQLSERVER2008R2", which holds the "...20"
            ' prefix but not "...2000", so the result is True. A 2000 banner holds both and gives
            ' False.
            ver = ver.Replace(" ", "").ToUpperInvariant()
            Return (ver.Contains("MICROSOFTSQLSERVER20") OrElse ver.Contains("AZURE")) AndAlso Not ver.Contains("MICROSOFTSQLSERVER2000")
        End Function

        Friend Overrides Function IsReadOnlyDatabase() As Boolean
            ' DATABASEPROPERTYEX returns sql_variant, so it is cast to text before the
            ' case-insensitive compare; any value other than READ_ONLY gives False.
            Return String.Equals(Text(Scalar("SELECT CAST(DATABASEPROPERTYEX(DB_NAME(), 'Updateability') AS nvarchar(20))")), _
                "READ_ONLY", StringComparison.InvariantCultureIgnoreCase)
        End Function

        Friend Overrides Function GetDatabases() As ArrayList
            Dim names As New ArrayList
            For Each row As DataRow In Query("SELECT name FROM master.dbo.sysdatabases ORDER BY name").Rows
                names.Add(Text(row(0)))
            Next
            Return names
        End Function

        ''' <summary>Whether the user may create stored procedures in the database.</summary>
        Friend Overrides Function CanCreateStoredProcedures() As Boolean
            If IsSql2005OrGreater() Then
                ' HAS_PERMS_BY_NAME returns 1 when the permission is held; only 1 counts.
                Return Number(Scalar("SELECT HAS_PERMS_BY_NAME(DB_NAME(), 'DATABASE', 'CREATE PROCEDURE')")) = 1
            End If
            ' PERMISSIONS() bit 4 is CREATE PROCEDURE.
            Return (Number(Scalar("SELECT PERMISSIONS()")) And 4) = 4
        End Function

        Protected Overrides Function IsMoneyType(ByVal dbType As String) As Boolean
            ' Lowercasing makes the match ignore case, so "Money" and "SMALLMONEY" both count.
            Select Case dbType.ToLowerInvariant()
                Case "money", "smallmoney"
                    Return True
            End Select
            Return False
        End Function

        Protected Overrides Function ReadTables(ByVal schemaName As String, ByVal tableName As String) As DataTable
            ' The CASE folds every non-view type, such as BASE TABLE, into TABLE, so callers see
            ' only TABLE or VIEW. With both parameters NULL, every table and view of every schema
            ' is listed.
            Return Query("SELECT TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, " & _
                "CASE WHEN TABLE_TYPE = 'VIEW' THEN 'VIEW' ELSE 'TABLE' END AS TABLE_TYPE " & _
                "FROM INFORMATION_SCHEMA.TABLES WHERE (@p0 IS NULL OR TABLE_SCHEMA = @p0) AND (@p1 IS NULL OR TABLE_NAME = @p1) " & _
                "ORDER BY TABLE_SCHEMA, TABLE_NAME", schemaName, tableName)
        End Function

        Protected Overrides Function ReadColumns(ByVal schemaName As String, ByVal tableName As String) As DataTable
            ' COLUMNPROPERTY gets an object id built from each row's own schema and table rather
            ' than from the parameters, so the identity and computed flags resolve even when @p0
            ' is NULL.
            Return Query("SELECT c.COLUMN_NAME, c.DATA_TYPE, c.CHARACTER_MAXIMUM_LENGTH, c.NUMERIC_PRECISION, c.NUMERIC_SCALE, " & _
                "c.DATETIME_PRECISION, c.COLUMN_DEFAULT, c.IS_NULLABLE, " & _
                "COLUMNPROPERTY(OBJECT_ID(QUOTENAME(c.TABLE_SCHEMA) + '.' + QUOTENAME(c.TABLE_NAME)), c.COLUMN_NAME, 'IsIdentity') AS IS_IDENTITY, " & _
                "COLUMNPROPERTY(OBJECT_ID(QUOTENAME(c.TABLE_SCHEMA) + '.' + QUOTENAME(c.TABLE_NAME)), c.COLUMN_NAME, 'IsComputed') AS IS_COMPUTED, " & _
                "c.COLLATION_NAME FROM INFORMATION_SCHEMA.COLUMNS c " & _
                "WHERE (@p0 IS NULL OR c.TABLE_SCHEMA = @p0) AND c.TABLE_NAME = @p1 ORDER BY c.ORDINAL_POSITION", schemaName, tableName)
        End Function

        Protected Overrides Function ReadPrimaryKeyColumns(ByVal schemaName As String, ByVal tableName As String) As List(Of String)
            Dim names As New List(Of String)
            ' Joining on both constraint schema and name keeps same-named constraints in other
            ' schemas apart. ORDINAL_POSITION returns a composite key's columns in key order.
            For Each row As DataRow In Query("SELECT k.COLUMN_NAME FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS t " & _
                "JOIN INFORMATION_SCHEMA.KEY_COLUMN_USAGE k ON k.CONSTRAINT_SCHEMA = t.CONSTRAINT_SCHEMA AND k.CONSTRAINT_NAME = t.CONSTRAINT_NAME " & _
                "WHERE t.CONSTRAINT_TYPE = 'PRIMARY KEY' AND (@p0 IS NULL OR t.TABLE_SCHEMA = @p0) AND t.TABLE_NAME = @p1 " & _
                "ORDER BY k.ORDINAL_POSITION", schemaName, tableName).Rows
                names.Add(Text(row(0)))
            Next
            Return names
        End Function

        Protected Overrides Function ReadForeignKeys(ByVal schemaName As String, ByVal tableName As String) As DataTable
            ' The referenced side is joined through the unique constraint at the same
            ' ORDINAL_POSITION, so each row pairs one referencing column with its target. A
            ' two-column key yields two adjacent rows.
            Return Query("SELECT rc.CONSTRAINT_NAME AS FK_NAME, fk.COLUMN_NAME AS FK_COLUMN_NAME, pk.TABLE_SCHEMA AS PK_TABLE_SCHEMA, " & _
                "pk.TABLE_NAME AS PK_TABLE_NAME, pk.COLUMN_NAME AS PK_COLUMN_NAME " & _
                "FROM INFORMATION_SCHEMA.REFERENTIAL_CONSTRAINTS rc " & _
                "JOIN INFORMATION_SCHEMA.KEY_COLUMN_USAGE fk ON fk.CONSTRAINT_SCHEMA = rc.CONSTRAINT_SCHEMA AND fk.CONSTRAINT_NAME = rc.CONSTRAINT_NAME " & _
                "JOIN INFORMATION_SCHEMA.KEY_COLUMN_USAGE pk ON pk.CONSTRAINT_SCHEMA = rc.UNIQUE_CONSTRAINT_SCHEMA " & _
                "AND pk.CONSTRAINT_NAME = rc.UNIQUE_CONSTRAINT_NAME AND pk.ORDINAL_POSITION = fk.ORDINAL_POSITION " & _
                "WHERE (@p0 IS NULL OR fk.TABLE_SCHEMA = @p0) AND fk.TABLE_NAME = @p1 " & _
                "ORDER BY rc.CONSTRAINT_NAME, fk.ORDINAL_POSITION", schemaName, tableName)
        End Function

        ''' <summary>A column is unique when a unique index holds it alone.</summary>
        Protected Overrides Function ReadIndexedColumns(ByVal schemaName As String, ByVal tableName As String) As DataTable
            ' The subquery counts the index's key columns, leaving out included ones, and MAX
            ' gives 1 if any unique index has the column as its only key. A column in a unique
            ' one-column index gives 1; a column only in a unique two-column index gives 0. If
            ' ObjectId finds no table, nothing matches.
            Return Query("SELECT c.name AS COLUMN_NAME, MAX(CASE WHEN i.is_unique = 1 AND (SELECT COUNT(*) FROM sys.index_columns ic2 " & _
                "WHERE ic2.object_id = i.object_id AND ic2.index_id = i.index_id AND ic2.is_included_column = 0) = 1 THEN 1 ELSE 0 END) AS IS_UNIQUE " & _
                "FROM sys.indexes i JOIN sys.index_columns ic ON ic.object_id = i.object_id AND ic.index_id = i.index_id " & _
                "JOIN sys.columns c ON c.object_id = ic.object_id AND c.column_id = ic.column_id " & _
                "WHERE i.object_id = " & ObjectId & " AND ic.is_included_column = 0 GROUP BY c.name", schemaName, tableName)
        End Function

        Protected Overrides Function ReadCheckConstraints(ByVal schemaName As String, ByVal tableName As String) As DataTable
            ' A constraint yields one row per column it references, so a check over two columns
            ' appears twice with the same clause.
            Return Query("SELECT cu.COLUMN_NAME, cc.CHECK_CLAUSE FROM INFORMATION_SCHEMA.CHECK_CONSTRAINTS cc " & _
                "JOIN INFORMATION_SCHEMA.CONSTRAINT_COLUMN_USAGE cu ON cu.CONSTRAINT_SCHEMA = cc.CONSTRAINT_SCHEMA AND cu.CONSTRAINT_NAME = cc.CONSTRAINT_NAME " & _
                "WHERE (@p0 IS NULL OR cu.TABLE_SCHEMA = @p0) AND cu.TABLE_NAME = @p1", schemaName, tableName)
        End Function

        ''' <summary>The MS_Description extended property of each column.</summary>
        Protected Overrides Function ReadColumnDescriptions(ByVal schemaName As String, ByVal tableName As String) As DataTable
            ' ep.value is sql_variant, hence the cast. Matching minor_id to column_id keeps only
            ' column-level properties, because a table-level property has minor_id 0 and joins to
            ' no column.
            Return Query("SELECT c.name AS COLUMN_NAME, CAST(ep.value AS nvarchar(4000)) AS DESCRIPTION FROM sys.extended_properties ep " & _
                "JOIN sys.columns c ON c.object_id = ep.major_id AND c.column_id = ep.minor_id " & _
                "WHERE ep.class = 1 AND ep.name = 'MS_Description' AND ep.major_id = " & ObjectId, schemaName, tableName)
        End Function

    End Class

End Namespace
