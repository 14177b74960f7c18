' Checks whether configured database connections can be opened and reads their schema, either as
' plain lists or as table definitions with columns, keys and permissions. Callers pass either a
' connection name, which DatabaseConnectionList resolves before the work is handed to the
' DatabaseConnection overload, or the connection itself. VerifyConnection makes a real connection
' attempt and records the outcome in a shared status table keyed by GetConnectionKey.
' QuickVerifyConnection only reads that recorded outcome. GetSchemaReader keeps one ISchemaReader
' per connection, and the lookup methods open it, query it and close it again in a Finally block.
' GetTableSchema builds an XmlTableDefinition from the reader's tables, columns and keys, then
' sets permissions, required flags and keyword-based column types.
#Region "Imports statements"

Imports System.Data.OleDb
Imports System.IO
Imports System.Windows.Forms
Imports GalvaVik.Designer.SchemaManagement
Imports BaseClasses.Utils

#End Region

Namespace Designer

	''' <summary>
	''' Every method here is Shared, so the two shared hashtables below hold state that is common to
	''' all callers in the process.
	''' </summary>
	Friend Class SchemaLookup

		''' <summary>
		''' Maps a GetConnectionKey string to the last recorded Boolean result. A missing key means
		''' the connection has never been checked, and QuickVerifyConnection treats that as valid.
		''' False means the last attempt failed or is still in progress. True means the last attempt
		''' succeeded. The 100 is only the initial capacity.
		''' </summary>
		Private Shared _connectionStatus As New Hashtable(100)

		''' <summary>
		''' Maps a connection string with the database name appended to an ISchemaReader, possibly
		''' Nothing. RefreshDatabaseConnections flushes these readers but never removes them, so
		''' each key keeps its reader for the life of the process.
		''' </summary>
		Private Shared _schemaReaders As New Hashtable()

		Private _PrommptForDBChanges As Boolean = True

		''' <summary>
		''' List of System database names
		''' </summary>
		''' <remarks></remarks>
		Private Shared _systemDatabases As String = "[master][model][msdb][mssqlweb][tempdb][sys][system][ctxsys][mdsys][olapsys][ordsys][wksys][wmsys][outln][xdb][information_schema][mysql]"

		''' <summary>
		''' Gets the database schema reader for the given connection.
		''' </summary>
		''' <remarks></remarks>
		Private Shared Function GetSchemaReader(ByVal connection As BaseClasses.Configuration.DatabaseConnection) As ISchemaReader
			' The cache key is the provider connection string followed by the database name, so
			' two connections that differ in any part of either one get separate readers.
			Dim connectionString As String = connection.ToConnectionString() + connection.DatabaseName
			' The connection is registered with TableNamingManager on every call, including cache
			' hits, before any reader is returned.
			TableNamingManager.AddConnection(connection.DatabaseServer, connection.DatabaseName, connection.TypeOfServer)
			' The Hashtable indexer returns Nothing for a missing key, so a key that was stored
			' with a Nothing reader also falls through and a new reader is built for it.
			If Not IsNothing(_schemaReaders(connectionString)) Then
				Return CType(_schemaReaders(connectionString), ISchemaReader)
			End If

			' For a server type that matches none of the branches below, this stays Nothing, that
			' Nothing is cached, and callers such as VerifyUserPermission then skip the reader
			' work.
			Dim schReader As ISchemaReader = Nothing
			' The server type selects which reader class is built, and each one receives the same
			' connection object.
			If connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER Or _
					connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER Then
				schReader = New SchemaReaderSqlServer(connection)
			ElseIf connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER_CE Then
				schReader = New SchemaReaderSqlServerCE(connection)
			ElseIf connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_ACCESS Then
				schReader = New SchemaReaderAccess(connection)
			ElseIf connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.Oracle Then
				schReader = New SchemaReaderOracle(connection)
			ElseIf connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MySQL Then
				schReader = New SchemaReaderMySQL(connection)
			End If
			' The result is stored even when it is Nothing, and it replaces any earlier entry
			' under the same key.
			_schemaReaders(connectionString) = schReader

			Return schReader
		End Function

		''' <summary>
		''' Gets the list of system databases
		''' </summary>
		''' <remarks></remarks>
		Friend Shared ReadOnly Property SystemDatabases() As String
			Get
				Return _systemDatabases
			End Get
		End Property

		''' <summary>
		''' Check if a connection has already been determined to be invalid.  This does
		''' not do a full verification, and does not set the key in the list used to record the
		''' status of the connection.  It simply reports on the current state of the connection.
		''' </summary>
		''' <param name="connectionName"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Friend Shared Function QuickVerifyConnection(ByVal connectionName As String) As Boolean
			' A name that is not in the list returns False here, whereas the connection overload
			' returns True for a connection that has never been recorded.
			Dim connection As BaseClasses.Configuration.DatabaseConnection
			Dim connections As New DatabaseConnectionList
			connection = connections.Item(connectionName)

			If IsNothing(connection) Then
				Return False
			End If
			Return QuickVerifyConnection(connection)
		End Function

		''' <summary>
		''' Check if a connection has already been determined to be invalid.  This does
		''' not do a full verification, and does not set the key in the list used to record the
		''' status of the connection.  It simply reports on the current state of the connection.
		''' </summary>
		''' <param name="connection">The database connection to check.</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Friend Shared Function QuickVerifyConnection(ByVal connection As BaseClasses.Configuration.DatabaseConnection) As Boolean
			If IsNothing(_connectionStatus) Then
				Return False
			End If

			Dim key As String = GetConnectionKey(connection)
			' Example: a connection that has never been verified has no entry and returns True;
			' one whose last attempt failed has a stored False, which the line below returns.
			If IsNothing(_connectionStatus(key)) Then
				' don't have a status, so assume it is still valid
				Return True
			Else
				Return _connectionStatus(key)
			End If
		End Function

		''' <summary>
		''' Builds "server::name::user::password::integratedSecurity", with any Nothing part written
		''' as empty text, and throws if the connection itself is Nothing. For example, server
		''' "db1", database "Sales", user "u", password Nothing and integrated security True give
		''' "db1::Sales::u::::True". Two connection objects with identical values therefore share
		''' one status entry.
		''' </summary>
		Private Shared Function GetConnectionKey(ByVal connection As BaseClasses.Configuration.DatabaseConnection) As String

			If connection Is Nothing Then
				Throw New Exception("The database connection cannot be nothing.")
			End If

			Dim s As String

			Dim server As String = ""
			If Not connection.DatabaseServer Is Nothing Then
				server = connection.DatabaseServer
			End If

			Dim name As String = ""
			If Not connection.DatabaseName Is Nothing Then

				name = connection.DatabaseName
			End If

			Dim user As String = ""
			If Not connection.UserName Is Nothing Then
				user = connection.UserName
			End If
			Dim password = ""
			If Not connection.Password Is Nothing Then
				password = connection.Password
			End If

			s = server & "::" & name & "::" & user & "::" & password & "::" & connection.IntegratedSecurity.ToString
			Return s
		End Function

		''' <summary>
		''' Reset the hashtable recording the connection status, forcing all database
		''' connections to be re-checked before next use.
		''' </summary>
		''' <remarks></remarks>
		Friend Shared Sub RefreshDatabaseConnections(ByVal resetReportsTab As Boolean)
			' Clearing the status table means every connection counts as valid in
			' QuickVerifyConnection until it is tested again. VerifyConnection treats each one as
			' a first attempt.
			If IsNothing(_connectionStatus) Then
				Return
			End If
			_connectionStatus.Clear()
			If Not _schemaReaders Is Nothing Then
				' Each cached reader is flushed but left in the cache, so later GetSchemaReader
				' calls reuse the same instances.
				For Each item As DictionaryEntry In _schemaReaders
					Dim reader As ISchemaReader = CType(item.Value, ISchemaReader)
					If reader IsNot Nothing Then
						reader.Flush()
					End If
				Next
			End If
			' The reports tab is reset only when the caller asks for it. The chain of IsNot
			' Nothing tests lets this run when the main form or any of its nested pages or editors
			' does not exist.
			If resetReportsTab Then
				If GalvaVik.DesignerUI.Main.MainForm.Instance IsNot Nothing AndAlso GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage IsNot Nothing AndAlso GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor IsNot Nothing AndAlso GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PTab IsNot Nothing Then
					GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PTab.ResetOnNextVisit()
				End If
			End If
		End Sub

		''' <summary>
		''' Verify that the database connection can be opened.
		''' </summary>
		''' <param name="connectionName">The name of the database connection
		''' to verify.</param>
		''' <param name="errorMessage">An optional string that on input may contain
		''' the string to prepend to a returned error message.  Upon return, the
		''' error message, if any, is passed out through this parameter.</param>
		''' <returns>True if connected, False otherwise.</returns>
		''' <remarks></remarks>
		Friend Shared Function VerifyConnection(ByVal connectionName As String, Optional ByRef errorMessage As String = Nothing, Optional ByRef forceReconnect As Boolean = False, Optional ByRef promptForDBChange As Boolean = False) As Boolean
			' An error message is written only when the caller passed a non-Nothing errorMessage,
			' so leaving the default of Nothing suppresses all messages. A name that cannot be
			' resolved is logged at Information level and returns False without attempting a
			' connection.
			Dim dbConnection As BaseClasses.Configuration.DatabaseConnection
			Dim connections As New DatabaseConnectionList
			If IsNothing(connections) Then
				CommonUtils.LogEvent("Missing Connection List", _
									   "Unable to get DatabaseConnectionList.", _
									   "SchemaLookup.VerifyConnection", _
									   Nothing, _
									   EventLogEntryType.Information)
				If Not IsNothing(errorMessage) Then
					errorMessage = "Unable to find database connection list."
				End If
				Return False
			End If

			dbConnection = connections.Item(connectionName)
			If IsNothing(dbConnection) Then
				CommonUtils.LogEvent("Missing Connection", _
									   "Unable to get connection for connection named " & _
									   connectionName, _
									   "SchemaLookup.VerifyConnection", _
									   Nothing, _
									   EventLogEntryType.Information)
				If Not IsNothing(errorMessage) Then
					errorMessage = "Unable to find database connection named " & connectionName & "."
				End If
				Return False
			End If

			Return VerifyConnection(dbConnection, errorMessage, forceReconnect, promptForDBChange)
		End Function

		''' <summary>
		''' Verify that the database connection can be opened.
		''' </summary>
		''' <param name="connection">The database connection to verify.</param>
		''' <param name="errorMessage">An optional string that on input may contain
		''' the string to prepend to a returned error message.  Upon return, the
		''' error message, if any, is passed out through this parameter.</param>
		''' <returns>True if connected, False otherwise.</returns>
		''' <remarks></remarks>
		Friend Shared Function VerifyConnection(ByVal connection As BaseClasses.Configuration.DatabaseConnection, Optional ByRef errorMessage As String = Nothing, Optional ByRef forceReconnect As Boolean = False, Optional ByVal promptForDBUpdate As Boolean = False) As Boolean
			' GetConnectionKey runs before the Try block below, so a Nothing connection throws
			' from here.
			Dim key As String = GetConnectionKey(connection)

			' don't want to test the connection if we already know it is good, 
			' and we aren't forcing a reconnect.
			Dim previouslyVerified As Boolean = False
			' The prior state is captured before this attempt overwrites it. The end of the method
			' uses firstTime and previouslyVerified to tell a recovery apart from a first success
			' or a repeat success.
			Dim firstTime As Boolean = False
			If IsNothing(_connectionStatus(key)) Then
				firstTime = True
			Else
				previouslyVerified = _connectionStatus(key)
			End If
			Try
				' An empty string on return means no error, but some of the failure branches below
				' assign errorMessage even when the caller passed Nothing.
				If Not IsNothing(errorMessage) Then
					errorMessage = ""
				End If
				' make sure a connection was passed in.
				If IsNothing(connection) Then
					CommonUtils.LogEvent("Missing Connection", _
										 "Missing connection passed in.", _
										 "SchemaLookup.VerifyConnection", _
										 Nothing, _
										 EventLogEntryType.Information)
					If Not IsNothing(errorMessage) Then
						errorMessage = "Unable to find database connection."
					End If
					Return False
				End If

				' don't need to verify connection if we know it works and we aren't forcing a reconnect.
				If Not forceReconnect AndAlso Not connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_ACCESS AndAlso Not connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER_CE AndAlso Not QuickVerifyConnection(connection) Then
					errorMessage = "Unable to connect to database."
					Return False
				End If

				' For these two file-based types, DatabaseServer holds the path of the database
				' file, which is why it is passed to File.Exists and File.GetAttributes.
				If connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_ACCESS Or _
					 connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER_CE Then
					If Not File.Exists(connection.DatabaseServer) Then
						errorMessage = "Unable to connect to database " & connection.DatabaseServer & _
						".  The file does not exist.  If the file has been renamed or moved, please update the location of the file in the Database tab of the " & System.Windows.Forms.Application.ProductName & " Explorer."
						Return False
					End If
					' There is a difference between these two modes.  To enforce referential integrity with security, Microsoft
					' compiled ACE with Mode 16.  JET works with Mode 1,4,16 without any difference whatsoever. 
					' See http://support.microsoft.com/kb/2426855 for the return value from ADOX (and thus the value of this Mode property). 
					' The probable cause for this outdated implementation is the lack of a corresponding enumeration for Mode in   ADOX.ConnectModeEnum,
					' and the unreliability of the data type "long" that is used in the ADOX code. 
					' A quick (manual) registry update in 
					' HKEY_CLASSES_ROOT\CLSID\{00000514-0000-0010-8000-00AA006D2EA4}   (x86 machine)
					' HKEY_CLASSES_ROOT\Wow6432Node\CLSID\{00000514-0000-0010-8000-00AA006D2EA4}   (x64 machine)
					'    modify the key called Withdatapermission to 0, and one or more Microsoft Access files with the ADOX object corrects the problem. 
					Dim att = File.GetAttributes(connection.DatabaseServer)
					' Set connection open mode based on file attributes.
					If ((att And FileAttributes.ReadOnly) <> 0) Then
						' The Mode value is written to the passed connection object itself, so it
						' stays set for later connection strings built from that object. A
						' read-only file gets 1 and any other file gets 16.
						connection.Mode = "1"  ' Read Only (1)
					Else
						connection.Mode = "16"  ' Read Write (16)
					End If
				End If

				' set it to false here just so if we have a problme connecting we don't return a false
				' positive when a subsequent thread checks to see if the connection needs to be verified
				If Not (IsNothing(_connectionStatus)) Then
					' Because the status is set to False before the attempt, any exception leaves
					' it False: the Catch returns without touching it, and later
					' QuickVerifyConnection calls fail fast for server types.
					_connectionStatus(key) = False
				End If

				' For each client library, success means Open did not throw. The connection is
				' closed at once, and any exception goes to the outer Catch, which builds the
				' message for that server type.
				If connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER Then

					Dim dbConnectionString As String
					Dim dbConnection As System.Data.SqlClient.SqlConnection

					dbConnectionString = connection.ToConnectionString(BaseClasses.Configuration.DatabaseConnection.ConnectionType.SqlClient, False, False)

					dbConnection = New System.Data.SqlClient.SqlConnection(dbConnectionString)
					dbConnection.Open()
					dbConnection.Close()
				ElseIf connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MySQL Then
					Dim dbConnectionString As String
					Dim dbConnection As MySql.Data.MySqlClient.MySqlConnection

					dbConnectionString = connection.ToConnectionString(BaseClasses.Configuration.DatabaseConnection.ConnectionType.MYSQLCLIENT, False, False)

					dbConnection = New MySql.Data.MySqlClient.MySqlConnection(dbConnectionString)
					dbConnection.Open()
					dbConnection.Close()
				ElseIf connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.Oracle Then
					Dim dbConnectionString As String
					Dim dbConnection As System.Data.OracleClient.OracleConnection

					dbConnectionString = connection.ToConnectionString(BaseClasses.Configuration.DatabaseConnection.ConnectionType.OracleClient, False, False)

					dbConnection = New System.Data.OracleClient.OracleConnection(dbConnectionString)
					dbConnection.Open()
					dbConnection.Close()

				ElseIf connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER_CE Then
					' The two install probes are passed to VerifySQLCeConnection to decide which
					' provider versions to try.
					Dim verify40 As Boolean = CommonUtils.IsSqlCe40Installed()
					Dim verify35 As Boolean = CommonUtils.IsSqlCe35Installed()
					Dim connectionString As String = connection.ToConnectionString(BaseClasses.Configuration.DatabaseConnection.ConnectionType.SqlClient, False, False)
					Dim sourceFilePath As String = ""
					' The file was already confirmed to exist above, so sourceFilePath normally
					' holds the path by this point.
					If Not connection.DatabaseServer Is Nothing AndAlso System.IO.File.Exists(connection.DatabaseServer) Then
						sourceFilePath = connection.DatabaseServer
					End If
					Dim sourceFileInfo As FileInfo = New FileInfo(sourceFilePath)

					Try
						' For a read-only file without prompting, this returns False and leaves
						' errorMessage as set above. With prompting, the user may clear the
						' read-only attribute, and answering No returns False.
						If sourceFileInfo.IsReadOnly = True Then
							If promptForDBUpdate = True Then
								If MessageBox.Show("This file is read-only, so connection cannot be established. Do you want to make it writable?", "File permission", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
									sourceFileInfo.IsReadOnly = False
								Else
									Return False
								End If
							Else
								Return False
							End If
						End If
					Catch ex As Exception
						errorMessage = ex.Message
						Return False
					End Try

					' The extension comparison ignores case through ToLower, so "Data.SDF" passes
					' and "Data.db" fails.
					If sourceFileInfo.Extension.ToLower = ".sdf" Then
						' verify40 is passed both as the 4.0 connection flag and as the 4.0
						' upgrade flag.
						If Not VerifySQLCeConnection(connection, verify40, verify40, verify35, errorMessage, promptForDBUpdate) Then
							Return False
						End If
					Else
						errorMessage = "Microsoft SQL CE file must have extension sdf."
						Return False
					End If
				Else
					Dim dbConnectionString As String
					Dim dbConnection As OleDbConnection

					' Every type not handled above, including Access, is opened through an OLE DB
					' connection string.
					dbConnectionString = connection.ToOleDBConnectionString()

					dbConnection = New OleDbConnection(dbConnectionString)
					dbConnection.Open()
					dbConnection.Close()
				End If

			Catch exe As Exception
				' The error text is built only when the caller supplied an errorMessage. The
				' status entry is left at the False written before the attempt.
				If Not IsNothing(errorMessage) Then
					' Login failed
					If connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER Or _
						connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER Then
						' A blank database name gives a server-only message that adds the
						' default-database hint. Otherwise the message names both the database and
						' the server.
						If connection.DatabaseName Is Nothing OrElse _
							connection.DatabaseName.Trim = "" Then
							errorMessage = "Unable to connect to " & connection.DatabaseServer & _
							 " server.  Error: " & exe.Message & vbCrLf & vbCrLf & _
							 "Please make sure your database is running and your database account is still valid.  In addition, make sure that the database user has access to its default database.  Also, the Microsoft SQL Server name could either be " & connection.DatabaseServer & " or " & connection.DatabaseServer & "\[instance name]."
						Else
							errorMessage = "Unable to connect to " & connection.DatabaseName & " database on " & connection.DatabaseServer & " server.  Error: " & exe.Message & vbCrLf & vbCrLf & _
							"Please make sure your database is running and your database account is still valid.  Also, the Microsoft SQL Server name could either be " & connection.DatabaseServer & " or " & connection.DatabaseServer & "\[instance name]."
						End If
					ElseIf connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER_CE Then
						errorMessage = exe.Message
					ElseIf connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_ACCESS Then
						errorMessage = "Unable to connect to " & connection.DatabaseServer & " server.  Error: " & exe.Message
						' The exact provider-not-registered text from the exception triggers the
						' extra driver hint.
						If exe.Message.Equals("The 'Microsoft.ACE.OLEDB.12.0' provider is not registered on the local machine.") Then
							errorMessage = errorMessage & "  Please download and install 2007 Office System Driver."
						End If
					ElseIf connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.Oracle Then
						errorMessage = "Unable to connect to " & connection.DatabaseServer & " server.  Error: " & exe.Message
						' A BadImageFormatException, whether thrown directly or found as the inner
						' exception, indicates a 32/64-bit client mismatch, and the message is
						' extended to say so.
						If exe.GetType() Is GetType(BadImageFormatException) OrElse _
						  (Not IsNothing(exe.InnerException) AndAlso exe.InnerException.GetType() Is GetType(BadImageFormatException)) Then
							errorMessage = errorMessage & " Or when running in 32 bit mode with only the 64 bit components installed."
							errorMessage = errorMessage & " It appears that the correct Oracle components are not loaded on this machine."
							errorMessage = errorMessage & " " & System.Windows.Forms.Application.ProductName & " supports only 32 bit Oracle Clients, and does not run with 64 bit Oracle Clients."
						End If
					Else
						errorMessage = "Unable to connect to " & connection.DatabaseServer & " server.  Error: " & exe.Message
					End If
				End If
				Return False
			End Try

			' A refresh happens only after a recovery, meaning a stored False followed by a
			' success now. A first attempt or a repeat success does not refresh. The refresh
			' clears every connection's status and flushes all readers, and the line below then
			' records this key again as True.
			If Not firstTime AndAlso Not previouslyVerified Then
				' only reset associated data on the reports tab if the connection has failed before
				' and has since recovered.

				RefreshDatabaseConnections(False)
			End If


			If Not IsNothing(_connectionStatus) Then
				_connectionStatus(key) = True
			End If


			Return True
		End Function

		''' <summary>
		''' Tries the SQL Server CE 4.0 provider first, then 3.5, then the provider that matches the
		''' file format reported by GetSQLCeVersion. With prompting, it can also upgrade an older
		''' database file and call itself again. It returns True as soon as an open succeeds. A
		''' driver problem builds a link message, which is shown only when promptForDBUpdate is
		''' True, and the method then returns False.
		''' </summary>
		Friend Shared Function VerifySQLCeConnection(ByVal connection As BaseClasses.Configuration.DatabaseConnection, ByVal verify40Connection As Boolean, ByVal verify40Upgrade As Boolean, ByVal verify35Connection As Boolean, ByRef errorMessage As String, ByVal promptForDBUpdate As Boolean) As Boolean
			Dim SqlCeLinkMessage As HttpLinkMessage = Nothing
			Dim dbConnectionString As String = connection.ToConnectionString(BaseClasses.Configuration.DatabaseConnection.ConnectionType.SqlClient, False, False)
			Dim dbConnection As IDbConnection
			' The detected file version is used only when both the 4.0 and 3.5 opens have failed.
			Dim SqlCeVersion As GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion = CommonUtils.GetSQLCeVersion(connection.DatabaseServer)

			If verify40Connection Then
				Try
					dbConnection = GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.GetConnection(GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion.SqlServerCe40, dbConnectionString)
					dbConnection.Open()
					dbConnection.Close()
					Return True
				Catch ex As Exception
					' When the 4.0 open fails and 3.5 is installed, a 3.5 open is tried next.
					If verify35Connection Then
						Try
							dbConnection = GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.GetConnection(GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion.SqlServerCe35, dbConnectionString)
							dbConnection.Open()
							dbConnection.Close()
							Return True
						Catch ex2 As Exception
							Try
								' When the file format is uncertain and prompting is on, the
								' database is upgraded through SchemaReaderSqlServerCE and the
								' whole check is repeated. Without prompting it returns False and
								' leaves errorMessage unchanged.
								If SqlCeVersion = GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion.SQLCeSupportMayBeAvailable Then
									If promptForDBUpdate = False Then
										Return False
									Else
										If SchemaReaderSqlServerCE.UpgradeOlderCEDatabase(String.Empty, New BaseClasses.Configuration.DatabaseConnection() {connection}) Then
											Return VerifySQLCeConnection(connection, verify40Connection, verify40Upgrade, verify40Connection, errorMessage, promptForDBUpdate)
										Else
											Return False
										End If
									End If
								ElseIf SqlCeVersion = GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion.SQLCeVersion35Format Then
									' After a successful open by file format there is no Return
									' here; control reaches the end with no link message set, so
									' the method returns True.
									dbConnection = GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.GetConnection(GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion.SqlServerCe35, dbConnectionString)
									dbConnection.Open()
									dbConnection.Close()
								ElseIf SqlCeVersion = GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion.SQLCeVersion40Format Then
									dbConnection = GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.GetConnection(GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion.SqlServerCe40, dbConnectionString)
									dbConnection.Open()
									dbConnection.Close()
								Else
									' A format that is none of the recognised values fails with
									' the message from the 3.5 attempt.
									errorMessage = ex2.Message
									Return False
								End If
							Catch ex3 As Exception
								errorMessage = ex3.Message
								Return False
							End Try
						End Try
					Else
						' When 3.5 is not installed, a 4.0 error whose text mentions
						' SqlCeEngine.Upgrade() can lead to an upgrade and a retry. This needs
						' both verify40Upgrade and prompting. Without prompting it returns False
						' at once. If the upgrade is not attempted, control falls through to the
						' driver message below.
						If ex.Message.Contains("SqlCeEngine.Upgrade()") Then
							If verify40Upgrade Then
								If promptForDBUpdate = False Then
									Return False
								Else
									If SchemaReaderSqlServerCE.UpgradeOlderCEDatabase(String.Empty, New BaseClasses.Configuration.DatabaseConnection() {connection}) Then
										Return VerifySQLCeConnection(connection, verify40Connection, verify40Upgrade, verify40Connection, errorMessage, promptForDBUpdate)
									Else
										Return False
									End If
								End If
							End If
						End If
						' The message object is only built here; whether it is shown, and the
						' return value of False, are decided at the end of the method.
						SqlCeLinkMessage = New HttpLinkMessage(MessageBoxButtons.OK, "Microsoft SQL CE 3.5 driver is missing", "Microsoft SQL CE Version 3.5 is not installed on your system.  Please download and install the SQL CE 3.5 driver, and restart GalvaVik Designer.", "Version 3.5 driver", "http://www.microsoft.com/download/en/details.aspx?id=5783", Nothing, Nothing)
					End If
				End Try
			Else
				' This branch runs when the 4.0 provider is not installed, so 3.5 is the only
				' candidate.
				If verify35Connection Then
					Try
						dbConnection = GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.GetConnection(GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion.SqlServerCe35, dbConnectionString)
						dbConnection.Open()
						dbConnection.Close()
						Return True
					Catch ex As Exception
						SqlCeLinkMessage = New HttpLinkMessage(MessageBoxButtons.OK, "Microsoft SQL CE 4.0 driver is missing", "Microsoft SQL CE Version 4.0 is not installed on your system.  Please download and install the SQL CE 4.0 driver, and restart GalvaVik Designer.", "Version 4.0 driver", "http://www.microsoft.com/download/en/details.aspx?id=17876", Nothing, Nothing)
					End Try
				Else
					SqlCeLinkMessage = New HttpLinkMessage(MessageBoxButtons.OK, "Microsoft SQL CE 4.0 driver is missing", "Microsoft SQL CE Version 4.0 is not installed on your system.  Please download and install the SQL CE 4.0 driver, and restart GalvaVik Designer.", "Version 4.0 driver", "http://www.microsoft.com/download/en/details.aspx?id=17876", Nothing, Nothing)
				End If
			End If

			' Any driver message means failure. The dialog appears only when prompting is allowed,
			' so silent callers simply receive False.
			If SqlCeLinkMessage IsNot Nothing Then
				If promptForDBUpdate Then
					SqlCeLinkMessage.ShowDialog()
				End If
				Return False
			End If
			Return True
		End Function

		''' <summary>
		''' Verify that the connection has permissions to access its database.
		''' </summary>
		''' <param name="connectionName">The name of the database connection
		''' to verify.</param>
		''' <param name="errorMessage">An optional string that on input may contain
		''' the string to prepend to a returned error message.  Upon return, the
		''' error message, if any, is passed out through this parameter.</param>
		''' <returns>True if connection has database permissions, False otherwise</returns>
		''' <remarks></remarks>
		Friend Shared Function VerifyUserPermission(ByVal connectionName As String, Optional ByRef errorMessage As String = Nothing) As Boolean
			' The permission check runs only if VerifyConnection succeeds, because AndAlso stops
			' on False. errorMessage is shared by both calls.
			Dim dbConnection As BaseClasses.Configuration.DatabaseConnection
			Dim connections As New DatabaseConnectionList
			dbConnection = connections.Item(connectionName)

			Return VerifyConnection(dbConnection, errorMessage) AndAlso VerifyUserPermission(dbConnection, errorMessage)

		End Function

		''' <summary>
		''' Only an explicit False from the reader makes this return False. A Nothing reader, or any
		''' exception from Open or from the check itself, counts as permitted and returns True.
		''' </summary>
		Friend Shared Function VerifyUserPermission(ByVal connection As BaseClasses.Configuration.DatabaseConnection, Optional ByRef errorMessage As String = Nothing) As Boolean
			Dim schemaReader As ISchemaReader = GetSchemaReader(connection)

			If Not schemaReader Is Nothing Then
				Try
					Dim ret As Boolean = True
					schemaReader.Open()
					ret = schemaReader.VerifyUserPermission(Nothing)
					Return ret
				Catch ex As Exception
					Return True
				Finally
					' Close is called only if Open succeeded, so a failed Open does not lead to a
					' second exception from Close.
					If schemaReader.IsOpen Then
						schemaReader.Close()
					End If
				End Try
			Else
				Return True
			End If
		End Function

		''' <summary>
		''' Returns False for anything that is not SQL Server, and also when the reader is Nothing,
		''' when Open or the version query throws, or when no version text comes back.
		''' </summary>
		Friend Shared Function IsSql2000OrGreater(ByVal connection As BaseClasses.Configuration.DatabaseConnection) As Boolean

			If Not connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER And _
					Not connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER Then
				Return False
			End If

			Dim ver As String = Nothing
			Dim schemaReader As ISchemaReader = GetSchemaReader(connection)

			If Not schemaReader Is Nothing Then
				Try
					schemaReader.Open()
					ver = schemaReader.GetDatabaseVersion
				Catch ex As Exception
					Return False
				Finally
					If schemaReader.IsOpen Then
						schemaReader.Close()
					End If
				End Try
			Else
				Return False
			End If


			If IsNothing(ver) Then
				Return False
			End If
			' Spaces are removed and the text is upper-cased before matching. For example,
			' "Microsoft SQL Server 2008 R2" becomes "MICROSOFTSQLSERVER2008R2", which contains
			' "MICROSOFTSQLSERVER20" and returns True. "Microsoft SQL Server 7.00" contains
			' neither that text nor "AZURE" and returns False.
			Dim verString As String = StringUtils.InvariantUCase(ver.Replace(" ", ""))
			' check for version 2000 as well.
			If verString.IndexOf(StringUtils.InvariantUCase("MicrosoftSQLServer20")) >= 0 _
				Or verString.IndexOf(StringUtils.InvariantUCase("Azure")) >= 0 Then
				Return True
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Uses the same early exits and the same normalised version text as IsSql2000OrGreater,
		''' then rejects version 2000.
		''' </summary>
		Friend Shared Function IsSql2005OrGreater(ByVal connection As BaseClasses.Configuration.DatabaseConnection) As Boolean
			If Not connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER And _
					Not connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER Then
				Return False
			End If

			Dim ver As String = Nothing
			Dim schemaReader As ISchemaReader = GetSchemaReader(connection)

			If Not schemaReader Is Nothing Then
				Try
					schemaReader.Open()
					ver = schemaReader.GetDatabaseVersion
				Catch ex As Exception
					Return False
				Finally
					If schemaReader.IsOpen Then
						schemaReader.Close()
					End If
				End Try
			Else
				Return False
			End If

			If IsNothing(ver) Then
				Return False
			End If
			' Example: "Microsoft SQL Server 2000 - 8.00" normalises to text containing
			' "MICROSOFTSQLSERVER2000", so it passes the first test, fails the second and returns
			' False. "Microsoft SQL Server 2012" returns True.
			Dim verString As String = StringUtils.InvariantUCase(ver.Replace(" ", ""))
			' Skip over version 2000.
			If verString.IndexOf(StringUtils.InvariantUCase("MicrosoftSQLServer20")) >= 0 _
				Or verString.IndexOf(StringUtils.InvariantUCase("Azure")) >= 0 Then
				If verString.IndexOf(StringUtils.InvariantUCase("MicrosoftSQLServer2000")) < 0 Then
					Return True
				End If
			End If

			Return False
		End Function


		Friend Shared Function GetDatabases(ByVal connectionName As String) As ArrayList
			Dim connection As BaseClasses.Configuration.DatabaseConnection
			Dim connections As New DatabaseConnectionList
			connection = connections.Item(connectionName)
			Return GetDatabases(connection)
		End Function

		''' <summary>
		''' Gets the list of databases on the database server.
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Friend Shared Function GetDatabases(ByVal connection As BaseClasses.Configuration.DatabaseConnection) As ArrayList

			' A full live check runs first. Nothing is returned for a failed check, a Nothing
			' reader or a query exception alike, so the caller cannot tell these cases apart.
			If Not SchemaLookup.VerifyConnection(connection) Then
				Return Nothing
			End If

			Dim schemaReader As ISchemaReader = GetSchemaReader(connection)
			If Not schemaReader Is Nothing Then
				Try
					schemaReader.Open()
					Return schemaReader.GetDatabases()
				Catch ex As Exception
					Return Nothing
				Finally
					If schemaReader.IsOpen Then
						schemaReader.Close()
					End If
				End Try
			End If
			Return Nothing
		End Function

		''' <summary>
		''' Gets a list of tables from the DB
		''' </summary>
		''' <returns>datatable containing the list of tables</returns>
		''' <remarks></remarks>
		Friend Shared Function GetTables(ByVal connectionName As String) As DataTable

			Dim connection As BaseClasses.Configuration.DatabaseConnection
			Dim connections As New DatabaseConnectionList
			connection = connections.Item(connectionName)

			Return GetTables(connection)
		End Function
		Friend Shared Function GetTables(ByVal connection As BaseClasses.Configuration.DatabaseConnection, Optional ByVal needToVerifyConnection As Boolean = True) As DataTable

			' Ensure that connection is valid.
			If needToVerifyConnection AndAlso Not VerifyConnection(connection) Then
				' Passing needToVerifyConnection as False skips the live connection attempt. The
				' cached reader is then opened directly.
				Return Nothing
			End If

			Dim schemaReader As ISchemaReader = GetSchemaReader(connection)
			If Not schemaReader Is Nothing Then
				Try
					schemaReader.Open()
					Return schemaReader.GetTables()
				Catch ex As Exception
					Return Nothing
				Finally
					If schemaReader.IsOpen Then
						schemaReader.Close()
					End If
				End Try
			End If
			Return Nothing
		End Function

		Friend Shared Function GetTableSchema(ByVal tableName As String, ByVal connectionName As String, Optional ByVal skipExtendedSchemaScanning As Boolean = False) As XmlTableDefinition
			Dim connection As BaseClasses.Configuration.DatabaseConnection
			Dim connections As New DatabaseConnectionList
			connection = connections.Item(connectionName)

			Return GetTableSchema(tableName, connection, skipExtendedSchemaScanning)
		End Function

		Friend Shared Function GetTableSchema(ByVal tableName As String, ByVal connection As BaseClasses.Configuration.DatabaseConnection, Optional ByVal skipExtendedSchemaScanning As Boolean = False) As XmlTableDefinition
			' IsReadOnlyDatabase runs a full VerifyConnection and its own open and close of the
			' reader before the schema read begins. It throws ArgumentNullException when
			' DatabaseName is blank.
			Return GetTableSchema(tableName, connection, IsReadOnlyDatabase(connection), skipExtendedSchemaScanning)
		End Function

		''' <summary>
		''' Returns a XmlTableDefinition filled in with information about the given table found
		''' in the given DatabaseConnection.  If the table is not found, Nothing is returned.
		''' </summary>
		''' <param name="tableName"></param>
		''' <param name="connection"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Friend Shared Function GetTableSchema(ByVal tableName As String, ByVal connection As BaseClasses.Configuration.DatabaseConnection, ByVal isReadOnlyDataBase As Boolean, ByVal skipExtendedSchemaScanning As Boolean) As XmlTableDefinition
			' The owner comes from the table's unique name. When it is blank it becomes Nothing,
			' except for Oracle, where the database name is used as the owner.
			Dim ownerName As String = TableNamingManager.GetSchemaNameFromTableUniqueName(tableName)
			Dim schemaReader As ISchemaReader = GetSchemaReader(connection)
			If ownerName Is Nothing OrElse ownerName.Trim = "" Then
				ownerName = Nothing
				If connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.Oracle Then
					' oracle names scheams by user name
					ownerName = connection.DatabaseName
				End If
			End If
			Dim inputOwnerName As String = ownerName

			Dim inputTableName As String = tableName

			Try
				' Only the recorded status is consulted here. A connection whose last attempt
				' failed yields Nothing, and one that was never checked goes ahead.
				If Not QuickVerifyConnection(connection) Then
					Return Nothing
				End If

				schemaReader.Open()
				' The definition starts with the requested owner and name and InUse set to False.
				' Later steps may replace the owner and adjust permissions.
				Dim tableDef As New XmlTableDefinition(connection)
				tableDef.Owner = ownerName
				tableDef.TableName = tableName
				tableDef.ConnectionName = connection.ConnectionName
				tableDef.InUse = False


				' this should return a list of one table.
				Dim schemaTables As DataTable = schemaReader.GetTables(ownerName, tableName)
				If schemaTables Is Nothing OrElse schemaTables.Rows.Count = 0 Then
					Return Nothing
				End If
				Dim i As Integer = 0
				Dim theIndex As Integer = 0

				' When several rows come back, the row chosen is the first exact, case-sensitive
				' name match whose type is TABLE. If there is none, it is the last exact match. If
				' nothing matches, the first row is used. Example: rows VIEW "Orders" and TABLE
				' "Orders" give index 1. Rows TABLE "orders" and VIEW "Orders" for "Orders" also
				' give index 1, the view.
				If schemaTables.Rows.Count > 1 Then
					For Each row As DataRow In schemaTables.Rows
						Dim aTableName As String = row("TABLE_NAME").ToString()
						If (Not IsNothing(aTableName)) Then
							If tableName = aTableName Then
								theIndex = i
								Dim theType As String = CType(row("TABLE_TYPE"), String)
								If theType = "TABLE" Then
									Exit For
								End If
							End If
						End If
						i = i + 1
					Next
				End If

				' With a single row, theIndex is still 0, so that row is used.
				Dim schemaTable As DataRow = schemaTables.Rows(theIndex)
				i = theIndex
				Dim readTableName As String = schemaTable("TABLE_NAME").ToString()

				If (Not IsNothing(readTableName)) Then
					If tableName = readTableName Then
						tableDef.TableName = readTableName
					End If
				End If

				' The TABLE_TYPE text decides the table type and the initial permissions in the
				' Select Case below.
				Dim tableType As String = schemaTable("TABLE_TYPE")
				' RowNum paging is set only when the reader reports SQL Server 2005 or later.
				' Otherwise PagingMethod keeps whatever XmlTableDefinition gave it.
				If (schemaReader.IsSql2005OrGreater()) Then
					tableDef.PagingMethod = "RowNum"
				End If

				' get the actual table owner from the schema information
				If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.NonDboSQLserverDB) Then
					' When the licence feature is on, a SQL Server table takes its real owner from
					' column 1 of the chosen row. ownerName is updated too, so the column, key and
					' index queries below use that owner. If reading that column fails, the owner
					' found earlier is kept.
					If connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER Or _
							connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER Then
						Try
							tableDef.Owner = schemaTables.Rows(theIndex)(1)
							ownerName = tableDef.Owner
						Catch ex As Exception
							'Do nothing  
						End Try
					End If
				End If


				' A TABLE can be used, edited and deleted from unless the database is read-only,
				' and it can always be viewed. A VIEW starts with everything disabled, but a view
				' with a primary key is re-enabled further down.
				Select Case tableType
					Case "TABLE"
						tableDef.Type = Definition.TABLETYPES.GENERIC
						If Not isReadOnlyDataBase Then
							tableDef.CanUse(XmlDefinition.DataSources.Database) = True
							tableDef.CanEditRecords(XmlDefinition.DataSources.Database) = True
							tableDef.CanDeleteRecords(XmlDefinition.DataSources.Database) = True
						Else
							tableDef.CanUse(XmlDefinition.DataSources.Database) = False
							tableDef.CanEditRecords(XmlDefinition.DataSources.Database) = False
							tableDef.CanDeleteRecords(XmlDefinition.DataSources.Database) = False
						End If
						tableDef.CanViewRecords(XmlDefinition.DataSources.Database) = True
					Case "VIEW"
						tableDef.Type = Definition.TABLETYPES.VIEW
						tableDef.CanUse(XmlDefinition.DataSources.Database) = False
						tableDef.CanEditRecords(XmlDefinition.DataSources.Database) = False
						tableDef.CanDeleteRecords(XmlDefinition.DataSources.Database) = False
						tableDef.CanViewRecords(XmlDefinition.DataSources.Database) = False
					Case Else  ' Only if malformed value is returned
						' An unrecognised type returns Nothing only when the chosen row is the
						' last row. In every other case the build continues with Type and the
						' permissions left as the constructor set them.
						If theIndex = schemaTables.Rows.Count - 1 Then
							Return Nothing
						End If

				End Select

				' get the columns from the database table.
				Dim schemaColumns As DataRow() = schemaReader.GetColumns(ownerName, tableName)

				' Define all the variables that will hold the parsed values.
				Dim columnIndex As Integer = 0
				' These variables are ByRef outputs of ParseColumn. They are declared outside the
				' loop and reset at the bottom of each pass, so one column's values do not carry
				' into the next.
				Dim displayLength As Integer = 0
				Dim displayName As String = Nothing
				Dim iscBType As String = Nothing
				Dim originalDataType As String = Nothing
				Dim precision As Integer = 0
				Dim Scale As Integer = Nothing
				Dim length As String = Nothing
				Dim defaultValue As String = Nothing
				Dim notNull As Boolean = Nothing
				Dim computedInDataBase As Boolean = Nothing
				Dim defaultFormat As String = Nothing
				Dim dbDefaultFormat As String = Nothing
				Dim identity As Boolean = Nothing
				Dim caseSensitive As Boolean = True
				Dim collation As String = Nothing

				For Each schemaColumn As DataRow In schemaColumns
					Dim columnDef As ColumnDefinition
					' readOnlyColumn is declared inside the loop, so it starts fresh for every
					' column and needs no reset.
					Dim readOnlyColumn As Boolean = Nothing

					schemaReader.ParseColumn(ownerName, tableName, schemaColumn, displayName, displayLength, iscBType, originalDataType, precision, Scale, length, defaultValue, notNull, computedInDataBase, readOnlyColumn, identity, defaultFormat, dbDefaultFormat, caseSensitive, collation)

					' Columns that ParseColumn reports as "unsupported" are left out and do not
					' use up a column index. The column indexes of the columns that are kept
					' therefore run 0, 1, 2 without gaps.
					If originalDataType <> "unsupported" Then
						columnDef = New ColumnDefinition(columnIndex, Nothing)
						columnDef.DisplayName = displayName
						columnDef.DefaultUiName = "%LANRODEX_DEFAULT%"
						columnDef.VisibleWidth = "%LANRODEX_DEFAULT%"
						columnDef.ExcludeFromPage = "Default"

						' Underscores in the parsed type become spaces; for example, a parsed
						' "Credit_Card_Number" would be stored as "Credit Card Number".
						columnDef.Type = iscBType.Replace("_", " ")
						columnDef.DatabaseType = originalDataType
						If Not IsNothing(length) Then
							columnDef.LengthSet = length
						End If
						If Not IsNothing(defaultValue) Then
							columnDef.DBDefaultValue = defaultValue
						End If
						If notNull Then
							columnDef.NotNull = True
						End If
						' A column computed in the database is also marked read-only.
						If computedInDataBase Then
							columnDef.ComputedInDataBase = True
							columnDef.ReadOnlyColumn = True
						End If
						If readOnlyColumn Then
							columnDef.ReadOnlyColumn = True
						End If
						If identity Then
							columnDef.Identity = True
						End If
						' A GUID column with a generated default counts as computed in the
						' database. Only NEWSEQUENTIALID() also makes it read-only, so a NEWID()
						' or GENGUID() column can still be given a value.
						If StringUtils.InvariantUCase(columnDef.DatabaseType) = "UNIQUEIDENTIFIER" AndAlso _
							Not IsNothing(columnDef.DBDefaultValue) AndAlso _
							( _
								StringUtils.InvariantUCase(columnDef.DBDefaultValue).IndexOf("NEWID()") >= 0 _
								Or StringUtils.InvariantUCase(columnDef.DBDefaultValue).IndexOf("NEWSEQUENTIALID()") >= 0 _
								Or StringUtils.InvariantUCase(columnDef.DBDefaultValue).IndexOf("GENGUID()") >= 0 _
							) Then
							columnDef.ComputedInDataBase = True
							If StringUtils.InvariantUCase(columnDef.DBDefaultValue).IndexOf("NEWSEQUENTIALID()") >= 0 Then
								columnDef.ReadOnlyColumn = True
							End If
						End If
						' A sequence default such as "(NEXT VALUE FOR dbo.Seq)" marks the column
						' as computed but writable, which overrides any read-only flag set above.
						If Not IsNothing(columnDef.DBDefaultValue) Then
							If (StringUtils.InvariantUCase(columnDef.DBDefaultValue).IndexOf("NEXT VALUE FOR") >= 0) Then
								columnDef.ComputedInDataBase = True
								columnDef.ReadOnlyColumn = False
							End If
						End If

						' Database types that IsDbTypeNoTrim reports get the "notrim" column
						' function.
						If BaseClasses.Data.DataTypes.IsDbTypeNoTrim(originalDataType) Then
							columnDef.ColumnFunction = "notrim"
						End If
						' PrimaryKey is cleared here, and GetPrimaryKeys sets it later from the
						' database's own key definition.
						columnDef.PrimaryKey = False ' Let DB drive PK
						columnIndex = columnIndex + 1

						If Not IsNothing(defaultFormat) Then
							columnDef.Format = defaultFormat
						End If
						If Not IsNothing(dbDefaultFormat) Then
							columnDef.DBFormat = dbDefaultFormat
						End If

						tableDef.AddColumn(columnDef)

						' After the column is added it is looked up again by display name, and the
						' settings below go to the instance that the table returns.
						columnDef = tableDef.GetColumnByDisplayName(displayName)
						' The condition checks whether the column's runtime value will be a string.
						If BaseClasses.Data.DataTypes.IsTypeCodeString(BaseClasses.Data.DataTypes.DbTypeToSystemTypeCode(originalDataType, connection.TypeOfServer)) Then

							' Only string-valued columns on SQL Server, SQL Server CE or MySQL get
							' the Database data source. The case sensitivity from ParseColumn
							' applies to string columns only, and non-string columns are always
							' case-insensitive.
							If (connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER Or
							   connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER Or
							   connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER_CE) Or
							   connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MySQL Then
								columnDef.DataSource = XmlDefinition.DataSources.Database
							End If
							columnDef.CaseSensitive = caseSensitive
						Else
							columnDef.CaseSensitive = False
						End If
						If Not IsNothing(collation) Then
							columnDef.Collation = collation
						End If
						If columnDef.DefaultUiName.Length > 0 Then
							columnDef.ApplyLabelText = True
						Else
							columnDef.ApplyLabelText = False
						End If
					End If

					' Scale is not reset here, and columnIndex keeps counting across iterations.
					precision = 0
					length = Nothing
					displayLength = 0
					iscBType = Nothing
					originalDataType = Nothing
					defaultValue = Nothing
					notNull = False
					computedInDataBase = False
					identity = False
					defaultFormat = Nothing
					dbDefaultFormat = Nothing
					caseSensitive = True
					collation = Nothing

				Next

				' Primary keys are read first, which sets the PrimaryKey flags used by the
				' permission check and by IsColumnRequired below. Foreign keys come next; they
				' feed ApplyDFKA and the Country rule in GetSmartValidationType. Extended schema
				' is skipped when the caller asks.
				schemaReader.GetPrimaryKeys(ownerName, tableName, tableDef)
				schemaReader.GetForeignKeys(ownerName, tableName, tableDef)
				schemaReader.GetIndexes(ownerName, tableName, tableDef)
				schemaReader.GetConstraints(ownerName, tableName, tableDef)
				schemaReader.GetAutonumber(ownerName, tableName, tableDef)
				If Not skipExtendedSchemaScanning Then
					schemaReader.GetExtendedSchema(ownerName, tableName, tableDef)
				End If

				' verify that we should be able to use this or not
				If Not tableDef.Type = Definition.TABLETYPES.VIRTUAL AndAlso Not tableDef.Type = Definition.TABLETYPES.VIEW AndAlso Not tableDef.Type = Definition.TABLETYPES.USERVIEW AndAlso Not tableDef.HasPrimayKey() Then
					' A table with no primary key cannot be edited, deleted from or viewed.
					tableDef.CanEditRecords(XmlDefinition.DataSources.Database) = False
					' A base table without a primary key loses edit, delete and view rights but
					' keeps CanUse as set by its table type.
					tableDef.CanDeleteRecords(XmlDefinition.DataSources.Database) = False
					tableDef.CanViewRecords(XmlDefinition.DataSources.Database) = False
				ElseIf tableDef.Type = Definition.TABLETYPES.VIEW AndAlso tableDef.HasPrimayKey() Then
					' A view with a primary key can be used like a table.
					tableDef.CanUse(XmlDefinition.DataSources.Database) = True
					tableDef.CanEditRecords(XmlDefinition.DataSources.Database) = True
					tableDef.CanDeleteRecords(XmlDefinition.DataSources.Database) = True
					tableDef.CanViewRecords(XmlDefinition.DataSources.Database) = True
				End If

				' If every column is read-only, editing is turned off for the whole table after
				' the loop.
				Dim isEditable As Boolean = False
				For Each colDef As ColumnDefinition In tableDef.GetColumns()
					If Not colDef.ReadOnlyColumn Then
						isEditable = True
					End If

					' Required is computed only now, because IsColumnRequired needs the PrimaryKey
					' flags that GetPrimaryKeys has just set.
					colDef.Required = IsColumnRequired(colDef)

					' ApplyDFKA becomes True when explicit foreign keys exist and False when the
					' list is Nothing. An empty list leaves ApplyDFKA unchanged.
					Dim fKeys As ArrayList = tableDef.GetForeignKeys(colDef, False, ForeignKey.ForeignKeyType.Explicit)
					If Not IsNothing(fKeys) Then
						If fKeys.Count > 0 Then
							colDef.ApplyDFKA = True
						End If
					Else
						colDef.ApplyDFKA = False
					End If

					' Keyword-based type refinement runs last, after Type, length and foreign keys
					' are all in place.
					SchemaLookup.GetSmartValidationType(colDef)
				Next
				If Not isEditable Then
					tableDef.CanEditRecords(XmlDefinition.DataSources.Database) = False
				End If

				tableDef.Connection = connection

				Return tableDef
			Catch exe As Exception
				' The rethrown message keeps the original text from the first "SQL" onward, or all
				' of it if "SQL" does not appear. Example: "Failed to access the database Sales on
				' the server db1. " followed by that text. The original exception is not attached
				' as the inner exception.
				Dim message As String = "Failed to access the database " & _
				connection.DatabaseName & _
				" on the server " & _
				connection.DatabaseServer & _
				". "
				Dim idx As Integer = exe.Message.IndexOf("SQL")
				If idx >= 0 Then
					message = message + exe.Message.Substring(idx)
				Else
					message = message + exe.Message
				End If
				Throw New Exception(message)
			Finally
				' The reader is closed even after an exception, and the Nothing test guards the
				' case where no reader exists for the server type.
				If Not schemaReader Is Nothing Then
					If schemaReader.IsOpen Then
						schemaReader.Close()
					End If
				End If
			End Try
			Return Nothing
		End Function

		Friend Shared Function GetChildTablesInfo(ByVal tableName As String, ByVal connectionName As String) As ForeignKey()
			Dim connection As BaseClasses.Configuration.DatabaseConnection
			Dim connections As New DatabaseConnectionList
			connection = connections.Item(connectionName)

			Return GetChildTablesInfo(tableName, connection)
		End Function

		'This method returns the list of Foreign keys with specified parent table.
		Friend Shared Function GetChildTablesInfo(ByVal parentTableName As String, ByVal connection As BaseClasses.Configuration.DatabaseConnection) As ForeignKey()
			' Only Oracle queries use an owner, which is the database name. All other types pass
			' Nothing.
			Dim ownerName As String = Nothing
			If connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.Oracle Then
				ownerName = connection.DatabaseName
			End If

			' Validate the parameters.
			If parentTableName Is Nothing OrElse parentTableName.Trim = "" Then
				Throw New ArgumentNullException("parentTableName")
			End If
			If connection Is Nothing Then
				Throw New ArgumentNullException("connection")
			End If

			' Ensure that connection is valid.
			If Not QuickVerifyConnection(connection) Then
				' Only the recorded status is checked here. The GetTables call below then performs
				' a full live verification.
				Throw New Exception("The database connection cannot be verfied.")
			End If

			Dim schemaReader As ISchemaReader = GetSchemaReader(connection)
			Try
				' GetTables must run before this method's own Open, because GetTables works on the
				' same cached reader and closes it in its Finally block. If GetTables returns
				' Nothing, the .Rows access throws, and the Catch below logs the error and returns
				' Nothing.
				Dim childTables As DataRowCollection = GetTables(connection).Rows

				schemaReader.Open()
				Dim childTablesInfo As New ArrayList

				For Each childTableRow As DataRow In childTables
					' Only base tables that are not marked deleted are examined, and each one
					' costs a separate foreign key query against the reader.
					If childTableRow.RowState <> DataRowState.Deleted Then
						Dim childTableName As String = CType(childTableRow("TABLE_NAME"), String)

						If childTableRow("TABLE_TYPE").ToString = "TABLE" Then
							Dim fKeysColl As DataTable = schemaReader.GetForeignKeyList(ownerName, childTableName)

							For Each row As DataRow In fKeysColl.Rows
								'for foreign keys on ParentTable
								If CType(row(schemaReader.ColumnPkTableName), String) = parentTableName Then
									' Result column names come from the reader's own Column*
									' properties, so each reader can name its foreign key result
									' columns in its own way.
									Dim name As String = CType(row(schemaReader.ColumnFkName), String)
									Dim columnName As String = CType(row(schemaReader.ColumnFkColumnName), String)
									Dim pkcolumnName As String = CType(row(schemaReader.ColumnPkColumnName), String)

									' Rows are grouped by foreign key name, so a composite key
									' appears as one ForeignKey with several columns. Example: two
									' rows for FK_A (col1 to id1, col2 to id2) produce one entry
									' with two columns. A key name that is already in the list,
									' even from another child table, is merged into that existing
									' entry.
									Dim foreignKeyExists As Boolean = False
									Dim fKey As ForeignKey = Nothing
									For Each fk As ForeignKey In childTablesInfo
										fKey = fk
										If name = fk.Name Then
											foreignKeyExists = True
											Exit For
										End If
									Next
									If Not foreignKeyExists Then
										fKey = New ForeignKey(name, parentTableName, "", ForeignKey.ForeignKeyType.Explicit) 'new FK object
										fKey.ChildTableName = childTableName
										childTablesInfo.Add(fKey)
									End If

									' Every column is added with the fixed ordinal "0", in the
									' order the reader returned the rows.
									Dim fKeyCol As New ForeignKeyColumn("0", columnName, pkcolumnName, "")
									fKey.AddColumn(fKeyCol)
								End If
							Next
						End If
					End If
				Next
				' If no child table refers to the parent, the result is an empty array rather than
				' Nothing.
				Return CType(childTablesInfo.ToArray(GetType(ForeignKey)), ForeignKey())

			Catch exe As Exception
				Dim message As String = "Failed to access the database " & _
				connection.DatabaseName & _
				" on the server " & _
				connection.DatabaseServer & _
				". "
				Dim idx As Integer = exe.Message.IndexOf("SQL")
				If idx >= 0 Then
					message = message + exe.Message.Substring(idx)
				Else
					message = message + exe.Message
				End If
				' Unlike GetTableSchema, failures here are logged as warnings and the method
				' returns Nothing instead of throwing.
				CommonUtils.LogEvent(message, _
										 "", _
										 "SchemaLookup.GetChildTablesInfo", _
										 exe, _
										 EventLogEntryType.Warning)
			Finally
				If schemaReader.IsOpen Then
					schemaReader.Close()
				End If
			End Try
			Return Nothing
		End Function

		''' <summary>
		''' Compute if the given column should be added as "required".
		''' </summary>
		''' <param name="columnDef"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Friend Shared Function IsColumnRequired(ByVal columnDef As ColumnDefinition) As Boolean

			' A primary key GUID column with a generated default is never required.
			Dim UniqueIdentifierWithDefaultNEWGUID = (columnDef.PrimaryKey AndAlso _
															  StringUtils.InvariantUCase(columnDef.DatabaseType) = "UNIQUEIDENTIFIER" AndAlso _
															  Not IsNothing(columnDef.DBDefaultValue) AndAlso _
															  (StringUtils.InvariantUCase(columnDef.DBDefaultValue).IndexOf("NEWID()") >= 0 _
															  Or StringUtils.InvariantUCase(columnDef.DBDefaultValue).IndexOf("NEWSEQUENTIALID()") >= 0 _
															  Or StringUtils.InvariantUCase(columnDef.DBDefaultValue).IndexOf("GENGUID()") >= 0))

			' A key marked VirtualPrimayKey is not treated as a primary key here, so a default
			' value makes it optional.
			Dim IsPrimaryKey = columnDef.PrimaryKey AndAlso Not columnDef.VirtualPrimayKey

			' Not Required if it is a primary key UNIQUEIDENTIFIER with default NEWID() or NEWSEQUENTIALID() or GENGUID()
			If Not UniqueIdentifierWithDefaultNEWGUID Then
				' Any one of these makes the column optional: a non-empty default on a column that
				' is not a key, a nullable column, an identity column, or a computed column.
				' Example: a NOT NULL integer primary key with default "0" is still required,
				' because a key's default is ignored. A NOT NULL text column with default 'x' that
				' is not a key is not required.
				If (IsNothing(columnDef.DefaultValue) = False AndAlso columnDef.DefaultValue <> "" AndAlso Not IsPrimaryKey) OrElse _
				 (IsNothing(columnDef.DBDefaultValue) = False AndAlso columnDef.DBDefaultValue <> "" AndAlso Not IsPrimaryKey) OrElse _
				 Not columnDef.NotNull OrElse _
				 columnDef.Identity OrElse _
				 columnDef.ComputedInDataBase Then
					Return False
				End If
			Else
				Return False
			End If

			Return True
		End Function

		'''<summary>
		''' Returns the current designer culture or null if it does not exist in the list of all cultures
		'''</summary>
		'''<returns>CultureInfo</returns>
		'''<remarks></remarks>
		Friend Shared Function GetCurrentCulture() As System.Globalization.CultureInfo

			' The DesignerCulture session value is compared with the Name of each specific
			' culture, case-sensitively. A neutral name such as "en", or a missing session value,
			' finds no match and returns Nothing.
			Dim arrCultureList As System.Globalization.CultureInfo() = System.Globalization.CultureInfo.GetCultures(System.Globalization.CultureTypes.SpecificCultures)
			Dim designerCulture As String = CType(SessionState.Item("DesignerCulture"), String)
			Dim selectedCulture As System.Globalization.CultureInfo

			For Each culture As System.Globalization.CultureInfo In arrCultureList
				Try
					If culture.Name = designerCulture Then
						selectedCulture = culture
						Return selectedCulture
					End If
				Catch ex As Exception
					'Do nothing
				End Try

			Next
			Return Nothing
		End Function

		''' <summary>
		''' Refines a column's Type, Format and DBFormat from keywords in its upper-cased display
		''' name, usually only when the declared length is large enough. All three values are
		''' written together at the end. Any exception, such as a LengthSet that cannot be parsed,
		''' is swallowed by the empty Catch and leaves the column unchanged.
		''' </summary>
		Friend Shared Sub GetSmartValidationType(ByRef columnDef As ColumnDefinition)
			Try
				Dim isEnglishLocale As Boolean
				' English locale means that both the thread culture and the DesignerCulture
				' session value are en-US. Only the STATE, ST, USSTATE and ZIP rules depend on it.
				If System.Globalization.CultureInfo.CurrentCulture.Name.ToUpper(System.Globalization.CultureInfo.InvariantCulture) = "en-US".ToUpper(System.Globalization.CultureInfo.InvariantCulture) AndAlso SessionState.Item("DesignerCulture") IsNot Nothing AndAlso CType(SessionState.Item("DesignerCulture"), String).ToUpper(System.Globalization.CultureInfo.InvariantCulture) = "en-US".ToUpper(System.Globalization.CultureInfo.InvariantCulture) Then
					isEnglishLocale = True
				Else
					isEnglishLocale = False
				End If

				Dim columnLengthString As String = columnDef.LengthSet
				' A missing or empty length is treated as 0, which fails every minimum-length test
				' below.
				If IsNothing(columnLengthString) OrElse columnLengthString.Length = 0 Then
					columnLengthString = "0"
				End If
				' Decimal.Parse uses the current culture, so the length text is read with that
				' culture's number format.
				Dim columnLength As Decimal = Decimal.Parse(columnLengthString)

				Dim displayName As String = columnDef.DisplayName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
				Dim tableName As String = columnDef.TableDef.TableName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)

				' Separators are stripped for the US-state test; for example, "US_STATE" and
				' "US-State" both become "USSTATE".
				Dim columnName As String = displayName.Replace("_", "").Replace(".", "").Replace(" ", "").Replace("-", "")

				Dim newType As String
				newType = columnDef.Type
				Dim newFormat As String
				newFormat = columnDef.Format
				Dim newDBFormat As String
				newDBFormat = columnDef.DBFormat

				Select Case columnDef.Type
					' Date columns that are not time types become Credit Card Date when the name
					' suggests a card expiry, and that type clears both formats. Names containing
					' "TIME" instead get the "g" format.
					Case "Date"
						If (Not BaseClasses.Data.DataTypes.IsDbTypeTime(columnDef.DatabaseType)) Then

							If displayName.IndexOf("CREDIT".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 AndAlso _
							  displayName.IndexOf("CARD".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 Then
								newType = "Credit Card Date"
							ElseIf displayName.StartsWith("CC".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) AndAlso _
									  displayName.IndexOf("EXP".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 Then
								newType = "Credit Card Date"
							ElseIf displayName.StartsWith("CC".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) AndAlso _
									  displayName.IndexOf("DATE".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 Then
								newType = "Credit Card Date"
							ElseIf (displayName.IndexOf("TIME") >= 0) Then
								newFormat = "g"
								newDBFormat = "g"
							End If

							If newType = "Credit Card Date" Then
								newFormat = ""
								newDBFormat = ""
							End If
						End If
					' The tests run in order: percentage first, then latitude, then longitude, so
					' a name such as "PERCENT_LAT" becomes Percentage. "LAT", "LONG" and "LNG"
					' match only when they are the whole name.
					Case "Number"
						If displayName.IndexOf("PERCENT".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 OrElse _
							displayName.IndexOf("%") >= 0 Then
							newType = "Percentage"
						ElseIf displayName.IndexOf("LATITUDE".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 OrElse displayName.Equals("LAT") Then
							newType = "Latitude"
						ElseIf displayName.IndexOf("LONGITUDE".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 OrElse displayName.Equals("LONG") OrElse displayName.Equals("LNG") Then
							newType = "Longitude"
						End If
					' Columns that are already Latitude or Longitude keep their type.
					Case "Latitude", "Longitude"
					' String rules are tried in order and the first name match wins, even if its
					' length test then fails. Example: "ZIP_CODE" with length 10 under en-US
					' becomes USA Zip Code, while "POSTAL_ZIP" skips the zip rule. Because of how
					' the Or is grouped, the USASTATE test applies in any locale.
					Case "String"
						If isEnglishLocale AndAlso displayName = "STATE".ToUpper(System.Globalization.CultureInfo.InvariantCulture) Then
							If columnLength >= 2 Then
								newType = "USA State"
							End If
						ElseIf (isEnglishLocale AndAlso columnName = "USSTATE".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) Or columnName = "USASTATE".ToUpper(System.Globalization.CultureInfo.InvariantCulture) Then
							If columnLength >= 2 Then
								newType = "USA State"
							End If
						ElseIf isEnglishLocale AndAlso displayName = "ST".ToUpper(System.Globalization.CultureInfo.InvariantCulture) Then
							If columnLength >= 2 Then
								newType = "USA State"
							End If
						ElseIf isEnglishLocale AndAlso displayName.IndexOf("ZIP".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 AndAlso displayName.IndexOf("POSTAL".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) < 0 Then
							If columnLength >= 5 Then
								newType = "USA Zip Code"
							End If
						ElseIf displayName.IndexOf("URL".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 OrElse displayName.IndexOf("WEBPAGE".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 OrElse displayName.IndexOf("HOMEPAGE".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 Then
							If columnLength >= 5 Then
								newType = "Web Url"
							End If
						ElseIf displayName.IndexOf("PASSWORD".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 Then
							' Password and PIN columns change type whatever their length.
							newType = "Password"
						ElseIf displayName = "PIN".ToUpper(System.Globalization.CultureInfo.InvariantCulture) Then
							newType = "Password"
						ElseIf displayName.IndexOf("COUNTRY".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 AndAlso tableName.IndexOf("COUNTR".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) < 0 AndAlso columnDef.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit).Count = 0 Then
							If columnLength >= 25 Then
								newType = "Country"
							End If
						ElseIf displayName.IndexOf("CREDIT".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 AndAlso _
						displayName.IndexOf("CARD".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 AndAlso _
						displayName.IndexOf("NUMBER".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 Then
							If columnLength >= 15 Then
								newType = "Credit Card Number"
								newFormat = ""
							End If
						ElseIf displayName.IndexOf("CREDIT".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 AndAlso _
								  displayName.IndexOf("CARD".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 AndAlso _
								  displayName.IndexOf("#".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 Then
							If columnLength >= 15 Then
								newType = "Credit Card Number"
								newFormat = ""
							End If
						ElseIf displayName.StartsWith("CC".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) AndAlso _
								  displayName.IndexOf("NUMBER".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 Then
							If columnLength >= 15 Then
								newType = "Credit Card Number"
								newFormat = ""
							End If
						ElseIf displayName.StartsWith("CC".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) AndAlso _
								  displayName.IndexOf("#".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 Then
							If columnLength >= 15 Then
								newType = "Credit Card Number"
								newFormat = ""
							End If
						ElseIf displayName.IndexOf("EMAIL".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 Then
							If columnLength >= 5 Then
								newType = "Email"
							End If
						ElseIf displayName.IndexOf("E-MAIL".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 Then
							If columnLength >= 5 Then
								newType = "Email"
							End If
						End If
					' Binary columns whose names contain IMAGE, PHOTO or PICTURE become Image.
					Case "Binary"
						If displayName.IndexOf("IMAGE".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 OrElse displayName.IndexOf("PHOTO".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) >= 0 OrElse displayName.IndexOf("PICTURE") >= 0 Then
							newType = "Image"
						End If
				End Select

				' Type, Format and DBFormat are written only here, so the original values stay in
				' place until every rule has been checked.
				columnDef.Type = newType


				columnDef.Format = newFormat

				columnDef.DBFormat = newDBFormat
			Catch exe As Exception
			End Try
		End Sub

		''' <summary>
		''' Indicate whether the database is read-only.
		''' </summary>
		''' <param name="connectionName"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Friend Shared Function IsReadOnlyDatabase(ByVal connectionName As String) As Boolean
			Dim connection As BaseClasses.Configuration.DatabaseConnection
			Dim connections As New DatabaseConnectionList
			connection = connections.Item(connectionName)

			Return IsReadOnlyDatabase(connection)
		End Function

		''' <summary>
		'''  Determine whether the database is read-only, as reported by its schema reader.
		''' </summary>
		''' <param name="connection"></param>
		''' <returns>True if database is read-only, and false otherwise.</returns>
		''' <remarks>Read-only database is currently defined as a database that can not be modified,
		''' i.e., new tables cannot be inserted.</remarks>
		Friend Shared Function IsReadOnlyDatabase(ByVal connection As BaseClasses.Configuration.DatabaseConnection) As Boolean
			' A Nothing connection or a blank DatabaseName throws before any connection attempt is
			' made.
			If connection Is Nothing OrElse connection.DatabaseName Is Nothing OrElse connection.DatabaseName.Trim = "" Then
				Throw New ArgumentNullException("connection.DatabaseName")
			End If

			' A failed verification, a Nothing reader and any exception all return False, meaning
			' the database is reported as writable.
			Try
				' Ensure that connection is valid.
				If VerifyConnection(connection) Then

					Dim schemaReader As ISchemaReader = GetSchemaReader(connection)
					If Not schemaReader Is Nothing Then
						Try
							Dim ret As Boolean = False
							schemaReader.Open()
							ret = schemaReader.IsReadOnlyDatabase()
							Return ret
						Catch ex As Exception
							Return False
						Finally
							If schemaReader.IsOpen Then
								schemaReader.Close()
							End If
						End Try
					End If
					Return False
				End If
			Catch ex As Exception ' On failure, report the database as not read-only
				Return False
			End Try

			Return False
		End Function

		''' <summary>
		''' No connection verification is done here. A Nothing reader or any exception returns
		''' False.
		''' </summary>
		Friend Shared Function CanCreateStoredProcedures(ByVal connection As BaseClasses.Configuration.DatabaseConnection) As Boolean
			If connection Is Nothing OrElse connection.DatabaseName Is Nothing OrElse connection.DatabaseName.Trim = "" Then
				Throw New ArgumentNullException("dbConnection.DatabaseName")
			End If

			Dim schemaReader As ISchemaReader = GetSchemaReader(connection)
			If Not schemaReader Is Nothing Then
				Try
					Dim ret As Boolean = False
					schemaReader.Open()
					ret = schemaReader.CanCreateStoredProcedures()
					Return ret
				Catch ex As Exception
					Return False
				Finally
					If schemaReader.IsOpen Then
						schemaReader.Close()
					End If
				End Try
			End If
			Return False

		End Function

		' returns true if the view can be updated.
		Friend Shared Function IsUpdatableView(ByVal tabledef As XmlTableDefinition) As Boolean
			If tabledef Is Nothing Then
				Throw New ArgumentNullException("tabledef")
			End If

			' The reader is looked up through the connection stored on the table definition, so
			' that connection must be set. GetTableSchema sets it just before returning the
			' definition.
			Dim schemaReader As ISchemaReader = GetSchemaReader(tabledef.Connection)
			If Not schemaReader Is Nothing Then
				Try
					Dim ret As Boolean = False
					schemaReader.Open()
					ret = schemaReader.IsUpdatableView(tabledef)
					Return ret
				Catch ex As Exception
					Return False
				Finally
					If schemaReader.IsOpen Then
						schemaReader.Close()
					End If
				End Try
			End If
			Return False

		End Function

	End Class

End Namespace
