' Maps a generic ADO.NET connection to one of several provider families and builds the matching
' provider objects for it. The families are SQL Server client, Oracle client, OLE DB, ODBC and
' MySQL, plus a SQL CE path handed to SqlCEProvider. GetConnectionType is the hub: GetCommand,
' GetParameterType, GetParameter, GetParameterValue, GetDataAdapter and GetColumnValueFromReader
' each classify the connection first and then pick a concrete class or conversion for that family.
' A connection comes either from a type plus a string (GetConnection) or from a named entry in
' ApplicationSettings.Current (GetConnectionByName). The usual sequence is connection, then
' command, then parameters typed by GetParameterType and valued through SetParameterValue, then a
' data adapter filled with FillDataAdapter; unrecognized providers mostly yield Nothing or zero
' rather than an exception.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports MySql.Data.MySqlClient
Imports System.Data.Odbc
Imports BaseClasses.Configuration

Namespace Data.SqlProvider

    ''' <summary>
    ''' Every member is Shared and the class keeps no fields, so no instance or setup is needed and
    ''' calls share no state between them.
    ''' </summary>
    Public Class SqlProvider


        ''' <summary>
        ''' Gets the enumerated connection type corresponding to the given 
        ''' IDbConnection object.
        ''' </summary>
        ''' 
        Public Shared Function GetConnectionType(ByVal dbConnection As IDbConnection) _
                         As DatabaseConnection.ConnectionType

            ' The TypeOf tests run in a fixed order and the first match wins; a connection
            ' matching none of the provider classes, and failing the SqlCEProvider check, ends as
            ' UNKNOWN.
            Dim connectionType As DatabaseConnection.ConnectionType

            ' TypeOf is False for Nothing, so a Nothing connection fails every class test here and
            ' goes on to the SqlCEProvider.IsSqlCEConnection call.
            If TypeOf dbConnection Is SqlClient.SqlConnection Then
                connectionType = DatabaseConnection.ConnectionType.SQLCLIENT
            ElseIf TypeOf dbConnection Is OracleClient.OracleConnection Then
                connectionType = DatabaseConnection.ConnectionType.ORACLECLIENT
            ElseIf TypeOf dbConnection Is OleDb.OleDbConnection Then
                connectionType = DatabaseConnection.ConnectionType.OLEDB
            ElseIf TypeOf dbConnection Is Odbc.OdbcConnection Then
                connectionType = DatabaseConnection.ConnectionType.ODBC
            ElseIf TypeOf dbConnection Is MySql.Data.MySqlClient.MySqlConnection Then
                connectionType = DatabaseConnection.ConnectionType.MYSQLCLIENT
            ElseIf SqlCEProvider.IsSqlCEConnection(dbConnection) Then
                If SqlCEProvider.IsSqlCEConnection(dbConnection) Then
                    connectionType = DatabaseConnection.ConnectionType.SQLCECLIENT
                Else
                    connectionType = DatabaseConnection.ConnectionType.UNKNOWN
                End If
            Else
                connectionType = DatabaseConnection.ConnectionType.UNKNOWN
            End If

            ' Callers compare this value against specific members, so UNKNOWN is what sends them
            ' into their Case Else or final Else paths.
            Return connectionType
        End Function

        ''' <summary>
        ''' Finds the connection string with the given name and returns it.
        ''' </summary>
        ''' <param name="connectionName">The connection to return.</param>
        Public Shared Function GetConnectionString(ByVal connectionName As String) As String
            Dim connectionString As String
            ' The lookup goes through the shared ApplicationSettings.Current instance, the same
            ' source GetConnectionByName reads for both the type and the string.
            connectionString = ApplicationSettings.Current.GetConnectionString(connectionName)
            Return connectionString
        End Function

        ''' <summary>
        ''' Compares two connection strings.  This function will return true
        ''' if the strings are the same.  A flag can be set to compare the
        ''' strings exactly, or to compare them as connection strings.
        ''' </summary>
        ''' <param name="strA">The first connection string.</param>
        ''' <param name="strB">The second connection string.</param>
        ''' <returns>True, if the connection string are equal, False otherwise.</returns>
        ''' 
        Public Shared Function CompareConnectionStrings(ByVal strA As String, _
                                                        ByVal strB As String) _
                                                        As Boolean

            Dim connA As DatabaseConnection
            Dim connB As DatabaseConnection

            ' Both strings go through DatabaseConnection.Parse, so they are compared as parsed
            ' connection settings rather than as raw text, and the same placeholder name "none" is
            ' used for both so the only input that differs is the string.
            connA = DatabaseConnection.Parse("none", strA)

            connB = DatabaseConnection.Parse("none", strB)

            ' CompareTo returns zero for equal settings; any other result, positive or negative,
            ' gives False.
            If connA.CompareTo(connB) = 0 Then
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Gets a database connection corresponding to the ConnectionType that
        ''' is passed in.
        ''' </summary>
        ''' <param name="typeOfConnection"></param>
        ''' <param name="connectionString"></param>
        ''' <returns></returns>
        ''' 
        Public Shared Function GetConnection(ByVal typeOfConnection As DatabaseConnection.ConnectionType, ByVal connectionString As String) As System.Data.IDbConnection

            ' Starts as Nothing so a type that no Case handles, such as UNKNOWN, returns Nothing.
            ' The constructors only create the object; opening and disposing the connection stay
            ' with the caller.
            Dim dbConnection As System.Data.IDbConnection = Nothing

            Select Case typeOfConnection
                Case DatabaseConnection.ConnectionType.OLEDB
                    dbConnection = New System.Data.OleDb.OleDbConnection(connectionString)

                Case DatabaseConnection.ConnectionType.ORACLECLIENT
                    dbConnection = New System.Data.OracleClient.OracleConnection(connectionString)

                Case DatabaseConnection.ConnectionType.SQLCLIENT
                    dbConnection = New System.Data.SqlClient.SqlConnection(connectionString)

                Case DatabaseConnection.ConnectionType.SQLCECLIENT
                    ' SQL CE connections are built by SqlCEProvider from the same connection
                    ' string.
                    dbConnection = SqlCEProvider.GetSqlCEConnection(connectionString)

                Case DatabaseConnection.ConnectionType.ODBC
                    dbConnection = New System.Data.Odbc.OdbcConnection(connectionString)

                Case DatabaseConnection.ConnectionType.MYSQLCLIENT
                    dbConnection = New MySql.Data.MySqlClient.MySqlConnection(connectionString)

            End Select

            Return dbConnection
        End Function

        ''' <summary>
        ''' Gets a database connection corresponding to the connection name passed in.
        ''' </summary>
        ''' <param name="connectionName">The connection to be retrieved.</param>
        ''' <returns>The connection.</returns>
        ''' 
        Public Shared Function GetConnectionByName(ByVal connectionName As String) _
                                                   As System.Data.IDbConnection

            Dim dbConnection As System.Data.IDbConnection
            Dim connectionType As DatabaseConnection.ConnectionType
            Dim connectionString As String

            ' get the connection type
            connectionType = ApplicationSettings.Current.GetConnectionType(connectionName)

            ' get the connection string
            connectionString = ApplicationSettings.Current.GetConnectionString(connectionName)

            ' If the configured type is one GetConnection has no Case for, the result is Nothing,
            ' and so is this method's return.
            dbConnection = GetConnection(connectionType, connectionString)

            Return dbConnection
        End Function

        ''' <summary>
        ''' Gets a database command.
        ''' </summary>
        ''' <param name="dbCommandString"></param>
        ''' <param name="dbConnection"></param>
        ''' <returns></returns>
        ''' 
        Public Shared Function GetCommand(ByVal dbCommandString As String, _
                                          ByVal dbConnection As System.Data.IDbConnection) _
                                          As System.Data.IDbCommand

            ' For each provider a Nothing command text yields an empty command already bound to
            ' the connection, left for the caller to fill in CommandText; otherwise text and
            ' connection go to the constructor together. The CType casts rely on the connection
            ' being the class that GetConnectionType just detected on the same object.
            Dim dbCommand As System.Data.IDbCommand

            Select Case GetConnectionType(dbConnection)
                Case DatabaseConnection.ConnectionType.SQLCLIENT
                    If dbCommandString Is Nothing Then
                        dbCommand = New SqlClient.SqlCommand
                        dbCommand.Connection = CType(dbConnection, SqlClient.SqlConnection)
                    Else
                        dbCommand = New SqlClient.SqlCommand(dbCommandString, CType(dbConnection, SqlClient.SqlConnection))
                    End If

                Case DatabaseConnection.ConnectionType.SQLCECLIENT
                    ' The connection and the command text are passed on, in that order, to
                    ' SqlCEProvider, which builds the command.
                    dbCommand = SqlCEProvider.GetSqlCECommand(dbConnection, dbCommandString)

                Case DatabaseConnection.ConnectionType.ORACLECLIENT
                    If dbCommandString Is Nothing Then
                        dbCommand = New OracleClient.OracleCommand
                        dbCommand.Connection = CType(dbConnection, OracleClient.OracleConnection)
                    Else
                        dbCommand = New OracleClient.OracleCommand(dbCommandString, CType(dbConnection, OracleClient.OracleConnection))
                    End If

                Case DatabaseConnection.ConnectionType.OLEDB
                    If dbCommandString Is Nothing Then
                        dbCommand = New OleDb.OleDbCommand
                        dbCommand.Connection = CType(dbConnection, OleDb.OleDbConnection)
                    Else
                        dbCommand = New OleDb.OleDbCommand(dbCommandString, CType(dbConnection, OleDb.OleDbConnection))
                    End If

                Case DatabaseConnection.ConnectionType.ODBC
                    If dbCommandString Is Nothing Then
                        dbCommand = New Odbc.OdbcCommand
                        dbCommand.Connection = CType(dbConnection, Odbc.OdbcConnection)
                    Else
                        dbCommand = New Odbc.OdbcCommand(dbCommandString, CType(dbConnection, Odbc.OdbcConnection))
                    End If

                Case DatabaseConnection.ConnectionType.MYSQLCLIENT
                    If dbCommandString Is Nothing Then
                        dbCommand = New MySql.Data.MySqlClient.MySqlCommand
                        dbCommand.Connection = CType(dbConnection, MySql.Data.MySqlClient.MySqlConnection)
                    Else
                        dbCommand = New MySql.Data.MySqlClient.MySqlCommand(dbCommandString, CType(dbConnection, MySql.Data.MySqlClient.MySqlConnection))
                    End If

                Case Else
                    ' An UNKNOWN connection gives Nothing, so callers have to check the result
                    ' before setting CommandText or adding parameters.
                    dbCommand = Nothing
            End Select

            Return dbCommand
        End Function


        ''' <summary>
        ''' Converts an XmlDbType string to the specific Db Provider type.
        ''' </summary>
        ''' <param name="dbType">A string from the XmlDbType enumeration.</param>
        ''' <param name="dbConnection">TypeReturns an Object containing the correct type for the Db Provider.</param>
        ''' <returns></returns>
        ''' 
        Public Shared Function GetParameterType(ByVal dbType As String, _
                                           ByVal dbConnection As System.Data.IDbConnection) As Object

            ' The type name is turned into the provider's own type enum, returned boxed as Object
            ' so one signature covers every provider; the value matches what GetParameter casts
            ' paramType to, and what GetParameterValue and SetParameterValue read with CInt, for
            ' the same connection.
            Select Case GetConnectionType(dbConnection)

                ' SQL CE shares the SqlDbType mapping with SqlClient, which is why
                ' GetParameterValue also handles these two connection types together.
                Case DatabaseConnection.ConnectionType.SQLCLIENT, DatabaseConnection.ConnectionType.SQLCECLIENT
                    Return BaseClasses.Data.DataTypes.DbTypeToSqlDbType(dbType)

                Case DatabaseConnection.ConnectionType.ORACLECLIENT
                    Return BaseClasses.Data.DataTypes.DbTypeToOracleType(dbType)

                Case DatabaseConnection.ConnectionType.OLEDB
                    ' How to we determine the type of the BD file from the 
                    ' connection string?   

                    Dim connectionString As String = dbConnection.ConnectionString
                    Dim connection As BaseClasses.Configuration.DatabaseConnection

                    ' OLE DB strings can point at different kinds of server, so the string is
                    ' parsed to learn TypeOfServer, which the OLE DB mapping takes as its second
                    ' argument; the connection name passed is only a placeholder.
                    connection = BaseClasses.Configuration.DatabaseConnection.Parse("tmpConnectionName", connectionString)
                    If Not IsNothing(connection) Then
                        ' When Parse returns a connection its server type is used; otherwise
                        ' execution drops to the mapping with ServerType.UNKNOWN below.
                        Return DataTypes.DbTypeToOleDbType(dbType, connection.TypeOfServer)
                    End If

                    ' default.
                    Return DataTypes.DbTypeToOleDbType(dbType, DatabaseConnection.ServerType.UNKNOWN)

                Case DatabaseConnection.ConnectionType.ODBC

                    Dim connectionString As String = dbConnection.ConnectionString
                    Dim connection As BaseClasses.Configuration.DatabaseConnection

                    ' Same parse-then-map scheme as the OLE DB branch, using the ODBC mapping and
                    ' falling back to ServerType.UNKNOWN when Parse yields Nothing.
                    connection = BaseClasses.Configuration.DatabaseConnection.Parse("tmpConnectionName", connectionString)
                    If Not IsNothing(connection) Then
                        Return DataTypes.DbTypeToOdbcType(dbType, connection.TypeOfServer)
                    End If

                    ' default.
                    Return DataTypes.DbTypeToOdbcType(dbType, DatabaseConnection.ServerType.UNKNOWN)

                Case DatabaseConnection.ConnectionType.MYSQLCLIENT
                    ' MySQL, like SqlClient and Oracle, maps from the type name alone with no
                    ' server detection.
                    Return DataTypes.DbTypeToMySqlType(dbType)

            End Select
        End Function

        ''' <summary>
        ''' Gets a DbParameter.
        ''' </summary>
        ''' <param name="dbParamString">The param's string reference.</param>
        ''' <param name="paramType">The DbType of the param</param>
        ''' <param name="dbConnection">The connection the param will be attached to.</param>
        ''' <returns>The parameter.</returns>
        ''' 
        Public Shared Function GetParameter(ByVal dbParamString As String, _
                                            ByVal paramType As Object, _
                                            ByVal dbConnection As System.Data.IDbConnection) _
                                            As System.Data.IDataParameter

            ' paramType is expected to hold the enum of the detected provider, as GetParameterType
            ' returns it. For example, on a SqlClient connection a boxed SqlDbType.Int with name
            ' "@id" becomes New SqlParameter("@id", SqlDbType.Int).
            Dim dbParam As System.Data.IDataParameter

            Select Case GetConnectionType(dbConnection)
                Case DatabaseConnection.ConnectionType.SQLCLIENT
                    dbParam = New SqlClient.SqlParameter(dbParamString, CType(paramType, SqlDbType))

                Case DatabaseConnection.ConnectionType.SQLCECLIENT
                    ' SQL CE parameter creation is handed to SqlCEProvider with the type left as
                    ' an Object.
                    dbParam = SqlCEProvider.GetSqlCEParameter(dbParamString, paramType)

                Case DatabaseConnection.ConnectionType.ORACLECLIENT
                    dbParam = New OracleClient.OracleParameter(dbParamString, CType(paramType, OracleClient.OracleType))

                Case DatabaseConnection.ConnectionType.OLEDB
                    dbParam = New OleDb.OleDbParameter(dbParamString, CType(paramType, OleDb.OleDbType))

                Case DatabaseConnection.ConnectionType.ODBC
                    dbParam = New Odbc.OdbcParameter(dbParamString, CType(paramType, Odbc.OdbcType))

                Case DatabaseConnection.ConnectionType.MYSQLCLIENT
                    dbParam = New MySql.Data.MySqlClient.MySqlParameter(dbParamString, CType(paramType, MySql.Data.MySqlClient.MySqlDbType))

                Case Else
                    ' An UNKNOWN connection gives Nothing instead of a parameter.
                    dbParam = Nothing
            End Select

            Return dbParam
        End Function

        ''' <summary>
        ''' Gets the value of a parameter based on its type.
        ''' </summary>
        ''' <param name="paramType"></param>
        ''' <param name="value"></param>
        ''' <param name="dbConnection"></param>
        ''' <returns></returns>
        ''' 
        Public Shared Function GetParameterValue(ByVal paramType As Object, _
                                                 ByVal value As Object, _
                                                 ByVal dbConnection As System.Data.IDbConnection) As Object

            ' SqlClient won't accept a non-string value when the param is declared as a string.
            If Not GetType(String).IsInstanceOfType(value) Then
                ' Non-string values, including Nothing, are returned untouched; for example a
                ' boxed Integer 42 comes back as 42. Only strings are parsed into typed values
                ' below.
                Return value
            End If

            ' Starts as Nothing; each provider branch below replaces it with the parsed or
            ' original value.
            Dim returnValue As Object = Nothing

            ' paramType is read with CInt, so it must be a boxed enum or number, and the number is
            ' matched only against the enum of the detected provider; the same integer can name a
            ' different type under another provider's enum.
            If GetConnectionType(dbConnection) = DatabaseConnection.ConnectionType.SQLCLIENT _
                Or GetConnectionType(dbConnection) = DatabaseConnection.ConnectionType.SQLCECLIENT Then

                ' Parsing failures are not caught here, so malformed text throws from the Parse
                ' call straight out to the caller.
                Select Case CInt(paramType)
                    Case System.Data.SqlDbType.DateTime, System.Data.SqlDbType.SmallDateTime, System.Data.SqlDbType.DateTime2
                        ' DateTime.Parse uses the current culture, so the same text can give
                        ' different dates, or throw, under different culture settings.
                        returnValue = System.DateTime.Parse(value.ToString())

                    Case System.Data.SqlDbType.DateTimeOffset
                        returnValue = System.DateTimeOffset.Parse(value.ToString())

                    Case System.Data.SqlDbType.Time
                        ' Only the time of day is kept, as a TimeSpan; any date part in the string
                        ' is dropped.
                        returnValue = System.DateTime.Parse(value.ToString()).TimeOfDay   ' SqlTime is not supported by the SqlClient Provider.

                    Case System.Data.SqlDbType.UniqueIdentifier
                        ' SqlGuid.Parse reads the string as a GUID, and the plain Guid from its
                        ' Value is what gets stored.
                        Dim guid As System.Data.SqlTypes.SqlGuid = System.Data.SqlTypes.SqlGuid.Parse(value.ToString())
                        If IsNothing(guid) Then Exit Select
                        returnValue = guid.Value

                    Case System.Data.SqlDbType.Timestamp
                        ' The text is parsed as Int64 and turned into eight bytes, reversed on
                        ' little-endian machines so the most significant byte comes first.
                        ' Example: "1" gives 01 00 00 00 00 00 00 00 from GetBytes on a
                        ' little-endian machine, reversed to 00 00 00 00 00 00 00 01.
                        Dim stamp As Byte() = System.BitConverter.GetBytes(System.Int64.Parse(value.ToString()))
                        If System.BitConverter.IsLittleEndian Then System.Array.Reverse(stamp)
                        returnValue = stamp

                    Case Else
                        ' Any other SQL type receives the string unchanged and leaves conversion
                        ' to the provider.
                        returnValue = value
                End Select

            ElseIf GetConnectionType(dbConnection) = DatabaseConnection.ConnectionType.ORACLECLIENT Then
                ' Oracle date and day-to-second interval strings are parsed into the OracleClient
                ' structures; other Oracle types keep the string.
                Select Case CInt(paramType)
                    Case System.Data.OracleClient.OracleType.DateTime
                        returnValue = System.Data.OracleClient.OracleDateTime.Parse(value.ToString())
                    Case System.Data.OracleClient.OracleType.IntervalDayToSecond
                        returnValue = System.Data.OracleClient.OracleTimeSpan.Parse(value.ToString())
                    Case Else
                        returnValue = value
                End Select

            ElseIf GetConnectionType(dbConnection) = DatabaseConnection.ConnectionType.OLEDB Then

                ' The integer is converted implicitly to OleDbType; only Date and Guid strings are
                ' parsed, every other type keeps the string.
                Dim dbType As System.Data.OleDb.OleDbType = CInt(paramType)
                Select Case dbType

                    Case System.Data.OleDb.OleDbType.Date
                        returnValue = System.DateTime.Parse(value.ToString())

                    Case System.Data.OleDb.OleDbType.Guid
                        ' The string is parsed with SqlGuid.Parse, as in the SQL branch, and the
                        ' plain Guid from its Value is stored.
                        Dim guid As System.Data.SqlTypes.SqlGuid = System.Data.SqlTypes.SqlGuid.Parse(value.ToString())
                        If Not IsNothing(guid) Then
                            returnValue = guid.Value
                        End If

                    Case Else
                        returnValue = value
                End Select

            ElseIf GetConnectionType(dbConnection) = DatabaseConnection.ConnectionType.ODBC Then

                ' For ODBC only DateTime strings are parsed; every other ODBC type keeps the
                ' string.
                Dim dbType As System.Data.Odbc.OdbcType = CInt(paramType)
                Select Case dbType

                    Case System.Data.Odbc.OdbcType.DateTime
                        returnValue = System.DateTime.Parse(value.ToString())

                    Case Else
                        returnValue = value
                End Select

            ElseIf GetConnectionType(dbConnection) = DatabaseConnection.ConnectionType.MYSQLCLIENT Then

                ' For MySQL only DateTime strings are parsed; every other MySQL type keeps the
                ' string.
                Dim dbType As MySql.Data.MySqlClient.MySqlDbType = CInt(paramType)
                Select Case dbType

                    Case MySql.Data.MySqlClient.MySqlDbType.DateTime
                        returnValue = System.DateTime.Parse(value.ToString())

                    Case Else
                        returnValue = value
                End Select
            Else
                ' For a connection of UNKNOWN type, a string value comes back as Nothing rather
                ' than as the original string.
                Return Nothing
            End If

            ' Return <nothing> to use DBNull instead
            Return returnValue
        End Function

        ''' <summary>
        ''' Sets the parameter's value.
        ''' </summary>
        ''' <param name="param"></param>
        ''' <param name="paramType"></param>
        ''' <param name="value"></param>
        ''' <param name="dbConnection"></param>
        ''' 
        Public Shared Sub SetParameterValue(ByVal param As System.Data.IDataParameter, _
                                            ByVal paramType As Object, _
                                            ByVal value As Object, _
                                            ByVal dbConnection As System.Data.IDbConnection)

            ' Nothing becomes DBNull.Value. A string always goes through GetParameterValue, even
            ' "", while a non-string whose ToString gives "" becomes DBNull.Value; so an empty
            ' string for a DateTime parameter reaches DateTime.Parse.
            Dim paramValue As Object
            If Not IsNothing(value) AndAlso _
                (GetType(String).IsInstanceOfType(value) OrElse _
                 Not value.ToString() = "") Then
                paramValue = GetParameterValue(paramType, value, dbConnection)
            Else
                paramValue = DBNull.Value
            End If


            ' The branch is chosen by the parameter's own class, not by the connection, except for
            ' the SQL CE branch at the end, which checks both.
            If TypeOf param Is OleDb.OleDbParameter Then

                ' OleDbParameter values are always bound positionally.  The parameter
                ' position is set when it is created, through a call to GetParameter().
                param.Value = paramValue

            ElseIf TypeOf param Is SqlClient.SqlParameter Then

                ' The check uses the original value, not paramValue: a DateTime is not a string,
                ' so GetParameterValue returned it unchanged, and here it is cut down to a
                ' TimeSpan for a Time parameter. Example: a DateTime at 14:05:09.750 formats as
                ' "14:05:09" and parses to TimeSpan 14:05:09, losing the date and the fraction.
                If (CInt(paramType) = SqlDbType.Time) _
                 AndAlso (TypeOf value Is DateTime) Then
                    param.Value = System.TimeSpan.Parse(CDate(value).ToString("HH:mm:ss"))
                Else
                    param.Value = paramValue
                End If

            ElseIf TypeOf param Is OracleClient.OracleParameter Then
                ' The value is assigned before the size adjustment below.
                param.Value = paramValue

                ' When a LongRaw or LongVarChar parameter carries DBNull.Value, its Size is set to
                ' 1 after the value is assigned.
                If (CInt(paramType) = OracleClient.OracleType.LongRaw _
                        OrElse CInt(paramType) = OracleClient.OracleType.LongVarChar) _
                            AndAlso paramValue Is DBNull.Value Then
                    CType(param, OracleClient.OracleParameter).Size = 1
                End If

            ElseIf TypeOf param Is Odbc.OdbcParameter Then
                ' ODBC parameters take the converted value with no further adjustment.
                param.Value = paramValue

            ElseIf TypeOf param Is MySql.Data.MySqlClient.MySqlParameter Then
                ' MySQL Time parameters get the same DateTime-to-TimeSpan cut as SqlClient,
                ' through the same "HH:mm:ss" format.
                If (CInt(paramType) = MySql.Data.MySqlClient.MySqlDbType.Time) _
                 AndAlso (TypeOf value Is DateTime) Then
                    param.Value = System.TimeSpan.Parse(CDate(value).ToString("HH:mm:ss"))
                Else
                    param.Value = paramValue
                End If


            ElseIf SqlCEProvider.IsSqlCEConnection(dbConnection) AndAlso _
                   SqlCEProvider.IsSqlCEParameter(param) Then
                ' SQL CE is tried last and needs both the connection and the parameter to be
                ' recognized by SqlCEProvider; a parameter that fits no branch is left without a
                ' value.
                param.Value = paramValue

            End If
        End Sub

        ''' <summary> 
        ''' Converts the "@" symbol preceding parameters names to the appropriate 
        ''' symbol for the Db Provider.
        ''' </summary>
        ''' <param name="command"></param>
        ''' 
        Public Shared Sub SubstituteParameterNames(ByVal command As System.Data.IDbCommand)
            ' default parameters in SqlClient have an @

        End Sub

        ''' <summary>
        ''' Returns a DataAdapter.
        ''' </summary>
        ''' <param name="command">The command.</param>
        ''' <param name="dbConnection">The connection.</param>
        ''' <returns>The data adapter.</returns>
        ''' 
        Public Shared Function GetDataAdapter(ByVal command As System.Data.IDbCommand, _
                                              ByVal dbConnection As System.Data.IDbConnection) _
                                              As System.Data.IDataAdapter

            ' The command must already be the command class of the detected provider, because each
            ' constructor receives it through CType; the new adapter takes that command as its
            ' select command.
            Dim da As System.Data.IDataAdapter

            Select Case GetConnectionType(dbConnection)
                Case DatabaseConnection.ConnectionType.SQLCLIENT
                    da = New SqlDataAdapter(CType(command, SqlClient.SqlCommand))

                Case DatabaseConnection.ConnectionType.SQLCECLIENT
                    ' SQL CE adapters are built by SqlCEProvider from the command.
                    da = SqlCEProvider.GetSqlCEDataAdapter(command)

                Case DatabaseConnection.ConnectionType.ORACLECLIENT
                    da = New OracleClient.OracleDataAdapter(CType(command, OracleClient.OracleCommand))

                Case DatabaseConnection.ConnectionType.OLEDB
                    da = New OleDb.OleDbDataAdapter(CType(command, OleDb.OleDbCommand))

                Case DatabaseConnection.ConnectionType.ODBC
                    da = New Odbc.OdbcDataAdapter(CType(command, Odbc.OdbcCommand))

                Case DatabaseConnection.ConnectionType.MYSQLCLIENT
                    da = New MySql.Data.MySqlClient.MySqlDataAdapter(CType(command, MySql.Data.MySqlClient.MySqlCommand))

                Case Else
                    ' An UNKNOWN connection gives Nothing, which FillDataAdapter would treat as an
                    ' unrecognized adapter.
                    da = Nothing
            End Select

            Return da
        End Function


        ''' <summary>
        ''' Calls the DataAdapter.Fill() method associated with the given
        ''' DataAdapter.
        ''' </summary>
        ''' <returns></returns>
        '''
        Public Shared Function FillDataAdapter(ByVal da As System.Data.IDataAdapter, _
                                               ByVal ds As DataSet, _
                                               ByVal startRecord As Integer, _
                                               ByVal batchSize As Integer, _
                                               ByVal tableName As String) As Integer
            ' The provider is chosen by the adapter's class, not by a connection. Each Fill skips
            ' startRecord rows, adds at most batchSize rows to table tableName in ds, and returns
            ' the number added. Example: startRecord 20 and batchSize 10 load the twenty-first to
            ' thirtieth rows and return 10; a batchSize of 0 means all rows after the start.
            Dim rowCount As Integer

            If TypeOf da Is SqlDataAdapter Then
                rowCount = CType(da, SqlDataAdapter).Fill(ds, startRecord, batchSize, tableName)

            ElseIf TypeOf da Is OracleDataAdapter Then
                rowCount = CType(da, OracleDataAdapter).Fill(ds, startRecord, batchSize, tableName)

            ElseIf TypeOf da Is OleDbDataAdapter Then
                rowCount = CType(da, OleDbDataAdapter).Fill(ds, startRecord, batchSize, tableName)

            ElseIf TypeOf da Is Odbc.OdbcDataAdapter Then
                rowCount = CType(da, Odbc.OdbcDataAdapter).Fill(ds, startRecord, batchSize, tableName)

            ElseIf TypeOf da Is MySql.Data.MySqlClient.MySqlDataAdapter Then
                rowCount = CType(da, MySql.Data.MySqlClient.MySqlDataAdapter).Fill(ds, startRecord, batchSize, tableName)

            ElseIf SqlCEProvider.IsInstanceOfType(da) Then
                ' SQL CE adapters are filled through SqlCEProvider.GetRows with the same paging
                ' arguments.
                rowCount = SqlCEProvider.GetRows(da, ds, startRecord, batchSize, tableName)

            Else
                ' An unrecognized adapter, including Nothing, fills nothing and reports zero rows.
                rowCount = 0
            End If

            Return rowCount
        End Function

        ''' <summary>
        ''' Gets the value of the given column from a data reader, using the
        ''' getter that matches the column's provider data type.
        ''' </summary>
        ''' <remarks>Marking this Obsolete.  In 1.1 Reader.GetValue() should be "oledb-type agnostic."</remarks>
        <Obsolete("This function will be removed from future versions.", False)> _
        Public Shared Function GetColumnValueFromReader(ByVal reader As System.Data.IDataReader, _
                                                        ByVal col As Int32, _
                                                        ByVal dbConnection As IDbConnection) _
                                                        As Object

            ' Stays Nothing when the column is NULL: Exit Try skips to the Return at the end, so
            ' callers get Nothing rather than DBNull.Value.
            Dim value As Object = Nothing

            Try
                Dim typeName As String

                If GetConnectionType(dbConnection) = DatabaseConnection.ConnectionType.SQLCLIENT Then

                    ' BINARY, IMAGE, OR TIMESTAMP 
                    ' BIT 
                    ' VARCHAR, CHAR, TEXT, NCHAR, OR NTEXT 
                    ' DECIMAL, NUMERIC, OR MONEY 
                    ' UNIQUEIDENTIFIER 
                    ' VARIANT

                    Dim sqlDataReader As SqlClient.SqlDataReader = CType(reader, SqlClient.SqlDataReader)
                    ' The server's type name is upper-cased with the invariant culture, and each
                    ' Case upper-cases the enum name the same way, so a reported "varchar" becomes
                    ' "VARCHAR" and matches SqlDbType.VarChar.
                    typeName = sqlDataReader.GetDataTypeName(col)

                    ' Don't try something as foolish as getting a value from a NULL column.
                    If sqlDataReader.IsDBNull(col) Then
                        Exit Try
                    End If

                    Select Case typeName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)

                        ' Binary, Image, Timestamp and VarBinary columns are all read as SqlBinary
                        ' and returned as byte arrays through Value.
                        Case SqlDbType.Binary.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            value = sqlDataReader.GetSqlBinary(col).Value
                        Case SqlDbType.BigInt.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            value = sqlDataReader.GetInt64(col)
                        Case SqlDbType.Bit.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            value = sqlDataReader.GetBoolean(col)
                        ' DateTime and SmallDateTime both come back as DateTime; Decimal, Money
                        ' and SmallMoney all come back as Decimal.
                        Case SqlDbType.DateTime.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            value = sqlDataReader.GetDateTime(col)
                        Case SqlDbType.Decimal.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            value = sqlDataReader.GetDecimal(col)
                        Case SqlDbType.Float.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            value = sqlDataReader.GetDouble(col)
                        Case SqlDbType.Image.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            value = sqlDataReader.GetSqlBinary(col).Value
                        Case SqlDbType.Int.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            value = sqlDataReader.GetInt32(col)
                        Case SqlDbType.Money.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            value = sqlDataReader.GetDecimal(col)
                        Case SqlDbType.Real.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            value = sqlDataReader.GetFloat(col)
                        Case SqlDbType.SmallDateTime.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            value = sqlDataReader.GetDateTime(col)
                        Case SqlDbType.SmallInt.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            value = sqlDataReader.GetInt16(col)
                        Case SqlDbType.SmallMoney.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            value = sqlDataReader.GetDecimal(col)
                        Case SqlDbType.Timestamp.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            value = sqlDataReader.GetSqlBinary(col).Value
                        Case SqlDbType.TinyInt.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            value = sqlDataReader.GetByte(col)
                        Case SqlDbType.UniqueIdentifier.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            ' GUID columns are returned as strings, not as Guid values.
                            value = sqlDataReader.GetGuid(col).ToString()
                        Case SqlDbType.VarBinary.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            value = sqlDataReader.GetSqlBinary(col).Value
                        Case SqlDbType.Variant.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "SQL_VARIANT"
                            value = sqlDataReader.GetValue(col)
                        Case SqlDbType.Char.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             SqlDbType.VarChar.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             SqlDbType.Text.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             SqlDbType.NChar.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             SqlDbType.NVarChar.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             SqlDbType.NText.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            ' All the character types, fixed or variable, ANSI or Unicode, are
                            ' read with GetString.
                            value = sqlDataReader.GetString(col)

                        Case Else
                            Dim msgFormat As String = "SqlProvider.GetColumnValueFromReader().  " & _
                                                      "Unsupported SQL Server column type: {0}."
                            Dim msgStr As String = String.Format(msgFormat, typeName)
                            ' Any type name not listed, for example "XML" or "DATE", throws here,
                            ' and the outer Catch wraps this exception in turn.
                            Throw New Exception(msgStr)
                    End Select

                ElseIf GetConnectionType(dbConnection) = DatabaseConnection.ConnectionType.OLEDB Then

                    Dim oleDbDataReader As OleDb.OleDbDataReader = CType(reader, OleDb.OleDbDataReader)
                    ' The OLE DB reader reports names such as DBTYPE_I4, so each Case lists both
                    ' the OleDbType enum name and the matching DBTYPE_ form.
                    typeName = oleDbDataReader.GetDataTypeName(col)

                    ' Don't try something as foolish as getting a value from a NULL column.
                    If oleDbDataReader.IsDBNull(col) Then
                        Exit Try
                    End If

                    Select Case typeName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)

                        Case System.Data.OleDb.OleDbType.BigInt.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "DBTYPE_I8"
                            value = oleDbDataReader.GetInt64(col)

                        Case System.Data.OleDb.OleDbType.Binary.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            ' Binary, LongVarBinary and VarBinary columns are read with GetValue,
                            ' so the result is whatever boxed object the OLE DB reader gives.
                            value = oleDbDataReader.GetValue(col)

                        Case System.Data.OleDb.OleDbType.Boolean.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "DBTYPE_BOOL"
                            value = oleDbDataReader.GetBoolean(col)

                        Case System.Data.OleDb.OleDbType.Currency.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "DBTYPE_CY"
                            value = oleDbDataReader.GetDecimal(col)

                        Case System.Data.OleDb.OleDbType.Date.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "DBTYPE_DATE", _
                             "DBTYPE_DBTIMESTAMP"
                            value = oleDbDataReader.GetDateTime(col)

                        Case System.Data.OleDb.OleDbType.Decimal.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "DBTYPE_DECIMAL"
                            value = oleDbDataReader.GetDecimal(col)

                        Case System.Data.OleDb.OleDbType.Double.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "DBTYPE_R8"
                            value = oleDbDataReader.GetDouble(col)

                        Case System.Data.OleDb.OleDbType.Guid.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "DBTYPE_GUID"
                            ' GUID columns are returned as strings, as in the SqlClient branch.
                            value = oleDbDataReader.GetGuid(col).ToString()

                        Case System.Data.OleDb.OleDbType.Integer.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "DBTYPE_I4"
                            value = oleDbDataReader.GetInt32(col)

                        Case System.Data.OleDb.OleDbType.LongVarBinary.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            value = oleDbDataReader.GetValue(col)

                        Case System.Data.OleDb.OleDbType.Numeric.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "DBTYPE_NUMERIC"
                            value = oleDbDataReader.GetDecimal(col)

                        Case System.Data.OleDb.OleDbType.Single.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "DBTYPE_R4"
                            value = oleDbDataReader.GetFloat(col)

                        Case System.Data.OleDb.OleDbType.SmallInt.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "DBTYPE_I2"
                            value = oleDbDataReader.GetInt16(col)

                        Case System.Data.OleDb.OleDbType.TinyInt.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "DBTYPE_I1"
                            ' Signed TinyInt and the unsigned 16, 32 and 64-bit types are read
                            ' with GetValue, while UnsignedTinyInt below uses GetByte.
                            value = oleDbDataReader.GetValue(col)

                        Case System.Data.OleDb.OleDbType.UnsignedBigInt.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "DBTYPE_UI8"
                            value = oleDbDataReader.GetValue(col)

                        Case System.Data.OleDb.OleDbType.UnsignedInt.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "DBTYPE_UI4"
                            value = oleDbDataReader.GetValue(col)

                        Case System.Data.OleDb.OleDbType.UnsignedSmallInt.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "DBTYPE_UI2"
                            value = oleDbDataReader.GetValue(col)

                        Case System.Data.OleDb.OleDbType.UnsignedTinyInt.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "DBTYPE_UI1"
                            value = oleDbDataReader.GetByte(col)

                        Case System.Data.OleDb.OleDbType.VarBinary.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            value = oleDbDataReader.GetValue(col)

                        Case System.Data.OleDb.OleDbType.Variant.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "DBTYPE_VARIANT"
                            value = oleDbDataReader.GetValue(col)

                        Case System.Data.OleDb.OleDbType.VarNumeric.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            ' VarNumeric, like Numeric and Decimal, comes back as Decimal.
                            value = oleDbDataReader.GetDecimal(col)

                        Case System.Data.OleDb.OleDbType.Char.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "DBTYPE_CHAR", _
                             "DBTYPE_STR", _
                             System.Data.OleDb.OleDbType.VarChar.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "DBTYPE_VARCHAR", _
                             System.Data.OleDb.OleDbType.LongVarChar.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "DBTYPE_LONGVARCHAR", _
                             System.Data.OleDb.OleDbType.WChar.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "DBTYPE_WCHAR", _
                             "DBTYPE_WSTR", _
                             System.Data.OleDb.OleDbType.VarWChar.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "DBTYPE_WVARCHAR", _
                             System.Data.OleDb.OleDbType.LongVarWChar.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture), _
                             "DBTYPE_WLONGVARCHAR"
                            Try
                                ' Every character type in this Case, fixed or variable, narrow or
                                ' wide, long or short, is read with GetString.
                                value = oleDbDataReader.GetString(col)

                            Catch
                                ' A failed read is passed on to the outer handler.
                                Throw

                            End Try

                        Case Else
                            Dim msgFormat As String = "SqlProvider.GetColumnValueFromReader().  " & _
                                                      "Unsupported OleDB column type: {0}."
                            Dim msgStr As String = String.Format(msgFormat, typeName)
                            ' Unlisted OLE DB type names throw here and are wrapped by the outer
                            ' Catch like the SqlClient ones.
                            Throw New Exception(msgStr)
                    End Select

                ElseIf GetConnectionType(dbConnection) = DatabaseConnection.ConnectionType.ORACLECLIENT Then

                ElseIf GetConnectionType(dbConnection) = DatabaseConnection.ConnectionType.ODBC Then

                ElseIf GetConnectionType(dbConnection) = DatabaseConnection.ConnectionType.MYSQLCLIENT Then


                End If

            Catch e As Exception

                ' Every exception raised in the Try, including the unsupported-type ones above, is
                ' wrapped in a new Exception whose InnerException holds the original, so callers
                ' see one message and must look inside for the cause.
                Dim msg As String = "Error in SqlProvider.GetColumnValueFromReader()"
                Throw New Exception(msg, e)
            End Try

            ' The value is returned boxed as Object; for a NULL column it is Nothing.
            Return value
        End Function

    End Class
End Namespace
