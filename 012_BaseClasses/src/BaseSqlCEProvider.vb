' Static helpers that create SQL Server Compact connections, commands, parameters and data
' adapters and return them as the generic System.Data interfaces, plus type tests that tell
' whether an object belongs to that provider. The methods that take an interface cast it back to
' the SqlCe type, so they expect objects made here; an object of another provider makes the cast
' throw InvalidCastException.
Option Strict On
Option Explicit On

Imports BaseClasses.Utils
Imports System.Data
Imports System.Data.SqlServerCe

Public Class BaseSqlCEProvider


    Public Shared Function IsSqlCEConnection(ByVal connection As System.Data.IDbConnection) As Boolean
        If TypeOf (connection) Is SqlCeConnection Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function IsSqlCEParameter(ByVal param As IDataParameter) As Boolean
        If TypeOf (param) Is SqlCeParameter Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function GetSqlCEConnection(ByVal connectionString As String) As System.Data.IDbConnection
        Return New SqlCeConnection(connectionString)
    End Function

    Public Shared Function GetSqlCECommand(ByVal dbconnection As IDbConnection, ByVal dbCommandString As String) As System.Data.IDbCommand
        ' A null or empty text gives a command bound to the connection with no CommandText yet,
        ' for the caller to set later.
        If String.IsNullOrEmpty(dbCommandString) Then
            Dim cmd As New SqlCeCommand
            cmd.Connection = CType(dbconnection, SqlCeConnection)
            Return cmd
        Else
            Return New SqlCeCommand(dbCommandString, CType(dbconnection, SqlCeConnection))
        End If
    End Function

    Public Shared Function GetSqlCEParameter(ByVal dbParamString As String, ByVal paramType As Object) As System.Data.IDataParameter
        ' paramType must hold a SqlDbType value; a boxed value of another type makes the cast
        ' throw.
        Return New SqlCeParameter(dbParamString, CType(paramType, SqlDbType))
    End Function


    Public Shared Function GetSqlCEDataAdapter(ByVal command As IDbCommand) As System.Data.IDataAdapter
        Return New SqlCeDataAdapter(CType(command, SqlCeCommand))
    End Function


    Public Shared Function GetRows(ByVal da As System.Data.IDataAdapter, ByRef ds As System.Data.DataSet, ByVal startRecord As Integer, ByVal batchSize As Integer, ByVal tableName As String) As Integer
        ' Fill adds at most batchSize rows, starting at zero-based row startRecord, into the named
        ' table of ds and returns the number added; for example, 0 and 50 read the first 50 rows.
        Return CType(da, SqlCeDataAdapter).Fill(ds, startRecord, batchSize, tableName)
    End Function

    Public Shared Function IsInstanceOfType(ByVal da As System.Data.IDataAdapter) As Boolean
        Return GetType(SqlCeDataAdapter).IsInstanceOfType(da)
    End Function

End Class
