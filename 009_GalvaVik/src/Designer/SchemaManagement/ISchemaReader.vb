' Contract for reading a database's schema: opening and closing the connection, querying the
' server version, databases, tables and columns, and filling an XmlTableDefinition with keys,
' indexes, autonumber, constraints and extended schema. Table-level methods take a schema name and
' a table name. The fill methods take the definition ByRef, so an implementation may replace it as
' well as change it.
Option Explicit
Option Strict

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports Microsoft.Win32

Namespace Designer.SchemaManagement
''' <summary>
''' It has no access modifier, so the interface is Friend to its assembly.
''' </summary>
Interface ISchemaReader

#Region "Public Methods"

    Sub Open()
    Sub Close()
    Sub Flush()
    Function IsOpen() As Boolean

    Function GetDatabaseVersion() As String
    Function IsSql2005OrGreater() As Boolean
    Function IsReadOnlyDatabase() As Boolean
    Function GetDatabases() As ArrayList

    Function GetTables() As DataTable
    Function GetTables(ByVal schemaName As String, ByVal tableName As String) As DataTable
    Function GetColumns(ByVal schemaName As String, ByVal tableName As String) As DataRow()
    ''' <summary>
    ''' ParseColumn takes one DataRow of the kind GetColumns returns and passes the column's
    ''' properties back through ByRef arguments, so a caller declares the variables first and reads
    ''' them after the call.
    ''' </summary>
    Sub ParseColumn(ByVal schemaName As String, ByVal tableName As String, ByVal dr As DataRow, _
        ByRef columnName As String, ByRef columnFlags As Integer, ByRef columnAppType As String, _
        ByRef columnDBType As String, ByRef columnNumericPrecision As Integer, ByRef columnDateTimePrecision As Integer, _
        ByRef columnLength As String, ByRef columnDefault As String, ByRef columnNotNull As Boolean, _
        ByRef columnComputed As Boolean, ByRef columnReadOnly As Boolean, ByRef columnIdentity As Boolean, _
        ByRef columnFormat As String, ByRef columnDbFormat As String, ByRef columnCaseSensitive As Boolean, _
        ByRef columnCollation As String)

    Sub GetPrimaryKeys(ByVal schemaName As String, ByVal tableName As String, ByRef xmlDef As XmlTableDefinition)
    Sub GetForeignKeys(ByVal schemaName As String, ByVal tableName As String, ByRef xmlDef As XmlTableDefinition)
    Function GetForeignKeyList(ByVal schemaName As String, ByVal tableName As String) As DataTable
    ' Names of the GetForeignKeyList columns: key name, child column, parent table, parent column.
    ReadOnly Property ColumnFkName() As String
    ReadOnly Property ColumnFkColumnName() As String
    ReadOnly Property ColumnPkTableName() As String
    ReadOnly Property ColumnPkColumnName() As String
    Sub GetIndexes(ByVal schemaName As String, ByVal tableName As String, ByRef xmlDef As XmlTableDefinition)
    Sub GetAutonumber(ByVal schemaName As String, ByVal tableName As String, ByRef xmlDef As XmlTableDefinition)
    Sub GetConstraints(ByVal schemaName As String, ByVal tableName As String, ByRef xmlDef As XmlTableDefinition)
    Sub GetExtendedSchema(ByVal schemaName As String, ByVal tableName As String, ByRef xmlDef As XmlTableDefinition)

    Function CanCreateStoredProcedures() As Boolean

    ''' <summary>
    ''' errorMessage is Optional and ByRef, so a caller can omit it or pass a variable that receives
    ''' a message along with the Boolean result.
    ''' </summary>
    Function VerifyUserPermission(Optional ByRef errorMessage As String = Nothing) As Boolean

    Function IsUpdatableView(ByVal tableDef As XmlTableDefinition) As Boolean

#End Region

End Interface
End Namespace
