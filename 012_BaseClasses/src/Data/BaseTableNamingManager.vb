Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Imports BaseClasses.ComponentModel
Imports BaseClasses.Configuration
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Resources
Imports BaseClasses.Utils

Namespace Data

	''' <summary>
	''' This class manages the different interfaces used to translate between different names for tables and fields.
	''' </summary>
	Public Class BaseTableNamingManager

		' The table naming policy
		Protected Shared myTableNamingPolicy As ITableNamingPolicy

		''' <summary>
		''' Restarts the table naming policy
		''' </summary>
		Public Shared Sub Start()
			' Every member of this class passes its arguments unchanged to the shared
			' myTableNamingPolicy. The policy must be assigned before Start or any other member is
			' called, because while it is Nothing every call throws NullReferenceException. The
			' field is Shared, so replacing it changes the naming for every caller in the
			' application domain at once.
			myTableNamingPolicy.Restart(Nothing)
		End Sub

		''' <summary>
		''' Returns the tbf file name from the table code name
		''' </summary>
		''' <param name="tableName">the code name for a table</param>
		''' <remarks>Internal - Do not use in your code.</remarks>
		Private Shared Function GetTbfFileNameByNamingPolicy(ByVal tableName As String) As String
			' This gives the same result as GetTbfFileNameFromTableUniqueName, because both
			' forward to the same policy method.
			Return myTableNamingPolicy.GetTbfFileNameFromTableUniqueName(tableName)
		End Function

		''' <summary>
		''' Returns the file name of the TBF file that defines the table as a function of the
		''' server, database and table name.
		''' </summary>
		''' <param name="tableUniqueName">a table unique name</param>
		''' <returns>the name of the tbf file name in the tbf folder.</returns>
		''' <remarks>Do not use in your code.  Included here for completeness only.</remarks>
		Public Shared Function GetTbfFileName(ByVal tableUniqueName As String) As String
			' The one-argument and four-argument overloads call different policy methods. Only the
			' policy keeps their results consistent for the same table.
			Return myTableNamingPolicy.GetTbfFileName(tableUniqueName)
		End Function

		''' <summary>
		''' Returns the file name of the TBF file that defines the table as a function of the
		''' server, database and table name.
		''' </summary>
		''' <param name="server">server name for the current data source</param>
		''' <param name="database">database name where the table is located.</param>
		''' <param name="schema">schema for this table, or null if none is used.</param>
		''' <param name="table">table name</param>
		''' <returns>the name of the tbf file name in the tbf folder.</returns>
		''' <remarks>Do not use in your code.  Included here for completeness only.</remarks>
		Public Shared Function GetTbfFileName(ByVal server As String, ByVal database As String, ByVal schema As String, ByVal table As String) As String
			Return myTableNamingPolicy.GetTbfFileName(server, database, schema, table)
		End Function

		''' <summary>
		''' Returns the path to the TBF file that defines the table as a function of the
		''' server, database and table name.
		''' </summary>
		''' <param name="server">server name for the current data source</param>
		''' <param name="database">database name where the table is located.</param>
		''' <param name="schema">schema for this table, or null if none is used.</param>
		''' <param name="table">table name</param>
		''' <returns>the path to the tbf file</returns>
		''' <remarks>Do not use in your code.  Included here for completeness only.</remarks>
		Public Shared Function GetTbfFilePath(ByVal server As String, ByVal database As String, ByVal schema As String, ByVal table As String) As String
			' This returns a path, not just a file name. How it relates to GetTbfFileName's result
			' is decided by the policy.
			Return myTableNamingPolicy.GetTbfFilePath(server, database, schema, table)
		End Function

		''' <summary>
		''' Returns the unique name of a table given its name on the server, the database name,
		''' and the name of the server.
		''' </summary>
		''' <param name="server">server name for the current data source</param>
		''' <param name="database">database name where the table is located.</param>
		''' <param name="schema">schema for this table, or null if none is used.</param>
		''' <param name="table">table name</param>
		''' <returns>the table unique name, that is guaranteed to be unique within the application.</returns>
		Public Shared Function GetTableUniqueName(ByVal server As String, ByVal database As String, ByVal schema As String, ByVal table As String) As String
			' The other ...FromTableUniqueName members take the string returned here as their
			' input.
			Return myTableNamingPolicy.GetTableUniqueName(server, database, schema, table)
		End Function

		''' <summary>
		''' Returns the unique name of a table given its name on the server, the database name,
		''' and the name of the server.
		''' </summary>
		''' <param name="connectionName">The code name of the connection</param>
		''' <param name="schema">schema for this table or null if one is not used</param>
		''' <param name="table">table name</param>
		''' <returns>the table unique name, that is guaranteed to be unique within the application.</returns>
		Public Shared Function GetTableUniqueName(ByVal connectionName As String, ByVal schema As String, ByVal table As String) As String
			' This overload identifies the server and database through a connection name. As in
			' the four-argument form, the schema may be Nothing.
			Return myTableNamingPolicy.GetTableUniqueName(connectionName, schema, table)
		End Function

		''' <summary>
		''' Given the unique name of a table, returns the code name of a table, which will be used with prefixes for fields
		''' </summary>
		''' <param name="tableUniqueName">a table unique name.</param>
		''' <returns>the table name that will be used as a prefix for referencing fields on this table.</returns>
		''' <remarks>This results in names being used for prefixes that are different from the short names</remarks>
		Public Shared Function GetTableCodeNameFromTableUniqueName(ByVal tableUniqueName As String) As String
			Return myTableNamingPolicy.GetTableCodeNameFromTableUniqueName(tableUniqueName)
		End Function

		''' <summary>
		''' Returns the code name for the folder that the Tbf file is stored in
		''' </summary>
		''' <param name="tableUniqueName">The unique name of the table</param>
		''' <returns>The code name for the folder</returns>
		Public Shared Function GetFolderNameFromTableUniqueName(ByVal tableUniqueName As String) As String
			Return myTableNamingPolicy.GetFolderNameFromTableUniqueName(tableUniqueName)
		End Function

		''' <summary>
		''' Returns the code name for the folder that should appear in the Menu builder
		''' </summary>
		''' <param name="tableUniqueName">The unique name of the table</param>
		''' <returns>The code name for the folder</returns>
		Public Shared Function GetMenuNameFromTableUniqueName(ByVal tableUniqueName As String) As String
			Return myTableNamingPolicy.GetMenuNameFromTableUniqueName(tableUniqueName)
		End Function

		''' <summary>
		''' Returns the tbf file name from the unique table name
		''' </summary>
		''' <param name="tableUniqueName">the code name for a table</param>
		''' <returns>The name of the tbf file name in the tbf folder.</returns>
		Public Shared Function GetTbfFileNameFromTableUniqueName(ByVal tableUniqueName As String) As String
			Return myTableNamingPolicy.GetTbfFileNameFromTableUniqueName(tableUniqueName)
		End Function

		''' <summary>
		''' Returns a connection name given the server name, database name, and server type
		''' </summary>
		Public Shared Function GetConnectionName(ByVal serverName As String, ByVal databaseName As String, ByVal type As DatabaseConnection.ServerType) As String
			' The server type is passed along with the names, so the policy can take it into
			' account when building the connection name.
			Return myTableNamingPolicy.GetConnectionName(serverName, databaseName, type)
		End Function

		''' <summary>
		''' Returns the code name for the given table's connection.
		''' </summary>
		Public Shared Function GetConnectionNameFromTableUniqueName(ByVal tableUniqueName As String) As String
			Return myTableNamingPolicy.GetConnectionNameFromTableUniqueName(tableUniqueName)
		End Function

		''' <summary>
		''' Returns the given table's server name.
		''' </summary>
		''' <param name="tableUniqueName">the table unique name</param>
		''' <returns>server</returns>
		Public Shared Function GetServerNameFromTableUniqueName(ByVal tableUniqueName As String) As String
			Return myTableNamingPolicy.GetServerNameFromTableUniqueName(tableUniqueName)
		End Function

		''' <summary>
		''' Returns the given connection's server name
		''' </summary>
		Public Shared Function GetServerNameFromConnectionName(ByVal connectionName As String) As String
			Return myTableNamingPolicy.GetServerNameFromConnectionName(connectionName)
		End Function

		''' <summary>
		''' Returns the given table's server type
		''' </summary>
		Public Shared Function GetServerTypeFromTableUniqueName(ByVal tableUniqueName As String) As DatabaseConnection.ServerType
			Return myTableNamingPolicy.GetServerTypeFromTableUniqueName(tableUniqueName)
		End Function

		''' <summary>
		''' Returns the given connection's server type
		''' </summary>
		Public Shared Function GetServerTypeFromConnectionName(ByVal connectionName As String) As DatabaseConnection.ServerType
			Return myTableNamingPolicy.GetServerTypeFromConnectionName(connectionName)
		End Function

		''' <summary>
		''' Returns the given table's database name.
		''' </summary>
		''' <param name="tableUniqueName">the name of the table</param>
		''' <returns>the name of the database</returns>
		Public Shared Function GetDatabaseNameFromTableUniqueName(ByVal tableUniqueName As String) As String
			Return myTableNamingPolicy.GetDatabaseNameFromTableUniqueName(tableUniqueName)
		End Function

		''' <summary>
		''' Returns the given connection's database name
		''' </summary>
		Public Shared Function GetDatabaseNameFromConnectionName(ByVal connectionName As String) As String
			Return myTableNamingPolicy.GetDatabaseNameFromConnectionName(connectionName)
		End Function

		''' <summary>
		''' Returns the given table's schema name.
		''' </summary>
		''' <param name="tableUniqueName">the name of the table</param>
		''' <returns>the name of the schema or null if none is used.</returns>
		Public Shared Function GetSchemaNameFromTableUniqueName(ByVal tableUniqueName As String) As String
			Return myTableNamingPolicy.GetSchemaNameFromTableUniqueName(tableUniqueName)
		End Function

		''' <summary>
		'''  Returns True if the given string has the correct syntax for a Table Unique Name.
		'''  Does not return true or false based on whether a table actually exists given that name.
		''' </summary>
		Public Shared Function IsTableUniqueName(ByVal name As String) As Boolean
			Return myTableNamingPolicy.IsTableUniqueName(name)
		End Function

		''' <summary>
		'''    This is a method to get the table name from the table unique name.
		'''    A table unique name will generally consist of servername + databasename + tablename, 
		'''    Ex : "SERVER\SQLEXPRESS:huge inventory:NorthwindFlat"
		'''    Where SERVER\SQLEXPRESS is the servername
		'''          huge inventory is the database name 
		'''          NorthwindFlat is the table name
		'''    In the above tableuniquename Northwindflat will be returned
		''' </summary>
		''' <returns>the name of the table as present in tableunique name.</returns>
		Public Shared Function GetTableNameFromTableUniqueName(ByVal tableUniqueName As String) As String
			Return myTableNamingPolicy.GetTableNameFromTableUniqueName(tableUniqueName)
		End Function

		''' <summary>
		''' Given a table unique name that consists of a table name, server, and database; returns a catenation of the 
		''' table name and that table's primary key field name -- used for display purposes.
		''' </summary>
		''' <param name="name">A table unique name.</param>
		''' <returns>Table Name and primary key field-name, used for display purposes.</returns>
		Public Shared Function GetTableAndFieldNameFromTableUniqueName(ByVal name As String) As String
			Return myTableNamingPolicy.GetTableAndFieldNameFromTableUniqueName(name)
		End Function

		''' <summary>
		''' Given the unique name of a table, returns the table to be used in the FROM clause of a proforma.
		''' The table name with schema name is returned
		''' </summary>
		''' <param name="tableUniqueName">a table unique name.</param>
		Public Shared Function GetFROMTableForProforma(ByVal tableUniqueName As String) As String
			Return myTableNamingPolicy.GetFROMTableForProforma(tableUniqueName)
		End Function

		''' <summary>
		''' Given the unique name of a table returns the database name and the table name suitable for display to the user.
		''' </summary>
		''' <param name="tableUniqueName">the unique name of the table.</param>
		''' <returns>The database and table name to display to the user.</returns>
		Public Shared Function GetDatabaseAndTableDisplayText(ByVal tableUniqueName As String) As String
			Return myTableNamingPolicy.GetDatabaseAndTableDisplayText(tableUniqueName)
		End Function

		''' <summary>
		''' Given the unique name of a database returns the server name and the database name suitable for display to the user.
		''' </summary>
		''' <param name="server">a server name</param>
		''' <param name="database">a database name</param>
		''' <returns>The database and server name to display to the user.</returns>
		Public Shared Function GetDatabaseAndServerDisplayText(ByVal server As String, ByVal database As String) As String
			Return myTableNamingPolicy.GetDatabaseAndServerDisplayText(server, database)
		End Function

		''' <summary>
		''' Given the unique name of a table returns the schema name (if one is used) and the table name suitable 
		''' for display to the user.
		''' </summary>
		''' <param name="tableUniqueName">the unique name of the table.</param>
		''' <param name="omitSchemaNameIfPossible">possibly omit the schema name, if it is the standard name</param>
		''' <returns>The schema and table name to display to the user.</returns>
		Public Shared Function GetSchemaAndTableDisplayText(ByVal tableUniqueName As String, Optional ByVal omitSchemaNameIfPossible As Boolean = False) As String
			' When omitSchemaNameIfPossible is left out it is False, and the policy receives that
			' value.
			Return myTableNamingPolicy.GetSchemaAndTableDisplayText(tableUniqueName, omitSchemaNameIfPossible)
		End Function

		''' <summary>
		''' Given the Unique Name of a table and the name of a field, returns the text suitable identifier for the
		''' combination.   This text should be used as the DisplayText of columns to disambiguate the column in a convenient manner.
		''' For some combinations the display could be easier to read by using a compact form.
		''' </summary>
		''' <param name="tableUniqueName">the unique name of the table.</param>
		''' <param name="field">the field name</param>
		''' <returns>The string to use as DisplayText to describe that field</returns>
		Public Shared Function GetFieldDisplayText(ByVal tableUniqueName As String, ByVal field As String) As String
			Return myTableNamingPolicy.GetFieldDisplayText(tableUniqueName, field)
		End Function

		''' <summary>
		''' Given the table code name (short name) of a table, returns the unique name of the table assuming that the assocations have not been modified.
		''' </summary>
		''' <param name="tableCodeName">the table code name or short name</param>
		Public Shared Function GetTableUniqueNameFromTableCodeName(ByVal tableCodeName As String) As String
			Return myTableNamingPolicy.GetTableUniqueNameFromTableCodeName(tableCodeName)
		End Function

		''' <summary>
		''' The argument is passed to the policy's file-name lookup exactly as given.
		''' </summary>
		Public Shared Function GetTableUniqueNameFromFileName(ByVal tableCodeName As String) As String
			Return myTableNamingPolicy.GetTableUniqueNameFromFileName(tableCodeName)
		End Function

	End Class

End Namespace
