' Plain data classes that describe a query against a data source. A JSONDataSource names a base
' table and holds paging values and flags. It also holds lists of select items, joins, order-by
' entries, group-by entries and filters, plus one optional cluster setting. No class here has
' methods: every member is a field or a pass-through property, so the code that reads these
' objects decides what the many string values, such as operations and item types, mean.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Web
Imports System.Net.Http
Imports Newtonsoft.Json

Namespace Data
''' <summary>
''' Each list property starts as Nothing. A caller must assign a list before adding entries, and
''' readers should allow for Nothing.
''' </summary>
Public Class JSONDataSource
    Public Name As String
    ''' <summary>
    ''' PageSize and PageIndex default to 0, and nothing here checks their range.
    ''' </summary>
    Public PageSize As Integer
    Public PageIndex As Integer
    Public GenerateTotal As Boolean = False

    ''' <summary>
    ''' Table names the base table. Select items, group-by entries and filters each carry their own
    ''' table name, so they can refer to other tables, such as joined ones.
    ''' </summary>
    Public Table As String
    Public ExpandForeignKeyColumns As Boolean

    Public IsDistinct As Boolean

    Public IsCaseInSensitive As Boolean

    'To indicate if datasource has selected and orderby
    Public enforce As Boolean = False

    'To indicate if totalrecords array is to be created while generating datasource json
    'This is only of concern to servertype dataadapter datasources
    Public isTotalRecordArray As Boolean = False


    ''' <summary>
    ''' This is the select list. Through LeftItem and RightItem, each entry can also be the root of
    ''' a formula tree.
    ''' </summary>
    Private _JSelectItems As List(Of JDataSourceSelectItem)
    Public Property JSelectItems() As List(Of JDataSourceSelectItem)
        Get
            Return Me._JSelectItems
        End Get
        Set(value As List(Of JDataSourceSelectItem))
            Me._JSelectItems = value

        End Set
    End Property

    ''' <summary>
    ''' JJoins and JOrderBy are shared with JSONTable, so changing them affects both request shapes.
    ''' </summary>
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

    ''' <summary>
    ''' Unlike JTableGroupBy, these entries carry a table name as well as a column name.
    ''' </summary>
    Private _JGroupByList As List(Of JDataSourceGroupBy)
    Public Property JGroupByList() As List(Of JDataSourceGroupBy)
        Get
            Return Me._JGroupByList
        End Get
        Set(value As List(Of JDataSourceGroupBy))
            Me._JGroupByList = value
        End Set
    End Property

    ''' <summary>
    ''' This is a single object, not a list. Its HasCluster flag, which is False by default, marks
    ''' whether clustering is set.
    ''' </summary>
    Private _JCluster As JDataSourceCluster
    Public Property JCluster() As JDataSourceCluster
        Get
            Return Me._JCluster
        End Get
        Set(value As JDataSourceCluster)
            Me._JCluster = value
        End Set
    End Property

    ''' <summary>
    ''' Entries are combined through each filter's CompoundingOperator string.
    ''' </summary>
    Private _JFilterList As List(Of JDataSourceFilter)
    Public Property JFilterList() As List(Of JDataSourceFilter)
        Get
            Return Me._JFilterList
        End Get
        Set(value As List(Of JDataSourceFilter))
            Me._JFilterList = value
        End Set
    End Property


End Class
''' <summary>
''' Describes one selected column, or one node of a formula whose operands are other items held in
''' LeftItem and RightItem. Operation and ItemType are free-form strings.
''' </summary>
Public Class JDataSourceSelectItem
    Private _ColumnName As String
    Public Property ColumnName() As String
        Get
            Return Me._ColumnName
        End Get
        Set(value As String)
            Me._ColumnName = value
        End Set
    End Property

    Private _TableName As String
    Public Property TableName() As String
        Get
            Return Me._TableName
        End Get
        Set(value As String)
            Me._TableName = value
        End Set

    End Property

    ''' <summary>
    ''' Defaults to True, so an item counts as distinct unless a caller clears it.
    ''' JSONDataSource.IsDistinct is a separate flag.
    ''' </summary>
    Private _Distinct As Boolean = True
    Public Property Distinct() As Boolean
        Get
            Return Me._Distinct
        End Get
        Set(value As Boolean)
            Me._Distinct = value
        End Set
    End Property

    Private _Operation As String
    Public Property Operation() As String
        Get
            Return Me._Operation
        End Get
        Set(value As String)
            Me._Operation = value
        End Set
    End Property

    Private _ItemType As String
    Public Property ItemType() As String
        Get
            Return Me._ItemType
        End Get
        Set(value As String)
            Me._ItemType = value
        End Set
    End Property

    ''' <summary>
    ''' AsClause, TableAlias and ItemRef start as empty strings rather than Nothing, so readers can
    ''' test their Length without a null check.
    ''' </summary>
    Private _AsClause As String = String.Empty
    Public Property AsClause() As String
        Get
            Return Me._AsClause
        End Get
        Set(value As String)
            Me._AsClause = value
        End Set
    End Property

    Private _TableAlias As String = String.Empty
    Public Property TableAlias() As String
        Get
            Return Me._TableAlias
        End Get
        Set(value As String)
            Me._TableAlias = value
        End Set
    End Property

    'For SelectFormula
    Private _leftItem As JDataSourceSelectItem
    Public Property LeftItem() As JDataSourceSelectItem
        Get
            Return Me._leftItem
        End Get
        Set(value As JDataSourceSelectItem)
            Me._leftItem = value
        End Set
    End Property

    Private _rightItem As JDataSourceSelectItem
    Public Property RightItem() As JDataSourceSelectItem
        Get
            Return Me._rightItem
        End Get
        Set(value As JDataSourceSelectItem)
            Me._rightItem = value
        End Set
    End Property

        'For SQL
    Private _itemRef As String = String.Empty
    Public Property ItemRef() As String
        Get
            Return Me._itemRef
        End Get
        Set(value As String)
            Me._itemRef = value
        End Set
    End Property

End Class
''' <summary>
''' One condition between LeftColumn of LeftTable and ColumnValue. ColumnValue is held as a string
''' whatever the column's type. A new filter defaults to the operation name EqualsTo and the
''' compounding operator name And_Operator.
''' </summary>
Public Class JDataSourceFilter
    Private _CompoundingOperator As String = "And_Operator"
    Public Property CompoundingOperator() As String
        Get
            Return Me._CompoundingOperator
        End Get
        Set(value As String)
            Me._CompoundingOperator = value
        End Set
    End Property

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

    Private _ColumnValue As String
    Public Property ColumnValue() As String
        Get
            Return Me._ColumnValue
        End Get
        Set(value As String)
            Me._ColumnValue = value
        End Set

    End Property

    Private _Operation As String = "EqualsTo"
    Public Property Operation() As String
        Get
            Return Me._Operation
        End Get
        Set(value As String)
            Me._Operation = value
        End Set
    End Property

End Class
Public Class JDataSourceGroupBy
    Private _ColumnName As String
    Public Property ColumnName() As String
        Get
            Return Me._ColumnName
        End Get
        Set(value As String)
            Me._ColumnName = value
        End Set
    End Property

    Private _TableName As String
    Public Property TableName() As String
        Get
            Return Me._TableName
        End Get
        Set(value As String)
            Me._TableName = value
        End Set
    End Property

End Class
''' <summary>
''' Public fields only. clusterSize starts at 1, and FirstStartDate is an empty string, not Nothing.
''' </summary>
Public Class JDataSourceCluster
    Public clusterItem As JDataSourceSelectItem
    Public FirstStartDate As String = ""
    Public clusterDirection As String
    Public clusterInterval As String
    Public clusterSize As Integer = 1
    Public HasCluster As Boolean = False
End Class
End Namespace
