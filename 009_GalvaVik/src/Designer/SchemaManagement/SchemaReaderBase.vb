Imports System.Data.Common

Namespace Designer.SchemaManagement

    ''' <summary>
    ''' What the schema readers share: the open connection, parameterised queries, the table list
    ''' cache, turning a column row into designer column settings, and applying keys, indexes and
    ''' constraints to a table definition. Each server's reader supplies the queries that return
    ''' the rows in the shapes described at the MustOverride members.
    ''' </summary>
    Friend MustInherit Class SchemaReaderBase
        Implements ISchemaReader

        Protected ReadOnly Connection As BaseClasses.Configuration.DatabaseConnection
        Private _DbConnection As DbConnection
        Private _Tables As DataTable

        Protected Sub New(ByVal connection As BaseClasses.Configuration.DatabaseConnection)
            Me.Connection = connection
        End Sub

#Region " Connection and queries "

        Protected MustOverride Function CreateConnection() As DbConnection

        ''' <summary>Name of the index-th query parameter as the server's SQL writes it.</summary>
        Protected Overridable Function ParameterName(ByVal index As Integer) As String
            Return "@p" & index
        End Function

        Protected ReadOnly Property DbConnection() As DbConnection
            Get
                Return _DbConnection
            End Get
        End Property

        ''' <summary>Runs a query whose values are passed as parameters p0, p1, ...</summary>
        Protected Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Using cmd As DbCommand = _DbConnection.CreateCommand()
                cmd.CommandText = sql
                For i As Integer = 0 To values.Length - 1
                    Dim p As DbParameter = cmd.CreateParameter()
                    p.ParameterName = ParameterName(i)
                    If values(i) Is Nothing Then p.Value = DBNull.Value Else p.Value = values(i)
                    cmd.Parameters.Add(p)
                Next
                Dim result As New DataTable
                Using rdr As DbDataReader = cmd.ExecuteReader()
                    result.Load(rdr)
                End Using
                Return result
            End Using
        End Function

        Protected Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
            Dim result As DataTable = Query(sql, values)
            If result.Rows.Count = 0 Then Return Nothing
            Return result.Rows(0)(0)
        End Function

        Friend Sub Open() Implements ISchemaReader.Open
            If _DbConnection Is Nothing Then _DbConnection = CreateConnection()
            If _DbConnection.State <> ConnectionState.Open Then _DbConnection.Open()
        End Sub

        Friend Sub Close() Implements ISchemaReader.Close
            If _DbConnection IsNot Nothing AndAlso _DbConnection.State <> ConnectionState.Closed Then _DbConnection.Close()
        End Sub

        Friend Function IsOpen() As Boolean Implements ISchemaReader.IsOpen
            Return _DbConnection IsNot Nothing AndAlso _DbConnection.State = ConnectionState.Open
        End Function

        ''' <summary>Forgets what was read, so the next calls read the database again.</summary>
        Friend Overridable Sub Flush() Implements ISchemaReader.Flush
            _Tables = Nothing
        End Sub

        ''' <summary>A table unique name (connection, schema and table) reduced to the table's own name.</summary>
        Protected Shared Function PlainTableName(ByVal tableName As String) As String
            If tableName IsNot Nothing AndAlso TableNamingManager.IsTableUniqueName(tableName) Then
                Return TableNamingManager.GetTableNameFromTableUniqueName(tableName)
            End If
            Return tableName
        End Function

        Protected Shared Function Text(ByVal value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
            Return value.ToString()
        End Function

        Protected Shared Function Number(ByVal value As Object) As Long
            If value Is Nothing OrElse IsDBNull(value) OrElse Not IsNumeric(value) Then Return 0
            Return CLng(value)
        End Function

#End Region

#Region " Server information "

        Friend MustOverride Function GetDatabaseVersion() As String Implements ISchemaReader.GetDatabaseVersion

        Friend Overridable Function IsSql2005OrGreater() As Boolean Implements ISchemaReader.IsSql2005OrGreater
            Return False
        End Function

        Friend MustOverride Function IsReadOnlyDatabase() As Boolean Implements ISchemaReader.IsReadOnlyDatabase

        Friend MustOverride Function GetDatabases() As ArrayList Implements ISchemaReader.GetDatabases

        Friend Overridable Function CanCreateStoredProcedures() As Boolean Implements ISchemaReader.CanCreateStoredProcedures
            Return False
        End Function

        ''' <summary>The user may read the schema when the table list can be read.</summary>
        Friend Overridable Function VerifyUserPermission(Optional ByRef errorMessage As String = Nothing) As Boolean Implements ISchemaReader.VerifyUserPermission
            Try
                ReadTables(Nothing, Nothing)
                Return True
            Catch ex As Exception
                errorMessage = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>A view takes updates when the server says so; by default when it has a primary key.</summary>
        Friend Overridable Function IsUpdatableView(ByVal tableDef As XmlTableDefinition) As Boolean Implements ISchemaReader.IsUpdatableView
            Return tableDef.HasPrimayKey()
        End Function

#End Region

#Region " Tables and columns "

        ''' <summary>
        ''' Rows of TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME and TABLE_TYPE ("TABLE" or "VIEW"), in
        ''' that column order (callers read the owner as column 1); all tables when both names are
        ''' Nothing.
        ''' </summary>
        Protected MustOverride Function ReadTables(ByVal schemaName As String, ByVal tableName As String) As DataTable

        ''' <summary>The table list, read once until Flush; callers get their own copy to prune.</summary>
        Friend Function GetTables() As DataTable Implements ISchemaReader.GetTables
            If _Tables Is Nothing Then _Tables = ReadTables(Nothing, Nothing)
            Return _Tables.Copy()
        End Function

        Friend Function GetTables(ByVal schemaName As String, ByVal tableName As String) As DataTable Implements ISchemaReader.GetTables
            Return ReadTables(schemaName, PlainTableName(tableName))
        End Function

        ''' <summary>
        ''' One row per column in table order, with COLUMN_NAME, DATA_TYPE, CHARACTER_MAXIMUM_LENGTH,
        ''' NUMERIC_PRECISION, NUMERIC_SCALE, DATETIME_PRECISION, COLUMN_DEFAULT, IS_NULLABLE
        ''' ("YES"/"NO"), IS_IDENTITY, IS_COMPUTED (1/0) and COLLATION_NAME.
        ''' </summary>
        Protected MustOverride Function ReadColumns(ByVal schemaName As String, ByVal tableName As String) As DataTable

        ''' <summary>The column rows in table order.</summary>
        Friend Function GetColumns(ByVal schemaName As String, ByVal tableName As String) As DataRow() Implements ISchemaReader.GetColumns
            Dim columns As DataTable = ReadColumns(schemaName, PlainTableName(tableName))
            Dim rows(columns.Rows.Count - 1) As DataRow
            columns.Rows.CopyTo(rows, 0)
            Return rows
        End Function

        ''' <summary>Types the designer cannot handle read as "unsupported" and are skipped.</summary>
        Protected Overridable Function IsSupportedType(ByVal dbType As String) As Boolean
            Return BaseClasses.Data.DataTypes.DbTypeToSystemTypeCode(dbType, Connection.TypeOfServer) <> TypeCode.Empty
        End Function

        ''' <summary>Money types of the server, shown as Currency.</summary>
        Protected Overridable Function IsMoneyType(ByVal dbType As String) As Boolean
            Return False
        End Function

        ''' <summary>Character columns at least this long are shown as Very Large String.</summary>
        Protected Const LargeStringLength As Long = 4000

        ''' <summary>The designer column type (a BaseColumn.ColumnTypes name) for a database type.</summary>
        Protected Overridable Function GetAppType(ByVal dbType As String, ByVal length As Long) As String
            If BaseClasses.Data.DataTypes.IsDbTypeGuid(dbType) Then Return "Unique_Identifier"
            If IsMoneyType(dbType) Then Return "Currency"
            Dim code As TypeCode = BaseClasses.Data.DataTypes.DbTypeToSystemTypeCode(dbType, Connection.TypeOfServer)
            If BaseClasses.Data.DataTypes.IsTypeCodeBoolean(code) Then Return "Boolean"
            If BaseClasses.Data.DataTypes.IsTypeCodeNumeric(code) Then Return "Number"
            If BaseClasses.Data.DataTypes.IsTypeCodeDateTime(code) Then Return "Date"
            If BaseClasses.Data.DataTypes.IsTypeCodeBinary(code) Then Return "Binary"
            If length <= 0 OrElse length >= LargeStringLength Then Return "Very_Large_String"
            Return "String"
        End Function

        Friend Overridable Sub ParseColumn(ByVal schemaName As String, ByVal tableName As String, ByVal dr As DataRow, _
            ByRef columnName As String, ByRef columnFlags As Integer, ByRef columnAppType As String, _
            ByRef columnDBType As String, ByRef columnNumericPrecision As Integer, ByRef columnDateTimePrecision As Integer, _
            ByRef columnLength As String, ByRef columnDefault As String, ByRef columnNotNull As Boolean, _
            ByRef columnComputed As Boolean, ByRef columnReadOnly As Boolean, ByRef columnIdentity As Boolean, _
            ByRef columnFormat As String, ByRef columnDbFormat As String, ByRef columnCaseSensitive As Boolean, _
            ByRef columnCollation As String) Implements ISchemaReader.ParseColumn

            columnName = Text(dr("COLUMN_NAME"))
            Dim dbType As String = Text(dr("DATA_TYPE"))
            Dim charLength As Long = Number(dr("CHARACTER_MAXIMUM_LENGTH"))
            Dim precision As Long = Number(dr("NUMERIC_PRECISION"))
            Dim scale As Long = Number(dr("NUMERIC_SCALE"))

            If dbType Is Nothing OrElse Not IsSupportedType(dbType) Then
                columnDBType = "unsupported"
                Return
            End If
            columnDBType = dbType
            columnAppType = GetAppType(dbType, charLength)
            columnNumericPrecision = CInt(precision)
            columnDateTimePrecision = CInt(Number(dr("DATETIME_PRECISION")))

            If charLength > 0 Then
                columnLength = CStr(charLength)
                columnFlags = CInt(Math.Min(charLength, Integer.MaxValue))
            ElseIf precision > 0 AndAlso columnAppType = "Number" OrElse precision > 0 AndAlso columnAppType = "Currency" Then
                If scale > 0 Then columnLength = precision & "." & scale Else columnLength = CStr(precision)
                columnFlags = CInt(precision)
            End If

            columnDefault = Text(dr("COLUMN_DEFAULT"))
            columnNotNull = String.Equals(Text(dr("IS_NULLABLE")), "NO", StringComparison.InvariantCultureIgnoreCase)
            columnIdentity = Number(dr("IS_IDENTITY")) <> 0
            columnComputed = Number(dr("IS_COMPUTED")) <> 0
            columnReadOnly = columnComputed
            columnCollation = Text(dr("COLLATION_NAME"))
            If columnCollation IsNot Nothing Then
                columnCaseSensitive = IsCaseSensitiveCollation(columnCollation)
            End If
        End Sub

        ''' <summary>Collations whose name marks them case sensitive or binary compare case.</summary>
        Protected Overridable Function IsCaseSensitiveCollation(ByVal collation As String) As Boolean
            Dim c As String = collation.ToUpperInvariant()
            Return c.Contains("_CS") OrElse c.EndsWith("_BIN") OrElse c.Contains("_BIN2")
        End Function

#End Region

#Region " Keys, indexes and constraints "

        ''' <summary>Names of the primary key columns of the table.</summary>
        Protected MustOverride Function ReadPrimaryKeyColumns(ByVal schemaName As String, ByVal tableName As String) As List(Of String)

        Friend Sub GetPrimaryKeys(ByVal schemaName As String, ByVal tableName As String, ByRef xmlDef As XmlTableDefinition) Implements ISchemaReader.GetPrimaryKeys
            For Each name As String In ReadPrimaryKeyColumns(schemaName, PlainTableName(tableName))
                Dim col As ColumnDefinition = xmlDef.GetColumnByDisplayName(name)
                If col IsNot Nothing Then col.PrimaryKey = True
            Next
        End Sub

        ''' <summary>
        ''' One row per column of each foreign key of the table, with FK_NAME, FK_COLUMN_NAME,
        ''' PK_TABLE_SCHEMA, PK_TABLE_NAME and PK_COLUMN_NAME.
        ''' </summary>
        Protected MustOverride Function ReadForeignKeys(ByVal schemaName As String, ByVal tableName As String) As DataTable

        Friend Function GetForeignKeyList(ByVal schemaName As String, ByVal tableName As String) As DataTable Implements ISchemaReader.GetForeignKeyList
            Return ReadForeignKeys(schemaName, PlainTableName(tableName))
        End Function

        Friend ReadOnly Property ColumnFkName() As String Implements ISchemaReader.ColumnFkName
            Get
                Return "FK_NAME"
            End Get
        End Property

        Friend ReadOnly Property ColumnFkColumnName() As String Implements ISchemaReader.ColumnFkColumnName
            Get
                Return "FK_COLUMN_NAME"
            End Get
        End Property

        Friend ReadOnly Property ColumnPkTableName() As String Implements ISchemaReader.ColumnPkTableName
            Get
                Return "PK_TABLE_NAME"
            End Get
        End Property

        Friend ReadOnly Property ColumnPkColumnName() As String Implements ISchemaReader.ColumnPkColumnName
            Get
                Return "PK_COLUMN_NAME"
            End Get
        End Property

        ''' <summary>Stores each foreign key of the table on its definition, one key per name.</summary>
        Friend Sub GetForeignKeys(ByVal schemaName As String, ByVal tableName As String, ByRef xmlDef As XmlTableDefinition) Implements ISchemaReader.GetForeignKeys
            Dim keys As New Dictionary(Of String, ForeignKey)
            Dim order As New List(Of String)
            For Each row As DataRow In ReadForeignKeys(schemaName, PlainTableName(tableName)).Rows
                Dim col As ColumnDefinition = xmlDef.GetColumnByDisplayName(Text(row("FK_COLUMN_NAME")))
                If col Is Nothing Then Continue For
                Dim name As String = Text(row("FK_NAME"))
                Dim fk As ForeignKey = Nothing
                If Not keys.TryGetValue(name, fk) Then
                    fk = New ForeignKey(name, xmlDef, Text(row("PK_TABLE_NAME")), Text(row("PK_TABLE_SCHEMA")), ForeignKey.ForeignKeyType.Explicit)
                    keys.Add(name, fk)
                    order.Add(name)
                End If
                fk.AddColumn(New ForeignKeyColumn(col.InternalName, col.UniqueName, Text(row("PK_COLUMN_NAME")), ""))
            Next
            For Each name As String In order
                xmlDef.SetForeignKey(keys(name))
            Next
        End Sub

        ''' <summary>Rows of COLUMN_NAME and IS_UNIQUE (1/0) for every indexed column of the table.</summary>
        Protected MustOverride Function ReadIndexedColumns(ByVal schemaName As String, ByVal tableName As String) As DataTable

        Friend Sub GetIndexes(ByVal schemaName As String, ByVal tableName As String, ByRef xmlDef As XmlTableDefinition) Implements ISchemaReader.GetIndexes
            For Each row As DataRow In ReadIndexedColumns(schemaName, PlainTableName(tableName)).Rows
                Dim col As ColumnDefinition = xmlDef.GetColumnByDisplayName(Text(row("COLUMN_NAME")))
                If col Is Nothing Then Continue For
                col.Index = True
                If Number(row("IS_UNIQUE")) <> 0 Then col.Unique = True
            Next
        End Sub

        ''' <summary>Identity (autonumber) columns take no value on insert or update.</summary>
        Friend Overridable Sub GetAutonumber(ByVal schemaName As String, ByVal tableName As String, ByRef xmlDef As XmlTableDefinition) Implements ISchemaReader.GetAutonumber
            For Each col As ColumnDefinition In xmlDef.GetColumns()
                If col.Identity Then col.ReadOnlyColumn = True
            Next
        End Sub

        ''' <summary>Rows of COLUMN_NAME and CHECK_CLAUSE for the check constraints of single columns.</summary>
        Protected MustOverride Function ReadCheckConstraints(ByVal schemaName As String, ByVal tableName As String) As DataTable

        Friend Sub GetConstraints(ByVal schemaName As String, ByVal tableName As String, ByRef xmlDef As XmlTableDefinition) Implements ISchemaReader.GetConstraints
            For Each row As DataRow In ReadCheckConstraints(schemaName, PlainTableName(tableName)).Rows
                Dim col As ColumnDefinition = xmlDef.GetColumnByDisplayName(Text(row("COLUMN_NAME")))
                If col IsNot Nothing Then col.Constraint = Text(row("CHECK_CLAUSE"))
            Next
        End Sub

        ''' <summary>Rows of COLUMN_NAME and DESCRIPTION: the comments the database keeps on columns.</summary>
        Protected MustOverride Function ReadColumnDescriptions(ByVal schemaName As String, ByVal tableName As String) As DataTable

        ''' <summary>A column's description in the database becomes its label.</summary>
        Friend Sub GetExtendedSchema(ByVal schemaName As String, ByVal tableName As String, ByRef xmlDef As XmlTableDefinition) Implements ISchemaReader.GetExtendedSchema
            For Each row As DataRow In ReadColumnDescriptions(schemaName, PlainTableName(tableName)).Rows
                Dim description As String = Text(row("DESCRIPTION"))
                If description Is Nothing OrElse description.Trim() = "" Then Continue For
                Dim col As ColumnDefinition = xmlDef.GetColumnByDisplayName(Text(row("COLUMN_NAME")))
                If col IsNot Nothing Then
                    col.DefaultUiName = description.Trim()
                    col.ApplyLabelText = True
                End If
            Next
        End Sub

#End Region

    End Class

End Namespace
