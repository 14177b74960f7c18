' Translates database column type names from Access, SQL Server, Oracle and MySQL into .NET type
' codes, type names and provider parameter enums, and classifies them as exportable or sortable.
' Each product has its own lookup table. A table matches the whole type name after folding it to
' invariant lower or upper case. Dispatcher methods choose a table from either a configured server
' type or an adapter type. The provider conversions first try a lenient alias table and then fall
' back to a case-insensitive enum parse, wrapping parse failures in argument exceptions; the
' exportable and sortable checks call those conversions and turn any failure into False. All
' members are shared and there are no fields, so calls can be made in any order.
Namespace Data

Public Class DataTypes

    ''' <summary>
    ''' Private so that no instance can be created; the class is only a container for shared lookups
    ''' reached through its name.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Returns the System.TypeCode for a given SQL type string.
    ''' Return a best guess in case of ambiguity.
    ''' </summary>
    ''' <param name="dbType">The SQL datatype.</param>
    ''' <param name="dbServerType">The database product.</param>
    ''' <returns>A System.TypeCode.</returns>
    Public Shared Function DbTypeToSystemTypeCode(ByVal dbType As String, ByVal dbServerType As Configuration.DatabaseConnection.ServerType) As System.TypeCode
        ' Access goes to the OLE DB table, and all three SQL Server variants, including CE, share
        ' the SQL Server table. Example: ("NVARCHAR", MS_SQL_AZURE) is lower-cased to nvarchar in
        ' SqlDbTypeToSystemTypeCode and returns TypeCode.String.
        Select Case dbServerType
            Case Configuration.DatabaseConnection.ServerType.MS_ACCESS
                Return OleDbTypeToSystemTypeCode(dbType)
            Case Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER, _
                    Configuration.DatabaseConnection.ServerType.MS_SQL_AZURE, _
                    Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER_CE
                Return SqlDbTypeToSystemTypeCode(dbType)
            Case Configuration.DatabaseConnection.ServerType.ORACLE
                Return OracleDbTypeToSystemTypeCode(dbType)
            Case Configuration.DatabaseConnection.ServerType.MYSQL
                Return MySqlDbTypeToSystemTypeCode(dbType)
            ' Any other server type returns Object without looking at dbType at all.
            Case Else
                Return TypeCode.Object
        End Select
    End Function

    Public Shared Function DbTypeToSystemTypeCode(ByVal dbType As String, ByVal adapterType As SqlProvider.AdapterMetaData.SQLAdapterType) As System.TypeCode
        ' Same routing as the overload above, keyed on the adapter kind instead of the configured
        ' server; adapter kinds other than the four listed, such as Other, return TypeCode.Object.
        Select Case adapterType
            Case SqlProvider.AdapterMetaData.SQLAdapterType.Access
                Return OleDbTypeToSystemTypeCode(dbType)
            Case SqlProvider.AdapterMetaData.SQLAdapterType.SQLServer
                Return SqlDbTypeToSystemTypeCode(dbType)
            Case SqlProvider.AdapterMetaData.SQLAdapterType.Oracle
                Return OracleDbTypeToSystemTypeCode(dbType)
            Case SqlProvider.AdapterMetaData.SQLAdapterType.MySQL
                Return MySqlDbTypeToSystemTypeCode(dbType)
            Case Else
                Return TypeCode.Object
        End Select
    End Function

    ''' <summary>
    ''' Returns the System type name for a given SQL type string.
    ''' </summary>
    ''' <param name="dbType">The SQL datatype.</param>
    ''' <param name="dbServerType">The database product.</param>
    ''' <returns>A System.Type name.</returns>
    Public Shared Function DbTypeToSystemTypeString(ByVal dbType As String, ByVal dbServerType As Configuration.DatabaseConnection.ServerType) As String
        ' Here SQL Server CE is routed to the OLE DB table together with Access. The per-product
        ' string functions return TypeCode names except for GUID types, which come back as "Guid";
        ' unknown server types give "Object".
        Select Case dbServerType
            Case Configuration.DatabaseConnection.ServerType.MS_ACCESS, _
                    Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER_CE
                Return OleDbTypeToSystemTypeString(dbType)
            Case Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER, _
                    Configuration.DatabaseConnection.ServerType.MS_SQL_AZURE
                Return SqlDbTypeToSystemTypeString(dbType)
            Case Configuration.DatabaseConnection.ServerType.ORACLE
                Return OracleDbTypeToSystemTypeString(dbType)
            Case Configuration.DatabaseConnection.ServerType.MYSQL
                Return MySqlDbTypeToSystemTypeString(dbType)
            Case Else
                Return "Object"
        End Select
    End Function

    ''' <summary>
    ''' http://msdn.microsoft.com/en-us/library/windows/desktop/ms714556(v=vs.85).aspx
    ''' </summary>
    Public Shared Function OleDbTypeToSystemTypeCode(ByVal dbType As String) As System.TypeCode
        ' Matching is on the whole lower-cased name, so both OLE DB names (varwchar,
        ' longvarbinary) and Access field type names (yes/no, memo, ole object, hyperlink) are
        ' recognized. Binary-like and GUID types report Object because TypeCode has no member for
        ' byte arrays or Guid.
        Select Case Utils.StringUtils.InvariantLCase(dbType)
            Case "bigint" : Return TypeCode.Int64
            Case "binary" : Return TypeCode.Object ' = byte[]
            Case "boolean", "yes/no" : Return TypeCode.Boolean
            Case "bstr" : Return TypeCode.String
            Case "char" : Return TypeCode.String
            Case "currency" : Return TypeCode.Decimal
            Case "date", "date/time" : Return TypeCode.DateTime
            Case "dbdate" : Return TypeCode.DateTime
            ' dbtime is reported as Object rather than DateTime, so IsTypeCodeDateTime is false
            ' for it and IsTypeCodeBinary is true.
            Case "dbtime" : Return TypeCode.Object
            Case "dbtimestamp" : Return TypeCode.DateTime
            Case "decimal" : Return TypeCode.Decimal
            Case "double" : Return TypeCode.Double
            Case "guid", "replication id" : Return TypeCode.Object ' = System.Guid
            Case "integer", "long integer", "int" : Return TypeCode.Int32
            Case "hyperlink" : Return TypeCode.String
            Case "longvarbinary", "ole object" : Return TypeCode.Object ' = byte[]
            Case "longvarchar" : Return TypeCode.String
            Case "longvarwchar", "memo" : Return TypeCode.String
            Case "numeric" : Return TypeCode.Decimal
            Case "propvariant" : Return TypeCode.Object
            Case "single" : Return TypeCode.Single
            Case "smallint" : Return TypeCode.Int16
            ' tinyint is treated as signed here (SByte); only unsignedtinyint and byte give Byte.
            Case "tinyint" : Return TypeCode.SByte
            Case "unsignedbigint" : Return TypeCode.UInt64
            Case "unsignedint" : Return TypeCode.UInt32
            Case "unsignedsmallint" : Return TypeCode.UInt16
            Case "unsignedtinyint", "byte" : Return TypeCode.Byte
            Case "varbinary" : Return TypeCode.Object ' = byte[]
            Case "varchar" : Return TypeCode.String
            Case "variant" : Return TypeCode.Object
            Case "varnumeric" : Return TypeCode.Decimal
            Case "varwchar", "text" : Return TypeCode.String
            Case "wchar" : Return TypeCode.String

            ' Unknown names default to String rather than Object, so an unrecognized column is
            ' treated as text by the IsTypeCode checks.
            Case Else
            Return TypeCode.String
        End Select
    End Function

    ''' <summary>
    ''' http://msdn.microsoft.com/en-us/library/cc716729(v=vs.110).aspx
    ''' </summary>
    Public Shared Function SqlDbTypeToSystemTypeCode(ByVal dbType As String) As System.TypeCode
        ' Lower-casing makes DATETIME2 and datetime2 equal. Only the exact (max) spellings listed
        ' are matched; a sized name such as nvarchar(50) matches no case and lands in the String
        ' default.
        Select Case Utils.StringUtils.InvariantLCase(dbType)
            Case "bigint" : Return TypeCode.Int64
            Case "binary" : Return TypeCode.Object ' = byte[]
            Case "bit" : Return TypeCode.Boolean
            Case "char" : Return TypeCode.String
            ' All four date names, including datetimeoffset, collapse to DateTime, so an offset
            ' column gets the same code as a plain datetime.
            Case "date", "datetime", "datetime2", "datetimeoffset" : Return TypeCode.DateTime
            Case "decimal", "numeric" : Return TypeCode.Decimal
            Case "float" : Return TypeCode.Double
            Case "image" : Return TypeCode.Object
            Case "int" : Return TypeCode.Int32
            Case "money" : Return TypeCode.Decimal
            Case "nchar" : Return TypeCode.String
            Case "ntext" : Return TypeCode.String
            Case "nvarchar", "nvarchar(max)" : Return TypeCode.String
            Case "real" : Return TypeCode.Single
            Case "smalldatetime" : Return TypeCode.DateTime
            Case "smallint" : Return TypeCode.Int16
            Case "smallmoney" : Return TypeCode.Decimal
            Case "sql_variant", "variant" : Return TypeCode.Object
            Case "text" : Return TypeCode.String
            ' time also maps to DateTime; IsDbTypeTime can pick such columns out again by name.
            Case "time" : Return TypeCode.DateTime
            Case "timestamp", "rowversion" : Return TypeCode.Object ' specifically an 8-byte uint, but no appropriate data exporter at this time
            Case "tinyint" : Return TypeCode.Byte
            Case "uniqueidentifier" : Return TypeCode.Object ' = System.Guid
            Case "varbinary", "varbinary(max)" : Return TypeCode.Object ' = byte[]
            Case "varchar", "varchar(max)" : Return TypeCode.String
            Case "file" : Return TypeCode.Object

            ' Names absent from the table, such as xml or geography, end here as String.
            Case Else : Return TypeCode.String
        End Select
    End Function

    Public Shared Function OracleDbTypeToSystemTypeCode(ByVal dbType As String) As System.TypeCode
        ' Oracle names are compared upper-cased, and multi-word names must match with single
        ' spaces. For example, "timestamp with time zone" becomes TIMESTAMP WITH TIME ZONE and
        ' yields DateTime.
        Select Case Utils.StringUtils.InvariantUCase(dbType)
            Case "BFILE", "BLOB" : Return TypeCode.Object ' = byte[]
            Case "CHAR" : Return TypeCode.String
            Case "CLOB" : Return TypeCode.String
            Case "DATE", "TIMESTAMP", "TIMESTAMP WITH TIME ZONE", "TIMESTAMP WITH LOCAL TIME ZONE" : Return TypeCode.DateTime
            Case "FLOAT", "BINARY_FLOAT", "BINARY_DOUBLE" : Return TypeCode.Double
            ' The two interval kinds differ: day-to-second becomes String, while year-to-month on
            ' the next line becomes Int32.
            Case "INTERVAL DAY TO SECOND" : Return TypeCode.String
            Case "INTERVAL YEAR TO MONTH" : Return TypeCode.Int32
            Case "LONG RAW" : Return TypeCode.Object ' = byte[]
            Case "NCHAR" : Return TypeCode.String
            Case "NCLOB" : Return TypeCode.String
            ' Only the bare name NUMBER is matched; precision and scale are not part of the
            ' lookup, so every NUMBER column is Decimal.
            Case "NUMBER" : Return TypeCode.Decimal
            Case "NVARCHAR", "NVARCHAR2" : Return TypeCode.String
            Case "RAW" : Return TypeCode.Object ' = byte[]
            Case "ROWID" : Return TypeCode.String
            Case "UROWID" : Return TypeCode.String
            Case "VARCHAR", "VARCHAR2" : Return TypeCode.String
            Case "XMLTYPE" : Return TypeCode.String

            Case Else : Return TypeCode.String
        End Select
    End Function

    ''' <summary>
    ''' https://dev.mysql.com/doc/refman/5.6/en/data-types.html
    ''' </summary>
    Public Shared Function MySqlDbTypeToSystemTypeCode(ByVal dbType As String) As System.TypeCode
        ' Unsigned variants are read as the next wider signed code. For example, INT UNSIGNED can
        ' hold 4294967295, which is above Int32's 2147483647, so it maps to Int64. MEDIUMINT
        ' UNSIGNED also gives Int64, and SMALLINT UNSIGNED gives Int32.
        Select Case Utils.StringUtils.InvariantUCase(dbType)
            ' BIGINT UNSIGNED shares Int64 with signed BIGINT, since Int64 is the widest signed
            ' TypeCode.
            Case "BIGINT", "BIGINT UNSIGNED" : Return TypeCode.Int64
            Case "BINARY" : Return TypeCode.Object ' = byte[]
            Case "BIT" : Return TypeCode.Boolean
            Case "BLOB" : Return TypeCode.Object ' = byte[]
            Case "BOOL", "BOOLEAN" : Return TypeCode.Boolean
            Case "CHAR" : Return TypeCode.String
            Case "DATE" : Return TypeCode.DateTime
            Case "DATETIME" : Return TypeCode.DateTime
            Case "DEC", "DECIMAL" : Return TypeCode.Decimal
            Case "DEC UNSIGNED", "DECIMAL UNSIGNED" : Return TypeCode.Decimal
            Case "DOUBLE", "DOUBLE PRECISION" : Return TypeCode.Double
            Case "DOUBLE UNSIGNED", "DOUBLE PRECISION UNSIGNED" : Return TypeCode.Double
            Case "ENUM" : Return TypeCode.String
            Case "FLOAT" : Return TypeCode.Double
            Case "FLOAT UNSIGNED" : Return TypeCode.Double
            Case "INT", "INTEGER" : Return TypeCode.Int32
            Case "INT UNSIGNED", "INTEGER UNSIGNED" : Return TypeCode.Int64
            Case "LONGBLOB" : Return TypeCode.Object ' = byte[]
            Case "LONGTEXT" : Return TypeCode.String
            Case "MEDIUMBLOB" : Return TypeCode.Object ' = byte[]
            Case "MEDIUMINT" : Return TypeCode.Int32
            Case "MEDIUMINT UNSIGNED" : Return TypeCode.Int64
            Case "MEDIUMTEXT" : Return TypeCode.String
            Case "REAL" : Return TypeCode.Double
            Case "REAL UNSIGNED" : Return TypeCode.Double
            Case "SMALLINT" : Return TypeCode.Int16
            Case "SMALLINT UNSIGNED" : Return TypeCode.Int32
            Case "SET" : Return TypeCode.String
            Case "TEXT" : Return TypeCode.String
            Case "TIME" : Return TypeCode.DateTime
            Case "TIMESTAMP" : Return TypeCode.DateTime
            Case "TINYBLOB" : Return TypeCode.Object ' = byte[]
            ' Signed TINYINT gives Int16 here, while TINYINT UNSIGNED gives Byte.
            Case "TINYINT" : Return TypeCode.Int16
            Case "TINYINT UNSIGNED" : Return TypeCode.Byte
            Case "TINYTEXT" : Return TypeCode.String
            Case "VARBINARY" : Return TypeCode.Object
            Case "VARCHAR" : Return TypeCode.String
            ' YEAR is kept as String rather than a number or a date.
            Case "YEAR" : Return TypeCode.String

            Case Else : Return TypeCode.String
        End Select
    End Function

    Public Shared Function OleDbTypeToSystemTypeString(ByVal dbType As String) As String
        ' TypeCode has no Guid member, so the two GUID names are answered here before the
        ' type-code table is used. Every other name returns the TypeCode enum name; for example,
        ' "long integer" gives Int32 and returns "Int32".
        Select Case Utils.StringUtils.InvariantLCase(dbType)
            Case "guid", "replication id"
                Return "Guid"
            Case Else
                Return OleDbTypeToSystemTypeCode(dbType).ToString()
        End Select
    End Function

    Public Shared Function SqlDbTypeToSystemTypeString(ByVal dbType As String) As String
        ' Same GUID override for uniqueidentifier. For example, "money" goes through the table to
        ' Decimal and returns "Decimal", while "image" returns "Object".
        Select Case Utils.StringUtils.InvariantLCase(dbType)
            Case "uniqueidentifier"
                Return "Guid"
            Case Else
                Return SqlDbTypeToSystemTypeCode(dbType).ToString()
        End Select
    End Function

    Public Shared Function OracleDbTypeToSystemTypeString(ByVal dbType As String) As String
        ' No GUID override is applied here, so the result is always the TypeCode name; for
        ' example, "RAW" gives "Object".
        Return OracleDbTypeToSystemTypeCode(dbType).ToString()
    End Function

    Public Shared Function MySqlDbTypeToSystemTypeString(ByVal dbType As String) As String
        ' Returns the TypeCode name directly; for example, "mediumint unsigned" gives "Int64".
        Return MySqlDbTypeToSystemTypeCode(dbType).ToString()
    End Function


    Public Shared Function IsDbTypeVariant(ByVal dbType As String) As Boolean
        ' Matches only the two variant spellings used by the OLE DB and SQL Server tables;
        ' propvariant is not counted.
        Select Case Utils.StringUtils.InvariantLCase(dbType)
            Case "variant", "sql_variant"
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Shared Function IsDbTypeGuid(ByVal dbType As String) As Boolean
        Select Case Utils.StringUtils.InvariantLCase(dbType)
            ' The first case label is built from the SqlDbType member name, which lower-cases to
            ' uniqueidentifier, so it matches SQL Server's name; replication id covers Access.
            Case Utils.StringUtils.InvariantLCase(SqlDbType.UniqueIdentifier.ToString()), "replication id"
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Shared Function IsDbTypeTime(ByVal dbType As String) As Boolean
        ' Exact match on time only. The SQL Server table gives time the same DateTime code as
        ' dates, so the name is the only way to single it out.
        Select Case Utils.StringUtils.InvariantLCase(dbType)
            Case "time"
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Shared Function IsDbTypeUnicodeString(ByVal dbType As String) As Boolean
        ' True only for SQL Server's N-prefixed character names and the nvarchar(max) form;
        ' Oracle's NVARCHAR2 and NCLOB and OLE DB's wchar names are not listed and return False.
        Select Case Utils.StringUtils.InvariantLCase(dbType)
            Case "nchar", "nvarchar", "nvarchar(max)", "ntext"
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Shared Function IsDbTypeNoTrim(ByVal dbType As String) As Boolean
        ' Lists the SQL Server date and datetime names but not time; sized or unknown names return
        ' False.
        Select Case Utils.StringUtils.InvariantLCase(dbType)
            Case "date", "datetime", "datetime2", "smalldatetime", "datetimeoffset"
                Return True
            Case Else
                Return False
        End Select
    End Function


    ' these two are system type based: do we want to add one by db type?

    Public Shared Function IsTypeCodeBoolean(ByVal code As System.TypeCode) As Boolean
        ' A code from any of the type-code tables can be passed; for example, SQL Server bit and
        ' MySQL BOOL both produce Boolean and return True here.
        Return code = TypeCode.Boolean
    End Function

    Public Shared Function IsTypeCodeBinary(ByVal code As System.TypeCode) As Boolean
        ' Any Object code counts as binary. Besides byte-array types, this includes GUID and
        ' variant columns and OLE DB dbtime, because the tables map all of them to Object.
        Return code = TypeCode.Object
    End Function

    Public Shared Function IsTypeCodeNumeric(ByVal code As System.TypeCode) As Boolean
        ' Covers every integral and floating TypeCode plus Decimal; Char and Boolean are not
        ' numeric here.
        Select Case code
            Case TypeCode.Byte, TypeCode.Decimal, TypeCode.Double, TypeCode.Int16, _
                    TypeCode.Int32, TypeCode.Int64, TypeCode.SByte, TypeCode.Single, _
                    TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Shared Function IsTypeCodeDateTime(ByVal code As System.TypeCode) As Boolean
        ' True for every date and time name that the tables collapse into DateTime, including SQL
        ' Server time.
        Return code = TypeCode.DateTime
    End Function

    Public Shared Function IsTypeCodeString(ByVal code As System.TypeCode) As Boolean
        ' Char is counted as string even though none of the type-code tables above ever produce
        ' Char.
        Return code = TypeCode.String OrElse code = TypeCode.Char
    End Function

    ''' <summary>
    ''' Returns the System.Type for a given type code.
    ''' </summary>
    ''' <param name="code">The typecode.</param>
    ''' <returns>A System.Type.</returns>
    Public Shared Function TypeCodeToType(ByVal code As System.TypeCode) As System.Type
        ' One Type per TypeCode the tables can produce, plus Char. Empty and DBNull return
        ' Nothing, so callers must handle a null Type. Object maps to GetType(Object), so
        ' byte-array and Guid columns do not get their specific type here.
        Select Case code
            Case TypeCode.Boolean : Return GetType(Boolean)
            Case TypeCode.Byte : Return GetType(Byte)
            Case TypeCode.Char : Return GetType(Char)
            Case TypeCode.DateTime : Return GetType(Date)
            Case TypeCode.Decimal : Return GetType(Decimal)
            Case TypeCode.Double : Return GetType(Double)
            Case TypeCode.Int16 : Return GetType(Int16)
            Case TypeCode.Int32 : Return GetType(Int32)
            Case TypeCode.Int64 : Return GetType(Int64)
            Case TypeCode.Object : Return GetType(Object)
            Case TypeCode.SByte : Return GetType(SByte)
            Case TypeCode.Single : Return GetType(Single)
            Case TypeCode.String : Return GetType(String)
            Case TypeCode.UInt16 : Return GetType(UInt16)
            Case TypeCode.UInt32 : Return GetType(UInt32)
            Case TypeCode.UInt64 : Return GetType(UInt64)
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Returns a SQL Server type for a given string or throws (no enum: zero is valid).
    ''' </summary>
    ''' <param name="s">The database type name.</param>
    Public Shared Function ToSqlDbType(ByVal s As String, ByVal bParseLenient As Boolean) As SqlDbType
        ' The lenient aliases run before the enum parse because these names are not SqlDbType
        ' member names. numeric has no member, and the (max) forms contain parentheses that
        ' Enum.Parse would reject.
        If bParseLenient Then ' before
            Select Case Utils.StringUtils.InvariantLCase(s)
                Case "numeric" : Return SqlDbType.Decimal
                Case "sql_variant" : Return SqlDbType.Variant
                Case "geography" : Return SqlDbType.NVarChar ' this is a CLR type not a SQL type, as far as .NET exception throwing. but it is a string.
                Case "geometry" : Return SqlDbType.NVarChar
                Case "hierarchyid" : Return SqlDbType.VarChar
                Case "varchar(max)" : Return SqlDbType.Text ' reportedly the same as SqlDbType.Text
                Case "nvarchar(max)" : Return SqlDbType.NText ' reportedly the same as SqlDbType.NText
                Case "varbinary(max)" : Return SqlDbType.Image ' reportedly the same as SqlDbType.Image
                ' xml is aliased to NText only in lenient mode; without the alias, the
                ' case-insensitive parse would still find SqlDbType.Xml.
                Case "xml" : Return SqlDbType.NText
            End Select
        End If

        Try
            ' Used for strict mode and as the lenient fallback. The parse is case-insensitive, so
            ' "NVARCHAR" and "nvarchar" both give SqlDbType.NVarChar. Enum.Parse also accepts
            ' numeric text as an underlying value, even a value that no member defines.
            Return CType([Enum].Parse(GetType(SqlDbType), s, True), SqlDbType)
        Catch ex As Exception
            ' A parse failure is rethrown as ArgumentException for parameter s, with a message
            ' built from the SqlDbType type and the original exception as InnerException.
            Throw New ArgumentException(Resources.RU.GetErrMsg_InvalidEnumValueString(GetType(SqlDbType)), "s", ex)
        End Try

    End Function

    ''' <summary>
    ''' Returns a SQL Server type for a given database type string or throws (no enum: zero is valid).
    ''' </summary>
    ''' <param name="dbType">The database type.</param>
    Public Shared Function DbTypeToSqlDbType(ByVal dbType As String) As SqlDbType
        ' Always parses leniently, so "sql_variant" gives Variant and "varchar(max)" gives Text.
        Try
            Return ToSqlDbType(dbType, True)
        Catch ex As Exception
            ' The failure is replaced by ArgumentOutOfRangeException, which carries the offending
            ' name as ActualValue. The inner exception is not chained; only its full text goes
            ' into the message.
            Throw New ArgumentOutOfRangeException("dbType", CType(dbType, Object), ex.ToString())
        End Try
    End Function

    Public Shared Function ToOleDbType(ByVal dbType As String, ByVal adapterType As SqlProvider.AdapterMetaData.SQLAdapterType, ByVal bParseLenient As Boolean) As System.Data.OleDb.OleDbType
        ' Accepts three vocabularies in one upper-cased table: OLE DB's DBTYPE_ constants, Access
        ' field names, and SQL Server, Oracle and MySQL column names. Names equal to an OleDbType
        ' member, such as BIGINT, DECIMAL, VARCHAR or SMALLINT, need no alias because the fallback
        ' parse is case-insensitive.
        If bParseLenient Then
            Select Case Utils.StringUtils.InvariantUCase(dbType)
                Case "DBTYPE_I8" : Return OleDb.OleDbType.BigInt
                ' DBTYPE_DBTIMESTAMP is grouped with Binary here, not with the date types.
                Case "DBTYPE_BINARY", "DBTYPE_DBTIMESTAMP", "RAW" : Return OleDb.OleDbType.Binary
                Case "DBTYPE_BOOL", "BIT", "YES/NO", "BOOL" : Return OleDb.OleDbType.Boolean
                Case "DBTYPE_CHAR", "DBTYPE_STR" : Return OleDb.OleDbType.Char
                Case "DBTYPE_CY", "MONEY", "SMALLMONEY" : Return OleDb.OleDbType.Currency
                ' TIME joins the date group as Date, while DBTYPE_DBTIME gets the separate DBTime
                ' member.
                Case "DBTYPE_DATE", "DATE", "DATETIME", "DATETIME2", "SMALLDATETIME", "DATE/TIME", "DATETIMEOFFSET", "TIME" : Return OleDb.OleDbType.Date
                Case "DBTYPE_DBDATE" : Return OleDb.OleDbType.DBDate
                Case "DBTYPE_DBTIME" : Return OleDb.OleDbType.DBTime
                Case "DBTYPE_DECIMAL", "DEC", "DEC UNSIGNED", "DECIMAL UNSIGNED" : Return OleDb.OleDbType.Decimal
                Case "DBTYPE_R8", "DOUBLE PRECISION", "DOUBLE UNSIGNED", "DOUBLE PRECISION UNSIGNED", "FLOAT", "FLOAT UNSIGNED", "BINARY_FLOAT", "BINARY_DOUBLE" : Return OleDb.OleDbType.Double
                Case "DBTYPE_GUID", "UNIQUEIDENTIFIER", "REPLICATION ID" : Return OleDb.OleDbType.Guid
                ' INT and INTEGER diverge: INT maps to the 32-bit Integer (along with MEDIUMINT),
                ' while INTEGER maps to the 16-bit SmallInt a few lines below.
                Case "DBTYPE_I4", "INT", "LONG INTEGER", "MEDIUMINT" : Return OleDb.OleDbType.Integer
                Case "IMAGE", "OLE OBJECT", "BLOB", "BFILE", "LONGBLOB", "MEDIUMBLOB", "FILE", "VARBINARY(MAX)" : Return OleDb.OleDbType.LongVarBinary
                Case "DBTYPE_LONGVARCHAR", "LONG", "CLOB", "LONGTEXT", "MEDIUMTEXT" : Return OleDb.OleDbType.LongVarChar
                Case "DBTYPE_WLONGVARCHAR", "NTEXT", "MEMO", "NCLOB", "VARCHAR(MAX)", "NVARCHAR(MAX)" : Return OleDb.OleDbType.LongVarWChar
                Case "DBTYPE_NUMERIC" : Return OleDb.OleDbType.Numeric
                Case "DBTYPE_PROP_VARIANT" : Return OleDb.OleDbType.PropVariant
                Case "DBTYPE_R4", "REAL", "REAL UNSIGNED" : Return OleDb.OleDbType.Single
                Case "DBTYPE_I2", "INTEGER" : Return OleDb.OleDbType.SmallInt
                Case "DBTYPE_I1" : Return OleDb.OleDbType.TinyInt
                Case "DBTYPE_UI8", "BIGINT UNSIGNED" : Return OleDb.OleDbType.UnsignedBigInt
                Case "DBTYPE_UI4", "INT UNSIGNED", "INTEGER UNSIGNED", "MEDIUMINT UNSIGNED" : Return OleDb.OleDbType.UnsignedInt
                Case "DBTYPE_UI2", "SMALLINT UNSIGNED" : Return OleDb.OleDbType.UnsignedSmallInt
                Case "DBTYPE_UI1", "BYTE", "TINYINT UNSIGNED" : Return OleDb.OleDbType.UnsignedTinyInt
                Case "LONG RAW", "TINYBLOB" : Return OleDb.OleDbType.VarBinary
                ' Oracle row ids and MySQL ENUM, SET, TINYTEXT and YEAR are all carried as
                ' VarChar.
                Case "DBTYPE_VARCHAR", "VARCHAR2", "ROWID", "UROWID", "ENUM", "SET", "TINYTEXT", "YEAR" : Return OleDb.OleDbType.VarChar
                Case "DBTYPE_VARIANT", "SQL_VARIANT" : Return OleDb.OleDbType.Variant
                Case "NUMBER" : Return OleDb.OleDbType.VarNumeric
                Case "DBTYPE_WVARCHAR", "NVARCHAR", "NVARCHAR2" : Return OleDb.OleDbType.VarWChar
                Case "DBTYPE_WCHAR", "DBTYPE_WSTR", "NCHAR" : Return OleDb.OleDbType.WChar

                Case "GEOGRAPHY", _
                        "GEOMETRY" : Return OleDb.OleDbType.LongVarChar
                Case "HIERARCHYID" : Return OleDb.OleDbType.VarChar
                Case "HYPERLINK" : Return OleDb.OleDbType.WChar
                ' The result depends on the adapter: Access gets VarWChar, and every other
                ' adapter, including Other, gets LongVarChar.
                Case "TEXT"
                    If adapterType = SqlProvider.AdapterMetaData.SQLAdapterType.Access Then
                        Return OleDb.OleDbType.VarWChar
                    Else
                        Return OleDb.OleDbType.LongVarChar
                    End If

                ' SQL Server and Access get Binary; Oracle and MySQL get Date. For any other
                ' adapter no branch returns, so the Select ends and control continues to the enum
                ' parse with the original name.
                Case "TIMESTAMP", _
                        "ROWVERSION" '8-byte integers
                    If adapterType = SqlProvider.AdapterMetaData.SQLAdapterType.SQLServer Then
                        Return OleDb.OleDbType.Binary
                    ElseIf adapterType = SqlProvider.AdapterMetaData.SQLAdapterType.Access Then
                        Return OleDb.OleDbType.Binary
                    ElseIf adapterType = SqlProvider.AdapterMetaData.SQLAdapterType.Oracle Then
                        Return OleDb.OleDbType.Date
                    ElseIf adapterType = SqlProvider.AdapterMetaData.SQLAdapterType.MySQL Then
                        Return OleDb.OleDbType.Date
                    End If

                Case "TIMESTAMP WITH TIME ZONE", _
                        "TIMESTAMP WITH LOCAL TIME ZONE"
                    Return OleDb.OleDbType.Date

                ' Oracle intervals follow the type-code table: day-to-second is carried as text,
                ' and year-to-month as an integer.
                Case "INTERVAL DAY TO SECOND"
                    Return OleDb.OleDbType.VarChar

                Case "INTERVAL YEAR TO MONTH"
                    Return OleDb.OleDbType.Integer

                Case "XMLTYPE"
                    Return OleDb.OleDbType.VarChar

                ' SQL Server's xml is carried as long Unicode text, while Oracle's XMLTYPE above
                ' is VarChar.
                Case "XML"
                    Return OleDb.OleDbType.LongVarWChar

            End Select
        End If

        Try
            ' Reached in strict mode, when the lenient table has no match, or when TIMESTAMP found
            ' no adapter branch.
            Return CType([Enum].Parse(GetType(OleDb.OleDbType), dbType, True), OleDb.OleDbType)
        Catch ex As Exception
            ' Failures become ArgumentException for dbType, with the parse error as
            ' InnerException.
            Throw New ArgumentException(Resources.RU.GetErrMsg_InvalidEnumValueString(GetType(OleDb.OleDbType)), "dbType", ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns an OLE DB type for a given database type string or throws.
    ''' </summary>
    ''' <param name="dbType">The database type.</param>
    ''' <param name="dbServerType">The database product.</param>
    Public Shared Function DbTypeToOleDbType(ByVal dbType As String, ByVal dbServerType As Configuration.DatabaseConnection.ServerType) As System.Data.OleDb.OleDbType
        ' Chooses the adapter kind for ToOleDbType from the configured server, always in lenient
        ' mode; SQL Server CE is treated like Access.
        Try
            Dim mappedType As System.Data.OleDb.OleDbType

            Select Case dbServerType
                Case Configuration.DatabaseConnection.ServerType.MS_ACCESS, Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER_CE
                    mappedType = ToOleDbType(dbType, SqlProvider.AdapterMetaData.SQLAdapterType.Access, True)
                Case Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER, Configuration.DatabaseConnection.ServerType.MS_SQL_AZURE
                    mappedType = ToOleDbType(dbType, SqlProvider.AdapterMetaData.SQLAdapterType.SQLServer, True)
                    ' Numeric is narrowed to Decimal for full SQL Server and Azure only. For
                    ' example, "DBTYPE_NUMERIC", or "numeric" parsed to Numeric, becomes Decimal,
                    ' while the same name under Access or CE stays Numeric.
                    If mappedType = OleDb.OleDbType.Numeric Then
                        mappedType = OleDb.OleDbType.Decimal
                    End If
                Case Configuration.DatabaseConnection.ServerType.ORACLE
                    mappedType = ToOleDbType(dbType, SqlProvider.AdapterMetaData.SQLAdapterType.Oracle, True)
                Case Configuration.DatabaseConnection.ServerType.MYSQL
                    mappedType = ToOleDbType(dbType, SqlProvider.AdapterMetaData.SQLAdapterType.MySQL, True)
            End Select

            ' Server types with no case, such as ANSI_STD, leave mappedType at the enum's default
            ' value and return it without raising.
            Return mappedType
        Catch ex As Exception
            ' Wraps the failure as ArgumentOutOfRangeException, with dbType as the actual value
            ' and the inner exception's text as the message.
            Throw New ArgumentOutOfRangeException("dbType", CType(dbType, Object), ex.ToString())
        End Try
    End Function

    Public Shared Function ToOdbcType(ByVal dbType As String, ByVal adapterType As SqlProvider.AdapterMetaData.SQLAdapterType, ByVal bParseLenient As Boolean) As System.Data.Odbc.OdbcType
        ' Several groups merge into one ODBC type. Currency and money join Decimal, variants join
        ' Binary, and unsigned integers are widened: INT UNSIGNED and MEDIUMINT UNSIGNED become
        ' BigInt, SMALLINT UNSIGNED becomes Int, and TINYINT UNSIGNED becomes SmallInt.
        If bParseLenient Then
            Select Case Utils.StringUtils.InvariantUCase(dbType)
                Case "DBTYPE_I8", "DBTYPE_UI8", "BIGINT UNSIGNED", "MEDIUMINT UNSIGNED", "INT UNSIGNED", "INTEGER UNSIGNED" : Return Odbc.OdbcType.BigInt
                Case "DBTYPE_BINARY", "RAW", "DBTYPE_PROP_VARIANT", "DBTYPE_VARIANT", "SQL_VARIANT" : Return Odbc.OdbcType.Binary
                Case "DBTYPE_BOOL", "BIT", "YES/NO", "BOOL", "BOOLEAN" : Return Odbc.OdbcType.Bit
                Case "DBTYPE_CHAR", "DBTYPE_STR" : Return Odbc.OdbcType.Char
                Case "DBTYPE_DBDATE" : Return Odbc.OdbcType.Date
                ' Plain DATE becomes DateTime; only DBTYPE_DBDATE gives the ODBC Date type.
                Case "DBTYPE_DATE", "SMALLDATETIME", "DATE/TIME", "DATE" : Return Odbc.OdbcType.DateTime
                Case "DBTYPE_DECIMAL", "DECIMAL", "DEC", "DECIMAL UNSIGNED", "DEC UNSIGNED", "DBTYPE_CY", "MONEY", "SMALLMONEY" : Return Odbc.OdbcType.Decimal
                Case "DBTYPE_R8", "DOUBLE PRECISION", "DOUBLE UNSIGNED", "FLOAT", "FLOAT UNSIGNED", "BINARY_FLOAT", "BINARY_DOUBLE" : Return Odbc.OdbcType.Double
                ' Here INTEGER and INT both give Int, together with the unsigned 32-bit OLE DB
                ' constant.
                Case "DBTYPE_I4", "DBTYPE_UI4", "INTEGER", "INT", "SMALLINT UNSIGNED", "LONG INTEGER", "MEDIUMINT" : Return Odbc.OdbcType.Int
                Case "DBTYPE_WCHAR", "DBTYPE_WSTR", "HYPERLINK" : Return Odbc.OdbcType.NChar
                Case "DBTYPE_WLONGVARCHAR", "NTEXT", "MEMO", "NCLOB" : Return Odbc.OdbcType.NText
                Case "DBTYPE_NUMERIC", "NUMBER" : Return Odbc.OdbcType.Numeric
                Case "DBTYPE_WVARCHAR", "NVARCHAR2" : Return Odbc.OdbcType.NVarChar
                Case "DBTYPE_R4", "REAL UNSIGNED" : Return Odbc.OdbcType.Real
                Case "DBTYPE_I2", "DBTYPE_UI2", "TINYINT UNSIGNED" : Return Odbc.OdbcType.SmallInt
                Case "DBTYPE_LONGVARCHAR", "LONG", "CLOB", "TINYTEXT", "MEDIUMTEXT", "LONGTEXT" : Return Odbc.OdbcType.Text
                Case "DBTYPE_DBTIME" : Return Odbc.OdbcType.Time
                ' Both the signed and the unsigned one-byte constants map to TinyInt.
                Case "DBTYPE_I1", "DBTYPE_UI1", "BYTE", "SBYTE" : Return Odbc.OdbcType.TinyInt
                Case "DBTYPE_DBTIMESTAMP" : Return Odbc.OdbcType.Timestamp
                Case "DBTYPE_GUID", "UNIQUEIDENTIFIER", "REPLICATION ID" : Return Odbc.OdbcType.UniqueIdentifier
                Case "DBTYPE_VARCHAR", "VARCHAR2", "ROWID", "UROWID", "XMLTYPE", "ENUM", "SET", "YEAR" : Return Odbc.OdbcType.VarChar
                Case "IMAGE", "OLE OBJECT", "BLOB", "BFILE", "LONG RAW", "TINYBLOB", "MEDIUMBLOB", "LONGBLOB" : Return Odbc.OdbcType.VarBinary
                ' Same Access split as in ToOleDbType: Access's TEXT becomes NVarChar, and all
                ' other adapters get Text.
                Case "TEXT"
                    If adapterType = SqlProvider.AdapterMetaData.SQLAdapterType.Access Then
                        Return Odbc.OdbcType.NVarChar
                    Else
                        Return Odbc.OdbcType.Text
                    End If
                ' MySQL gets DateTime while Oracle gets Date. For other adapters no branch
                ' returns, and the name falls through to the parse below. There "TIMESTAMP"
                ' matches OdbcType.Timestamp case-insensitively, which is how ANSI_STD with
                ' adapter Other resolves it.
                Case "TIMESTAMP", _
                        "ROWVERSION" '8-byte integers
                    If adapterType = SqlProvider.AdapterMetaData.SQLAdapterType.SQLServer Then
                        Return System.Data.Odbc.OdbcType.Binary
                    ElseIf adapterType = SqlProvider.AdapterMetaData.SQLAdapterType.Access Then
                        Return System.Data.Odbc.OdbcType.Binary
                    ElseIf adapterType = SqlProvider.AdapterMetaData.SQLAdapterType.Oracle Then
                        Return System.Data.Odbc.OdbcType.Date
                    ElseIf adapterType = SqlProvider.AdapterMetaData.SQLAdapterType.MySQL Then
                        Return System.Data.Odbc.OdbcType.DateTime
                    End If
                Case "TIMESTAMP WITH TIME ZONE", _
                        "TIMESTAMP WITH LOCAL TIME ZONE"
                    Return Odbc.OdbcType.Date
                Case "INTERVAL DAY TO SECOND"
                    Return Odbc.OdbcType.VarChar
                Case "INTERVAL YEAR TO MONTH"
                    Return Odbc.OdbcType.Int
            End Select
        End If

        Try
            ' Names equal to an OdbcType member, such as VARCHAR, NVARCHAR, SMALLINT or DATETIME,
            ' are resolved here without aliases.
            Return CType([Enum].Parse(GetType(System.Data.Odbc.OdbcType), dbType, True), Odbc.OdbcType)
        Catch ex As Exception
            ' Failures become ArgumentException for dbType, with the parse error as
            ' InnerException.
            Throw New ArgumentException(Resources.RU.GetErrMsg_InvalidEnumValueString(GetType(Odbc.OdbcType)), "dbType", ex)
        End Try
    End Function

    Public Shared Function DbTypeToOdbcType(ByVal dbType As String, ByVal dbServerType As Configuration.DatabaseConnection.ServerType) As System.Data.Odbc.OdbcType
        Try
            Dim mappedType As System.Data.Odbc.OdbcType

            ' Besides the servers handled for OLE DB, this also handles ANSI_STD by passing
            ' adapter Other. SQL Server CE uses the SQL Server adapter but, being a separate case,
            ' skips the Numeric-to-Decimal narrowing.
            Select Case dbServerType
                Case Configuration.DatabaseConnection.ServerType.ANSI_STD
                    mappedType = ToOdbcType(dbType, SqlProvider.AdapterMetaData.SQLAdapterType.Other, True)
                Case Configuration.DatabaseConnection.ServerType.MS_ACCESS
                    mappedType = ToOdbcType(dbType, SqlProvider.AdapterMetaData.SQLAdapterType.Access, True)
                Case Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER_CE
                    mappedType = ToOdbcType(dbType, SqlProvider.AdapterMetaData.SQLAdapterType.SQLServer, True)
                Case Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER, Configuration.DatabaseConnection.ServerType.MS_SQL_AZURE
                    mappedType = ToOdbcType(dbType, SqlProvider.AdapterMetaData.SQLAdapterType.SQLServer, True)
                    ' Example: "NUMBER" or "DBTYPE_NUMERIC" under MS_SQL_SERVER yields Numeric and
                    ' is turned into Decimal.
                    If mappedType = Odbc.OdbcType.Numeric Then
                        mappedType = Odbc.OdbcType.Decimal
                    End If
                Case Configuration.DatabaseConnection.ServerType.ORACLE
                    mappedType = ToOdbcType(dbType, SqlProvider.AdapterMetaData.SQLAdapterType.Oracle, True)
                Case Configuration.DatabaseConnection.ServerType.MYSQL
                    mappedType = ToOdbcType(dbType, SqlProvider.AdapterMetaData.SQLAdapterType.MySQL, True)
            End Select

            ' Server types with no case leave mappedType at the enum's default value.
            Return mappedType
        Catch ex As Exception
            Throw New ArgumentOutOfRangeException("dbType", CType(dbType, Object), ex.ToString())
        End Try
    End Function

    Public Shared Function ToOracleType(ByVal s As String, ByVal bParseLenient As Boolean) As System.Data.OracleClient.OracleType
        If bParseLenient Then
            ' Oracle names that differ from OracleType members are aliased: DATE becomes DateTime;
            ' VARCHAR2, UROWID and XMLTYPE become VarChar; and both binary floating types become
            ' Number. Names that already match a member, such as NUMBER, BLOB, CLOB, RAW, CHAR or
            ' TIMESTAMP, go straight to the parse.
            Select Case Utils.StringUtils.InvariantUCase(s)
                Case "BINARY_FLOAT", "BINARY_DOUBLE" : Return OracleClient.OracleType.Number

                Case "DATE" : Return OracleClient.OracleType.DateTime
                Case "INTERVAL DAY TO SECOND" : Return OracleClient.OracleType.IntervalDayToSecond
                Case "INTERVAL YEAR TO MONTH" : Return OracleClient.OracleType.IntervalYearToMonth
                Case "LONG" : Return OracleClient.OracleType.LongVarChar
                Case "LONG RAW" : Return OracleClient.OracleType.LongRaw
                Case "NVARCHAR2" : Return OracleClient.OracleType.NVarChar
                Case "TIMESTAMP WITH LOCAL TIME ZONE" : Return OracleClient.OracleType.TimestampLocal
                Case "TIMESTAMP WITH TIME ZONE" : Return OracleClient.OracleType.TimestampWithTZ
                Case "UROWID" : Return OracleClient.OracleType.VarChar
                Case "VARCHAR2" : Return OracleClient.OracleType.VarChar
                Case "XMLTYPE" : Return OracleClient.OracleType.VarChar
            End Select
        End If

        Try
            Return CType([Enum].Parse(GetType(System.Data.OracleClient.OracleType), s, True), System.Data.OracleClient.OracleType)
        Catch ex As Exception
            ' Failure is wrapped as ArgumentException for parameter s, with the parse error as
            ' InnerException.
            Throw New ArgumentException(Resources.RU.GetErrMsg_InvalidEnumValueString(GetType(OracleClient.OracleType)), "s", ex)
        End Try

    End Function

    <CLSCompliant(False)>
    Public Shared Function ToMySqlType(ByVal dbType As String, ByVal bParseLenient As Boolean) As MySql.Data.MySqlClient.MySqlDbType

        ' The smaller integer names map one MySqlDbType size above their MySQL storage: TINYINT
        ' becomes Int16, SMALLINT becomes Int24 and MEDIUMINT becomes Int32, and their unsigned
        ' forms go to the matching unsigned members. BOOL maps to Bit and CHAR to String.
        If bParseLenient Then
            Select Case Utils.StringUtils.InvariantUCase(dbType)
                Case "BIGINT" : Return MySql.Data.MySqlClient.MySqlDbType.Int64
                Case "BIGINT UNSIGNED" : Return MySql.Data.MySqlClient.MySqlDbType.UInt64
                Case "BOOL", "BOOLEAN" : Return MySql.Data.MySqlClient.MySqlDbType.Bit
                Case "CHAR" : Return MySql.Data.MySqlClient.MySqlDbType.String
                Case "DEC", "DECIMAL", "DEC UNSIGNED", "DECIMAL UNSIGNED" : Return MySql.Data.MySqlClient.MySqlDbType.Decimal
                Case "DOUBLE", "DOUBLE PRECISION", "DOUBLE UNSIGNED", "DOUBLE PRECISION UNSIGNED" : Return MySql.Data.MySqlClient.MySqlDbType.Double
                Case "FLOAT", "FLOAT UNSIGNED" : Return MySql.Data.MySqlClient.MySqlDbType.Float
                Case "INT", "INTEGER" : Return MySql.Data.MySqlClient.MySqlDbType.Int32
                Case "INT UNSIGNED", "INTEGER UNSIGNED" : Return MySql.Data.MySqlClient.MySqlDbType.UInt32
                Case "MEDIUMINT" : Return MySql.Data.MySqlClient.MySqlDbType.Int32
                Case "MEDIUMINT UNSIGNED" : Return MySql.Data.MySqlClient.MySqlDbType.UInt32
                Case "REAL", "REAL UNSIGNED" : Return MySql.Data.MySqlClient.MySqlDbType.Float
                Case "SMALLINT" : Return MySql.Data.MySqlClient.MySqlDbType.Int24
                Case "SMALLINT UNSIGNED" : Return MySql.Data.MySqlClient.MySqlDbType.UInt24
                Case "TINYINT" : Return MySql.Data.MySqlClient.MySqlDbType.Int16
                Case "TINYINT UNSIGNED" : Return MySql.Data.MySqlClient.MySqlDbType.UInt16
            End Select
        End If

        Try
            ' Unaliased names such as VARCHAR, BLOB, DATETIME, TEXT, ENUM or YEAR match
            ' MySqlDbType members through the case-insensitive parse.
            Return CType([Enum].Parse(GetType(MySql.Data.MySqlClient.MySqlDbType), dbType, True), MySql.Data.MySqlClient.MySqlDbType)
        Catch ex As Exception
            Throw New ArgumentException(Resources.RU.GetErrMsg_InvalidEnumValueString(GetType(MySql.Data.MySqlClient.MySqlDbType)), "dbType", ex)
        End Try

    End Function

    Public Shared Function DbTypeToOracleType(ByVal dbType As String) As System.Data.OracleClient.OracleType
        ' Always lenient. Unlike the SQL Server, OLE DB and ODBC wrappers, a failure surfaces as
        ' the ArgumentException from ToOracleType, not as ArgumentOutOfRangeException.
        Return ToOracleType(dbType, True)
    End Function

    <CLSCompliant(False)>
    Public Shared Function DbTypeToMySqlType(ByVal dbType As String) As MySql.Data.MySqlClient.MySqlDbType
        ' Always lenient; a failure surfaces as the ArgumentException from ToMySqlType without
        ' rewrapping.
        Return ToMySqlType(dbType, True)
    End Function


    Public Shared Function IsValuesExportable(ByVal t As System.Data.SqlDbType) As Boolean
        ' False for SQL Server's binary, long text and variant types. Xml is not in the list, so
        ' it counts as exportable.
        Select Case t
            Case SqlDbType.Binary, SqlDbType.Image, SqlDbType.NText, SqlDbType.Text, SqlDbType.VarBinary, SqlDbType.Variant
                Return False
            Case Else
                Return True
        End Select
    End Function

    Public Shared Function IsValuesExportable(ByVal t As System.Data.OleDb.OleDbType) As Boolean
        ' The blocked set in OLE DB terms: fixed and long binary, long character, and both variant
        ' types.
        Select Case t
            Case OleDb.OleDbType.Binary, _
                    OleDb.OleDbType.LongVarBinary, _
                    OleDb.OleDbType.LongVarChar, _
                    OleDb.OleDbType.LongVarWChar, _
                    OleDb.OleDbType.PropVariant, _
                    OleDb.OleDbType.VarBinary, _
                    OleDb.OleDbType.Variant
                Return False
            Case Else
                Return True
        End Select
    End Function

    Public Shared Function IsValuesExportable(ByVal t As OracleClient.OracleType) As Boolean
        ' Oracle large objects and raw types are not exportable. LongVarChar, which LONG maps to,
        ' is not in the list and returns True.
        Select Case t
            Case OracleClient.OracleType.BFile, _
                    OracleClient.OracleType.Blob, _
                    OracleClient.OracleType.Clob, _
                    OracleClient.OracleType.LongRaw, _
                    OracleClient.OracleType.NClob, _
                    OracleClient.OracleType.Raw
                Return False
            Case Else
                Return True
        End Select
    End Function

    Public Shared Function IsValuesExportable(ByVal dbType As String, ByVal adapterType As SqlProvider.AdapterMetaData.SQLAdapterType) As Boolean
        ' Only SQL Server, Access and Oracle are checked; MySQL, Other and any other adapter skip
        ' the Select and return True. Within a checked adapter, a name that cannot be converted
        ' counts as not exportable instead of raising. For example, SQL Server "geography"
        ' converts to NVarChar and is exportable, while "nvarchar(max)" converts to NText and is
        ' not.
        Select Case adapterType
            Case SqlProvider.AdapterMetaData.SQLAdapterType.SQLServer
                Try
                    If Not IsValuesExportable(ToSqlDbType(dbType, True)) Then
                        Return False
                    End If
                Catch ex As Exception
                    Return False
                End Try
            Case SqlProvider.AdapterMetaData.SQLAdapterType.Access
                Try
                    ' adapterType is passed through, so TEXT under Access converts to VarWChar and
                    ' is exportable, while memo converts to LongVarWChar and is not.
                    If Not IsValuesExportable(ToOleDbType(dbType, adapterType, True)) Then
                        Return False
                    End If
                Catch ex As Exception
                    Return False
                End Try
            Case SqlProvider.AdapterMetaData.SQLAdapterType.Oracle
                Try
                    If Not IsValuesExportable(ToOracleType(dbType, True)) Then
                        Return False
                    End If
                Catch ex As Exception
                    Return False
                End Try
        End Select

        ' Reached when the adapter was not checked or its converted type passed the check.
        Return True
    End Function

    Public Shared Function IsValuesSortable(ByVal t As System.Data.SqlDbType) As Boolean
        ' Binary and VarBinary are sortable here even though they are not exportable; only the
        ' image, long text and xml types are excluded.
        Select Case t
            Case SqlDbType.Image, SqlDbType.NText, SqlDbType.Text, SqlDbType.Xml
                Return False
            Case Else
                Return True
        End Select
    End Function

    Public Shared Function IsValuesSortable(ByVal t As System.Data.OleDb.OleDbType) As Boolean
        ' The OLE DB blocked set is the same as for exporting.
        Select Case t
            Case OleDb.OleDbType.Binary, _
                    OleDb.OleDbType.LongVarBinary, _
                    OleDb.OleDbType.LongVarChar, _
                    OleDb.OleDbType.LongVarWChar, _
                    OleDb.OleDbType.PropVariant, _
                    OleDb.OleDbType.VarBinary, _
                    OleDb.OleDbType.Variant
                Return False
            Case Else
                Return True
        End Select
    End Function

    Public Shared Function IsValuesSortable(ByVal t As OracleClient.OracleType) As Boolean
        ' Same Oracle list as for exporting.
        Select Case t
            Case OracleClient.OracleType.BFile, _
                    OracleClient.OracleType.Blob, _
                    OracleClient.OracleType.Clob, _
                    OracleClient.OracleType.LongRaw, _
                    OracleClient.OracleType.NClob, _
                    OracleClient.OracleType.Raw
                Return False
            Case Else
                Return True
        End Select
    End Function

    ' Unrelated to ODBC
    Public Shared Function IsValuesSortable(ByVal dbType As String, ByVal adapterType As SqlProvider.AdapterMetaData.SQLAdapterType) As Boolean
        ' Same dispatch as IsValuesExportable: SQL Server, Access and Oracle names are converted
        ' leniently and checked, conversion errors give False, and any other adapter returns True.
        ' Example: under SQL Server, "xml" is aliased to NText, "varchar(max)" to Text and
        ' "varbinary(max)" to Image, so all three are unsortable.
        Select Case adapterType
            Case SqlProvider.AdapterMetaData.SQLAdapterType.SQLServer
                Try
                    If Not IsValuesSortable(ToSqlDbType(dbType, True)) Then
                        Return False
                    End If
                Catch ex As Exception
                    Return False
                End Try
            Case SqlProvider.AdapterMetaData.SQLAdapterType.Access
                Try
                    If Not IsValuesSortable(ToOleDbType(dbType, adapterType, True)) Then
                        Return False
                    End If
                Catch ex As Exception
                    Return False
                End Try
            Case SqlProvider.AdapterMetaData.SQLAdapterType.Oracle
                Try
                    If Not IsValuesSortable(ToOracleType(dbType, True)) Then
                        Return False
                    End If
                Catch ex As Exception
                    Return False
                End Try
        End Select

        ' Reached when the adapter was not checked or its converted type passed the check.
        Return True
    End Function

End Class

End Namespace
