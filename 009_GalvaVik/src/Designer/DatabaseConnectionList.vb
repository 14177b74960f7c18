' Manages the database connection entries kept in the application's web.config connectionStrings
' section for the designer. Each constructor path that creates a WebConfigSettings editor also
' makes sure the shared WebConfigSettings.ConnectionStrings section exists. Every later method
' reads or changes that shared section rather than the instance field, which serves only as a
' guard in GetArrayList and the server/name lookup. The listing methods keep only entries whose
' names start with "Database", ignoring case, and turn each one into a DatabaseConnection through
' DatabaseConnection.Parse. Add, Update and Remove change the collection and then call
' WebConfigSettings.UpdateWebConfig to save the file.
#Region "Imports statements"

Imports System.Configuration
Imports System.Globalization
Imports System.Web.Configuration

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Constants
Imports BaseClasses.Data
Imports BaseClasses.Resources
Imports BaseClasses.Utils
Imports BaseClasses.Configuration
Imports System.Collections.Generic

#End Region

Namespace Designer
	Friend Class DatabaseConnectionList
        Friend Const DatabaseServerNamePlaceholder As String = "<New Server>"
		Friend Const ConnectionNamePlaceholder As String = "<New Connection>"
        ''' <summary>
        ''' This prefix is matched case-insensitively by GetArrayList, Item(server, name) and
        ''' GetDefault to select entries; for example "DATABASENorthwind" matches but
        ''' "LocalSqlServer" does not.
        ''' </summary>
        Friend Const ConnectionKeyPrefix as String = "Database"
		''' <summary>
		''' A composite format with two slots: String.Format(DataBaseConnectionName, "Srv", "Db")
		''' yields "DatabaseSrvDb", a name that starts with ConnectionKeyPrefix and so is picked up
		''' by the listing methods.
		''' </summary>
		Friend Const DataBaseConnectionName as String = "Database{0}{1}"

        ''' <summary>
        ''' Every constructor path creates this, except the rType one when rType is not ByDirectory.
        ''' While it stays Nothing, GetArrayList returns an empty list and Item(server, name)
        ''' returns Nothing.
        ''' </summary>
        Private _SettingsEditor As WebConfigSettings

        '''<summary>
        ''' Default constructor to get an instance of the current database connection
        ''' The list has settings and other variables in the database connection settings
        '''</summary>
        Friend Sub New()
            ' The web.config is loaded only while an application is open; otherwise the editor is
            ' created without loading, and the code relies on whatever state WebConfigSettings
            ' already holds.
            If (ApplicationFunctions.IsApplicationOpen()) Then
                Try
                    _SettingsEditor = New WebConfigSettings(False)
                    WebConfigSettings.LoadWebConfig("")
                    ' Loading may leave ConnectionStrings unset, so an empty section is put in
                    ' place and the other methods can dereference it without a null check.
                    If (WebConfigSettings.ConnectionStrings Is Nothing) Then
                        WebConfigSettings.ConnectionStrings = New ConnectionStringsSection
                    End If
                Catch ex As Exception
                    ' A failed load is reported as a high-priority warning, and a fresh editor
                    ' replaces the one that may be half set up; the empty-section fallback below
                    ' runs whether or not the application is still open.
                    If (ApplicationFunctions.IsApplicationOpen()) Then
                        StatusMessage.Show(StatusMessage.MessageLevel.Warning, ex.Message, StatusMessage.MessagePriority.High, False)
                        _SettingsEditor = New WebConfigSettings(False)
                    End If
                    If (WebConfigSettings.ConnectionStrings Is Nothing) Then
                        WebConfigSettings.ConnectionStrings = New ConnectionStringsSection
                    End If
                End Try
			Else
				_SettingsEditor = New WebConfigSettings(False)
                If (WebConfigSettings.ConnectionStrings Is Nothing) Then
                    WebConfigSettings.ConnectionStrings = New ConnectionStringsSection
                End If

			End If
        End Sub

		''' <summary>
		''' Builds the editor from XML text instead of the file on disk, then makes sure the section
		''' exists.
		''' </summary>
		Friend Sub New(xmldoc As String)
            _SettingsEditor = New WebConfigSettings(xmldoc)
            If (WebConfigSettings.ConnectionStrings Is Nothing) Then
                WebConfigSettings.ConnectionStrings = New ConnectionStringsSection
            End If
        End Sub

		''' <summary>
		''' Only RetrievalType.ByDirectory creates an editor; with any other value the instance
		''' field stays Nothing and the guarded methods find no connections.
		''' </summary>
		Friend Sub New(appDirectory as String, rType as RetrievalType)
			If (rType = RetrievalType.ByDirectory) Then
                _SettingsEditor = New WebConfigSettings(False)
                If (WebConfigSettings.ConnectionStrings Is Nothing) Then
                    WebConfigSettings.ConnectionStrings = New ConnectionStringsSection
                End If
            End If
        End Sub

		<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Friend Enum RetrievalType
			ByDirectory
        End Enum

		''' <summary>
		''' Derives the default entry name from the server, the database and the server type; Add
		''' uses it when no explicit name is given.
		''' </summary>
		Private Function ConnectionKeyName(connection As DatabaseConnection) as String
			Return TableNamingManager.GetConnectionName(connection.DatabaseServer, connection.DatabaseName, connection.TypeOfServer)
		End Function

		''' <summary>
		''' Returns an empty list rather than Nothing when the editor or section is missing. Entries
		''' with a non-matching name, or that Parse rejects by returning Nothing, are skipped, so
		''' the count may be smaller than the section's.
		''' </summary>
		Friend Function GetArrayList() As ArrayList
            Dim databaseConnections As New ArrayList
            
			'' Check if the configuration editor was created
			If IsNothing(_SettingsEditor) = False Then
                ' verify if any database connection settings were added into the connectionStrings xml tag
                If IsNothing(WebConfigSettings.ConnectionStrings) = False Then
                    Dim allConnections As ConnectionStringSettingsCollection = WebConfigSettings.ConnectionStrings.ConnectionStrings

                    For i As Integer = 0 To allConnections.Count - 1                    
                        Dim connectionStringSettings As ConnectionStringSettings = allConnections(i)
                        If (connectionStringSettings.Name.ToLower(CultureInfo.InvariantCulture).StartsWith(ConnectionKeyPrefix.ToLower(CultureInfo.InvariantCulture))) Then
                            Dim connection As DatabaseConnection = DatabaseConnection.Parse(connectionStringSettings.Name, connectionStringSettings.ConnectionString, connectionStringSettings.ProviderName, SharedUtils.GetApplicationDirectory())
                            If (IsNothing(connection) = False) Then
                                databaseConnections.Add(connection)
                            End If
                        End If
                    Next
                End If
            End If

            Return databaseConnections
        End Function

        ''' <summary>
        ''' Looks up by exact key, with no prefix filter and no editor check, and assumes
        ''' ConnectionStrings is not Nothing. Returns Nothing when the key is absent or when Parse
        ''' rejects the entry.
        ''' </summary>
        Friend Function Item(connectionName As String) as DatabaseConnection
            Dim databaseConnection as DatabaseConnection = Nothing

            Dim allConnections As ConnectionStringSettingsCollection = WebConfigSettings.ConnectionStrings.ConnectionStrings
            Dim connectionStringSettings As ConnectionStringSettings = allConnections(connectionName)
            If (IsNothing(connectionStringSettings) = False) Then
                databaseConnection = DatabaseConnection.Parse(connectionName, connectionStringSettings.ConnectionString, connectionStringSettings.ProviderName, SharedUtils.GetApplicationDirectory())
            End If

            Return databaseConnection
        End Function

        ''' <summary>
        ''' Compares server and database names upper-cased with the invariant culture, so
        ''' "SRV1"/"Sales" matches "srv1"/"SALES". Returns the first match in file order, or
        ''' Nothing.
        ''' </summary>
        Friend Function Item(databaseServer As String, databaseName As String) As DatabaseConnection

            '' Check if the configuration editor was created
            If Not IsNothing(_SettingsEditor) Then
                '' Check if the connection was added into the list of other connections
                If (IsNothing(WebConfigSettings.ConnectionStrings) = False) Then
                    Dim allConnections As ConnectionStringSettingsCollection = WebConfigSettings.ConnectionStrings.ConnectionStrings

                    For i As Integer = 0 To allConnections.Count - 1
                        Dim connectionStringSettings As ConnectionStringSettings = allConnections(i)
                        If (connectionStringSettings.Name.ToLower(CultureInfo.InvariantCulture).StartsWith(ConnectionKeyPrefix.ToLower(CultureInfo.InvariantCulture))) Then
                            Dim connection As DatabaseConnection = DatabaseConnection.Parse(connectionStringSettings.Name, connectionStringSettings.ConnectionString, connectionStringSettings.ProviderName, SharedUtils.GetApplicationDirectory())
                            If ((Not IsNothing(connection)) AndAlso (StringUtils.InvariantUCase(connection.DatabaseServer) = StringUtils.InvariantUCase(databaseServer)) AndAlso (StringUtils.InvariantUCase(connection.DatabaseName) = StringUtils.InvariantUCase(databaseName))) Then
                                Return connection
                            End If
                        End If
                        
                    Next
                End If
            End If

            '' Connection not found
            Return Nothing

        End Function

		''' <summary>
		''' Returns False for a null connection. The name is connName when given, or else the
		''' derived key, and it is written back onto connection.ConnectionName. If that name already
		''' exists, the call becomes an Update and returns Update's result.
		''' </summary>
		Friend Function Add(connection As DatabaseConnection, Optional connName As String = "") As Boolean
            '' Check if we have a connection
            If IsNothing(connection) Then
                Return False
            End If

            If IsNothing(connName) OrElse connName = "" Then
                connection.ConnectionName = ConnectionKeyName(connection)
            Else
                connection.ConnectionName = connName
            End If

            '' Check if the connection was already added to the configuration file
            If IsNothing(WebConfigSettings.ConnectionStrings.ConnectionStrings(connection.ConnectionName)) Then               
                ' With the Entity Framework option on, the connection is flagged before its string
                ' is built; this flag also makes SQL Server and Azure entries get the EntityClient
                ' provider below.
                If (AppInfoSettings.Current.GetOptionValue("GenerateEntityFramework", Nothing, Cdf.Constants.DeviceSizeEnum.Large)) Then
                    connection.AppType = SharedUtils.GetAppTypeString(AppInfoSettings.Current.GetAppType())
                    connection.UsesEntityFramework = True
                End If

                Dim allConnections As ConnectionStringSettingsCollection = WebConfigSettings.ConnectionStrings.ConnectionStrings
                ' Strips the application directory plus a backslash from the string so file paths
                ' become relative; for example, with Directory "C:\Site", "C:\Site\App_Data\x.mdb"
                ' becomes "App_Data\x.mdb".
                Dim newConnectionString As String = connection.ToConfigurationString.Replace(AppInfoSettings.Current.GetOptionValue("Directory", Nothing, Cdf.Constants.DeviceSizeEnum.Large) & "\", "")

                Dim connectionStringSettings As New ConnectionStringSettings()
                connectionStringSettings.ConnectionString = newConnectionString
                connectionStringSettings.Name = connection.ConnectionName

                ' The provider is chosen from the server type, and any type not listed falls back
                ' to OleDb, the same as Access.
                Select Case connection.TypeOfServer
                    Case DatabaseConnection.ServerType.MS_ACCESS
                        connectionStringSettings.ProviderName = "System.Data.OleDb"

                    Case DatabaseConnection.ServerType.MS_SQL_SERVER, DatabaseConnection.ServerType.MS_SQL_AZURE
                        If (connection.UsesEntityFramework) Then
                            connectionStringSettings.ProviderName = "System.Data.EntityClient"
                        Else
                            connectionStringSettings.ProviderName = "System.Data.SqlClient"
                        End If

                    Case DatabaseConnection.ServerType.MS_SQL_SERVER_CE
                        connectionStringSettings.ProviderName = "System.Data.SqlServerCe"
                        'since ssce requires full trust, set the trust level to full in the web.config
                        Dim trustLevel As TrustSection = WebConfigSettings.TrustSction
                        ' Changes the shared trust section in place, before the save below.
                        trustLevel.Level = "Full"

                    Case DatabaseConnection.ServerType.MySQL
                        connectionStringSettings.ProviderName = "MySql.Data.MySqlClient"

                    Case DatabaseConnection.ServerType.Oracle
                        connectionStringSettings.ProviderName = "System.Data.OracleClient"

                    Case Else
                        connectionStringSettings.ProviderName = "System.Data.OleDb"
                End Select

                ' The entry goes into the shared collection first, so the UpdateWebConfig call
                ' that follows writes it out.
                allConnections.Add(connectionStringSettings)

                '' Save the web.config changes into the file
                WebConfigSettings.UpdateWebConfig()
                Return True
            Else
                ' Update then finds the existing entry under the name just assigned above.
                Return Update(connection)
            End If
        End Function

        ''' <summary>
        ''' Returns False when the connection is Nothing or when no entry has its ConnectionName.
        ''' Only the connection string is rewritten, so the provider name set by Add is kept even if
        ''' the Entity Framework option changes later.
        ''' </summary>
        Friend Function Update(connection As DatabaseConnection) As Boolean
			'' Check if we have a connection
            If IsNothing(connection) Then
                Return False
            End If

            Dim connectionStringSettings As ConnectionStringSettings = WebConfigSettings.ConnectionStrings.ConnectionStrings(connection.ConnectionName)
            If IsNothing(connectionStringSettings) Then
                Return False
            End If

            If (AppInfoSettings.Current.GetOptionValue("GenerateEntityFramework", Nothing, Cdf.Constants.DeviceSizeEnum.Large)) Then
                connection.AppType = SharedUtils.GetAppTypeString(AppInfoSettings.Current.GetAppType())
                connection.UsesEntityFramework = True
            End If

            connectionStringSettings.ConnectionString = connection.ToConfigurationString
            ' Applies the same relative-path stripping as Add, this time to the string already
            ' stored on the entry.
            connectionStringSettings.ConnectionString = connectionStringSettings.ConnectionString.Replace(AppInfoSettings.Current.GetOptionValue("Directory", Nothing, Cdf.Constants.DeviceSizeEnum.Large) & "\", "")
            WebConfigSettings.UpdateWebConfig()
 
            Return True
        End Function

        ''' <summary>
        ''' Returns False when no entry has that exact name.
        ''' </summary>
        Friend Function Remove(connectionName As String) As Boolean

            Dim connectionStringSettings As ConnectionStringSettings = WebConfigSettings.ConnectionStrings.ConnectionStrings(connectionName)
            If (Not connectionStringSettings Is Nothing) Then
                ' The entry is taken out of the live collection and also placed in
                ' ConnectionStringsToRemove for the save that follows. The pending set is then
                ' cleared, so the next UpdateWebConfig call starts with none.
                WebConfigSettings.ConnectionStrings.ConnectionStrings.Remove(connectionStringSettings)

                If (WebConfigSettings.ConnectionStringsToRemove Is Nothing) Then
                    WebConfigSettings.ConnectionStringsToRemove=new ConnectionStringsSection()
                End If
                WebConfigSettings.ConnectionStringsToRemove.ConnectionStrings.Add(connectionStringSettings)
                WebConfigSettings.UpdateWebConfig()
                WebConfigSettings.ConnectionStringsToRemove = Nothing
                Return True
            End If
            
            Return False
        End Function

        ''' <summary>
        ''' Each qualifying entry overwrites the result, so the last parseable Database-prefixed
        ''' entry is returned; with DatabaseA and DatabaseB both valid, DatabaseB comes back.
        ''' Returns Nothing when none qualify, and there is no editor check.
        ''' </summary>
        Friend Function GetDefault As DatabaseConnection
            Dim databaseConnection As DatabaseConnection = Nothing

            Dim allConnections As ConnectionStringSettingsCollection = WebConfigSettings.ConnectionStrings.ConnectionStrings

            For i As Integer = 0 To allConnections.Count - 1
                Dim connectionStringSettings As ConnectionStringSettings = allConnections(i)
                If (connectionStringSettings.Name.ToLower(CultureInfo.InvariantCulture).StartsWith(ConnectionKeyPrefix.ToLower(CultureInfo.InvariantCulture))) Then
                    Dim connection As DatabaseConnection = DatabaseConnection.Parse(connectionStringSettings.Name, connectionStringSettings.ConnectionString, connectionStringSettings.ProviderName, SharedUtils.GetApplicationDirectory())
                    If (IsNothing(connection) = False) Then
                        databaseConnection = connection
                    End If
                End If
            Next

            Return databaseConnection

        End Function

        ' This function returns the names of all of the System databases.
        Friend Function GetSystemDatabaseList(ByVal allUpperCase as Boolean) As String()
            ' Upper bound 4 gives five slots. A new array is built on each call, so callers may
            ' change the result; with allUpperCase True the names come back as "MASTER", "MODEL"
            ' and so on.
            Dim databases(4) As String
            databases(0) = "master"
            databases(1) = "model"
            databases(2) = "msdb"
            databases(3) = "mssqlweb"
            databases(4) = "tempdb"

            If allUpperCase Then
                For i As Integer = 0 To databases.Length - 1
                    databases(i) = databases(i).ToUpper(CultureInfo.InvariantCulture)
                Next
            End If

            Return databases
        End Function

    End Class
End Namespace
