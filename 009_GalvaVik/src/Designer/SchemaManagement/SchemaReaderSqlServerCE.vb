' Reads the schema of a SQL Server Compact .sdf file through SqlCeConnection, returning the same
' result column names as SchemaReaderSqlServer. It also detects and upgrades the file format. The
' Read methods ignore schemaName and filter on the table name alone. GetSqlServerCEVersion reads
' the file header without opening a connection. GetDatabaseVersion reuses it, and
' UpgradeOlderCEDatabase uses it to choose which files to pass to SqlCeEngine.Upgrade.
Imports System.Data.Common
Imports System.Data.SqlServerCe

Namespace Designer.SchemaManagement

    ''' <summary>
    ''' Reads tables, columns, keys and indexes of a SQL Server Compact file (.sdf, the
    ''' connection's DatabaseServer) from its INFORMATION_SCHEMA views. SQL Server Compact has
    ''' no schemas, views, check constraints or column descriptions.
    ''' </summary>
    Friend Class SchemaReaderSqlServerCE
        Inherits SchemaReaderBase

        Friend Sub New(ByVal connection As BaseClasses.Configuration.DatabaseConnection)
            MyBase.New(connection)
        End Sub

        Protected Overrides Function CreateConnection() As DbConnection
            Return New SqlCeConnection(Connection.ToConnectionString(BaseClasses.Configuration.DatabaseConnection.ConnectionType.SQLCECLIENT, False, False))
        End Function

#Region " File version "

        ' The file format signature at offset 16 of an .sdf file.
        Private Const Signature20 As Integer = &H73616261
        ''' <summary>
        ''' These four constants are the only header values GetSqlServerCEVersion recognises; any
        ''' other value yields Nothing.
        ''' </summary>
        Private Const Signature30 As Integer = &H2DD714
        Private Const Signature35 As Integer = &H357B9D
        Private Const Signature40 As Integer = &H3D0D73

        ''' <summary>
        ''' The SQL Server Compact version the connection's file was written by ("SqlCe2.0",
        ''' "SqlCe3.0", "SqlCe3.5" or "SqlCe4.0"); Nothing when the file is missing or not an .sdf.
        ''' </summary>
        Friend Shared Function GetSqlServerCEVersion(ByVal connection As BaseClasses.Configuration.DatabaseConnection) As String
            Dim path As String = connection.DatabaseServer
            ' A Nothing path or a missing file gives Nothing, the same result as an unknown
            ' format.
            If path Is Nothing OrElse Not System.IO.File.Exists(path) Then Return Nothing
            ' An upper bound of 19 gives 20 bytes, enough for the Int32 at offsets 16 to 19.
            Dim header(19) As Byte
            ' FileShare.ReadWrite lets the header be read while another handle has the file open
            ' for writing.
            Using file As New System.IO.FileStream(path, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                ' Read can return fewer bytes than asked for. A file shorter than 20 bytes cannot
                ' hold the signature, and returning inside Using still closes the stream.
                If file.Read(header, 0, 20) < 20 Then Return Nothing
            End Using
            Select Case BitConverter.ToInt32(header, 16)
                Case Signature40 : Return "SqlCe4.0"
                Case Signature35 : Return "SqlCe3.5"
                Case Signature30 : Return "SqlCe3.0"
                Case Signature20 : Return "SqlCe2.0"
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' Asks, then upgrades each connection's file written by an older SQL Server Compact to
        ''' the 4.0 format. Returns False when the user declines or an upgrade fails.
        ''' </summary>
        Friend Shared Function UpgradeOlderCEDatabase(ByVal password As String, ByVal connections() As BaseClasses.Configuration.DatabaseConnection) As Boolean
            For Each conn As BaseClasses.Configuration.DatabaseConnection In connections
                Dim version As String = GetSqlServerCEVersion(conn)
                ' Missing, unrecognised and already-current files are skipped without a prompt, so
                ' they never make the result False.
                If version Is Nothing OrElse version = "SqlCe4.0" Then Continue For
                ' Declining for any one file returns False at once. Files upgraded earlier in the
                ' loop stay upgraded, and later files are not examined.
                If MessageBox.Show("The database " & conn.DatabaseServer & " was created by an older version of SQL Server Compact (" & version & _
                    ")." & vbCrLf & "Upgrade it to SQL Server Compact 4.0?", "Upgrade database", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                    Return False
                End If
                ' Every file uses the same password; a Nothing or empty password adds no Password
                ' entry.
                Dim connectionString As String = "Data Source=" & conn.DatabaseServer
                If password IsNot Nothing AndAlso password <> "" Then connectionString &= ";Password=" & password
                Try
                    ' Upgrade with no arguments rewrites the file in place in the loaded engine's
                    ' format.
                    Using engine As New SqlCeEngine(connectionString)
                        engine.Upgrade()
                    End Using
                Catch ex As Exception
                    MessageBox.Show("The database " & conn.DatabaseServer & " could not be upgraded: " & ex.Message, "Upgrade database", _
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' A failure ends the loop, so files after this one are left as they are.
                    Return False
                End Try
            Next
            ' An empty array, or one holding only skipped files, also gives True.
            Return True
        End Function

#End Region

        Friend Overrides Function GetDatabaseVersion() As String
            ' This returns a short tag such as "SqlCe4.0" rather than server banner text, and
            ' Nothing for an unrecognised file.
            Return GetSqlServerCEVersion(Connection)
        End Function

        ''' <summary>A file that cannot be written is a read-only database.</summary>
        Friend Overrides Function IsReadOnlyDatabase() As Boolean
            Dim path As String = Connection.DatabaseServer
            ' A missing file gives False; otherwise the result rests on the file's ReadOnly
            ' attribute alone.
            Return System.IO.File.Exists(path) AndAlso (System.IO.File.GetAttributes(path) And System.IO.FileAttributes.ReadOnly) <> 0
        End Function

        ''' <summary>An .sdf file holds one database.</summary>
        Friend Overrides Function GetDatabases() As ArrayList
            Dim names As New ArrayList
            ' The single entry is the connection's DatabaseName, not anything read from the file.
            names.Add(Connection.DatabaseName)
            Return names
        End Function

        Protected Overrides Function IsMoneyType(ByVal dbType As String) As Boolean
            Return dbType.ToLowerInvariant() = "money"
        End Function

        Protected Overrides Function ReadTables(ByVal schemaName As String, ByVal tableName As String) As DataTable
            ' A Nothing tableName lists all base tables sorted by name; otherwise only the exact
            ' name is matched.
            If tableName Is Nothing Then
                Return Query("SELECT TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, TABLE_TYPE FROM INFORMATION_SCHEMA.TABLES " & _
                    "WHERE TABLE_TYPE = 'TABLE' ORDER BY TABLE_NAME")
            End If
            Return Query("SELECT TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, TABLE_TYPE FROM INFORMATION_SCHEMA.TABLES " & _
                "WHERE TABLE_TYPE = 'TABLE' AND TABLE_NAME = @p0", tableName)
        End Function

        Protected Overrides Function ReadColumns(ByVal schemaName As String, ByVal tableName As String) As DataTable
            ' IS_IDENTITY is 1 when AUTOINC_INCREMENT has a value, and IS_COMPUTED is always 0.
            ' The aliases match the SQL Server reader's.
            Return Query("SELECT COLUMN_NAME, DATA_TYPE, CHARACTER_MAXIMUM_LENGTH, NUMERIC_PRECISION, NUMERIC_SCALE, DATETIME_PRECISION, " & _
                "COLUMN_DEFAULT, IS_NULLABLE, CASE WHEN AUTOINC_INCREMENT IS NULL THEN 0 ELSE 1 END AS IS_IDENTITY, 0 AS IS_COMPUTED, " & _
                "COLLATION_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = @p0 ORDER BY ORDINAL_POSITION", tableName)
        End Function

        Protected Overrides Function ReadPrimaryKeyColumns(ByVal schemaName As String, ByVal tableName As String) As List(Of String)
            Dim names As New List(Of String)
            ' INDEXES holds one row per index column, so the primary-key rows ordered by
            ' ORDINAL_POSITION give the key's columns in order.
            For Each row As DataRow In Query("SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.INDEXES WHERE TABLE_NAME = @p0 AND PRIMARY_KEY = 1 " & _
                "ORDER BY ORDINAL_POSITION", tableName).Rows
                names.Add(Text(row(0)))
            Next
            Return names
        End Function

        Protected Overrides Function ReadForeignKeys(ByVal schemaName As String, ByVal tableName As String) As DataTable
            ' Constraints are joined by name alone, and the parent table name comes from
            ' UNIQUE_CONSTRAINT_TABLE_NAME. A matching ORDINAL_POSITION pairs each referencing
            ' column with its referenced column.
            Return Query("SELECT rc.CONSTRAINT_NAME AS FK_NAME, fk.COLUMN_NAME AS FK_COLUMN_NAME, pk.TABLE_SCHEMA AS PK_TABLE_SCHEMA, " & _
                "rc.UNIQUE_CONSTRAINT_TABLE_NAME AS PK_TABLE_NAME, pk.COLUMN_NAME AS PK_COLUMN_NAME " & _
                "FROM INFORMATION_SCHEMA.REFERENTIAL_CONSTRAINTS rc " & _
                "INNER JOIN INFORMATION_SCHEMA.KEY_COLUMN_USAGE fk ON fk.CONSTRAINT_NAME = rc.CONSTRAINT_NAME " & _
                "INNER JOIN INFORMATION_SCHEMA.KEY_COLUMN_USAGE pk ON pk.CONSTRAINT_NAME = rc.UNIQUE_CONSTRAINT_NAME " & _
                "AND pk.ORDINAL_POSITION = fk.ORDINAL_POSITION " & _
                "WHERE rc.CONSTRAINT_TABLE_NAME = @p0 ORDER BY rc.CONSTRAINT_NAME, fk.ORDINAL_POSITION", tableName)
        End Function

        ''' <summary>A column is unique when a unique index holds it alone.</summary>
        Protected Overrides Function ReadIndexedColumns(ByVal schemaName As String, ByVal tableName As String) As DataTable
            ' The subquery counts the index's rows, one per column, so a unique index qualifies
            ' only with exactly one column. UNIQUE is bracketed as a keyword. MAX gives 1 if any
            ' of the column's indexes qualifies.
            Return Query("SELECT i.COLUMN_NAME, MAX(CASE WHEN i.[UNIQUE] = 1 AND (SELECT COUNT(*) FROM INFORMATION_SCHEMA.INDEXES i2 " & _
                "WHERE i2.TABLE_NAME = i.TABLE_NAME AND i2.INDEX_NAME = i.INDEX_NAME) = 1 THEN 1 ELSE 0 END) AS IS_UNIQUE " & _
                "FROM INFORMATION_SCHEMA.INDEXES i WHERE i.TABLE_NAME = @p0 GROUP BY i.COLUMN_NAME", tableName)
        End Function

        ''' <summary>SQL Server Compact keeps no check constraints: the result has no rows.</summary>
        Protected Overrides Function ReadCheckConstraints(ByVal schemaName As String, ByVal tableName As String) As DataTable
            ' The column names match the SQL Server reader's query, so callers find COLUMN_NAME
            ' and CHECK_CLAUSE even on an empty table.
            Dim none As New DataTable
            none.Columns.Add("COLUMN_NAME")
            none.Columns.Add("CHECK_CLAUSE")
            Return none
        End Function

        ''' <summary>SQL Server Compact keeps no column descriptions: the result has no rows.</summary>
        Protected Overrides Function ReadColumnDescriptions(ByVal schemaName As String, ByVal tableName As String) As DataTable
            ' COLUMN_NAME and DESCRIPTION match the SQL Server reader's aliases, so callers find
            ' these columns even with no rows.
            Dim none As New DataTable
            none.Columns.Add("COLUMN_NAME")
            none.Columns.Add("DESCRIPTION")
            Return none
        End Function

    End Class

End Namespace
