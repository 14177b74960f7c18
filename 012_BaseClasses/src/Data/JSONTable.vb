' Describes a table query to be sent as JSON: a table name, paging values, a total-row count, the
' columns to select, joins, order-by and group-by lists, and a where clause. JSONTable posts
' itself through the same NetUtils helper that JSONRecord uses. The other classes are plain
' holders, and JJoins and JOrderBy are also used by JSONDataSource.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Web
Imports System.Net.Http
Imports Newtonsoft.Json

Namespace Data
Public Class JSONTable
    Public PageSize As Integer
    Public PageIndex As Integer
    ''' <summary>
    ''' TotalRows is a plain field beside the paging values, and no code in this class sets it.
    ''' </summary>
    Public TotalRows As Integer
    Public TableName As String

    ''' <summary>
    ''' The list properties start as Nothing until a caller assigns them.
    ''' </summary>
    Private _JSelectColumns As List(Of JTableSelectColumn)
    Public Property JSelectColumns() As List(Of JTableSelectColumn)
        Get
            Return Me._JSelectColumns
        End Get
        Set(value As List(Of JTableSelectColumn))
            Me._JSelectColumns = value
        End Set
    End Property

    Private _JJoinsList As List(Of JJoins)
    Public Property JJoinsList() As List(Of JJoins)
        Get
            Return Me._JJoinsList
        End Get
        Set(value As List(Of JJoins))
            Me._JJoinsList = value
        End Set
    End Property

    Private _JOrderByList As List(Of JOrderBy)
    Public Property JOrderByList() As List(Of JOrderBy)
        Get
            Return Me._JOrderByList
        End Get
        Set(value As List(Of JOrderBy))
            Me._JOrderByList = value
        End Set
    End Property

    Private _JGroupByList As List(Of JTableGroupBy)
    Public Property JGroupByList() As List(Of JTableGroupBy)
        Get
            Return Me._JGroupByList
        End Get
        Set(value As List(Of JTableGroupBy))
            Me._JGroupByList = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike JSONDataSource, which builds its conditions from JDataSourceFilter objects, this
    ''' class takes the where clause as one string.
    ''' </summary>
    Private _JWhereClause As String
    Public Property JWhereClause() As String
        Get
            Return Me._JWhereClause
        End Get
        Set(value As String)
            Me._JWhereClause = value
        End Set
    End Property

    ''' <summary>
    ''' Passes this whole object, with methodName and tablename, to the shared helper. The tablename
    ''' parameter is independent of the TableName field, so the two can differ.
    ''' </summary>
    Public Function PostRequest(methodName As String, tablename As String) As String


        Try
            Return BaseClasses.Utils.NetUtils.PostRequestForJSONDataSource(Me, methodName, tablename)

        Catch ex As Exception
            ' Rethrows as a base Exception with only the original message, so the original
            ' exception type and inner exception are not passed on.
            Throw New Exception(ex.Message)
        End Try


    End Function


End Class
''' <summary>
''' Holds only a column name, with no table name, as does JTableGroupBy.
''' </summary>
Public Class JTableSelectColumn
    Private _ColumnName As String
    Public Property ColumnName() As String
        Get
            Return Me._ColumnName
        End Get
        Set(value As String)
            Me._ColumnName = value
        End Set
    End Property
End Class
Public Class JTableGroupBy
    Private _ColumnName As String
    Public Property ColumnName() As String
        Get
            Return Me._ColumnName
        End Get
        Set(value As String)
            Me._ColumnName = value
        End Set
    End Property
End Class
''' <summary>
''' One join condition between LeftTable.LeftColumn and RightTable.RightColumn. Type holds the join
''' kind as a string with no default, while Operation defaults to the equals sign.
''' </summary>
Public Class JJoins
    Private _LeftColumn As String
    Public Property LeftColumn() As String
        Get
            Return Me._LeftColumn
        End Get
        Set(value As String)
            Me._LeftColumn = value
        End Set
    End Property
    Private _LeftTable As String
    Public Property LeftTable() As String
        Get
            Return Me._LeftTable
        End Get
        Set(value As String)
            Me._LeftTable = value
        End Set
    End Property
    Private _RightColumn As String
    Public Property RightColumn() As String
        Get
            Return Me._RightColumn
        End Get
        Set(value As String)
            Me._RightColumn = value
        End Set
    End Property
    Private _RightTable As String
    Public Property RightTable() As String
        Get
            Return Me._RightTable
        End Get
        Set(value As String)
            Me._RightTable = value
        End Set
    End Property
    Private _Type As String
    Public Property Type() As String
        Get
            Return Me._Type
        End Get
        Set(value As String)
            Me._Type = value
        End Set
    End Property

    Private _Operation As String = "="
    Public Property Operation() As String
        Get
            Return Me._Operation
        End Get
        Set(value As String)
            Me._Operation = value
        End Set
    End Property

End Class
''' <summary>
''' OrderDirection defaults to the string Asc, so an entry with only ColumnName set carries an
''' ascending direction.
''' </summary>
Public Class JOrderBy
    Private _ColumnName As String
    Public Property ColumnName() As String
        Get
            Return Me._ColumnName
        End Get
        Set(value As String)
            Me._ColumnName = value
        End Set
    End Property

    Private _OrderDirection As String = "Asc"
    Public Property OrderDirection() As String
        Get
            Return Me._OrderDirection
        End Get
        Set(value As String)
            Me._OrderDirection = value
        End Set
    End Property
End Class
End Namespace
