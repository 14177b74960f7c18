' Supplies the Oracle side of SchemaReaderBase, reading metadata from the ALL_ dictionary views
' through System.Data.OracleClient. Parameters are named p0 and p1: p0 carries the owner and p1
' the table. A Nothing owner falls back to the connected user through USER. Version, read-only
' state and procedure rights come from the provider or session views. A shared helper opens its
' own reader to list sequences. Identity columns are marked before the base autonumber rule runs,
' and servers without the identity view skip that step.
Imports System.Data.Common

Namespace Designer.SchemaManagement

    ''' <summary>
    ''' Reads tables, views, columns, keys, indexes, check constraints and comments of an Oracle
    ''' schema from the ALL_ dictionary views. Oracle names schemas by user: a table passed
    ''' without an owner is looked up in the connected user's schema.
    ''' </summary>
    Friend Class SchemaReaderOracle
        Inherits SchemaReaderBase

        Friend Sub New(ByVal connection As BaseClasses.Configuration.DatabaseConnection)
            MyBase.New(connection)
        End Sub

        Protected Overrides Function CreateConnection() As DbConnection
            Return New System.Data.OracleClient.OracleConnection( _
                Connection.ToConnectionString(BaseClasses.Configuration.DatabaseConnection.ConnectionType.ORACLECLIENT, False, False))
        End Function

        ''' <summary>OracleClient binds :p0, :p1 ... by the names p0, p1.</summary>
        Protected Overrides Function ParameterName(ByVal index As Integer) As String
            ' Example: index 0 gives "p0", which the SQL text refers to as :p0.
            Return "p" & index
        End Function

        ''' <summary>
        ''' USER is the connected user's name, so a Nothing owner reads that user's own schema.
        ''' </summary>
        Private Const OwnerFilter As String = "COALESCE(:p0, USER)"

        Friend Overrides Function GetDatabaseVersion() As String
            ' The version comes from the open connection's ServerVersion rather than from a query.
            Return DbConnection.ServerVersion
        End Function

        ''' <summary>Reading V$DATABASE needs a privilege; without it the database counts as writable.</summary>
        Friend Overrides Function IsReadOnlyDatabase() As Boolean
            Try
                ' Only the exact text READ ONLY counts; other modes, such as READ WRITE, give
                ' False.
                Return Text(Scalar("SELECT OPEN_MODE FROM V$DATABASE")) = "READ ONLY"
            Catch ex As System.Data.OracleClient.OracleException
                ' Only Oracle errors are caught here; any other exception still propagates.
                Return False
            End Try
        End Function

        ''' <summary>The schemas (users) the connection can see.</summary>
        Friend Overrides Function GetDatabases() As ArrayList
            Dim names As New ArrayList
            For Each row As DataRow In Query("SELECT USERNAME FROM ALL_USERS ORDER BY USERNAME").Rows
                names.Add(Text(row(0)))
            Next
            Return names
        End Function

        Friend Overrides Function CanCreateStoredProcedures() As Boolean
            ' SESSION_PRIVS lists the privileges active in this session, and either privilege
            ' counts.
            Return Number(Scalar("SELECT COUNT(*) FROM SESSION_PRIVS WHERE PRIVILEGE IN ('CREATE PROCEDURE', 'CREATE ANY PROCEDURE')")) > 0
        End Function

        ''' <summary>The sequences of the connection's schema, for columns filled from a sequence.</summary>
        Friend Shared Function GetDatabaseSequences(ByVal connection As BaseClasses.Configuration.DatabaseConnection) As ArrayList
            ' The helper is Shared, so it builds a reader of its own. The Finally block closes
            ' that reader's connection even when the query throws.
            Dim reader As New SchemaReaderOracle(connection)
            Try
                reader.Open()
                Dim names As New ArrayList
                ' The connection's DatabaseName is used as the owner, and only :p0 is bound.
                For Each row As DataRow In reader.Query("SELECT SEQUENCE_NAME FROM ALL_SEQUENCES WHERE SEQUENCE_OWNER = " & OwnerFilter & _
                    " ORDER BY SEQUENCE_NAME", connection.DatabaseName).Rows
                    names.Add(Text(row(0)))
                Next
                Return names
            Finally
                reader.Close()
            End Try
        End Function

        Protected Overrides Function ReadTables(ByVal schemaName As String, ByVal tableName As String) As DataTable
            ' Oracle has no catalogs, so TABLE_CATALOG is NULL. The placeholders :p0 and :p1 each
            ' appear more than once but are bound by name to one value. ORDER BY 3 sorts both
            ' halves of the UNION together by name.
            Return Query("SELECT NULL AS TABLE_CATALOG, OWNER AS TABLE_SCHEMA, TABLE_NAME, 'TABLE' AS TABLE_TYPE FROM ALL_TABLES " & _
                "WHERE OWNER = " & OwnerFilter & " AND (:p1 IS NULL OR TABLE_NAME = :p1) " & _
                "UNION ALL SELECT NULL, OWNER, VIEW_NAME, 'VIEW' FROM ALL_VIEWS " & _
                "WHERE OWNER = " & OwnerFilter & " AND (:p1 IS NULL OR VIEW_NAME = :p1) ORDER BY 3", schemaName, tableName)
        End Function

        ''' <summary>Types read without their precision suffix: TIMESTAMP(6) reads as TIMESTAMP.</summary>
        Protected Overrides Function ReadColumns(ByVal schemaName As String, ByVal tableName As String) As DataTable
            ' REGEXP_REPLACE removes every "(n)" group. For example, 'TIMESTAMP(6) WITH TIME ZONE'
            ' becomes 'TIMESTAMP WITH TIME ZONE', and 'INTERVAL DAY(2) TO SECOND(6)' becomes
            ' 'INTERVAL DAY TO SECOND'. CHAR_LENGTH is 0 for non-character columns, which the CASE
            ' turns into NULL. IS_IDENTITY is always 0 here; GetAutonumber sets identity
            ' afterwards. HIDDEN_COLUMN = 'NO' drops the hidden columns that ALL_TAB_COLS lists.
            Return Query("SELECT COLUMN_NAME, REGEXP_REPLACE(DATA_TYPE, '\(\d+\)', '') AS DATA_TYPE, " & _
                "CASE WHEN CHAR_LENGTH > 0 THEN CHAR_LENGTH END AS CHARACTER_MAXIMUM_LENGTH, DATA_PRECISION AS NUMERIC_PRECISION, " & _
                "DATA_SCALE AS NUMERIC_SCALE, NULL AS DATETIME_PRECISION, DATA_DEFAULT AS COLUMN_DEFAULT, " & _
                "CASE NULLABLE WHEN 'N' THEN 'NO' ELSE 'YES' END AS IS_NULLABLE, 0 AS IS_IDENTITY, " & _
                "CASE VIRTUAL_COLUMN WHEN 'YES' THEN 1 ELSE 0 END AS IS_COMPUTED, NULL AS COLLATION_NAME " & _
                "FROM ALL_TAB_COLS WHERE OWNER = " & OwnerFilter & " AND TABLE_NAME = :p1 AND HIDDEN_COLUMN = 'NO' " & _
                "ORDER BY COLUMN_ID", schemaName, tableName)
        End Function

        Protected Overrides Function ReadPrimaryKeyColumns(ByVal schemaName As String, ByVal tableName As String) As List(Of String)
            Dim names As New List(Of String)
            ' Constraint type P is the primary key, and POSITION gives a composite key's columns
            ' in key order.
            For Each row As DataRow In Query("SELECT cc.COLUMN_NAME FROM ALL_CONSTRAINTS c " & _
                "JOIN ALL_CONS_COLUMNS cc ON cc.OWNER = c.OWNER AND cc.CONSTRAINT_NAME = c.CONSTRAINT_NAME " & _
                "WHERE c.CONSTRAINT_TYPE = 'P' AND c.OWNER = " & OwnerFilter & " AND c.TABLE_NAME = :p1 ORDER BY cc.POSITION", _
                schemaName, tableName).Rows
                names.Add(Text(row(0)))
            Next
            Return names
        End Function

        Protected Overrides Function ReadForeignKeys(ByVal schemaName As String, ByVal tableName As String) As DataTable
            ' R_OWNER and R_CONSTRAINT_NAME lead from the foreign key to the key it references.
            ' Matching POSITION pairs each column with its counterpart; for example, FK (A, B)
            ' referencing (X, Y) gives the rows A-X and B-Y.
            Return Query("SELECT c.CONSTRAINT_NAME AS FK_NAME, cc.COLUMN_NAME AS FK_COLUMN_NAME, pc.OWNER AS PK_TABLE_SCHEMA, " & _
                "pc.TABLE_NAME AS PK_TABLE_NAME, pcc.COLUMN_NAME AS PK_COLUMN_NAME FROM ALL_CONSTRAINTS c " & _
                "JOIN ALL_CONS_COLUMNS cc ON cc.OWNER = c.OWNER AND cc.CONSTRAINT_NAME = c.CONSTRAINT_NAME " & _
                "JOIN ALL_CONSTRAINTS pc ON pc.OWNER = c.R_OWNER AND pc.CONSTRAINT_NAME = c.R_CONSTRAINT_NAME " & _
                "JOIN ALL_CONS_COLUMNS pcc ON pcc.OWNER = pc.OWNER AND pcc.CONSTRAINT_NAME = pc.CONSTRAINT_NAME AND pcc.POSITION = cc.POSITION " & _
                "WHERE c.CONSTRAINT_TYPE = 'R' AND c.OWNER = " & OwnerFilter & " AND c.TABLE_NAME = :p1 " & _
                "ORDER BY c.CONSTRAINT_NAME, cc.POSITION", schemaName, tableName)
        End Function

        ''' <summary>A column is unique when a unique index holds it alone.</summary>
        Protected Overrides Function ReadIndexedColumns(ByVal schemaName As String, ByVal tableName As String) As DataTable
            ' The rule is the same as the MySQL reader's, with the columns counted in
            ' ALL_IND_COLUMNS. TABLE_OWNER filters on the table's owner, while OWNER is the index
            ' owner used to join its columns.
            Return Query("SELECT ic.COLUMN_NAME, MAX(CASE WHEN i.UNIQUENESS = 'UNIQUE' AND (SELECT COUNT(*) FROM ALL_IND_COLUMNS ic2 " & _
                "WHERE ic2.INDEX_OWNER = i.OWNER AND ic2.INDEX_NAME = i.INDEX_NAME) = 1 THEN 1 ELSE 0 END) AS IS_UNIQUE " & _
                "FROM ALL_INDEXES i JOIN ALL_IND_COLUMNS ic ON ic.INDEX_OWNER = i.OWNER AND ic.INDEX_NAME = i.INDEX_NAME " & _
                "WHERE i.TABLE_OWNER = " & OwnerFilter & " AND i.TABLE_NAME = :p1 GROUP BY ic.COLUMN_NAME", schemaName, tableName)
        End Function

        ''' <summary>
        ''' Check constraints on one column; the NOT NULL checks Oracle keeps as constraints are
        ''' left out, as nullability is read with the column.
        ''' </summary>
        Protected Overrides Function ReadCheckConstraints(ByVal schemaName As String, ByVal tableName As String) As DataTable
            ' The join gives one row per constrained column, so a check over two columns appears
            ' once for each of them.
            Dim checks As DataTable = Query("SELECT cc.COLUMN_NAME, c.SEARCH_CONDITION AS CHECK_CLAUSE FROM ALL_CONSTRAINTS c " & _
                "JOIN ALL_CONS_COLUMNS cc ON cc.OWNER = c.OWNER AND cc.CONSTRAINT_NAME = c.CONSTRAINT_NAME " & _
                "WHERE c.CONSTRAINT_TYPE = 'C' AND c.OWNER = " & OwnerFilter & " AND c.TABLE_NAME = :p1", schemaName, tableName)
            ' Select() returns an array copy of the rows, so removing rows from checks.Rows inside
            ' the loop does not disturb the iteration.
            For Each row As DataRow In checks.Select()
                Dim clause As String = Text(row("CHECK_CLAUSE"))
                ' Example: '"AMOUNT" IS NOT NULL' is removed, while 'AMOUNT > 0' is kept; Trim and
                ' the upper-casing also catch lower-case text or trailing spaces.
                If clause IsNot Nothing AndAlso clause.Trim().ToUpperInvariant().EndsWith("IS NOT NULL") Then checks.Rows.Remove(row)
            Next
            Return checks
        End Function

        Protected Overrides Function ReadColumnDescriptions(ByVal schemaName As String, ByVal tableName As String) As DataTable
            ' The comment of each column is returned as DESCRIPTION.
            Return Query("SELECT COLUMN_NAME, COMMENTS AS DESCRIPTION FROM ALL_COL_COMMENTS WHERE OWNER = " & OwnerFilter & _
                " AND TABLE_NAME = :p1", schemaName, tableName)
        End Function

        ''' <summary>Identity columns (Oracle 12c and later) before the common autonumber rule.</summary>
        Friend Overrides Sub GetAutonumber(ByVal schemaName As String, ByVal tableName As String, ByRef xmlDef As XmlTableDefinition)
            Try
                For Each row As DataRow In Query("SELECT COLUMN_NAME FROM ALL_TAB_IDENTITY_COLS WHERE OWNER = " & OwnerFilter & _
                    " AND TABLE_NAME = :p1", schemaName, PlainTableName(tableName)).Rows
                    ' Columns are found by display name, and identity columns absent from xmlDef
                    ' are skipped.
                    Dim col As ColumnDefinition = xmlDef.GetColumnByDisplayName(Text(row(0)))
                    If col IsNot Nothing Then col.Identity = True
                Next
            Catch ex As System.Data.OracleClient.OracleException
                ' Servers before 12c have no identity columns and no such view.
            End Try
            ' The base rule runs after the Try whether or not the identity view exists, so older
            ' servers still get autonumber detection.
            MyBase.GetAutonumber(schemaName, tableName, xmlDef)
        End Sub

    End Class

End Namespace
