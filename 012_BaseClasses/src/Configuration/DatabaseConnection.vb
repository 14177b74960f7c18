' Holds a database connection as a case-insensitive table of connection-string elements, infers
' the server and client type from those elements, and rebuilds connection strings from them. Parse
' splits a string into lowercased keys in Elements, and the properties read and write those keys
' through GetProperty and SetProperty. TypeOfServer and DatabaseServer work out their values on
' first read and cache them in private fields; setting Provider, Driver or DatabaseServer resets
' or re-derives those caches. ToConnectionString writes the known elements in a fixed order,
' adjusted for the target connection type, and then appends every key it has not used. The static
' helpers translate between ServerType values, display names, OLE DB provider names and ODBC
' driver names.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Web
Imports System.IO
Imports BaseClasses.Utils

Namespace Configuration

    Public Class DatabaseConnection
        Implements IComparable

        ' Provider Types

        Public Shared Function ServerTypeToString(ByVal t As ServerType) As String
            ' ANSI_STD and every member after MS_SQL_SERVER_CE have no display name, so passing
            ' them throws ArgumentOutOfRangeException.
            Select Case t
                Case ServerType.MS_SQL_SERVER
                    Return "Microsoft SQL Server"
                Case ServerType.MS_SQL_SERVER_CE
                    Return "Microsoft SQL Server Compact Edition"
                Case ServerType.MS_SQL_AZURE
                    Return "Microsoft SQL Azure"
                Case ServerType.MS_ACCESS
                    Return "Microsoft Access"
                Case ServerType.ORACLE
                    Return "Oracle"
                Case ServerType.MYSQL
                    Return "MySQL"
                Case Else
                    Throw New ArgumentOutOfRangeException("t", t, Nothing)
            End Select
        End Function

        ''' <summary>
        ''' Given a connection provider or ODBC provider name, return the appropriate ServerType.
        ''' </summary>
        Public Shared Function TypeStringToServerType(ByVal typeString As String) As ServerType
            ' The input is matched by uppercase substring, and the first matching branch wins, so
            ' the order of the tests matters. MySQL is tested first, so "MySql.Data.MySqlClient"
            ' gives MYSQL. Access provider names such as "Microsoft.Jet.OLEDB.4.0" and
            ' "System.Data.OleDb" are tested before the generic OLEDB/ODBC branch, so they give
            ' MS_ACCESS rather than ANSI_STD. The input must not be Nothing. When nothing matches,
            ' the enum's zero value is returned, and callers treat that as "not yet known".
            If typeString.ToUpper(CultureInfo.InvariantCulture).IndexOf("MYSQL", StringComparison.InvariantCulture) >= 0 Then
                Return ServerType.MYSQL
            ElseIf typeString.ToUpper(CultureInfo.InvariantCulture).IndexOf("SQL SERVER", StringComparison.InvariantCulture) >= 0 _
                    Or typeString.ToUpper(CultureInfo.InvariantCulture).IndexOf("SQLOLEDB", StringComparison.InvariantCulture) >= 0 _
                    Or typeString.ToUpper(CultureInfo.InvariantCulture).IndexOf("SQLCLIENT", StringComparison.InvariantCulture) >= 0 Then
                Return ServerType.MS_SQL_SERVER
            ElseIf typeString.ToUpper(CultureInfo.InvariantCulture).IndexOf("SQLSERVER.CE", StringComparison.InvariantCulture) >= 0 Then
                Return ServerType.MS_SQL_SERVER_CE
            ElseIf typeString.ToUpper(CultureInfo.InvariantCulture).IndexOf("MICROSOFT ACCESS", StringComparison.InvariantCulture) >= 0 _
                    Or typeString.ToUpper(CultureInfo.InvariantCulture).IndexOf("JET", StringComparison.InvariantCulture) >= 0 _
                    Or typeString.ToUpper(CultureInfo.InvariantCulture).IndexOf("ACE.OLEDB", StringComparison.InvariantCulture) >= 0 _
                    Or typeString.ToUpper(CultureInfo.InvariantCulture).IndexOf("SYSTEM.DATA.OLEDB", StringComparison.InvariantCulture) >= 0 Then
                Return ServerType.MS_ACCESS
            ElseIf typeString.ToUpper(CultureInfo.InvariantCulture).IndexOf("ORACLE", StringComparison.InvariantCulture) >= 0 _
                    Or typeString.ToUpper(CultureInfo.InvariantCulture).IndexOf("MSDAORA", StringComparison.InvariantCulture) >= 0 Then
                Return ServerType.ORACLE
            ElseIf typeString.ToUpper(CultureInfo.InvariantCulture).IndexOf("OLEDB", StringComparison.InvariantCulture) >= 0 _
                    Or typeString.ToUpper(CultureInfo.InvariantCulture).IndexOf("OLE DB", StringComparison.InvariantCulture) >= 0 _
                    Or typeString.ToUpper(CultureInfo.InvariantCulture).IndexOf("ODBC", StringComparison.InvariantCulture) >= 0 Then
                Return ServerType.ANSI_STD
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Returns the OLE DB provider written into the Provider= element. SQL Server and Azure
        ''' both use SQLOLEDB. For Access the choice depends on the file extension:
        ''' "C:\Data\Shop.mdb" gives the Jet 4.0 provider, and any other path gives ACE 12.0. The
        ''' EndsWith test is case-sensitive. MySQL, ANSI_STD and the later members throw, so
        ''' ToConnectionString(OLEDB) fails for those server types.
        ''' </summary>
        Public Shared Function ServerTypeToProvider(ByVal t As ServerType, ByVal databaseServer As String) As String
            Select Case t
                Case ServerType.MS_SQL_SERVER
                    Return "SQLOLEDB"
                Case ServerType.MS_SQL_SERVER_CE
                    Return MS_SQL_SERVER_CE_OLEDB_3_5
                Case ServerType.MS_SQL_AZURE
                    Return "SQLOLEDB"

                        ' We might want to check the version of their Office products to determine what
                        ' version of the OLE/DB provider to use.
                Case ServerType.MS_ACCESS
                    If databaseServer.EndsWith(".mdb", StringComparison.InvariantCulture) Then
                        Return MS_ACCESS_PROVIDER_OLEDB_4_0
                    Else
                        Return MS_ACCESS_PROVIDER_OLEDB_12_0
                    End If
                Case ServerType.ORACLE
                    Return "OraOLEDB.Oracle"

                        ' MySQL doesn't have an OLE/DB Provider
                Case ServerType.MYSQL
                    Throw New Exception("Invalid server type")

                Case Else
                    Throw New Exception("Invalid server type")
            End Select
        End Function

        ''' <summary>
        ''' Returns the ODBC driver name for the Driver= element, used when ToConnectionString(ODBC)
        ''' finds no Driver element. Oracle, ANSI_STD and the later members throw
        ''' ArgumentOutOfRangeException.
        ''' </summary>
        Public Shared Function ServerTypeToDriver(ByVal t As ServerType) As String
            ' ODBC Specific

            Select Case t
                Case ServerType.MS_SQL_SERVER
                    Return "SQL Server"
                Case ServerType.MS_SQL_SERVER_CE
                    Return "SQL Server CE"
                Case ServerType.MS_SQL_AZURE
                    Return "SQL Azure"

                    ' We might want to check the version of their Office products to determine what
                    ' version of the OLE/DB provider to use.
                Case ServerType.MS_ACCESS
                    Return "Microsoft Access Driver (*.mdb)"

                Case ServerType.MYSQL
                    Return "MySQL ODBC 3.51 Driver"

                Case Else
                    Throw New ArgumentOutOfRangeException("t", t, Nothing)
            End Select
        End Function

        Private Const _elementProvider As String = "Provider"
        Private Const _elementDriver As String = "Driver"
        Private Const _elementDataSource As String = "Data Source"
        Private Const _elementServer As String = "Server"
        Private Const _elementDbq As String = "Dbq"
        Private Const _elementDatabase As String = "Database"
        Private Const _elementInitialCatalog As String = "Initial Catalog"
        Private Const _elementTrustedConnection As String = "Trusted_Connection"
        Private Const _elementIntegratedSecurity As String = "Integrated Security"
        Private Const _elementUserId As String = "User Id"
        Private Const _elementUid As String = "Uid"
        Private Const _elementPassword As String = "Password"
        Private Const _elementPwd As String = "Pwd"
        Private Const _elementJetDatabasePassword As String = "Jet OLEDB:Database Password"
        Private Const _elementJetSystemDatabase As String = "Jet OLEDB:System Database"
        Private Const _elementJetDatabaseLockingMode As String = "Jet OLEDB:Database Locking Mode"
        Private Const _elementJetMode As String = "Mode"
        Private Const _elementPort As String = "Port"

        ' The following are only used for Entity Framework cases
        ' The metadata is in the form of:
        '	res://*
        ' or possibly a list of resources, for example
        '	metadata=~\Data Access Layer\bin\<DB>Model.ssdl|~\Data Access Layer\bin\<DB>Model.csdl|~\Data Access Layer\bin\<DB>Model.msl
        Private Const _elementMetadata As String = "metadata"
        Private Const _elementProviderConnectionString As String = "provider connection string"
        Private Const _elementMultipleActiveResultSets As String = "MultipleActiveResultSets"

        ' The follow element name is used to generate strong-type declarations.
        Private Const _elementSSCEDatabasePassword As String = "SSCE:Database Password"

        ''' <summary>
        ''' Maps each lowercased element name to its string value. All access goes through
        ''' GetProperty and SetProperty, which lowercase the key, so "Data Source" and "data source"
        ''' are the same entry.
        ''' </summary>
        Private _Elements As Hashtable

        Public ReadOnly Property Elements As Hashtable

            Get
                Return _Elements
            End Get
        End Property

        ' Properties associated with the connection as belonging to the collection

        Private _ConnectionName As String
        Private _ConnectionString As String
        Private _ConnectionProvider As String

        Private _ShouldGenerateStoredProceduresMethod As ShouldGenerateStoreProceduresDelegate

        Private _ShouldGenerateStoredProcedures As Boolean

        Public Property ConnectionName As String
            Get
                Return _ConnectionName
            End Get
            Set(ByVal value As String)
                _ConnectionName = value
            End Set
        End Property

        Public Property ConnectionString As String
            Get
                Return _ConnectionString
            End Get
            Set(ByVal value As String)
                _ConnectionString = value
            End Set
        End Property

        Public Property ConnectionProvider As String
            Get
                Return _ConnectionProvider
            End Get
            Set(ByVal value As String)
                _ConnectionProvider = value
            End Set
        End Property

        ' Properties dealing with the abstracted aspects of the connection

        Public Enum ConnectionType
            ''' <summary>
            ''' UNKNOWN is what the parameterless ToConnectionString passes to mean "write the
            ''' elements as stored" rather than convert to one client's format.
            ''' </summary>
            UNKNOWN = -1
            SQLCLIENT = 1
            ORACLECLIENT = 2
            OLEDB = 3
            ODBC = 4
            MYSQLCLIENT = 5
            SQLCECLIENT = 6
        End Enum

        ''' <summary>
        ''' Use this to determine the kind of connection string we want to generate from this object. 
        ''' Used for SQL Client connections, etc.
        ''' Set connectionProvider to System.Data.SqlClient, System.Data.SqlServerCe, System.Data.MySQLClient, or System.Data.OracleClient
        ''' Or, set Provider to one of the above.
        ''' Or, for backwards compatibility, set Provider to one of OLEDB.4.0, ACE.OLEDB.12.0, SQLSERVER.CE, etc.
        ''' </summary>

        Public ReadOnly Property TypeOfConnection As ConnectionType
            Get
                ' First check the ConnectionProvider field
                If Not ConnectionProvider Is Nothing Then
                    ' The precedence is ConnectionProvider first, then the Provider element, then
                    ' the Driver element, then the inferred TypeOfServer. The Select Case uses
                    ' exact string matches, so a ConnectionProvider value not listed here drops
                    ' through to the Provider checks below.
                    Select Case ConnectionProvider
                        Case "System.Data.OleDb"
                            ' We're doing an OLE/DB connection
                            Return ConnectionType.OLEDB

                        Case "System.Data.SqlClient"
                            ' We're doing a SQL Client Connection
                            Return ConnectionType.SQLCLIENT

                        Case "System.Data.SqlServerCe"
                            ' We're doing a SQL Server Compact Edition Connection
                            Return ConnectionType.SQLCECLIENT

                        Case "MySql.Data.MySqlClient"
                            ' We're doing a MySQL Connection
                            Return ConnectionType.MYSQLCLIENT

                        Case "System.Data.OracleClient"
                            Return ConnectionType.ORACLECLIENT

                        ' For an Entity Framework connection the real client is in the Provider
                        ' element. If that value is not one of the inner cases, such as
                        ' "MySql.Data.MySqlClient", the inner Select ends without returning. The
                        ' outer block below then maps it, to MYSQLCLIENT in this example.
                        Case "System.Data.EntityClient"
                            ' We're doing an entity framework connection                        
                            Select Case Me.Provider
                                Case "System.Data.SqlClient"
                                    ' We're doing a SQL Client Connection
                                    Return ConnectionType.SQLCLIENT

                                Case "System.Data.SqlServerCe"
                                    Return ConnectionType.SQLCECLIENT

                                Case "System.Data.MySqlClient"
                                    ' We're doing a MySQL Connection
                                    Return ConnectionType.MYSQLCLIENT

                                Case "System.Data.OracleClient"
                                    Return ConnectionType.ORACLECLIENT
                            End Select

                        Case Else
                            ' Don't do anything -- use the Provider and Driver info below


                    End Select
                End If

                If Not IsNothing(Me.Provider) Then
                    Select Case Me.Provider
                        Case "System.Data.SqlClient"
                            ' We're doing a SQL Client Connection
                            Return ConnectionType.SQLCLIENT

                        Case "System.Data.SqlServerCe"
                            ' We're doing a SQL Server Compact Edition Connection
                            Return ConnectionType.SQLCECLIENT

                        Case "System.Data.MySqlClient", "MySql.Data.MySqlClient"
                            ' We're doing a MySQL Connection
                            Return ConnectionType.MYSQLCLIENT

                        Case "System.Data.OracleClient"
                            Return ConnectionType.ORACLECLIENT

                        ' Any other non-Nothing Provider value, such as
                        ' "Microsoft.ACE.OLEDB.12.0", is treated as an OLE DB provider.
                        Case Else
                            ' We're doing an OLE/DB connection
                            Return ConnectionType.OLEDB
                    End Select
                ElseIf Not IsNothing(Me.Driver) Then
                    ' We're doing an ODBC connection
                    Return ConnectionType.ODBC

                    ' We're doing a default connection type -- do the best guess
                ElseIf (Me.TypeOfServer = DatabaseConnection.ServerType.MS_SQL_SERVER) Or
                        (Me.TypeOfServer = DatabaseConnection.ServerType.MS_SQL_AZURE) Then
                    Return ConnectionType.SQLCLIENT

                ElseIf Me.TypeOfServer = DatabaseConnection.ServerType.MS_SQL_SERVER_CE Then
                    Return ConnectionType.SQLCECLIENT

                ElseIf Me.TypeOfServer = DatabaseConnection.ServerType.ORACLE Then
                    Return ConnectionType.ORACLECLIENT

                ElseIf Me.TypeOfServer = DatabaseConnection.ServerType.MYSQL Then
                    Return ConnectionType.MYSQLCLIENT

                Else
                    ' Reached for ACCESS, ANSI_STD and any type with no matching client, so these
                    ' default to ODBC.
                    Return ConnectionType.ODBC
                End If
            End Get
        End Property

        Public Enum ServerType
            ''' <summary>
            ''' TypeOfServer treats UNKNOWN, the zero value and any other non-positive value as "not
            ''' set" and derives the type again on the next read.
            ''' </summary>
            UNKNOWN = -1
            ' Regardless of the source database version (SQL Server 2000, SQL Server 7.0, etc), SQL 
            ' will be used as the target driver.  Or, they'll be using the ODBC "SQL Server Data" Source
            MS_SQL_SERVER = 1

            ' For Oracle.  Can be either ODBC or OLE/DB
            ORACLE = 2

            ' For Microsoft Access.
            MS_ACCESS = 3

            ' For MySQL
            MYSQL = 4

            ' For a ANSI Standard SQL Server.  Not used at this time.
            ANSI_STD = 5

            MS_SQL_AZURE = 6

            MS_SQL_SERVER_CE = 7
            PostgreSQL = 8
            DB2 = 9
            Sqlite = 10
            Sqlite2 = 11
            Generic_Provider_Connection = 12
            ODBC_Provider_Connection = 13
        End Enum

        ''' <summary>
        ''' Caches the server type. A positive value is returned as it is, and any other value makes
        ''' the getter infer the type from the elements.
        ''' </summary>
        Private _TypeOfServer As ServerType


        ''' <summary>
        ''' Once derived, the value is stored and reused, so later element changes made through
        ''' SetProperty do not change it. Only the Provider, Driver and TypeOfServer setters reset
        ''' it. The order of checks is: an Azure host name in Data Source, a ".sdf" file in Data
        ''' Source, the ConnectionProvider string, the Provider element, the Driver element, then
        ''' key presence alone. For example, "Data Source=dbhost;User Id=x" with no provider or
        ''' driver gives ORACLE, and a bare "Port" key gives MYSQL.
        ''' </summary>
        Public Property TypeOfServer As ServerType
            Get
                If Not IsNothing(_TypeOfServer) AndAlso _TypeOfServer > 0 Then
                    Return _TypeOfServer
                End If

                If Elements.ContainsKey(_elementDataSource.ToLower(CultureInfo.InvariantCulture)) AndAlso
                        GetProperty(_elementDataSource).ToLower(CultureInfo.InvariantCulture).Contains("database.windows.net") Then
                    _TypeOfServer = DatabaseConnection.ServerType.MS_SQL_AZURE

                ElseIf Elements.ContainsKey(_elementDataSource.ToLower(CultureInfo.InvariantCulture)) AndAlso
                        GetProperty(_elementDataSource).ToLower(CultureInfo.InvariantCulture).Contains(".sdf") Then
                    _TypeOfServer = DatabaseConnection.ServerType.MS_SQL_SERVER_CE

                ElseIf ConnectionProvider <> "" Then ' if the connection provider string is set
                    ' If TypeStringToServerType finds no match, the cached value is zero and fails
                    ' the "> 0" test above, so the next read derives the type again.
                    _TypeOfServer = TypeStringToServerType(ConnectionProvider)

                ElseIf Me.Provider <> "" Then ' if the provider element is set
                    _TypeOfServer = TypeStringToServerType(Me.Provider)

                ElseIf Me.Driver <> "" Then ' if the driver element is set
                    _TypeOfServer = TypeStringToServerType(Me.Driver)

                ElseIf Elements.ContainsKey(_elementTrustedConnection.ToLower(CultureInfo.InvariantCulture)) Then
                    _TypeOfServer = DatabaseConnection.ServerType.MS_SQL_SERVER

                ElseIf Elements.ContainsKey(_elementPort.ToLower(CultureInfo.InvariantCulture)) Then
                    _TypeOfServer = DatabaseConnection.ServerType.MYSQL

                ElseIf Elements.ContainsKey(_elementDataSource.ToLower(CultureInfo.InvariantCulture)) Then

                    _TypeOfServer = DatabaseConnection.ServerType.ORACLE

                Else
                    _TypeOfServer = DatabaseConnection.ServerType.ANSI_STD
                End If

                Return _TypeOfServer
            End Get
            Set(ByVal value As ServerType)
                ' The field is assigned before the defaults are written because the LockingMode,
                ' Mode and Port setters only store a value when TypeOfServer already matches
                ' Access or MySQL. The defaults only fill elements that are missing, so values
                ' parsed from a connection string are kept.
                _TypeOfServer = value

                ' Set default values to Microsoft Access database connections.
                ' This won't help if the connection is changed after the connection
                ' has been created.
                If value = DatabaseConnection.ServerType.MS_ACCESS Then
                    If IsNothing(LockingMode) Then
                        LockingMode = "1"
                    End If

                    If IsNothing(Mode) Then
                        Mode = MODE_SHARE_DENY_NONE
                    End If

                ElseIf value = DatabaseConnection.ServerType.MYSQL Then
                    If IsNothing(Port) Then
                        Port = "3306"
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes the "provider" element. Setting a non-Nothing value also re-derives the
        ''' cached server type, so assigning "System.Data.SqlClient" makes TypeOfServer
        ''' MS_SQL_SERVER because the text contains "SQLCLIENT". Setting Nothing removes the element
        ''' but keeps the cached type.
        ''' </summary>
        Public Property Provider As String
            Get
                Return GetProperty(_elementProvider)
            End Get
            Set(ByVal value As String)
                SetProperty(_elementProvider, value)

                If Not IsNothing(value) Then
                    _TypeOfServer = TypeStringToServerType(value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same pattern as Provider, for the ODBC "driver" element. For example, "MySQL ODBC 3.51
        ''' Driver" gives MYSQL.
        ''' </summary>
        Public Property Driver As String
            Get
                Return GetProperty(_elementDriver)
            End Get
            Set(ByVal value As String)
                SetProperty(_elementDriver, value)

                If Not IsNothing(value) Then
                    _TypeOfServer = DatabaseConnection.TypeStringToServerType(value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Caches the resolved server or file path. The DatabaseServer setter clears it, and the
        ''' copy constructor does not copy it.
        ''' </summary>
        Private _DatabaseServer As String
        ''' <summary>
        ''' Keeps the Data Source value as it was written, before a relative file path was made
        ''' absolute, so ToConnectionString(useOriginalPath:=True) can write the portable relative
        ''' form.
        ''' </summary>
        Private _OriginalDatabaseServer As String

        ''' <summary>
        ''' When Data Source exists, its value is resolved once and cached. When only Server exists,
        ''' its value is returned without caching. With neither key the result is Nothing.
        ''' </summary>
        Public Property DatabaseServer As String
            Get
                If Not IsNothing(_DatabaseServer) Then
                    Return _DatabaseServer
                End If

                If Elements.ContainsKey(_elementDataSource.ToLower(CultureInfo.InvariantCulture)) Then
                    Dim dbServer As String = GetProperty(_elementDataSource)

                    If (Me.TypeOfServer = ServerType.MS_ACCESS) Or (Me.TypeOfServer = ServerType.MS_SQL_SERVER_CE) Then
                        ' For file-based databases, only paths that look relative are resolved:
                        ' those starting with "." or containing no ":" and not starting with "<".
                        ' "C:\Data\Shop.mdb" and "<placeholder>" stay as they are, while
                        ' "App_Data\Shop.mdb" is resolved.
                        If dbServer.StartsWith(".", StringComparison.InvariantCulture) _
                        OrElse ((Not dbServer.Contains(":")) _
                        AndAlso Not dbServer.StartsWith("<", StringComparison.InvariantCulture)) Then

                            ' Resolution happens only when ApplicationDirectory is not Nothing,
                            ' even inside a web request where the directory comes from
                            ' HttpContext. Parse always supplies a non-Nothing directory (at least
                            ' "") unless the caller passes Nothing.
                            If Not IsNothing(ApplicationDirectory) Then
                                _OriginalDatabaseServer = dbServer
                                Dim webAppDir As String = Nothing

                                If Not IsNothing(HttpContext.Current) Then
                                    ' Inside a web request the application root is mapped to a
                                    ' physical path, and its trailing backslash is removed before
                                    ' the relative path is joined on.
                                    webAppDir = HttpContext.Current.Server.MapPath(ApplicationSettings.Current.AppRootPath)

                                    If (webAppDir.EndsWith("\", StringComparison.InvariantCulture)) Then
                                        webAppDir = webAppDir.Substring(0, webAppDir.Length - 1)
                                    End If

                                Else
                                    webAppDir = ApplicationDirectory
                                End If

                                If IsNothing(webAppDir) Then
                                    webAppDir = ""
                                End If

                                ' Both arguments are non-Nothing here, because a missing base
                                ' directory was replaced by "" just above.
                                dbServer = FileUtils.GetFullPathFromRelativePath(webAppDir, dbServer)
                            End If
                        End If
                    End If

                    ' Correcting the capitalization of an absolute path only makes it tidier. Any
                    ' failure, such as a file that does not exist, keeps the uncorrected path
                    ' instead of failing the read.
                    Try
                        If dbServer.Contains(":\") Then
                            dbServer = FileUtils.GetProperFilePathCapitalization(dbServer)
                        End If
                    Catch ex As Exception
                        ' Eat this
                    End Try

                    _DatabaseServer = dbServer
                    Return _DatabaseServer

                ElseIf Elements.ContainsKey(_elementServer.ToLower(CultureInfo.InvariantCulture)) Then
                    Return GetProperty(_elementServer)
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As String)
                ' Writes to Server if the connection already uses that key, otherwise to Data
                ' Source, so the original key spelling survives a round trip.
                If Elements.ContainsKey(_elementServer.ToLower(CultureInfo.InvariantCulture)) Then
                    SetProperty(_elementServer, value)
                Else
                    SetProperty(_elementDataSource, value)
                End If

                ' Clears both caches so the next read resolves the new value again.
                _DatabaseServer = Nothing
                _OriginalDatabaseServer = Nothing

                ' The value must not be Nothing. A file extension here also sets Provider, which
                ' re-derives TypeOfServer: "Shop.accdb" sets the ACE 12.0 provider, which contains
                ' "ACE.OLEDB" and so gives MS_ACCESS. Values without one of these extensions leave
                ' Provider and the server type unchanged.
                If value.EndsWith(".mdb", StringComparison.InvariantCulture) Then
                    Provider = MS_ACCESS_PROVIDER_OLEDB_4_0
                ElseIf value.EndsWith(".accdb", StringComparison.InvariantCulture) Then
                    Provider = MS_ACCESS_PROVIDER_OLEDB_12_0
                ElseIf value.EndsWith(".sdf", StringComparison.InvariantCulture) Then
                    Provider = MS_SQL_SERVER_CE_OLEDB_3_5
                End If
            End Set
        End Property

        ''' <summary>
        ''' Only MySQL differs: the port is appended, so server "dbhost" with Port "3306" shows
        ''' "dbhost:3306", and an unset port shows "dbhost:".
        ''' </summary>
        Public ReadOnly Property DatabaseServerDisplayName As String
            Get
                If Me.TypeOfServer = ServerType.MS_ACCESS Or
                    Me.TypeOfServer = ServerType.MS_SQL_SERVER_CE Then

                    Return DatabaseServer

                ElseIf Me.TypeOfServer = ServerType.MS_SQL_SERVER Then
                    Return DatabaseServer

                ElseIf Me.TypeOfServer = ServerType.MS_SQL_AZURE Then
                    Return DatabaseServer

                ElseIf Me.TypeOfServer = ServerType.ORACLE Then
                    Return DatabaseServer

                ElseIf Me.TypeOfServer = ServerType.MYSQL Then
                    Return DatabaseServer & ":" & Port

                Else
                    Return DatabaseServer
                End If

                ' Note that we do not include the UserName and Password as this is a security issue.  We always
                ' present the UserName and Password fields separately.

            End Get
        End Property

        ''' <summary>
        ''' Initial Catalog takes precedence over Database. When neither key exists, file databases
        ''' use the file name of the server path, and Oracle uses the server value itself.
        ''' </summary>
        Public Property DatabaseName As String
            Get
                If Elements.ContainsKey(_elementInitialCatalog.ToLower(CultureInfo.InvariantCulture)) Then
                    Return GetProperty(_elementInitialCatalog)

                ElseIf Elements.ContainsKey(_elementDatabase.ToLower(CultureInfo.InvariantCulture)) Then
                    Return GetProperty(_elementDatabase)

                ElseIf (Me.TypeOfServer = DatabaseConnection.ServerType.MS_ACCESS) Or
                        (Me.TypeOfServer = DatabaseConnection.ServerType.MS_SQL_SERVER_CE) Then
                    ' For "C:\Data\Shop.mdb" this returns "Shop.mdb".
                    Return Path.GetFileName(DatabaseServerDisplayName)

                ElseIf Me.TypeOfServer = DatabaseConnection.ServerType.ORACLE Then
                    Return DatabaseServerDisplayName

                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As String)
                ' Writes to Initial Catalog only if that key is already present, so a new value
                ' goes under Database.
                If Elements.ContainsKey(_elementInitialCatalog.ToLower(CultureInfo.InvariantCulture)) Then
                    SetProperty(_elementInitialCatalog, value)
                Else
                    SetProperty(_elementDatabase, value)
                End If
            End Set
        End Property

        ' Security checks

        Public Const MODE_UNKNOWN As String = "0"
        ''' <summary>
        ''' The Jet Mode values are stored as strings so the Mode property can write them directly
        ''' into the "Mode=" element.
        ''' </summary>
        Public Const MODE_READ_ONLY As String = "1"
        Public Const MODE_WRITE_ONLY As String = "2"
        Public Const MODE_READ_WRITE As String = "3"
        Public Const MODE_SHARE_DENY_READ As String = "4"
        Public Const MODE_SHARE_DENY_WRITE As String = "8"
        Public Const MODE_SHARE_EXCLUSIVE As String = "12"
        Public Const MODE_SHARE_DENY_NONE As String = "16"

        ''' <summary>
        ''' Integrated Security is checked before Trusted_Connection. Either key counts as true only
        ''' for "yes", "true" or "sspi" in any letter case, so "Integrated Security=SSPI" is true
        ''' and "=1" is false.
        ''' </summary>
        Public Property IntegratedSecurity As Boolean
            Get
                If Elements.ContainsKey(_elementIntegratedSecurity.ToLower(CultureInfo.InvariantCulture)) Then
                    If GetProperty(_elementIntegratedSecurity).ToLower(CultureInfo.InvariantCulture) = "yes" _
                            Or GetProperty(_elementIntegratedSecurity).ToLower(CultureInfo.InvariantCulture) = "true" _
                            Or GetProperty(_elementIntegratedSecurity).ToLower(CultureInfo.InvariantCulture) = "sspi" Then
                        Return True
                    Else
                        Return False
                    End If
                ElseIf Elements.ContainsKey(_elementTrustedConnection.ToLower(CultureInfo.InvariantCulture)) Then
                    If GetProperty(_elementTrustedConnection).ToLower(CultureInfo.InvariantCulture) = "yes" _
                            Or GetProperty(_elementTrustedConnection).ToLower(CultureInfo.InvariantCulture) = "true" _
                            Or GetProperty(_elementTrustedConnection).ToLower(CultureInfo.InvariantCulture) = "sspi" Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End Get

            Set(ByVal value As Boolean)
                ' An existing Trusted_Connection key is reused, SQL Server and Azure get a new
                ' Trusted_Connection key, and every other server type gets Integrated Security.
                ' The value is always written as "yes" or "no".
                If Elements.ContainsKey(_elementTrustedConnection.ToLower(CultureInfo.InvariantCulture)) Then
                    SetProperty(_elementTrustedConnection, IIf(value, "yes", "no"))

                ElseIf (Me.TypeOfServer = DatabaseConnection.ServerType.MS_SQL_SERVER) Or
                        (Me.TypeOfServer = DatabaseConnection.ServerType.MS_SQL_AZURE) Then

                    SetProperty(_elementTrustedConnection, IIf(value, "yes", "no"))

                Else
                    SetProperty(_elementIntegratedSecurity, IIf(value, "yes", "no"))
                End If
            End Set
        End Property

        Public Property UserName As String
            Get
                ' User Id wins over Uid when reading, as Password does over Pwd.
                If Not Elements.ContainsKey(_elementUserId.ToLower(CultureInfo.InvariantCulture)) AndAlso Elements.ContainsKey(_elementUid.ToLower(CultureInfo.InvariantCulture)) Then
                    Return GetProperty(_elementUid)
                End If
                Return GetProperty(_elementUserId)
            End Get
            Set(ByVal value As String)
                ' Always writes User Id. Because the getter prefers User Id, any remaining Uid
                ' entry is ignored from then on.
                SetProperty(_elementUserId, value)
            End Set
        End Property

        ''' <summary>
        ''' Password is read before Pwd. Nothing is returned when neither key exists.
        ''' </summary>
        Public Property Password As String
            Get
                If Elements.ContainsKey(_elementPassword.ToLower(CultureInfo.InvariantCulture)) Then
                    Return GetProperty(_elementPassword)

                ElseIf Elements.ContainsKey(_elementPwd.ToLower(CultureInfo.InvariantCulture)) Then
                    Return GetProperty(_elementPwd)

                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As String)
                ' Unlike UserName, the setter keeps the Pwd spelling when that key already exists.
                If Elements.ContainsKey(_elementPwd.ToLower(CultureInfo.InvariantCulture)) Then
                    SetProperty(_elementPwd, value)
                Else
                    SetProperty(_elementPassword, value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' SQL Server Compact uses its own SSCE key, and every other server type uses the Jet key.
        ''' ToConnectionString writes the value only for Access and Compact.
        ''' </summary>
        Public Property DatabasePassword As String
            Get
                If TypeOfServer = DatabaseConnection.ServerType.MS_SQL_SERVER_CE Then
                    Return GetProperty(_elementSSCEDatabasePassword)
                Else
                    Return GetProperty(_elementJetDatabasePassword)
                End If
            End Get
            Set(ByVal value As String)
                If TypeOfServer = DatabaseConnection.ServerType.MS_SQL_SERVER_CE Then
                    SetProperty(_elementSSCEDatabasePassword, value)
                Else
                    SetProperty(_elementJetDatabasePassword, value)
                End If
            End Set
        End Property

        Public Property SystemDatabase As String
            Get
                Return GetProperty(_elementJetSystemDatabase)
            End Get
            Set(ByVal value As String)
                ' Writes are ignored unless the server type is MS_ACCESS. Reading TypeOfServer
                ' here may trigger its inference first. LockingMode and Mode below follow the same
                ' rule.
                If Me.TypeOfServer = DatabaseConnection.ServerType.MS_ACCESS Then
                    SetProperty(_elementJetSystemDatabase, value)
                End If
            End Set
        End Property

        Public Property LockingMode As String
            Get
                Return GetProperty(_elementJetDatabaseLockingMode)
            End Get
            Set(ByVal value As String)
                If Me.TypeOfServer = DatabaseConnection.ServerType.MS_ACCESS Then
                    SetProperty(_elementJetDatabaseLockingMode, value)
                End If
            End Set
        End Property

        Public Property Mode As String
            Get
                Return GetProperty(_elementJetMode)
            End Get
            Set(value As String)
                If Me.TypeOfServer = DatabaseConnection.ServerType.MS_ACCESS Then
                    SetProperty(_elementJetMode, value)
                End If
            End Set
        End Property

        Public Property Port As String
            Get
                Return GetProperty(_elementPort)
            End Get
            Set(value As String)
                ' Writes are ignored unless the server type is MYSQL, which is why the
                ' TypeOfServer setter assigns its field before defaulting the port.
                If Me.TypeOfServer = DatabaseConnection.ServerType.MYSQL Then
                    SetProperty(_elementPort, value)


                End If
            End Set
        End Property

        Private _AppType As String = ""
        ''' <summary>
        ''' An empty value reads back as "Web Site". UsesEntityFramework checks this value for "Web
        ''' Application" to choose its metadata form.
        ''' </summary>
        Public Property AppType As String
            Get
                If (_AppType.Length > 0) Then
                    Return (_AppType)
                End If
                Return "Web Site"
            End Get
            Set(ByVal value As String)
                _AppType = value
            End Set
        End Property

        ' This property needs to be set to indicate that the database connection uses Entity Frameworks.
        Public Property UsesEntityFramework As Boolean
            Get
                ' Entity Framework use is detected only by the presence of a metadata element.
                ' Setting the property to False does nothing and leaves existing elements in
                ' place.
                Return Elements.ContainsKey(_elementMetadata.ToLower(CultureInfo.InvariantCulture))
            End Get
            Set(ByVal value As Boolean)
                If value Then
                    ' Need to set the metadata element
                    If (Me.AppType.Contains("Web Application")) Then
                        ' The "<DB>" placeholder stays in the stored value. ToConnectionString
                        ' replaces it with DatabaseName, so "Shop" becomes "~\Data Access
                        ' Layer\bin\ShopModel.ssdl" and so on.
                        SetProperty(_elementMetadata, "~\Data Access Layer\bin\<DB>Model.ssdl|~\Data Access Layer\bin\<DB>Model.csdl|~\Data Access Layer\bin\<DB>Model.msl")
                    Else
                        SetProperty(_elementMetadata, "res://*")
                    End If
                    ' A provider is filled in only when none exists. Assigning it through the
                    ' Provider property also re-derives TypeOfServer from the new value.
                    If Not Elements.ContainsKey(_elementProvider.ToLower(CultureInfo.InvariantCulture)) Then
                        Select Case Me.TypeOfServer
                            Case DatabaseConnection.ServerType.MS_SQL_SERVER, DatabaseConnection.ServerType.MS_SQL_AZURE
                                Me.Provider = "System.Data.SqlClient"

                            Case DatabaseConnection.ServerType.MS_SQL_SERVER_CE
                                Me.Provider = "System.Data.SqlServerCe"

                            Case DatabaseConnection.ServerType.MYSQL
                                Me.Provider = "MySql.Data.MySqlClient"

                            Case DatabaseConnection.ServerType.ORACLE
                                Me.Provider = "System.Data.OracleClient"

                            Case Else

                        End Select
                    End If
                    If Not Elements.ContainsKey(_elementProviderConnectionString.ToLower(CultureInfo.InvariantCulture)) Then
                        ' The stored value is a single double-quote character. ToConnectionString
                        ' writes it with no separator after it, so it opens the quoted inner
                        ' connection string.
                        SetProperty(_elementProviderConnectionString, """")
                    End If
                    If Not Elements.ContainsKey(_elementMultipleActiveResultSets.ToLower(CultureInfo.InvariantCulture)) Then
                        ' The trailing quote closes the quote opened by the provider connection
                        ' string element, because ToConnectionString writes this element last.
                        SetProperty(_elementMultipleActiveResultSets, "True""")
                    End If
                End If
            End Set
        End Property

        Private _ApplicationDirectory As String
        Public Property ApplicationDirectory As String
            Get
                Return _ApplicationDirectory
            End Get
            Set(ByVal value As String)
                _ApplicationDirectory = value
            End Set
        End Property

        ''' <summary>
        ''' TypeOfServer is set to the zero value, which the getter treats as unknown, and the
        ''' setter applies no Access or MySQL defaults for it.
        ''' </summary>
        Public Sub New()
            _Elements = New Hashtable
            ConnectionName = ""
            ConnectionString = ""
            TypeOfServer = Nothing
            ApplicationDirectory = Nothing
        End Sub

        ''' <summary>
        ''' Elements must exist before the property setters run, since TypeOfServer reads it.
        ''' </summary>
        Public Sub New(appDir As String)
            _Elements = New Hashtable
            ConnectionName = ""
            ConnectionString = ""
            TypeOfServer = Nothing
            ApplicationDirectory = appDir
        End Sub

        ''' <summary>
        ''' The element table is copied into a new Hashtable, so later changes to either object's
        ''' elements do not affect the other.
        ''' </summary>
        Public Sub New(source As DatabaseConnection)
            _Elements = New Hashtable(source.Elements)
            ConnectionName = source.ConnectionName
            ConnectionString = source.ConnectionString
            ConnectionProvider = source.ConnectionProvider
            ' Reading the source's TypeOfServer may infer and cache its type. Assigning it here
            ' runs the setter, which can add Access or MySQL default elements to the copy.
            TypeOfServer = source.TypeOfServer
            ApplicationDirectory = source.ApplicationDirectory
            ' The cached resolved path is not copied, so the copy resolves DatabaseServer again.
            ' The original relative path is carried over so
            ' ToConnectionString(useOriginalPath:=True) still works.
            _OriginalDatabaseServer = source._OriginalDatabaseServer
        End Sub

        ''' <summary>
        ''' Lookup is case-insensitive because keys are always stored lowercased. A missing key
        ''' returns Nothing, which the properties use to mean "not set".
        ''' </summary>
        Public Function GetProperty(propName As String) As String
            If Elements.ContainsKey(propName.ToLower(CultureInfo.InvariantCulture)) Then
                Return Elements(propName.ToLower(CultureInfo.InvariantCulture))
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Replaces any existing value. Passing Nothing only removes the key, so Nothing and a
        ''' missing key are always the same thing.
        ''' </summary>
        Public Sub SetProperty(propName As String, value As String)
            If Elements.ContainsKey(propName.ToLower(CultureInfo.InvariantCulture)) Then
                Elements.Remove(propName.ToLower(CultureInfo.InvariantCulture))
            End If

            If Not IsNothing(value) Then
                Elements.Add(propName.ToLower(CultureInfo.InvariantCulture), value)
            End If
        End Sub

        ''' <summary>
        ''' Nothing or an object of another type compares as 1, which places this connection after
        ''' it.
        ''' </summary>
        Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
            If Not IsNothing(obj) AndAlso TypeOf (obj) Is DatabaseConnection Then
                Dim dbconn As DatabaseConnection = CType(obj, DatabaseConnection)
                Return Me.CompareTo(dbconn)
            Else
                Return 1
            End If
        End Function

        ''' <summary>
        ''' Compares ConnectionName, DatabaseName, DatabaseServer, IntegratedSecurity and UserName,
        ''' in that order, and stops at the first that differs. Password and server type are not
        ''' compared, so two connections differing only in those return 0.
        ''' </summary>
        Public Function CompareTo(obj As DatabaseConnection) As Integer
            ' VB's "<>" treats Nothing and "" as equal, so the first check skips that pair before
            ' String.Compare orders the values. For the Boolean, False sorts before True.
            If Me.ConnectionName <> obj.ConnectionName Then
                Return String.Compare(Me.ConnectionName, obj.ConnectionName)
            End If
            If Me.DatabaseName <> obj.DatabaseName Then
                Return String.Compare(Me.DatabaseName, obj.DatabaseName)
            End If
            If Me.DatabaseServer <> obj.DatabaseServer Then
                Return String.Compare(Me.DatabaseServer, obj.DatabaseServer)
            End If
            If Me.IntegratedSecurity <> obj.IntegratedSecurity Then
                Return Me.IntegratedSecurity.CompareTo(obj.IntegratedSecurity)
            End If
            If Me.UserName <> obj.UserName Then
                Return String.Compare(Me.UserName, obj.UserName)
            End If
            Return 0
        End Function

        '-- 1. Constants for provider

        Public Const MS_ACCESS_PROVIDER_OLEDB_4_0 As String = "Microsoft.Jet.OLEDB.4.0"
        ''' <summary>
        ''' These provider names are what the DatabaseServer setter and ServerTypeToProvider assign
        ''' for .mdb, .accdb and .sdf files. TypeStringToServerType maps them back to MS_ACCESS or
        ''' MS_SQL_SERVER_CE.
        ''' </summary>
        Public Const MS_ACCESS_PROVIDER_OLEDB_12_0 As String = "Microsoft.ACE.OLEDB.12.0"
        Public Const MS_SQL_SERVER_CE_OLEDB_3_5 As String = "Microsoft.SQLSERVER.CE.OLEDB.3.5"

        ' Provider Strings
        '-- 2. Reading from the database

        ''' <summary>
        ''' Return the OLEDB connection string for the given database.
        '''    For Microsoft Access, the dbServerString is the relative path from the web application
        '''	   root to the mdb file
        '''    For Microsoft SQL Server, the dbServerString is either the IP address of the remote server 
        '''    or the name of the local server you are connected to (typically (local)\NETSDK, (local)\MSNTWND
        '''    
        '''    Note: Before calling this method, make sure you have done CoInitialize(null) (.NET does by default)
        '''    and that you do not CoUninitialize until you have closed the connection.  
        ''' </summary>
        Public Function ToConnectionString() As String
            ' UNKNOWN writes the stored Provider and Driver largely as they are, rather than
            ' converting to a particular client's format.
            Return ToConnectionString(ConnectionType.UNKNOWN, False, False)
        End Function

        ''' <summary>
        ''' Forces OLE DB output, which throws for server types that ServerTypeToProvider cannot
        ''' map, such as MySQL.
        ''' </summary>
        Public Function ToOleDBConnectionString() As String
            Return ToConnectionString(ConnectionType.OLEDB, False, False)
        End Function

        ''' <summary>
        ''' Forces ODBC output, which throws when there is no Driver element and ServerTypeToDriver
        ''' cannot map the server type, such as Oracle.
        ''' </summary>
        Public Function ToODBCConnectionString() As String
            Return ToConnectionString(ConnectionType.ODBC, False, False)
        End Function

        ''' <summary>
        ''' Return a connection string based on given connection-type.
        ''' isLocal determines whether or not to use the relative path, so the returned string is useful locally.  
        ''' For use on the server, make sure isLocal is set to false.
        ''' 
        ''' BE CAREFUL USING THIS FUNCTION IF YOU CHANGE THE CURRENT DIRECTORY, AS IS THE CASE OF THE
        ''' SETUP ASSISTANT.  ALWAYS MAKE SURE THAT CURDIR() IS SET TO THELOCATION OF THE GLOBAL.ASA FILE,
        ''' e.g. package.application root directory. 
        ''' 
        ''' Also, before calling this method, make sure you have done CoInitialize(null) (.NET does by default)
        ''' and that you do not CoUninitialize until you have closed the connection.  
        ''' </summary>
        Public Function ToConnectionString(conType As ConnectionType, useOriginalPath As Boolean, useEntityFramework As Boolean) As String
            ' Builds the string in a fixed order and removes each consumed key from a working copy
            ' of Elements, so the last loop only appends keys nothing else handled. Properties are
            ' read from the live elements throughout, and the copy exists only to track which keys
            ' were used.
            Dim retVal As String = ""
            Dim tmpElements As New Hashtable(Me.Elements)

            Dim multipleActiveResultSets As String = Nothing

            If useEntityFramework Then
                If CType(tmpElements(_elementMetadata), String) IsNot Nothing Then
                    retVal &= "metadata=" & CType(tmpElements(_elementMetadata), String).Replace("<DB>", DatabaseName) & ";"
                    tmpElements.Remove(_elementMetadata.ToLower(CultureInfo.InvariantCulture))
                End If

                If Not IsNothing(Provider) Then
                    retVal &= "Provider=" & Provider & ";"
                    tmpElements.Remove(_elementProvider.ToLower(CultureInfo.InvariantCulture))
                End If
                If CType(tmpElements(_elementProviderConnectionString), String) IsNot Nothing Then
                    ' No ";" is added here, so the stored opening quote runs straight into the
                    ' next element, such as "Data Source=".
                    retVal &= "provider connection string=" & CType(tmpElements(_elementProviderConnectionString), String)
                    tmpElements.Remove(_elementProviderConnectionString.ToLower(CultureInfo.InvariantCulture))
                End If
                If CType(tmpElements(_elementMultipleActiveResultSets.ToLower(CultureInfo.InvariantCulture)), String) IsNot Nothing Then
                    multipleActiveResultSets = CType(tmpElements(_elementMultipleActiveResultSets.ToLower(CultureInfo.InvariantCulture)), String)
                    tmpElements.Remove(_elementMultipleActiveResultSets.ToLower(CultureInfo.InvariantCulture))
                End If
            Else
                ' Without Entity Framework, its three elements are dropped so they never appear in
                ' a plain connection string.
                tmpElements.Remove(_elementMetadata.ToLower(CultureInfo.InvariantCulture))
                tmpElements.Remove(_elementProviderConnectionString.ToLower(CultureInfo.InvariantCulture))
                tmpElements.Remove(_elementMultipleActiveResultSets.ToLower(CultureInfo.InvariantCulture))
            End If

            Select Case conType
                Case ConnectionType.OLEDB
                    ' The derived provider is written only when it differs from the stored one. If
                    ' they match, the Provider element stays in the working copy and is written
                    ' later by the final loop under its lowercased key, "provider=".
                    If IsNothing(Provider) OrElse (Provider <> ServerTypeToProvider(TypeOfServer, DatabaseServer)) Then
                        retVal &= "Provider=" & ServerTypeToProvider(TypeOfServer, DatabaseServer) & ";"
                        tmpElements.Remove(_elementProvider.ToLower(CultureInfo.InvariantCulture))
                        tmpElements.Remove(_elementDriver.ToLower(CultureInfo.InvariantCulture))
                    End If

                Case ConnectionType.ODBC
                    ' An existing Driver element is left in the working copy and written by the
                    ' final loop. Only a driver derived from the server type is written here.
                    If IsNothing(Driver) Then
                        retVal &= "Driver=" & ServerTypeToDriver(TypeOfServer) & ";"
                        tmpElements.Remove(_elementProvider.ToLower(CultureInfo.InvariantCulture))
                    End If

                ' Managed-client strings carry no Provider or Driver, except an Entity Framework
                ' Provider not already written above.
                Case ConnectionType.SQLCLIENT, ConnectionType.ORACLECLIENT, ConnectionType.MYSQLCLIENT, ConnectionType.SQLCECLIENT
                    If useEntityFramework AndAlso Not IsNothing(Provider) AndAlso Not retVal.Contains("Provider=") Then
                        retVal &= "Provider=" & Provider & ";"
                    End If
                    tmpElements.Remove(_elementProvider.ToLower(CultureInfo.InvariantCulture))
                    tmpElements.Remove(_elementDriver.ToLower(CultureInfo.InvariantCulture))
                Case Else
                    ' With UNKNOWN, Provider is written only when it names an OLE DB provider. The
                    ' check ignores case, so "Microsoft.ACE.OLEDB.12.0" is kept while
                    ' "System.Data.SqlClient" is dropped.
                    If Not IsNothing(Provider) Then
                        If Not retVal.Contains("Provider=") AndAlso Provider.ToUpper(CultureInfo.InvariantCulture).Contains("OLEDB") Then
                            retVal &= "Provider=" & Provider & ";"
                        End If
                        tmpElements.Remove(_elementProvider.ToLower(CultureInfo.InvariantCulture))
                    End If

                    If Not IsNothing(Driver) Then
                        retVal &= "Driver=" & Driver & ";"
                        tmpElements.Remove(_elementDriver.ToLower(CultureInfo.InvariantCulture))
                    End If

            End Select

            ' The DatabaseServer getter may already have resolved a relative file path.
            ' useOriginalPath swaps back the path as it was written, and ToConfigurationString
            ' relies on this.
            If Not IsNothing(DatabaseServer) Then
                Dim tmpDbServer As String = DatabaseServer

                If useOriginalPath AndAlso Not IsNothing(_OriginalDatabaseServer) Then
                    tmpDbServer = _OriginalDatabaseServer
                ElseIf ((Me.TypeOfServer = DatabaseConnection.ServerType.MS_ACCESS) Or
                       (Me.TypeOfServer = DatabaseConnection.ServerType.MS_SQL_SERVER_CE)) AndAlso
                        Not tmpDbServer.Contains(":") Then
                    ' Resolves a relative file path when the getter did not, for example because
                    ' ApplicationDirectory was Nothing. In that case the base falls back to the
                    ' web root or to "".
                    Dim webAppDir As String = Nothing

                    If Not IsNothing(HttpContext.Current) Then
                        webAppDir = HttpContext.Current.Server.MapPath(ApplicationSettings.Current.AppRootPath)

                        If (webAppDir.EndsWith("\", StringComparison.InvariantCulture)) Then
                            webAppDir = webAppDir.Substring(0, webAppDir.Length - 1)
                        End If

                    Else
                        webAppDir = ApplicationDirectory
                    End If


                    If IsNothing(webAppDir) Then
                        webAppDir = ""
                    End If

                    tmpDbServer = FileUtils.GetFullPathFromRelativePath(webAppDir, tmpDbServer)

                End If

                ' Keeps whichever key spelling the connection was parsed with.
                If Elements.ContainsKey(_elementServer.ToLower(CultureInfo.InvariantCulture)) Then
                    retVal &= "Server=" & tmpDbServer & ";"
                Else
                    retVal &= "Data Source=" & tmpDbServer & ";"
                End If

            End If

            tmpElements.Remove(_elementDataSource.ToLower(CultureInfo.InvariantCulture))
            tmpElements.Remove(_elementServer.ToLower(CultureInfo.InvariantCulture))

            ' The port is written only for MySQL, and the Port key is removed for every server
            ' type.
            If (Me.TypeOfServer = DatabaseConnection.ServerType.MYSQL) AndAlso Not IsNothing(Port) Then

                retVal &= "Port=" & Port & ";"
            End If

            tmpElements.Remove(_elementPort.ToLower(CultureInfo.InvariantCulture))

            ' File databases and Oracle get no database element, because for them DatabaseName is
            ' derived from the server value rather than stored.
            If Not IsNothing(DatabaseName) AndAlso
               Me.TypeOfServer <> DatabaseConnection.ServerType.MS_ACCESS AndAlso
               Me.TypeOfServer <> DatabaseConnection.ServerType.MS_SQL_SERVER_CE AndAlso
               Me.TypeOfServer <> DatabaseConnection.ServerType.ORACLE Then

                If Elements.ContainsKey(_elementInitialCatalog.ToLower(CultureInfo.InvariantCulture)) Then
                    retVal &= "Initial Catalog=" & DatabaseName & ";"
                Else
                    retVal &= "Database=" & DatabaseName & ";"
                End If
            End If


            tmpElements.Remove(_elementDatabase.ToLower(CultureInfo.InvariantCulture))
            tmpElements.Remove(_elementInitialCatalog.ToLower(CultureInfo.InvariantCulture))

            ' SQL Server and Azure always get an explicit Trusted_Connection, "yes" or "no", even
            ' if the input had neither security key. Other server types lose both security keys.
            If (Me.TypeOfServer = DatabaseConnection.ServerType.MS_SQL_SERVER) Or
               (Me.TypeOfServer = DatabaseConnection.ServerType.MS_SQL_AZURE) Then
                If Me.IntegratedSecurity Then
                    retVal &= "Trusted_Connection=yes;"
                Else
                    retVal &= "Trusted_Connection=no;"
                End If
            End If

            tmpElements.Remove(_elementTrustedConnection.ToLower(CultureInfo.InvariantCulture))
            tmpElements.Remove(_elementIntegratedSecurity.ToLower(CultureInfo.InvariantCulture))

            ' A Uid key is written as User Id.
            If Not IsNothing(UserName) Then
                retVal &= "User Id=" & UserName & ";"
            End If
            tmpElements.Remove(_elementUserId.ToLower(CultureInfo.InvariantCulture))
            tmpElements.Remove(_elementUid.ToLower(CultureInfo.InvariantCulture))

            If Not IsNothing(Password) Then
                ' Keeps the Pwd spelling if the source used it, matching the Password setter.
                If Elements.ContainsKey(_elementPwd.ToLower(CultureInfo.InvariantCulture)) Then
                    retVal &= "Pwd=" & Password & ";"
                Else
                    retVal &= "Password=" & Password & ";"
                End If
            End If
            tmpElements.Remove(_elementPassword.ToLower(CultureInfo.InvariantCulture))
            tmpElements.Remove(_elementPwd.ToLower(CultureInfo.InvariantCulture))

            ' The file password is written only for Access and Compact. For other server types it
            ' is dropped.
            If Not IsNothing(DatabasePassword) Then
                If (Me.TypeOfServer = DatabaseConnection.ServerType.MS_ACCESS) Then
                    retVal &= "Jet OLEDB:Database Password=" & DatabasePassword & ";"
                ElseIf (Me.TypeOfServer = DatabaseConnection.ServerType.MS_SQL_SERVER_CE) Then
                    retVal &= "SSCE:Database Password=" & DatabasePassword & ";"
                End If
            End If
            tmpElements.Remove(_elementJetDatabasePassword.ToLower(CultureInfo.InvariantCulture))
            tmpElements.Remove(_elementSSCEDatabasePassword.ToLower(CultureInfo.InvariantCulture))

            ' Jet-only settings are written only for Access. Their keys are removed for every
            ' server type.
            If Not IsNothing(SystemDatabase) Then
                If Me.TypeOfServer = DatabaseConnection.ServerType.MS_ACCESS Then
                    retVal &= "Jet OLEDB:System Database=" & SystemDatabase & ";"
                End If
            End If
            tmpElements.Remove(_elementJetSystemDatabase.ToLower(CultureInfo.InvariantCulture))

            If Not IsNothing(LockingMode) Then
                If Me.TypeOfServer = DatabaseConnection.ServerType.MS_ACCESS Then
                    retVal &= "Jet OLEDB:Database Locking Mode=" & LockingMode & ";"
                End If
            End If
            tmpElements.Remove(_elementJetDatabaseLockingMode.ToLower(CultureInfo.InvariantCulture))

            If Not IsNothing(Mode) Then
                If Me.TypeOfServer = DatabaseConnection.ServerType.MS_ACCESS Then
                    retVal &= "Mode=" & Mode & ";"
                End If
            End If
            tmpElements.Remove(_elementJetMode.ToLower(CultureInfo.InvariantCulture))

            ' Now do the additional tokens        
            Dim iter As ICollection = tmpElements.Keys
            Dim key As String
            Dim value As String

            ' Unconsumed keys are written in Hashtable enumeration order, which is not guaranteed
            ' to match the input. They appear in their stored lowercase form, so "Connect
            ' Timeout=30" comes out as "connect timeout=30".
            For Each key In iter
                value = tmpElements(key)
                retVal &= key & "=" & value & ";"
            Next

            ' Written last with no ";" so that its stored trailing quote closes the provider
            ' connection string.
            If useEntityFramework AndAlso multipleActiveResultSets IsNot Nothing Then
                retVal &= "MultipleActiveResultSets=" & multipleActiveResultSets
            End If

            ' Each element ends with ";", and the final separator is removed. The Entity Framework
            ' output usually ends with a quote instead, so it is left alone.
            If retVal.EndsWith(";", StringComparison.InvariantCulture) Then
                retVal = retVal.Substring(0, retVal.Length - 1)
            End If
            Return retVal
        End Function

        ''' <summary>
        ''' Produces the form kept in configuration, with the relative file path as originally
        ''' written.
        ''' </summary>
        Public Function ToConfigurationString() As String
            Dim retVal As String

            retVal = ToConnectionString(ConnectionType.UNKNOWN, True, False)
            ' ToConnectionString leaves out the database element for Oracle, so it is added back
            ' here. If no Database key exists, DatabaseName falls back to the server value, giving
            ' "Database=<server>".
            If (TypeOfServer = ServerType.ORACLE) AndAlso Not IsNothing(DatabaseName) Then
                retVal &= ";Database=" & DatabaseName
            End If
            Return retVal
        End Function

        ''' <summary>
        ''' Load the given connection string into this object.
        ''' </summary>
        ''' <param name="connectionName">The name of this connection string, as defined by
        ''' the user.</param>
        ''' <param name="connectionString">The value returned from ToConnectionString(bool)</param>
        ''' <param name="connectionProvider"></param>
        ''' <param name="appDir">The path to the application.</param>
        Public Shared Function Parse(connectionName As String, connectionString As String, connectionProvider As String, Optional ByVal appDir As String = "") As DatabaseConnection
            ' A Nothing string returns Nothing. An empty string still produces a connection
            ' object.
            If Not IsNothing(connectionString) Then

                Dim par = New DatabaseConnection(appDir)

                par.ConnectionName = connectionName
                par.ConnectionString = connectionString
                par.ConnectionProvider = connectionProvider

                Dim tmpStr As String = connectionString
                ' Removes a trailing ";" so the split does not end with an empty token.
                If tmpStr.EndsWith(";", StringComparison.InvariantCulture) Then
                    tmpStr = tmpStr.Substring(0, tmpStr.Length - 1)
                End If
                ' Inserts ";" after the opening quote of an Entity Framework inner string so the
                ' quote becomes its own token. For example, provider connection string="Data
                ' Source=x;MultipleActiveResultSets=True" splits into the value "\"", "Data
                ' Source=x" and the value "True\"". These are exactly the forms ToConnectionString
                ' writes back. The check is case-sensitive on the lowercase key.
                If tmpStr.Contains(_elementProviderConnectionString) Then
                    tmpStr = tmpStr.Replace("provider connection string=""", "provider connection string="";")
                End If

                ' Splitting on every ";" ignores quoting, so the inner Entity Framework elements
                ' become ordinary top-level elements.
                Dim tokens As String() = tmpStr.Split(New Char() {";"c})
                Dim token As String
                Dim values As String()
                Dim key As String = Nothing
                Dim value As String = ""
                For Each token In tokens
                    token = token.Trim
                    key = Nothing
                    value = ""
                    ' Only the first "=" separates key from value, so a value may contain "=":
                    ' "Password=a=b" stores "a=b". A value containing
                    ' ";" has already been split into separate tokens. The key is trimmed but the
                    ' value is not, so "User Id = sa" stores " sa".
                    values = token.Split(New Char() {"="c}, 2)

                    If values.Length > 0 Then
                        key = values(0)
                        If values.Length > 1 Then
                            value = values(1)
                        End If
                    End If
                    key = key.Trim

                    If Not IsNothing(key) Then
                        ' Keys go straight into Elements through SetProperty rather than through
                        ' the Provider or Driver setters, so the server type is inferred on first
                        ' read instead of being reset here.
                        par.SetProperty(key.ToLower(CultureInfo.InvariantCulture), value)
                    End If
                Next

                ' Once we read in the connection string, set the DatabaseServer in order to set the expected
                ' provider for this connection (MS Access returns the JET OLE DB provider by default even if 
                ' it reads the accdb provider because it's old...)
                Dim dbServer As String = par.DatabaseServer

                ' The DatabaseServer read just above runs the getter before the object is
                ' returned. That resolves a relative Access or Compact path, records the original
                ' path for useOriginalPath, and infers and caches TypeOfServer from the parsed
                ' elements.
                Return par
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Load the given connection string into this object.
        ''' </summary>
        ''' <param name="connectionName">The name of this connection string, as defined by
        ''' the user.</param>
        ''' <param name="connectionString">The value returned from ToConnectionString(bool)</param>
        Public Shared Function Parse(connectionName As String, connectionString As String) As DatabaseConnection
            ' Passes an empty provider and an empty application directory. The directory is not
            ' Nothing, so relative file paths are still resolved.
            Return Parse(connectionName, connectionString, "", "")
        End Function

        ''' <summary>
        ''' Asks the designer's rule (option, licence, server type) whether stored procedures are
        ''' generated for this connection.
        ''' </summary>
        Public Function ShouldGenerateStoreProcedures(ByVal shouldGenerateMethod As ShouldGenerateStoreProceduresDelegate) As Boolean
            ' A Nothing delegate means no stored procedures are generated. Otherwise the delegate
            ' decides, given this connection.
            Return shouldGenerateMethod IsNot Nothing AndAlso shouldGenerateMethod(Me)
        End Function

        ''' <summary>
        ''' The rule receives the whole connection, so it can inspect TypeOfServer, TypeOfConnection
        ''' or any element.
        ''' </summary>
        Public Delegate Function ShouldGenerateStoreProceduresDelegate(dbconn As DatabaseConnection) As Boolean
    End Class

End Namespace
