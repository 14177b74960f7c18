' Declares how a table's location (server, database, schema and table, or a connection name plus
' schema and table) maps to a single table unique name string, and how that string maps back to
' its parts. Builder overloads produce the unique name. The Get...FromTableUniqueName members take
' it apart again into connection, server, database, schema, table, code name, folder, menu and
' file name, so callers can pass one string around instead of four parts. The Set... subs attach a
' folder, menu or QS path to an existing unique name, and the display-text members turn names into
' labels.
Imports BaseClasses.Configuration

Namespace Data
	Public Interface ITableNamingPolicy
		''' <summary>
		''' Errors come back through the ByRef array, so an implementation may replace the caller's
		''' array rather than fill it.
		''' </summary>
		Sub Restart(ByRef errs As String())

		Function GetTbfFileName(tableUniqueName As String) As String
		Function GetTbfFileName(server As String, database As String, schema As String, table As String) As String
		Function TbfCreated(tableUniqueName As String) As Boolean
		Function GetTbfFilePath(server As String, database As String, schema As String, table As String) As String

		' Table Unique Name APIs
		Function GetDataTableValue(column As String, value As String) As String
		''' <summary>
		''' There are two routes to the same key: four explicit parts here, or, in the next
		''' overload, a connection name that takes the place of server and database.
		''' </summary>
		Function GetTableUniqueName(server As String, database As String, schema As String, table As String) As String
		Function GetTableUniqueName(connectionName As String, schema As String, table As String) As String
		Function GetTableUniqueNameFromTableCodeName(tableCodeName As String) As String
		Function GetTableUniqueNameFromFileName(fileName As String) As String

		' Components of the Table Unique Name
		Function GetQSPathFromTableUniqueName(tableUniqueName As String) As String
		Function GetTableCodeNameFromTableUniqueName(tableUniqueName As String) As String
		Function GetFolderNameFromTableUniqueName(tableUniqueName As String) As String
		Function GetMenuNameFromTableUniqueName(tableUniqueName As String) As String
		Function GetTbfFileNameFromTableUniqueName(tableUniqueName As String) As String
		Function GetConnectionNameFromTableUniqueName(tableUniqueName As String) As String
		Function GetServerNameFromTableUniqueName(tableUniqueName As String) As String
		Function GetServerNameFromConnectionName(connectionName As String) As String
		Function GetDatabaseNameFromTableUniqueName(tableUniqueName As String) As String
		Function GetDatabaseNameFromConnectionName(connectionName As String) As String
		''' <summary>
		''' Server type comes back as the DatabaseConnection.ServerType enum from the imported
		''' Configuration namespace. It can be had from a full unique name or from a connection name
		''' alone.
		''' </summary>
		Function GetServerTypeFromTableUniqueName(tableUniqueName As String) As DatabaseConnection.ServerType
		Function GetServerTypeFromConnectionName(connectionName As String) As DatabaseConnection.ServerType
		Function GetDatabaseAndServerDisplayText(server As String, database As String) As String
		Function GetSchemaNameFromTableUniqueName(tableUniqueName As String) As String
		Function IsTableUniqueName(name As String) As Boolean
		Function GetTableNameFromTableUniqueName(tableUniqueName As String) As String
		Function GetTableAndFieldNameFromTableUniqueName(name As String) As String
		Function GetSchemaAndTableDisplayText(tableUniqueName As String, Optional omitSchemaNameIfPossible As Boolean = False) As String
		Function GetDatabaseAndTableDisplayText(tableUniqueName As String) As String
		''' <summary>
		''' Bulk form of the schema-and-table display text: it returns NameAndDisplay pairs for a
		''' set of unique names that share one connection name.
		''' </summary>
		Function GetSchemaAndTablesDisplayText(connectionName As String, tableUniqueNames As String(), Optional omitSchemaNameIfPossible As Boolean = False) As NameAndDisplay()
		Function GetFROMTableForProforma(tableuUniqueName As String) As String

		' Utility Functions
		Function GetFieldDisplayText(tableUniqueName As String, [field] As String) As String
		Function GetFieldsDisplayText(tableUniqueName As String, fields As String()) As NameAndDisplay()
		Function GetFieldsDisplayText(server As String, database As String, schema As String, table As String, fields As String()) As NameAndDisplay()

		Sub SetFolderName(tableUniqueName As String, folder As String)
		Sub SetMenuName(tableUniqueName As String, menu As String)
		Sub SetQSPath(tableUniqueName As String, qsPath As String)

		' This is no longer valid for this version. Its here just to pass the compile on migrated projects.
		Function GetTableUniqueNameFromQSFileName(filename As String) As String()

		' Helpful methods.
		Function GetConnectionName(serverName As String, databaseName As String, type As BaseClasses.Configuration.DatabaseConnection.ServerType) As String 

	End Interface
End Namespace
