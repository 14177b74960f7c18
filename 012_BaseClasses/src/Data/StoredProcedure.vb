' Runs a named stored procedure against a named connection and keeps its results on the instance.
' RunQuery and RunNonQuery both go through RunStoredProcedure, which builds the command and its
' parameters, executes it, and reports success as a Boolean with the exception text in
' ErrorMessage. A query's reader is copied into a one-table DataSet; Records then turns that
' table, on first read, into an ArrayList of RecordValue rows made of ColumnValue cells. Output,
' InputOutput and ReturnValue parameters are collected in OutputParameters so their values can be
' read after the call. StoredProcedureParameter describes one argument, and TableAlias holds an
' alias, table name and class name together.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Collections
Imports BaseClasses.Data.SqlProvider


Namespace Data

    Public Class StoredProcedure

        ' Methods that relate to the underlying object
#Region "Constructors"

        Public Sub New()
        End Sub

        ''' <summary>
        ''' A Nothing parameterList is allowed; RunStoredProcedure then adds no parameters to the
        ''' command.
        ''' </summary>
        Public Sub New(ByVal connectionName As String, ByVal storedProcedureName As String, Optional ByVal parameterList() As StoredProcedureParameter = Nothing)
            _Name = storedProcedureName
            _ConnectionName = connectionName
            _ParameterList = parameterList
        End Sub

#End Region

        ' "Properties" which us the underlying object
#Region "Properties"

        ' Name
        Private _Name As String = ""
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property

        ' ConnectionName
        Private _ConnectionName As String = ""
        Public Property ConnectionName() As String
            Get
                Return _ConnectionName
            End Get
            Set(ByVal value As String)
                _ConnectionName = value
            End Set
        End Property

        ' ParameterList
        Private _ParameterList() As StoredProcedureParameter = Nothing
        Public Property ParameterList() As StoredProcedureParameter()
            Get
                Return _ParameterList
            End Get
            Set(ByVal value As StoredProcedureParameter())
                _ParameterList = value
            End Set
        End Property

#End Region

        ' "Methods" which are other actions on the object
        ' These may or may not be working depending
        ' on the nature of the remote object
#Region "Methods"

        ' MakeRecords ( DataSet )
        Dim _Reader As IDataReader = Nothing
        ''' <summary>
        ''' Cache for Records; RunStoredProcedure clears it on every run so the next read rebuilds
        ''' it from the current _DataSet.
        ''' </summary>
        Dim _RecordResultSet As ArrayList = Nothing
        ''' <summary>
        ''' Set only when a query reaches MakeDataSet; RunStoredProcedure does not clear it, so a
        ''' non-query or failed run leaves the earlier DataSet in place.
        ''' </summary>
        Dim _DataSet As DataSet = Nothing
        Public ReadOnly Property Records() As ArrayList
            Get
                Try
                    ' Built once per run on first access; any exception during conversion turns
                    ' the result into Nothing rather than propagating.
                    If IsNothing(_RecordResultSet) Then
                        _RecordResultSet = MakeRecords(_DataSet)
                    End If
                Catch ex As Exception
                    _RecordResultSet = Nothing
                End Try
                Return _RecordResultSet
            End Get
        End Property

        Public ReadOnly Property DataSet() As DataSet
            Get
                Return _DataSet
            End Get
        End Property

        ' Convert the output to a DataSet
        Private Function MakeDataSet(ByVal reader As IDataReader) As DataSet

            If IsNothing(reader) Then
                Return Nothing
            End If

            ' The schema table has one row per result column, and its rows become the DataTable's
            ' columns.
            Dim schema As DataTable = reader.GetSchemaTable()
            Dim ds As DataSet = Nothing
            Dim dt As DataTable = Nothing

            If IsNothing(schema) Then
                Return Nothing
            End If

            ds = New DataSet()
            dt = New DataTable()

            Dim row, newRow As DataRow
            Dim col As DataColumn
            Dim name As String
            Dim i, j As Integer

            For Each row In schema.Rows
                ' The first schema column is used as the column name, and the DataType column
                ' supplies the .NET type.
                name = row(0).ToString()

                col = New DataColumn(name, CType(row("DataType"), Type))

                ' Duplicate names get a growing suffix appended to the already changed name: three
                ' columns all named Id become Id, Id1 and then Id12, because the third tries Id,
                ' then Id1, then appends 2.
                j = 1
                While dt.Columns.Contains(col.ColumnName)
                    col.ColumnName = col.ColumnName & j.ToString()
                    j = j + 1
                End While

                dt.Columns.Add(col)
            Next

            ds.Tables.Add(dt)

            ' Values are copied by ordinal in ascending order. The reader was opened with
            ' SequentialAccess, which requires fields to be read in that order.
            While reader.Read()
                newRow = dt.NewRow()
                For i = 0 To reader.FieldCount - 1
                    newRow(i) = reader.GetValue(i)
                Next
                dt.Rows.Add(newRow)
            End While

            Return ds

        End Function

        ' Convert the output to an ArrayList
        Private Function MakeRecords(ByVal ds As DataSet) As ArrayList

            ' Without a DataSet there is nothing to convert, and Records returns Nothing.
            If IsNothing(ds) OrElse IsNothing(ds.Tables) OrElse IsNothing(ds.Tables.Count <= 0) Then
                Return Nothing
            End If

            Dim arr As New ArrayList()
            Dim row As DataRow
            Dim tbl As DataTable

            ' Only the first table is read; MakeDataSet produces exactly one.
            tbl = ds.Tables(0)

            ' This array is used only for its length, the column count, which sizes each
            ' RecordValue.
            Dim val(CInt(tbl.Columns.Count - 1)) As Object

            Dim sc As Integer
            Dim item As Object
            Dim itemArray As Object()
            Dim currentObject As ColumnValue
            Dim o As Object
            Dim rec As RecordValue
            For Each row In tbl.Rows
                sc = 0
                rec = New RecordValue(val.Length)
                itemArray = row.ItemArray
                For Each item In itemArray
                    currentObject = Nothing
                    ' DBNull is mapped to Nothing so callers see a plain null instead of
                    ' DBNull.Value.
                    If IsDBNull(item) Then
                        o = Nothing
                    Else
                        o = item
                    End If
                    currentObject = New ColumnValue(o)
                    rec.ColumnValues(sc) = currentObject
                    sc = sc + 1
                Next
                arr.Add(rec)
            Next

            Return arr

        End Function

        <Obsolete("The Run method is obsolete.  Use RunQuery or RunNonQuery instead.  Use RunQuery when a set of records is being returned.  Use RunNonQuery when a one or more values are returned through output parameters.", True)>
        Public Function Run() As Boolean
            Return RunStoredProcedure(RunType.Query)
        End Function

        ''' <summary>
        ''' Use this when the procedure returns rows; they become available through DataSet and
        ''' Records.
        ''' </summary>
        Public Function RunQuery() As Boolean
            Return RunStoredProcedure(RunType.Query)
        End Function

        ''' <summary>
        ''' Use this when results come back only through output or return-value parameters; no
        ''' DataSet is built.
        ''' </summary>
        Public Function RunNonQuery() As Boolean
            Return RunStoredProcedure(RunType.NonQuery)
        End Function

        Private Enum RunType
            Query = 1
            NonQuery
        End Enum

        ''' <summary>
        ''' Resets per-run state, opens the connection and transaction, builds the command and
        ''' parameters, applies the configured timeout, and executes. It returns True only if every
        ''' step finishes without an exception.
        ''' </summary>
        Private Function RunStoredProcedure(rt As RunType) As Boolean

            Dim result As Boolean = False

            ' Clearing these first ensures a failed run does not leave output parameters, records
            ' or an error message from a previous run.
            _OutputParameters = Nothing
            _RecordResultSet = Nothing
            ErrorMessage = Nothing
            Dim conn As IDbConnection = Nothing
            Dim trans As SqlTransaction = Nothing

            Try
                trans = New SqlTransaction()
                conn = trans.GetADOConnectionByName(ConnectionName)
                Dim transaction As IDbTransaction = trans.GetADOTransaction(conn, False)
                ' The command text is the procedure name, and CommandType.StoredProcedure below
                ' makes the provider treat it as a procedure call.
                Dim cmd As IDbCommand = SqlProvider.SqlProvider.GetCommand(Name, conn)
                cmd.Transaction = transaction
                cmd.CommandType = CommandType.StoredProcedure
                If Not IsNothing(ParameterList) Then
                    For Each p As StoredProcedureParameter In ParameterList
                        ' p.Type is passed as an Object so one code path can carry SQL Server,
                        ' Oracle or MySQL type enums to the provider factory.
                        Dim par As IDataParameter = SqlProvider.SqlProvider.GetParameter(p.Name, p.Type, conn)
                        par.Value = p.Value
                        par.Direction = p.Direction
                        ' Size is applied only when it is positive, and only for SqlClient and
                        ' OracleClient parameters; parameters of other providers keep their
                        ' default size.
                        If p.Size > 0 Then
                            If GetType(SqlClient.SqlParameter).IsInstanceOfType(par) Then
                                DirectCast(par, SqlClient.SqlParameter).Size = p.Size
                            ElseIf GetType(OracleClient.OracleParameter).IsInstanceOfType(par) Then
                                DirectCast(par, OracleClient.OracleParameter).Size = p.Size
                            End If
                        End If
                        cmd.Parameters.Add(par)
                        ' The provider parameter object itself is kept, so its Value reflects what
                        ' the procedure wrote once execution completes.
                        If p.Direction = ParameterDirection.Output OrElse p.Direction = ParameterDirection.ReturnValue OrElse p.Direction = ParameterDirection.InputOutput Then
                            If IsNothing(OutputParameters) Then
                                _OutputParameters = New ArrayList()
                            End If
                            _OutputParameters.Add(par)
                        End If
                    Next
                End If

                ' A negative configured timeout leaves the provider's default command timeout
                ' unchanged.
                If Configuration.ApplicationSettings.Current.DbCommandTimeout >= 0 Then
                    cmd.CommandTimeout = Configuration.ApplicationSettings.Current.DbCommandTimeout
                End If
                If rt = RunType.NonQuery Then
                    cmd.ExecuteNonQuery()
                Else
                    ' The reader is stored in a field so the Finally block can close it even if
                    ' MakeDataSet throws partway through.
                    _Reader = cmd.ExecuteReader(CommandBehavior.SequentialAccess)
                    _DataSet = MakeDataSet(_Reader)
                End If
                result = True
            Catch ex As Exception
                ' Exceptions are not rethrown; callers must check the Boolean result and read
                ' ErrorMessage.
                ErrorMessage = ex.Message
                result = False
            Finally
                ' Only the query path opens a reader, and it is released before the connection is
                ' closed.
                If rt = RunType.Query Then

                    If Not IsNothing(_Reader) Then
                        _Reader.Close()
                        _Reader = Nothing
                    End If

                End If

                ' conn stays Nothing if the connection lookup failed, so it is checked before it
                ' is used.
                If Not IsNothing(conn) AndAlso conn.State <> ConnectionState.Closed Then
                    conn.Close()
                End If

            End Try
            Return result

        End Function

        ' OutputParameters
        Private _OutputParameters As ArrayList = Nothing
        ''' <summary>
        ''' Nothing when the run had no Output, InputOutput or ReturnValue parameters; otherwise the
        ''' entries are in ParameterList order.
        ''' </summary>
        Public ReadOnly Property OutputParameters() As ArrayList
            Get
                Return _OutputParameters
            End Get
        End Property


        ' ErrorMessage
        Private _ErrorMessage As String
        Public Property ErrorMessage() As String
            Get
                Return _ErrorMessage
            End Get
            Set(value As String)
                _ErrorMessage = value
            End Set
        End Property


#End Region

    End Class

    ''' <summary>
    ''' Describes one stored procedure argument. Each constructor accepts a different provider's
    ''' type enum, and all of them store it in the untyped Type property.
    ''' </summary>
    Public Class StoredProcedureParameter

        ' Methods that relate to the underlying object
#Region "Constructors"

        Public Sub New(ByVal parameterName As String, ByVal parameterValue As Object, ByVal parameterType As SqlDbType, ByVal parameterDirection As ParameterDirection)
            _Name = parameterName
            _Value = parameterValue
            _Type = parameterType
            ' A Size of 0 means RunStoredProcedure sets no size on the provider parameter; the
            ' other constructors rely on the Integer default of 0.
            _Size = 0
            _Direction = parameterDirection
        End Sub

        Public Sub New(ByVal parameterName As String, ByVal parameterValue As Object, ByVal parameterType As OracleClient.OracleType, ByVal parameterDirection As ParameterDirection)
            _Name = parameterName
            _Value = parameterValue
            _Type = parameterType
            _Direction = parameterDirection
        End Sub

        Public Sub New(ByVal parameterName As String, ByVal parameterValue As Object, ByVal parameterType As MySql.Data.MySqlClient.MySqlDbType, ByVal parameterDirection As ParameterDirection, ByVal isMySQL As Boolean)
            _Name = parameterName
            _Value = parameterValue
            _Type = parameterType
            _Direction = parameterDirection
        End Sub

#End Region

        ' "Properties" which us the underlying object
#Region "Properties"

        ' Name
        Private _Name As String
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property

        ' Value
        Dim _Value As Object
        Public Property Value() As Object
            Get
                Return _Value
            End Get
            Set(ByVal value As Object)
                _Value = value
            End Set
        End Property

        ' Type
        Private _Type As Object
        ''' <summary>
        ''' Holds a SqlDbType, OracleType or MySqlDbType, depending on the constructor, and the
        ''' provider's GetParameter must accept whichever kind is stored.
        ''' </summary>
        Public Property Type() As Object
            Get
                Return _Type
            End Get
            Set(ByVal value As Object)
                _Type = value
            End Set
        End Property

        ' Size (optional)
        Private _Size As Integer
        ''' <summary>
        ''' Sets the length for variable-size types such as strings and binary data, often needed
        ''' for output parameters; it takes effect only when greater than zero.
        ''' </summary>
        Public Property Size() As Integer
            Get
                Return _Size
            End Get
            Set(ByVal value As Integer)
                _Size = value
            End Set
        End Property

        ' Direction
        Private _Direction As ParameterDirection
        Public Property Direction() As ParameterDirection
            Get
                Return _Direction
            End Get
            Set(ByVal value As ParameterDirection)
                _Direction = value
            End Set
        End Property


#End Region

    End Class

    ' This class keeps track of an alias for a table
    ' name and how its mapped to a class name.  It's
    ' used when performing joins.
    Public Class TableAlias

        ' TableAliasName
        Private _TableAliasName As String
        Public Property TableAliasName() As String
            Get
                Return _TableAliasName
            End Get
            Set(ByVal Value As String)
                _TableAliasName = Value
            End Set
        End Property

        ' TableName
        Private _TableName As String
        Public Property TableName() As String
            Get
                Return _TableName
            End Get
            Set(ByVal Value As String)
                _TableName = Value
            End Set
        End Property

        ' ClassName
        Private _ClassName As String
        Public Property ClassName() As String
            Get
                Return _ClassName
            End Get
            Set(ByVal Value As String)
                _ClassName = Value
            End Set
        End Property

        ''' <summary>
        ''' Assigns through the public properties, so the object is fully populated as soon as it is
        ''' created.
        ''' </summary>
        Public Sub New(ByVal tableALiasName As String, ByVal tableName As String, ByVal className As String)
            Me.TableAliasName = tableALiasName
            Me.TableName = tableName
            Me.ClassName = className
        End Sub

    End Class

End Namespace
