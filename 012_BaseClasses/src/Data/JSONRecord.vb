' Carries one table row as a list of column name/value pairs, plus a flag for whether the row
' already exists in the database. It posts itself through NetUtils.PostRequestForJSONDataSource
' and returns that call's string result.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Web
Imports System.Net.Http
Imports Newtonsoft.Json

Namespace Data
Public Class JSONRecord
    Public TableName As String
    Public IsExistsInDatabase As Boolean

    Private _JRecordValues As List(Of JRecordValue)
    Public Property JRecordValues() As List(Of JRecordValue)
        Get
            Return Me._JRecordValues
        End Get
        Set(value As List(Of JRecordValue))
            Me._JRecordValues = value
        End Set
    End Property

    Public Function PostRequest(methodName As String, tablename As String) As String
        Try
            Return BaseClasses.Utils.NetUtils.PostRequestForJSONDataSource(Me, methodName, tablename)
        Catch ex As Exception
            ' Any failure is rethrown as a base Exception that holds only the original message,
            ' with no inner exception. Callers therefore cannot catch by the original exception
            ' type.
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
Public Class JRecordValue
    Private _ColumnName As String
    Public Property ColumnName() As String
        Get
            Return Me._ColumnName
        End Get
        Set(value As String)
            Me._ColumnName = value
        End Set
    End Property

    Private _ColumnValue As Object
    Public Property ColumnValue() As Object
        Get
            Return Me._ColumnValue
        End Get
        Set(value As Object)
            Me._ColumnValue = value
        End Set
    End Property
End Class

End Namespace
