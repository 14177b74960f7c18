' Holds one API-key row as a plain property bag and writes it into an APIKeys table.
' InsertAPIKeyRecord builds an INSERT statement by string concatenation and hands it to
' AddEditDeleteRecord. AddEditDeleteRecord opens a fresh DBProvider over the connection string,
' runs the statement and reports whether any row changed. DBProvider creates one connection per
' instance through a SQL Server CE 3.1 provider on first use, reopens it whenever it is not open,
' and closes it after each command.
Imports GalvaVik.Designer
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider

Namespace Designer

''' <summary>
''' One APIKeys row; APIKeyId is carried here but is not in the INSERT column list.
''' </summary>
Public Class APIKeysRecord	
	Dim _APIKeyId as Integer 
	Dim _PublicKey as String 
	Dim _PrivateKey as String 
	Dim _CompanyName as String 
	Dim _FirstName as String 
	Dim _LastName as String 
	Dim _EmailAddress as String 
	Dim _WebsiteURL as String 
	Dim _Status As Boolean 
	

	Public Property APIKeyId As Integer
		Get
			Return _APIKeyId
		End Get
		Set(ByVal val As Integer)
			_APIKeyId = val
		End Set
	End Property

	Public Property PublicKey As String
		Get
			Return _PublicKey
		End Get
		Set(ByVal val As String)
			_PublicKey = val
		End Set
	End Property

	Public Property PrivateKey As String
		Get
			Return _PrivateKey
		End Get
		Set(ByVal val As String)
			_PrivateKey = val
		End Set
	End Property

	Public Property CompanyName As String
		Get
			Return _CompanyName
		End Get
		Set(ByVal val As String)
			_CompanyName = val
		End Set
	End Property

	Public Property FirstName As String
		Get
			Return _FirstName
		End Get
		Set(ByVal val As String)
			_FirstName = val
		End Set
	End Property

	Public Property LastName As String
		Get
			Return _LastName
		End Get
		Set(ByVal val As String)
			_LastName = val
		End Set
	End Property

	Public Property EmailAddress As String
		Get
			Return _EmailAddress
		End Get
		Set(ByVal val As String)
			_EmailAddress = val
		End Set
	End Property

	Public Property WebsiteURL As String
		Get
			Return _WebsiteURL
		End Get
		Set(ByVal val As String)
			_WebsiteURL = val
		End Set
	End Property

' This should be a boolean type
	Public Property Status As Boolean
		Get
			Return _Status
		End Get
		Set(ByVal val As Boolean)
			_Status = val
		End Set
	End Property

End Class

Public Module APIKeysTableUtils
	Public Function InsertAPIKeyRecord(ByVal ar as APIKeysRecord, ByVal cs As String) As Boolean
		' Text values pass through SqlText, so O'Neil is written as 'O''Neil'. A Nothing value
		' concatenates as empty text. Status is sent unquoted as 1 for True and 0 for False.
		Dim query as String = "INSERT INTO APIKeys (PublicKey, PrivateKey, CompanyName, FirstName, LastName, EmailAddress, Status, WebsiteURL) VALUES ('" & SqlText(ar.PublicKey) & "', '" & SqlText(ar.PrivateKey) & "', '" & SqlText(ar.CompanyName) & "', '" & SqlText(ar.FirstName) & "', '" & SqlText(ar.LastName) & "', '" & SqlText(ar.EmailAddress) & "'," & Convert.ToInt16(ar.Status) & ", '" & SqlText(ar.WebsiteURL) & "')"
		Return APIKeysTableUtils.AddEditDeleteRecord(query, cs)
	End Function 'InsertAPIKeyRecord()

	''' <summary>
	''' Doubles each single quote so the value stays inside its quoted literal; Nothing passes
	''' through unchanged.
	''' </summary>
	Private Function SqlText(ByVal value As String) As String
		If value Is Nothing Then Return Nothing
		Return value.Replace("'", "''")
	End Function 'SqlText

	''' <summary>
	''' Each call builds its own DBProvider, so no connection is shared between calls. Returns True
	''' only when at least one row was affected; provider exceptions propagate to the caller.
	''' </summary>
	Public Function AddEditDeleteRecord(query As String, cs As String) As Boolean
		Dim prov As DBProvider = New DBProvider(cs)
		Dim rowschanged as Integer = prov.ExecuteQuery(query)
		If rowschanged > 0 Then
		Return True
		End If
		Return False
	End Function 'AddEditDeleteRecord 
	
End Module 'APIKeysTableUtils


Public Class DBProvider
	Private _connString As String = ""
	Private _conn As IDbConnection = Nothing
	
Public Sub New(ByVal cs As String)
    _connString = cs
End Sub
' (GetConnection) 
	Public Function GetConnection() As IDbConnection
		Try
			'Creates connection if it is not created intially
			If _conn Is Nothing Then
				' Created on the first call only; later calls reuse the same connection object.
				_conn = GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.GetConnection(GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion.Version_3_1, _connString)
			End If
			
			
			
			'checks if connection is open or not
			If _conn.State <> ConnectionState.Open Then
				_conn.Open()
			End If
		Catch x As Exception
			' Any failure is rethrown as a plain Exception carrying only the original message.
			Throw New Exception(x.Message) 'Throws error if connection fails
		End Try
		
		Return _conn
	End Function 'GetConnection 
	Public Function ExecuteQuery(query As String) As Integer
		' Check whether connection is valid
		Dim rowschanged As Integer = 0
		Dim con As IDbConnection = GetConnection()
		Try
			Dim cmd As IDbCommand = GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.GetCommand(GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion.Version_3_1, query, con)
			
			rowschanged = cmd.ExecuteNonQuery()
		Catch x As Exception
			Throw New Exception(x.Message)
		Finally
			' Runs after success or failure, so the next GetConnection finds the state not Open
			' and reopens the same object.
			con.Close()
		End Try
		
		Return rowschanged
	End Function 'ExecuteQuery 
	
	End Class  
End Namespace
