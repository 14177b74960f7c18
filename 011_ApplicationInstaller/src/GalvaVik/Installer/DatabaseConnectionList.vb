Imports System.Configuration

Namespace GalvaVik.Installer
''' <summary>
''' Every instance reads and writes the shared WebConfigSettings state, so changes made through one
''' instance are seen by all.
''' </summary>
Friend Class DatabaseConnectionList

	' Purpose: A Collection wrappper around database connection strings stored
	' in the web.config file

	' Usage: Creating a database connection list - will populate from the
	' the collection of connection strings in the web.config file pointed to by the
	' webconfigsettings
	' If the web.config does not contain a connectionstrings section then one will
	' be created
	Friend Sub New()
		' Get the web.config settings
		WebConfigSettings.LoadWebConfig("")

		' If there was no connection string section then
		' create an empty one for us to add to
		If WebConfigSettings.ConnectionStrings Is Nothing Then
			WebConfigSettings.ConnectionStrings = New ConnectionStringsSection
		End If

	End Sub

	<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
	Friend Enum RetrievalType
		ByDirectory
	End Enum

	''' <summary>
	''' Settings are loaded from WebConfigSettings.WebConfigPath. Any other retrieval type leaves
	''' them untouched.
	''' </summary>
	Friend Sub New(ByVal appDirectory As String, ByVal rType As RetrievalType)
		If rType = RetrievalType.ByDirectory Then
			Dim appFile As New System.IO.FileInfo(WebConfigSettings.WebConfigPath)
			Dim configSettings As New WebConfigSettings(appFile)

			' If there was no connection string section then

			' create an empty one for us to add to
			If IsNothing(WebConfigSettings.ConnectionStrings) Then
				WebConfigSettings.ConnectionStrings = New ConnectionStringsSection
			End If
		End If
	End Sub

	Friend Const DatabaseServerNamePlaceholder As String = "<New Server>"
	Friend Const ConnectionNamePlaceholder As String = "<New Connection>"
	Friend Const ConnectionKeyPrefix As String = "Database"
	''' <summary>
	''' {0} is the database name and {1} a counter starting at 1.
	''' </summary>
	Friend Const DataBaseConnectionName As String = "Database{0}{1}"

	''' <summary>
	''' Returns the first unused "Database{name}{n}", compared case-insensitively. For example,
	''' DatabaseName "Sales" with "DATABASESALES1" present gives "DatabaseSales2". A null connection
	''' gives "".
	''' </summary>
	Private Function ConnectionKeyName(ByVal connection As BaseClasses.Configuration.DatabaseConnection) As String
		If IsNothing(connection) Then
			Return ""
		End If

		' Build a hashtable for existing key names
		Dim keyNames As New Hashtable

		Dim oConnection As BaseClasses.Configuration.DatabaseConnection
		' Only entries that parse are collected, so an unparseable entry's name can still be
		' generated here.
		For Each oConnection In GetConnectionList()
			If Not keyNames.Contains(BaseClasses.Utils.StringUtils.InvariantUCase(oConnection.ConnectionName)) Then
				keyNames.Add(BaseClasses.Utils.StringUtils.InvariantUCase(oConnection.ConnectionName), "")
			End If
		Next

		Dim i As Integer = 1
		Dim nextKeyName As String

		Do
			nextKeyName = String.Format(DataBaseConnectionName, connection.DatabaseName, i)
			If Not keyNames.Contains(BaseClasses.Utils.StringUtils.InvariantUCase(nextKeyName)) Then
				Exit Do
			End If
			i = i + 1
		Loop While i <= Integer.MaxValue

		Return nextKeyName
	End Function


	' Purpose:
	'   Convert a list of connection strings into a list of database connections
	'
	Friend Function GetConnectionList() As ArrayList
		' Create arraylist for the return value
		Dim al As New ArrayList

		' Keeps only names starting with "Database" in any case, and skips entries that Parse
		' returns Nothing for. With no section the list is empty.
		If Not IsNothing(WebConfigSettings.ConnectionStrings) Then
			Dim css As ConnectionStringSettingsCollection = WebConfigSettings.ConnectionStrings.ConnectionStrings
			Dim css_index As Integer

			For css_index = 0 To css.Count - 1
				Dim nextConnectionStringSetting As ConnectionStringSettings = css(css_index)

				'If the connection string setting is a database connection, then
				'translate it into a database connection size
				If nextConnectionStringSetting.Name.ToLower(System.Globalization.CultureInfo.InvariantCulture).StartsWith(ConnectionKeyPrefix.ToLower(System.Globalization.CultureInfo.InvariantCulture)) Then

					Dim dc As BaseClasses.Configuration.DatabaseConnection = BaseClasses.Configuration.DatabaseConnection.Parse(nextConnectionStringSetting.Name, nextConnectionStringSetting.ConnectionString, nextConnectionStringSetting.ProviderName, WebConfigSettings.InstalledPath)
					If Not IsNothing(dc) Then
						al.Add(dc)
					End If
				End If
			Next
		End If
		' Return the arraylist
		Return al
	End Function

	' Purpose:
	'   Retrieves a Database Connection object
	Friend Function Item(ByVal connectionName As String) As BaseClasses.Configuration.DatabaseConnection
		Dim retValue As BaseClasses.Configuration.DatabaseConnection = Nothing
		' Assumes the section exists, which the constructors guarantee. There is no prefix filter
		' here, and an unknown name returns Nothing.
		Dim css As ConnectionStringSettingsCollection = WebConfigSettings.ConnectionStrings.ConnectionStrings
		Dim connectionStringSetting As ConnectionStringSettings = css(connectionName)
		If Not IsNothing(connectionStringSetting) Then
			retValue = BaseClasses.Configuration.DatabaseConnection.Parse(connectionName, connectionStringSetting.ConnectionString, connectionStringSetting.ProviderName, WebConfigSettings.InstalledPath)
		End If
		Return retValue
	End Function

	''' <summary>
	''' Returns the first entry in config order whose server and database both match, ignoring case.
	''' </summary>
	Friend Function Item(ByVal databaseServer As String, ByVal databaseName As String) As BaseClasses.Configuration.DatabaseConnection
		If Not IsNothing(WebConfigSettings.ConnectionStrings) Then
			Dim css As ConnectionStringSettingsCollection = WebConfigSettings.ConnectionStrings.ConnectionStrings
			Dim css_index As Integer

			For css_index = 0 To css.Count - 1
				Dim nextConnectionStringSetting As ConnectionStringSettings = css(css_index)

				'If the connection string setting is a database connection, then
				'translate it into a database connection size
				If nextConnectionStringSetting.Name.ToLower(System.Globalization.CultureInfo.InvariantCulture).StartsWith(ConnectionKeyPrefix.ToLower(System.Globalization.CultureInfo.InvariantCulture)) Then

					Dim dc As BaseClasses.Configuration.DatabaseConnection = BaseClasses.Configuration.DatabaseConnection.Parse(nextConnectionStringSetting.Name, nextConnectionStringSetting.ConnectionString, nextConnectionStringSetting.ProviderName, WebConfigSettings.InstalledPath)
					' See if it is the right one

					If (Not IsNothing(dc)) AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(dc.DatabaseServer) = BaseClasses.Utils.StringUtils.InvariantUCase(databaseServer) AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(dc.DatabaseName) = BaseClasses.Utils.StringUtils.InvariantUCase(databaseName) Then
						Return dc
					End If
				End If
			Next
		End If
		Return Nothing
	End Function

	Friend Function Add(ByVal connection As BaseClasses.Configuration.DatabaseConnection) As Boolean
		If IsNothing(connection) Then
			Return False
		End If

		' Add always overwrites the caller's ConnectionName with a freshly generated key.
		connection.ConnectionName = ConnectionKeyName(connection)

		' The generated name can still exist if that entry failed to parse; it is then overwritten
		' through Update.
		If WebConfigSettings.ConnectionStrings.ConnectionStrings(connection.ConnectionName) Is Nothing Then

			Dim connectionStringSettings As ConnectionStringSettingsCollection = WebConfigSettings.ConnectionStrings.ConnectionStrings

			' Update the web.config file
			' Set the database connection
			Dim connectionString As String = connection.ToConfigurationString()
			' Removing the install path plus "\" stores file paths relative to the application.
			' For example, with InstalledPath "C:\Site", "C:\Site\App_Data\a.mdb" becomes
			' "App_Data\a.mdb".
			connectionString = connectionString.Replace(WebConfigSettings.InstalledPath & "\", "")

			Dim connectionStringSetting As New ConnectionStringSettings
			connectionStringSetting.ConnectionString = connectionString
			connectionStringSetting.Name = connection.ConnectionName
			Select Case connection.TypeOfServer
				Case BaseClasses.Configuration.DatabaseConnection.ServerType.MS_ACCESS
					connectionStringSetting.ProviderName = "System.Data.OleDb"
				Case BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER
					If connection.UsesEntityFramework Then
						connectionStringSetting.ProviderName = "System.Data.EntityClient"
					Else
						connectionStringSetting.ProviderName = "System.Data.SqlClient"
					End If
				Case BaseClasses.Configuration.DatabaseConnection.ServerType.MySQL
					connectionStringSetting.ProviderName = "MySql.Data.MySqlClient"
				Case BaseClasses.Configuration.DatabaseConnection.ServerType.Oracle
					connectionStringSetting.ProviderName = "System.Data.OracleClient"
				' Unlisted server types fall back to the OleDb provider.
				Case Else
					connectionStringSetting.ProviderName = "System.Data.OleDb"
			End Select
			connectionStringSettings.Add(connectionStringSetting)
			' Each Add saves the config file immediately.
			WebConfigSettings.UpdateWebConfig()
			Return True

		Else
			' If the key already exists then overwrite it with the new values
			Return Me.Update(connection)

		End If


	End Function

	' Updates the web.config with the supplied database connection settings
	Friend Function Update(ByVal connection As BaseClasses.Configuration.DatabaseConnection) As Boolean
		If IsNothing(connection) Then
			Return False
		End If


		' Matches the exact ConnectionName and returns False if it is absent. The provider name is
		' left unchanged.
		Dim connectionStringSetting As ConnectionStringSettings = WebConfigSettings.ConnectionStrings.ConnectionStrings(connection.ConnectionName)

		If IsNothing(connectionStringSetting) Then
			Return False
		End If

		connectionStringSetting.ConnectionString = connection.ToConfigurationString
		' Same relative-path rule as in Add.
		connectionStringSetting.ConnectionString = connectionStringSetting.ConnectionString.Replace(WebConfigSettings.InstalledPath & "\", "")

		WebConfigSettings.UpdateWebConfig()


		Return True
	End Function

	Friend Function Remove(ByVal connectionName As String) As Boolean
		Dim connectionStringSetting As ConnectionStringSettings = WebConfigSettings.ConnectionStrings.ConnectionStrings(connectionName)

		If Not connectionStringSetting Is Nothing Then
			WebConfigSettings.ConnectionStrings.ConnectionStrings.Remove(connectionStringSetting)

			' The removed setting is staged only for this save, then cleared so later saves do not
			' carry it.
			If IsNothing(WebConfigSettings.ConnectionStringsToRemove) Then
				WebConfigSettings.ConnectionStringsToRemove = New ConnectionStringsSection
			End If

			WebConfigSettings.ConnectionStringsToRemove.ConnectionStrings.Add(connectionStringSetting)
			WebConfigSettings.UpdateWebConfig()
			WebConfigSettings.ConnectionStringsToRemove = Nothing
			Return True
		End If

		Return False
	End Function

	''' <summary>
	''' Returns the last parseable "Database" entry in config order, not the first. Returns Nothing
	''' if there is none.
	''' </summary>
	Friend Function GetDefault() As BaseClasses.Configuration.DatabaseConnection
		Dim retValue As BaseClasses.Configuration.DatabaseConnection = Nothing

		Dim css As ConnectionStringSettingsCollection = WebConfigSettings.ConnectionStrings.ConnectionStrings
		Dim css_index As Integer

		For css_index = 0 To css.Count - 1
			Dim nextConnectionStringSetting As ConnectionStringSettings = css(css_index)

			'If the connection string setting is a database connection, then
			'translate it into a database connection size
			If nextConnectionStringSetting.Name.ToLower(System.Globalization.CultureInfo.InvariantCulture).StartsWith(ConnectionKeyPrefix.ToLower(System.Globalization.CultureInfo.InvariantCulture)) Then

				Dim dc As BaseClasses.Configuration.DatabaseConnection = BaseClasses.Configuration.DatabaseConnection.Parse(nextConnectionStringSetting.Name, nextConnectionStringSetting.ConnectionString, nextConnectionStringSetting.ProviderName, WebConfigSettings.InstalledPath)
				If Not IsNothing(dc) Then
					retValue = dc
				End If
			End If
		Next

		Return retValue
	End Function

	Friend Function GetSystemDatabaseList(ByVal allUpperCase As Boolean) As String()
		' 4 is the upper bound, so the array holds five names.
		Dim dbList(4) As String

		dbList(0) = "master"
		dbList(1) = "model"
		dbList(2) = "msdb"
		dbList(3) = "mssqlweb"
		dbList(4) = "tempdb"

		If allUpperCase Then
			Dim dbIndex As Integer
			For dbIndex = 0 To dbList.Length - 1
				dbList(dbIndex) = dbList(dbIndex).ToUpper(System.Globalization.CultureInfo.InvariantCulture)
			Next
		End If

		Return dbList

	End Function

End Class
End Namespace
