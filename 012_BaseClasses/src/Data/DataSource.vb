Imports System.Text
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils
Imports BaseClasses.Configuration
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports BaseClasses.RESTfulAPI
Imports BaseClasses.API


Namespace Data

    Public Class DataSource

#Region "Properties"
        Private _DataChanged As Boolean

        Public Property DataChanged() As Boolean
            Get
                Return Me._DataChanged
            End Get
            Set(ByVal Value As Boolean)
                ' Setting True discards both _DataSource and ErrorMessage, so the next
                ' LoadData(False, ...) no longer returns early and queries again; setting False
                ' leaves the cache as it is.
                If (Value = True) Then
                    Me.ErrorMessage = ""
                    Me._DataSource = Nothing
                End If
                Me._DataChanged = Value
            End Set
        End Property

        Private Const MISC As String = "Misc"

        ''' <summary>
        ''' Private copy of the caller's table made by CreateNewTableInstance. ProcessCustomQuery
        ''' may replace its TableDefinition with a physical table's definition, and
        ''' CreateVirtualTable copies names, owner, connection and adapter from it for every result
        ''' table.
        ''' </summary>
        Private _TableInstance As BaseTable

        Public Property TableInstance() As BaseTable
            Get
                Return _TableInstance
            End Get

            Set(ByVal Value As BaseTable)
                _TableInstance = Value
            End Set
        End Property
        Private _Name As String

        Public Property Name() As String
            Get
                Return _Name
            End Get

            Set(ByVal Value As String)
                _Name = Value
            End Set
        End Property

        ''' <summary>
        ''' Public backing field read directly by LoadData, LoadDataWithNoCluster and
        ''' ProcessWhereClause. The initializing constructors and Initialize set it; a parameterless
        ''' instance gets one only when the WhereClause property is first read.
        ''' </summary>
        <CLSCompliant(False)>
        Public _WhereClause As WhereClause

        Public Property WhereClause() As WhereClause
            Get
                ' Lazy creation lets callers add filters without a null check; GetFirstStartDate
                ' relies on it when it ANDs filters into its nested instance's WhereClause.
                If _WhereClause Is Nothing Then
                    _WhereClause = New WhereClause
                End If

                Return _WhereClause
            End Get

            Set(ByVal Value As WhereClause)
                _WhereClause = Value
            End Set
        End Property

        Private _PageSize As Integer

        Public Property PageSize() As Integer
            Get
                Return Me._PageSize
            End Get

            Set(ByVal Value As Integer)
                ' A different size empties the cache so the next load queries again; assigning the
                ' same value keeps the cached rows. LoadData itself assigns through this setter
                ' when its pageSize argument differs from the stored one.
                If (Me._PageSize <> Value) Then
                    Me._DataSource = Nothing
                End If
                Me._PageSize = Value
            End Set
        End Property


        Private _PageIndex As Integer
        Public Property PageIndex() As Integer
            Get
                Return Me._PageIndex
            End Get
            Set(ByVal Value As Integer)
                ' Same rule as PageSize: only a changed index drops the cached rows.
                If (Me._PageIndex <> Value) Then
                    Me._DataSource = Nothing
                End If
                Me._PageIndex = Value
            End Set
        End Property

        ''' <summary>
        ''' Result width recorded at the end of LoadData: the column count of the query's virtual
        ''' table when rows were loaded, otherwise 0.
        ''' </summary>
        Private _Dimention As Integer
        Protected Property Dimention() As Integer
            Get
                Return Me._Dimention
            End Get
            Set(ByVal Value As Integer)
                Me._Dimention = Value
            End Set
        End Property

        ''' <summary>
        ''' Joins that CreateCompoundFilter turns into ColumnJoinFilters. It stays Nothing until a
        ''' constructor with arguments or an Initialize overload runs, so AddJoin and LoadData need
        ''' an initialized instance.
        ''' </summary>
        Private _Joins As List(Of TableJoin)

        Private _OrderBy As OrderBy
        Public Property [OrderBy]() As OrderBy
            Get
                If Me._OrderBy Is Nothing Then
                    ' Built on first read with the flags current at that moment; UpdateOrderBy
                    ' copies IsCaseInSensitive and ExpandForeignKeyColumns onto it again before
                    ' each query, so later flag changes still reach the sort.
                    Me._OrderBy = New OrderBy(Me._ExpandForeignKeyColumns, Me._IsCaseInSensitive)
                End If
                Return Me._OrderBy
            End Get
            Set(ByVal Value As OrderBy)
                Me._OrderBy = Value
            End Set
        End Property

        ''' <summary>
        ''' Pending sort requests keyed by a column name and holding an OrderByItem.OrderDir. They
        ''' are not resolved when added but at load time by UpdateOrderBy, which matches each key
        ''' against the CodeName, Name, UniqueName or InternalName of the selected columns.
        ''' </summary>
        Private _OrderByCandidates As Hashtable
        Public Property OrderByCandidates As Hashtable
            Get
                Return Me._OrderByCandidates
            End Get
            Set(value As Hashtable)
                Me._OrderByCandidates = value
            End Set
        End Property

        Private _GroupBy As GroupBy
        Public Property GroupBy() As GroupBy
            Get
                If Me._GroupBy Is Nothing Then
                    ' Assigns through the property setter, which only stores the value, so the
                    ' lazily built GroupBy carries the flags current at first read.
                    Me.GroupBy = New GroupBy(Me._ExpandForeignKeyColumns, Me._IsCaseInSensitive)
                End If
                Return Me._GroupBy
            End Get
            Set(ByVal Value As GroupBy)
                Me._GroupBy = Value
            End Set
        End Property

        Private _IsDistinct As Boolean = False
        ''' <summary>
        ''' Returns the live list rather than a copy; GetFirstStartDate adds this instance's
        ''' TableJoin objects to a nested data source through it.
        ''' </summary>
        Public ReadOnly Property Joins() As List(Of TableJoin)
            Get
                Return _Joins
            End Get
        End Property

        Public Property IsDistinct() As Boolean
            Get
                Return Me._IsDistinct
            End Get

            Set(ByVal Value As Boolean)
                Me._IsDistinct = Value
            End Set
        End Property
        ''' <summary>
        ''' Select items in the order added; CreateColumnSelections and CreateMultipDimColumn walk
        ''' them in this order, so it fixes the column order of the result tables.
        ''' </summary>
        Private _Select As List(Of SelectItem)

        Public ReadOnly Property SelectItems() As List(Of SelectItem)
            Get
                Return _Select
            End Get
        End Property

        Private _DataSet As DataSet
        ''' <summary>
        ''' Cached result of the last load: Nothing means not loaded yet, discarded, or failed.
        ''' After a load it holds one record per result row, with the remainder row from
        ''' CreateMiscRecord appended last when totals are generated.
        ''' </summary>
        Private _DataSource As ArrayList

        ''' <summary>
        ''' Exposes the cached list without loading; GetFirstStartDate reads the nested instance's
        ''' rows through it, and assigning it bypasses the cache checks at the start of LoadData.
        ''' </summary>
        Public Property aa() As ArrayList
            Get
                Return Me._DataSource
            End Get

            Set(ByVal Value As ArrayList)
                Me._DataSource = Value
            End Set
        End Property

        Private _ThreeDimDataSource As List(Of ArrayList) = New List(Of ArrayList)
        Public Property ThreeDimDataSource() As List(Of ArrayList)
            Get
                Return Me._ThreeDimDataSource
            End Get

            Set(ByVal Value As List(Of ArrayList))
                Me._ThreeDimDataSource = Value
            End Set
        End Property

        Public Property DataSet() As DataSet
            Get
                Return Me._DataSet
            End Get
            Set(ByVal Value As DataSet)
                Me._DataSet = Value
            End Set
        End Property

        Private _ExpandForeignKeyColumns As Boolean = False
        Public Property ExpandForeignKeyColumns() As Boolean
            Get
                Return Me._ExpandForeignKeyColumns
            End Get

            Set(ByVal Value As Boolean)
                Me._ExpandForeignKeyColumns = Value
            End Set
        End Property
        ''' <summary>
        ''' When True, LoadData runs a second, unpaged query over the aggregate columns and appends
        ''' a remainder row; several readers switch it on before loading.
        ''' </summary>
        Private _GenerateTotal As Boolean = False

        Public Property GenerateTotal() As Boolean
            Get
                Return Me._GenerateTotal
            End Get

            Set(ByVal Value As Boolean)
                ' Only a change of value drops the cache, so turning totals on makes the next
                ' LoadData(False, ...) query again with the remainder row included.
                If (Value <> Me._GenerateTotal) Then
                    Me._DataSource = Nothing
                End If
                Me._GenerateTotal = Value
            End Set
        End Property

        ''' <summary>
        ''' Single-row result of the totals query from the last load, or Nothing when totals were
        ''' off, no aggregate columns were selected, or the totals query did not return exactly one
        ''' row.
        ''' </summary>
        Private _TotalRecordArray As ArrayList
        Public Property TotalRecordArray() As ArrayList
            Get
                Return Me._TotalRecordArray
            End Get
            Set(ByVal value As ArrayList)
                Me._TotalRecordArray = value
            End Set
        End Property

        ''' <summary>
        ''' Aggregate columns whose operation maps to Average. CreateColumnSelectionsForTotal clears
        ''' and refills the list on each totals run, and CreateMiscRecord puts the grand value into
        ''' these columns instead of a difference.
        ''' </summary>
        Private _AverageColumns As ArrayList
        Public Property AverageColumns() As ArrayList
            Get
                If _AverageColumns Is Nothing Then
                    _AverageColumns = New ArrayList
                End If
                Return _AverageColumns
            End Get
            Set(ByVal value As ArrayList)
                _AverageColumns = value
            End Set
        End Property


        ''' <summary>
        ''' Passed to new OrderBy and GroupBy objects and to each ColumnJoinFilter built from the
        ''' joins, and used by CompareObjects when lookup ids are matched as text.
        ''' </summary>
        Private _IsCaseInSensitive As Boolean = False
        Public Property IsCaseInSensitive() As Boolean
            Get
                Return Me._IsCaseInSensitive
            End Get

            Set(ByVal Value As Boolean)
                Me._IsCaseInSensitive = Value
            End Set
        End Property

        ''' <summary>
        ''' Message of the last failed load, or empty. A non-empty message with no cached rows makes
        ''' LoadData(False, ...) return at once, and the Lookup methods throw it as a new exception
        ''' when they find no rows.
        ''' </summary>
        Private _ErrorMessage As String = ""
        Public Property ErrorMessage() As String
            Get
                Return Me._ErrorMessage
            End Get

            Set(ByVal Value As String)
                Me._ErrorMessage = Value
            End Set
        End Property

        ''' <summary>
        ''' True after any constructor with arguments or any Initialize overload; the parameterless
        ''' constructor leaves it False together with null select and join lists.
        ''' </summary>
        Private _Initialized As Boolean = False
        Public ReadOnly Property Initialized() As Boolean
            Get
                Return Me._Initialized
            End Get
        End Property

#End Region

#Region "Constructor"
        ''' <summary>
        ''' Leaves _Select, _Joins and OrderByCandidates as Nothing; an Initialize overload has to
        ''' run before items are added or data is loaded.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Sets up a fresh query definition (where clause, select list, joins, sort candidates) and
        ''' copies the table through CreateNewTableInstance. _OrderBy stays Nothing so the property
        ''' creates it later with the flags set after construction.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal table As BaseTable, ByVal pageSize As Integer, ByVal pageIndex As Integer, ByVal generateTotal As Boolean)
            Me._GenerateTotal = generateTotal
            Me._WhereClause = New WhereClause
            Me._Select = New List(Of SelectItem)
            Me._Joins = New List(Of TableJoin)
            Me._Name = name
            Me._PageIndex = pageIndex
            Me._PageSize = pageSize
            ' The table must not be Nothing, because CreateNewTableInstance reads its
            ' TableDefinition and DataAdapter at once.
            Me._TableInstance = Me.CreateNewTableInstance(table)
            Me._OrderBy = Nothing
            Me.OrderByCandidates = New Hashtable
            Me._Initialized = True
        End Sub

        ''' <summary>
        ''' Same setup as the five-argument constructor, with totals off.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal table As BaseTable, ByVal pageSize As Integer, ByVal pageIndex As Integer)
            Me._GenerateTotal = False
            Me._WhereClause = New WhereClause
            Me._Select = New List(Of SelectItem)
            Me._Joins = New List(Of TableJoin)
            Me._Name = name
            Me._PageIndex = pageIndex
            Me._PageSize = pageSize
            Me._TableInstance = Me.CreateNewTableInstance(table)
            Me._OrderBy = Nothing
            Me.OrderByCandidates = New Hashtable
            Me._Initialized = True
        End Sub

        ''' <summary>
        ''' A page size and index of 0 match the default arguments of LoadData, so a plain
        ''' LoadData(False) call does not count as a page change and keeps the cache.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal table As BaseTable)
            Me._GenerateTotal = False
            Me._WhereClause = New WhereClause
            Me._Select = New List(Of SelectItem)
            Me._Joins = New List(Of TableJoin)
            Me._Name = name
            Me._PageIndex = 0
            Me._PageSize = 0
            Me._TableInstance = Me.CreateNewTableInstance(table)
            Me._OrderBy = Nothing
            Me.OrderByCandidates = New Hashtable
            Me._Initialized = True
        End Sub

        ''' <summary>
        ''' Re-initializes an existing instance with the same steps as the constructors. It replaces
        ''' the where clause, select list, joins, order-by and sort candidates, but keeps
        ''' ExpandForeignKeyColumns, IsDistinct, IsCaseInSensitive, GroupBy, the cluster settings
        ''' and any cached _DataSource.
        ''' </summary>
        Public Sub Initialize(ByVal name As String, ByVal table As BaseTable, ByVal pageSize As Integer, ByVal pageIndex As Integer, ByVal generateTotal As Boolean)
            Me._GenerateTotal = generateTotal
            Me._WhereClause = New WhereClause
            Me._Select = New List(Of SelectItem)
            Me._Joins = New List(Of TableJoin)
            Me._Name = name
            Me._PageIndex = pageIndex
            Me._PageSize = pageSize
            Me._TableInstance = Me.CreateNewTableInstance(table)
            Me._OrderBy = Nothing
            Me.OrderByCandidates = New Hashtable
            Me._Initialized = True
        End Sub

        Public Sub Initialize(ByVal name As String, ByVal table As BaseTable, ByVal pageSize As Integer, ByVal pageIndex As Integer)
            Me._GenerateTotal = False
            Me._WhereClause = New WhereClause
            Me._Select = New List(Of SelectItem)
            Me._Joins = New List(Of TableJoin)
            Me._Name = name
            Me._PageIndex = pageIndex
            Me._PageSize = pageSize
            Me._TableInstance = Me.CreateNewTableInstance(table)
            Me._OrderBy = Nothing
            Me.OrderByCandidates = New Hashtable
            Me._Initialized = True
        End Sub

        Public Sub Initialize(ByVal name As String, ByVal table As BaseTable)
            Me._GenerateTotal = False
            Me._WhereClause = New WhereClause
            Me._Select = New List(Of SelectItem)
            Me._Joins = New List(Of TableJoin)
            Me._Name = name
            Me._PageIndex = 0
            Me._PageSize = 0
            Me._TableInstance = Me.CreateNewTableInstance(table)
            Me._OrderBy = Nothing
            Me.OrderByCandidates = New Hashtable
            Me._Initialized = True
        End Sub
#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Shortest overload: no table aliases and an equality comparison, defaulting to an inner
        ''' join.
        ''' </summary>
        Public Sub AddJoin(ByVal column1 As BaseColumn, ByVal tableInstance1 As BaseTable, ByVal column2 As BaseColumn, ByVal tableInstance2 As BaseTable, Optional ByVal joinType As BaseFilter.JoinType = BaseFilter.JoinType.Inner)
            Me.AddJoin(column1, tableInstance1, "", column2, tableInstance2, "", joinType)
        End Sub

        ''' <summary>
        ''' Empty alias strings become Nothing rather than an empty IdentifierAliasInfo;
        ''' CreateCompoundFilter and GetAllJoinedTables ignore both Nothing and empty aliases, so
        ''' either form makes the table's own name count.
        ''' </summary>
        Public Sub AddJoin(ByVal column1 As BaseColumn, ByVal tableInstance1 As BaseTable, ByVal column1TableAlias As String, ByVal column2 As BaseColumn, ByVal tableInstance2 As BaseTable, ByVal column2TableAlias As String, ByVal joinType As BaseFilter.JoinType)
            Dim aliasInfo1 As IdentifierAliasInfo = Nothing
            Dim aliasInfo2 As IdentifierAliasInfo = Nothing
            If (Not String.IsNullOrEmpty(column1TableAlias)) Then
                aliasInfo1 = New IdentifierAliasInfo(column1TableAlias, "")
            End If
            If (Not String.IsNullOrEmpty(column2TableAlias)) Then
                aliasInfo2 = New IdentifierAliasInfo(column2TableAlias, "")
            End If
            ' Fixed to an EqualsTo comparison with bIsCaseSensitive False, which also makes the
            ' duplicate check in the final overload ignore case.
            Me.AddJoin(column1, tableInstance1, aliasInfo1, column2, tableInstance2, aliasInfo2, BaseFilter.ComparisonOperator.EqualsTo, False, joinType)
        End Sub

        ''' <summary>
        ''' Inner-join form of the alias overload.
        ''' </summary>
        Public Sub AddJoin(ByVal column1 As BaseColumn, ByVal tableInstance1 As BaseTable, ByVal column1TableAlias As String, ByVal column2 As BaseColumn, ByVal tableInstance2 As BaseTable, ByVal column2TableAlias As String)
            Me.AddJoin(column1, tableInstance1, column1TableAlias, column2, tableInstance2, column2TableAlias, BaseFilter.JoinType.Inner)
        End Sub

        ''' <summary>
        ''' Both sides share one IdentifierAliasInfo with an empty table alias, which
        ''' CreateCompoundFilter skips, so the join filter uses plain table names.
        ''' </summary>
        Public Sub AddJoin(ByVal column1 As BaseColumn, ByVal tableInstance1 As BaseTable, ByVal column2 As BaseColumn, ByVal tableInstance2 As BaseTable, ByVal op As BaseFilter.ComparisonOperator, ByVal bIsCaseSensitive As Boolean, ByVal joinType As BaseFilter.JoinType)
            Dim aliasInfo As IdentifierAliasInfo = New IdentifierAliasInfo("", "")
            AddJoin(column1, tableInstance1, aliasInfo, column2, tableInstance2, aliasInfo, op, bIsCaseSensitive, joinType)
        End Sub

        ''' <summary>
        '''<para> this function is similar to the first one but the user can modify the column tablealias(CurrentTableAlias)</para>
        ''' </summary>
        ''' <param name="column1">The left column.</param>
        ''' <param name="tableInstance1">The table instance 1.</param>
        ''' <param name="aliasInfo1">The table1 identifier alias.</param>
        ''' <param name="column2">The right column.</param>
        ''' <param name="tableInstance2">The table instance 2.</param>
        ''' <param name="aliasInfo2">The table2 identifier alias.</param>
        ''' <param name="op">The operator.</param>
        ''' <param name="bIsCaseSensitive">if set to True uses case sensitive comparison.</param>
        ''' <param name="joinType">The join type.</param>
        Public Sub AddJoin(ByVal column1 As BaseColumn, ByVal tableInstance1 As BaseTable, ByVal aliasInfo1 As IdentifierAliasInfo, ByVal column2 As BaseColumn, ByVal tableInstance2 As BaseTable, ByVal aliasInfo2 As IdentifierAliasInfo, ByVal op As BaseFilter.ComparisonOperator, ByVal bIsCaseSensitive As Boolean, ByVal joinType As BaseFilter.JoinType)
            ' Builds the candidate join; it is dropped instead of added when an equal join is
            ' already listed.
            Dim join As TableJoin = New TableJoin
            join.JoinType = joinType
            join.LeftColumn = column1
            join.LeftTableInstance = tableInstance1
            join.LeftAlias = aliasInfo1
            join.RightColumn = column2
            join.RightTableInstance = tableInstance2
            join.RightAlias = aliasInfo2
            join.JoinOperation = op
            join.bIsCaseSensitive = bIsCaseSensitive

            ' Equal is asked to ignore case when the new join is not case sensitive. The first
            ' match returns without adding, so repeated AddJoin calls for the same columns leave a
            ' single entry.
            If Me._Joins.Count > 0 Then
                For Each j As TableJoin In Me._Joins
                    If j.Equal(join, Not bIsCaseSensitive) Then
                        Exit Sub
                    End If
                Next
            End If

            Me._Joins.Add(join)
        End Sub

        ''' <summary>
        ''' Duplicates are judged by List.Contains, that is by the SelectItem's Equals;
        ''' GetFirstStartDate relies on this when it adds the cluster item and then the whole select
        ''' list.
        ''' </summary>
        Public Sub AddSelectItem(ByVal item As SelectItem)
            If (Not _Select.Contains(item)) Then
                _Select.Add(item)
            End If
        End Sub

        ''' <summary>
        ''' The first direction registered for a key wins and later calls with the same key are
        ''' ignored. The Hashtable compares keys exactly, while UpdateOrderBy matches them to
        ''' columns ignoring case.
        ''' </summary>
        Public Sub AddAggregateOrderBy(ByVal columnName As String, ByVal direction As OrderByItem.OrderDir)
            If (Not Me.OrderByCandidates.ContainsKey(columnName)) Then
                Me.OrderByCandidates.Add(columnName, direction)
            End If
        End Sub

        ''' <summary>
        ''' Clears the query definition and the cached rows but keeps the table, paging, flags,
        ''' cluster settings, OrderByCandidates and ErrorMessage.
        ''' </summary>
        Public Sub Reset()
            Me.GroupBy.Reset()
            Me.OrderBy.Reset()
            Me._Joins.Clear()
            Me.WhereClause = New WhereClause()
            Me._Select.Clear()
            Me._DataSource = Nothing
        End Sub

#End Region

#Region "Private Members"
        ''' <summary>
        ''' Select item holding the date column that splits the query into consecutive periods; set
        ''' by SetClusters.
        ''' </summary>
        <CLSCompliant(False)>
        Protected _clusterItem As SelectItem
        ''' <summary>
        ''' Start of the first cluster as a short date string; when still empty at load time,
        ''' LoadData derives it from the data through GetFirstStartDate.
        ''' </summary>
        <CLSCompliant(False)>
        Protected _FirstStartDate As String = ""
        ''' <summary>
        ''' Written into the REST cluster description only; the loading code does not read it.
        ''' </summary>
        <CLSCompliant(False)>
        Protected _clusterDirection As OrderByItem.OrderDir
        ''' <summary>
        ''' Period length name; LoadData and the date helpers recognize Year, Quarter, Month, Week
        ''' and Day.
        ''' </summary>
        <CLSCompliant(False)>
        Protected _clusterInterval As String
        ''' <summary>
        ''' Number of queries LoadData runs; the default of 1 gives a single query when no clusters
        ''' are set.
        ''' </summary>
        <CLSCompliant(False)>
        Protected _clusterSize As Integer = 1
        <CLSCompliant(False)>
        Protected _HasCluster As Boolean = False
        ''' <summary>
        ''' Start date of each cluster from the last LoadData, in cluster order; FormatByPagination
        ''' picks the entry for the row being evaluated.
        ''' </summary>
        <CLSCompliant(False)>
        Private _ClusterDate() As DateTime
        Public ReadOnly Property FirstStartDate() As String
            Get
                Return _FirstStartDate
            End Get
        End Property
        Public ReadOnly Property HasCluster() As Boolean
            Get
                Return _HasCluster
            End Get
        End Property
        ''' <summary>
        ''' Turns clustering on. firstStartDate may be numeric text, read as a Windows file time, or
        ''' any text Date.TryParse accepts; text that is neither leaves _FirstStartDate unchanged,
        ''' so a first load then derives it from the data while it is still empty.
        ''' </summary>
        Public Sub SetClusters(ByVal clusterItem As SelectItem, ByVal clusterSize As Integer,
                               ByVal firstStartDate As String, ByVal interval As String)
            Me._clusterItem = clusterItem
            Dim t = firstStartDate
            Dim lng As Long = 0

            ' Long.Parse of the same text cannot fail here since TryParse just accepted it; the
            ' file time becomes local time and is kept as a short date string.
            If (Long.TryParse(t, lng)) Then
                Me._FirstStartDate = Date.FromFileTime(Long.Parse(firstStartDate)).ToShortDateString()
            Else
                Dim dt As Date
                ' Date text is normalized to the current culture's short date, dropping any time
                ' of day.
                If (Date.TryParse(firstStartDate, dt)) Then
                    Me._FirstStartDate = Date.Parse(firstStartDate).ToShortDateString()
                End If
            End If
            Me._clusterInterval = interval

            Me._clusterSize = clusterSize
            ' Nothing in this class sets the flag back to False.
            Me._HasCluster = True
        End Sub

        ''' <summary>
        ''' Creates the "_To" and "_From" label columns of the cluster item.
        ''' </summary>
        Protected Function CreateClusterLabelColumn() As List(Of BaseColumn)
            ' Builds the label columns for the cluster bounds, "_To" first and then "_From".
            ' Example: a cluster column with CodeName OrderDate and no alias yields OrderDate_To
            ' and OrderDate_From; with an alias the alias replaces OrderDate. For a column of a
            ' virtual table the inner physical column is cloned but keeps the virtual CodeName.
            Dim col As BaseColumn
            Dim columnList As List(Of BaseColumn) = New List(Of BaseColumn)
            col = Nothing
            ' Returns an empty list when no cluster item is set or it is not a plain column, so
            ' the output table then has no label columns.
            If _clusterItem IsNot Nothing AndAlso _clusterItem.Type = SelectItem.ItemType.Column Then
                If _clusterItem.Column.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.Virtual Then
                    col = CType(_clusterItem.Column.InnerColumn.Clone(), BaseColumn)
                    col.CodeName = _clusterItem.Column.CodeName
                Else
                    col = CType(_clusterItem.Column.Clone(), BaseColumn)
                    col.CodeName = _clusterItem.Column.CodeName
                End If
                If (Not String.IsNullOrEmpty(_clusterItem.GetAs)) Then
                    col.Name = _clusterItem.GetAs
                    col.CodeName = _clusterItem.GetAs
                End If
                ' Falls back to Name before the suffix is appended.
                If (String.IsNullOrEmpty(col.CodeName)) Then
                    col.CodeName = col.Name
                End If
                col.CodeName &= "_To"
                col.Name &= "_To"
                columnList.Add(col)

                If _clusterItem.Column.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.Virtual Then
                    col = CType(_clusterItem.Column.InnerColumn.Clone(), BaseColumn)
                    col.CodeName = _clusterItem.Column.CodeName
                Else
                    col = CType(_clusterItem.Column.Clone(), BaseColumn)
                    col.CodeName = _clusterItem.Column.CodeName
                End If
                If (Not String.IsNullOrEmpty(_clusterItem.GetAs)) Then
                    col.Name = _clusterItem.GetAs
                    col.CodeName = _clusterItem.GetAs
                End If
                If (String.IsNullOrEmpty(col.CodeName)) Then
                    col.CodeName = col.Name
                End If
                col.CodeName &= "_From"
                col.Name &= "_From"
                columnList.Add(col)
            End If
            Return columnList
        End Function

        ''' <summary>
        ''' Creates the columns of the multi-dimensional result table: one column per selected column
        ''' and one column per cluster for each aggregated column.
        ''' </summary>
        Protected Function CreateMultipDimColumn() As List(Of BaseColumn)
            ' Builds the output table's columns, used by LoadData for newTable2. A plain column
            ' item gives one clone. An aggregate over a column gives one clone per cluster: the
            ' first keeps the base code name and the others add the cluster index, so SUM with
            ' alias Total and three clusters gives Total, Total1 and Total2. COUNT(*) gives one
            ' Int32 StarColumn; items of other kinds add nothing.
            Dim columnList As List(Of BaseColumn) = New List(Of BaseColumn)

            For Each sItem As SelectItem In SelectItems

                Dim aliasInfo As IdentifierAliasInfo = New IdentifierAliasInfo

                Dim col As BaseColumn = Nothing

                If (sItem.Type = SelectItem.ItemType.Column) Then
                    If sItem.Column.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.Virtual Then
                        col = CType(sItem.Column.InnerColumn.Clone(), BaseColumn)
                        col.CodeName = sItem.Column.CodeName
                    Else
                        col = CType(sItem.Column.Clone(), BaseColumn)
                    End If

                    If (Not String.IsNullOrEmpty(sItem.GetAs)) Then
                        col.Name = sItem.GetAs
                        col.CodeName = sItem.GetAs
                    End If

                    If Not String.IsNullOrEmpty(sItem.TableAlias) Then
                        aliasInfo.CurrentTableAlias = sItem.TableAlias
                        aliasInfo.CurrentColumnAlias = col.InternalName
                    End If
                    If (String.IsNullOrEmpty(col.CodeName)) Then
                        col.CodeName = col.Name
                    End If
                    aliasInfo.ColumnOutputAlias = col.CodeName
                    columnList.Add(col)
                    ' Repoints the select item at the clone; CreateColumnSelections has already
                    ' done the same earlier in a load, so the names read here come from that
                    ' earlier clone.
                    sItem.Column = col

                ElseIf SelectItem.IsUnaryOperation(sItem.GetOperation) Then

                    If sItem.LeftItem.Type = SelectItem.ItemType.Column Then
                        If sItem.LeftItem.Column.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.Virtual Then
                            col = CType(sItem.LeftItem.Column.InnerColumn.Clone(), BaseColumn)
                            col.CodeName = sItem.LeftItem.Column.CodeName
                        Else
                            col = CType(sItem.LeftItem.Column.Clone(), BaseColumn)
                        End If

                        If (Not String.IsNullOrEmpty(sItem.GetAs)) Then
                            col.Name = sItem.GetAs
                            col.CodeName = sItem.GetAs
                        End If

                        If Not String.IsNullOrEmpty(sItem.LeftItem.TableAlias) Then
                            aliasInfo.CurrentTableAlias = sItem.LeftItem.TableAlias
                            aliasInfo.CurrentColumnAlias = col.InternalName
                        End If
                        If (String.IsNullOrEmpty(col.CodeName)) Then
                            col.CodeName = col.Name
                        End If
                        aliasInfo.ColumnOutputAlias = col.CodeName
                        columnList.Add(col)
                        ' Repoints the operand at the clone, as CreateColumnSelections does.
                        sItem.LeftItem.Column = col

                        ' Add one column for each further cluster.
                        If _clusterSize > 0 Then
                            If (String.IsNullOrEmpty(col.CodeName)) Then
                                col.CodeName = col.Name & "0"
                            End If
                            ' Runs _clusterSize - 1 times; with a single cluster no extra columns
                            ' are added.
                            For clusterIndex As Integer = 1 To _clusterSize - 1
                                If sItem.LeftItem.Column.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.Virtual Then
                                    col = CType(sItem.LeftItem.Column.InnerColumn.Clone(), BaseColumn)
                                    col.CodeName = sItem.LeftItem.Column.CodeName & clusterIndex.ToString()
                                Else
                                    col = CType(sItem.LeftItem.Column.Clone(), BaseColumn)
                                End If
                                If (Not String.IsNullOrEmpty(sItem.GetAs)) Then
                                    col.Name = sItem.GetAs & clusterIndex.ToString()
                                    col.InternalName = col.InternalName
                                    col.CodeName = sItem.GetAs & clusterIndex.ToString()
                                End If
                                columnList.Add(col)
                            Next
                        End If
                    ElseIf sItem.LeftItem.Type = SelectItem.ItemType.AllColumns AndAlso sItem.GetOperation = SelectItem.Operation.COUNT Then

                        ' The StarColumn takes all its names from the item's alias, so COUNT(*)
                        ' results are addressed by that alias.
                        Dim starCol As StarColumn = New StarColumn(1, sItem.GetAs, sItem.GetAs, sItem.LeftItem.TableInstance.TableDefinition, sItem.GetAs)
                        starCol.ColumnValueType = TypeCode.Int32
                        aliasInfo.ColumnOutputAlias = sItem.GetAs
                        If Not String.IsNullOrEmpty(sItem.LeftItem.TableAlias) Then
                            aliasInfo.CurrentTableAlias = sItem.LeftItem.TableAlias
                        End If
                        columnList.Add(CType(starCol, BaseColumn))
                    End If
                End If
            Next

            Return columnList
        End Function

        Private _indexField As SelectItem
        Public Property IndexField() As SelectItem
            Get
                Return _indexField
            End Get
            Set(ByVal value As SelectItem)
                _indexField = value
            End Set
        End Property

        ''' <summary>
        ''' This method deconstructs a SelectItem object for a Post Request
        ''' </summary>
        ''' <param name="sItem"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function DeConstructSelectItemForPostRequest(ByVal sItem As SelectItem) As JDataSourceSelectItem
            ' Maps one select item onto the JSON DTO sent with REST requests: the column by
            ' CodeName, the table by TableCodeName, item type and operation as their string names,
            ' plus the alias and table alias.
            Dim jsonSelectItem As JDataSourceSelectItem = New JDataSourceSelectItem

            If (Not IsNothing(sItem.Column)) Then
                jsonSelectItem.ColumnName = sItem.Column.CodeName
            End If
            If (Not IsNothing(sItem.TableInstance)) Then
                jsonSelectItem.TableName = sItem.TableInstance.TableDefinition.TableCodeName
            End If
            If (Not IsNothing(sItem.Column)) Then
                jsonSelectItem.Distinct = sItem.Column.SetDistinct
            End If
            jsonSelectItem.ItemType = SelectItem.ItemTypeDefinition.GetItemTypeString(sItem.Type)
            jsonSelectItem.Operation = SelectItem.OperationDefinition.GetOperationString(sItem.GetOperation)
            jsonSelectItem.AsClause = sItem.GetAs
            jsonSelectItem.TableAlias = sItem.TableAlias

            If (Not IsNothing(sItem.LeftItem)) Then
                Dim jSIL As New JDataSourceSelectItem()
                ' Operands are converted recursively, so the DTO tree has the same shape as the
                ' operation tree of the select item.
                jsonSelectItem.LeftItem = DeConstructSelectItemForPostRequest(sItem.LeftItem)
            End If

            If (Not IsNothing(sItem.RightItem)) Then
                Dim jSIR As New JDataSourceSelectItem()
                jsonSelectItem.RightItem = DeConstructSelectItemForPostRequest(sItem.RightItem)
            End If

            Return jsonSelectItem
        End Function

        ''' <summary>
        ''' This method deconstructs a Datasource object for a Post Request
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function DeConstructDataSourceObjectForPostRequest(ByVal enforce As Boolean) As JSONDataSource

            ' Snapshot of the configuration for the REST API, taken by LoadData before it applies
            ' its paging arguments; the JSON string built from it is passed to GetRecordList when
            ' RestfulEnabled is on.
            Dim jsonDS As JSONDataSource = New JSONDataSource

            jsonDS.Name = Name
            jsonDS.GenerateTotal = GenerateTotal
            jsonDS.PageIndex = PageIndex
            jsonDS.PageSize = PageSize
            ' The table is identified by TableDefinition.Name here, while select items use
            ' TableCodeName.
            jsonDS.Table = TableInstance.TableDefinition.Name
            jsonDS.ExpandForeignKeyColumns = ExpandForeignKeyColumns
            jsonDS.IsDistinct = IsDistinct
            jsonDS.IsCaseInSensitive = IsCaseInSensitive
            jsonDS.enforce = enforce

            If (Not IsNothing(_Select)) Then
                Dim jsonSelectItemsList As List(Of JDataSourceSelectItem) = New List(Of JDataSourceSelectItem)

                For Each sItem As SelectItem In _Select
                    jsonSelectItemsList.Add(DeConstructSelectItemForPostRequest(sItem))
                Next
                jsonDS.JSelectItems = jsonSelectItemsList
            End If

            If (Not IsNothing(OrderByCandidates)) Then

                Dim OBLists As List(Of JOrderBy) = New List(Of JOrderBy)
                ' Hashtable enumeration does not follow insertion order, so JOrderByList can list
                ' the candidates in any order.
                Dim candidateEnumerator As IDictionaryEnumerator = OrderByCandidates.GetEnumerator()

                While candidateEnumerator.MoveNext
                    Dim oBy As New JOrderBy
                    oBy.ColumnName = candidateEnumerator.Key.ToString()
                    ' The direction is sent as the enum member name, such as Desc.
                    oBy.OrderDirection = candidateEnumerator.Value.ToString()
                    OBLists.Add(oBy)
                End While

                jsonDS.JOrderByList = OBLists
            End If

            Dim Jcluster As JDataSourceCluster = New JDataSourceCluster()

            Jcluster.HasCluster = _HasCluster

            ' Cluster details are filled only when clustering is on; otherwise the DTO carries
            ' HasCluster False alone.
            If _HasCluster Then
                Jcluster.clusterItem = DeConstructSelectItemForPostRequest(_clusterItem)
                Jcluster.clusterDirection = _clusterDirection.ToString()
                Jcluster.FirstStartDate = _FirstStartDate
                Jcluster.clusterInterval = _clusterInterval
                Jcluster.clusterSize = _clusterSize
            End If

            jsonDS.JCluster = Jcluster

            Return jsonDS
        End Function

        ''' <summary>
        ''' Loads the records of the data source, one cluster after another, and passes the
        ''' serialized json datasource to the api when RESTful access is enabled.
        ''' </summary>
        ''' <param name="enforce">Reload even if data is already loaded.</param>
        ''' <param name="pageSize"></param>
        ''' <param name="pageIndex"></param>
        ''' <remarks>This procedure assumes the selected cultural context is the same as the
        ''' state of the server, therefore other solutions such as converting date or currency
        ''' from one culture (time zone) is not successful.</remarks>
        Public Overridable Sub LoadData(ByVal enforce As Boolean, Optional ByVal pageSize As Integer = 0, Optional ByVal pageIndex As Integer = 0)
            ' The JSON copy of the configuration is built only when RestfulEnabled is set; it is
            ' later handed to GetRecordList as an extra argument.
            Dim myserializedJSON As String = ""
            Dim myserializedJSObject As JSONDataSource = Nothing

            If (ApplicationSettings.Current.RestfulEnabled) Then
                myserializedJSObject = DeConstructDataSourceObjectForPostRequest(enforce)
                myserializedJSON = JsonConvert.SerializeObject(myserializedJSObject)
            End If

            ' Paging arguments replace the stored ones and force a reload when they differ.
            ' Example: with PageSize 10 stored, a call to LoadData(False) passes 0, so PageSize
            ' becomes 0 and the rows are fetched again with page size 0.
            If (pageSize <> Me.PageSize) Then
                enforce = True
                Me.PageSize = pageSize
            End If

            If (pageIndex <> Me.PageIndex) Then
                enforce = True
                Me.PageIndex = pageIndex
            End If

            ' A forced load discards both the cache and any recorded error, so it reaches the
            ' query below.
            If (enforce = True) Then
                Me.ErrorMessage = ""
                Me._DataSource = Nothing
            End If

            ' An unforced call reuses cached rows, and also returns at once after a failed load; a
            ' failure is retried only after enforce, a changed page argument, or DataChanged =
            ' True clears the recorded message.
            If (enforce = False) Then
                If (Not Me._DataSource Is Nothing) Then
                    Exit Sub
                ElseIf (Not Me.ErrorMessage = "") Then
                    Exit Sub
                End If
            End If

            Try
                Me.ErrorMessage = ""

                ' If the TableInstance is a virtual table, this method selects the physical table
                ' used in the FROM clause and moves any applicable joins of the virtual table
                ' into the datasource's joins collection.
                '
                Me.ProcessCustomQuery()
                ' ProcessCustomQuery runs first because it can add joins and switch
                ' TableInstance's definition, both of which Validate checks. Validate throws when
                ' the select list is empty or a selected table has neither a FROM nor a join, and
                ' the Catch below turns that into ErrorMessage.
                Me.Validate()
                ' Order-by columns of the instance's own table are added to the select list before
                ' CreateGroupBy runs, so they are grouped too; unselected order-by columns of
                ' other tables are dropped from the sort.
                Me.AddColumnsIfNecessary()
                ' Groups by each plain selected column while aggregates stay out, giving one row
                ' per distinct combination of the plain columns.
                Me.CreateGroupBy()

                ' Join filter built after ProcessCustomQuery has finished adding joins; duplicate
                ' joins are removed while it is built.
                Dim sourceFilter As CompoundFilter = Me.CreateCompoundFilter

                ' Create the column lists that will be used to generate the column selection lists
                ' used in the SqlBuilder to construct the SQL SELECT command and to build the view table.
                Dim paginationRequested As Boolean = False
                If pageIndex > 0 OrElse pageSize < BaseTable.MAX_BATCH_SIZE Then
                    paginationRequested = True
                End If

                ' maxRecordCount 1073741824= 0x40000000
                If (pageSize > BaseTable.MAX_BATCH_SIZE) Then
                    ' Sizes above BaseTable.MAX_BATCH_SIZE are capped for this query only; the
                    ' stored PageSize keeps the value set above.
                    pageSize = BaseTable.MAX_BATCH_SIZE
                End If
                ' Record limit passed to GetRecordList. With page size 0 it is pageIndex + 1;
                ' otherwise it is the larger of one page and pageIndex pages. Example: pageSize 20
                ' and pageIndex 3 give Max(20, 60) = 60; pageIndex 0 gives 20.
                Dim maxRecordCount As Integer = pageIndex + 1

                If pageSize > 0 Then
                    maxRecordCount = System.Math.Max(pageSize, pageIndex * pageSize)
                End If

                ' Three parallel selection lists for the SQL builder: workingCols carries the
                ' aggregate operation of each column, while selectCols and distinctCols carry
                ' columns without operations. CreateColumnSelections fills them.
                Dim distinctCols As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(ExpandForeignKeyColumns, IsDistinct)
                Dim selectCols As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(ExpandForeignKeyColumns, IsDistinct)
                Dim workingCols As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(ExpandForeignKeyColumns, IsDistinct)

                ' This is used to build the column selection list collection passed into the
                ' SQL command in the datasource adapter; and to create the view table.
                Dim columnList As List(Of BaseColumn) = CreateColumnSelections(selectCols, workingCols, distinctCols)

                ' Process the where clause.  Each ColumnValueFilter of the where clause gets
                ' the table alias of the matching selected or joined column.
                Me.ProcessWhereClause(columnList)


                ' Create the new virtual table to hold the query results..
                Dim newTable As KeylessVirtualTable = Me.CreateVirtualTable(columnList.ToArray())
                ' newTable holds the raw query columns; newTable2 is the output shape with one
                ' column per cluster for aggregates plus the cluster label columns, and the loaded
                ' rows are records of newTable2.
                Dim newColList2 As List(Of BaseColumn) = CreateMultipDimColumn()
                newColList2.AddRange(CreateClusterLabelColumn().ToArray())

                Dim newTable2 As KeylessVirtualTable = Me.CreateVirtualTable(newColList2.ToArray())

                ' Generate the name of the virtual record if the dimentional column is IndexField
                Dim VirtualRecord As KeylessVirtualRecord
                Dim VirtualRecordDictionary As New Dictionary(Of String, KeylessVirtualRecord)
                ' Read after ProcessWhereClause so any alias changes made to filter columns are
                ' included.
                Dim sqlFilter As BaseFilter = _WhereClause.GetFilter()
                Dim recordlist As ArrayList
                Dim clusterstartdate As DateTime
                Dim clusterenddate As DateTime

                ' Without a usable start date from SetClusters, the first cluster is placed so
                ' that the last one covers the latest date found in the data.
                If (_FirstStartDate = "" AndAlso _HasCluster) Then
                    _FirstStartDate = GetFirstStartDate().ToShortDateString()
                End If


                ' When there are clusters, compute the date range of the first cluster.
                '
                If _HasCluster Then
                    ' DateTime.Parse throws on text it cannot read, which ends the load through
                    ' the Catch below.
                    Dim bvaliddate As DateTime = DateTime.Parse(_FirstStartDate)
                    clusterstartdate = bvaliddate
                    If bvaliddate <> DateTime.MinValue Then
                        Select Case _clusterInterval
                            Case "Year"
                                Dim beginOfYear = StartOfYear(clusterstartdate)
                                clusterstartdate = beginOfYear
                            Case "Quarter"
                                Dim periodDate = StartOfQuarter(clusterstartdate)
                                clusterstartdate = periodDate
                            Case "Month"
                                Dim periodDate = StartOfMonth(clusterstartdate)
                                clusterstartdate = periodDate
                            Case "Week"
                                Dim periodDate = StartOfWeek(clusterstartdate)
                                clusterstartdate = periodDate
                        End Select
                    End If

                    ' Snaps the start back to the beginning of its period; Day has no case and
                    ' keeps the given day. Example with Quarter: a start in month 8 moves to day 1
                    ' of month 7, because (8 - 1) \ 3 + 1 = 3 and 3 * 3 - 2 = 7.
                    Select Case _clusterInterval
                        Case "Year"
                            ' if the first start date we entered is not 1/1, the minimum date will be 1/1 of the initial date entered by the user
                            Dim beginOfYear = StartOfYear(clusterstartdate)
                            clusterstartdate = beginOfYear
                        Case "Quarter"
                            Dim periodDate = StartOfQuarter(clusterstartdate)
                            clusterstartdate = periodDate
                        Case "Month"
                            Dim periodDate = StartOfMonth(clusterstartdate)
                            clusterstartdate = periodDate
                        Case "Week"
                            Dim periodDate = StartOfWeek(clusterstartdate)
                            clusterstartdate = periodDate
                    End Select
                    ' A cluster ends on the day before the next period begins: a Month cluster
                    ' from day 1 of month 4 ends on the last day of month 4, and a Week cluster
                    ' from a Sunday ends on the Saturday.
                    clusterenddate = GetNextInterval(clusterstartdate).AddDays(-1)
                End If

                ' Sort candidates are resolved now that columnList holds the cloned result columns
                ' they must match.
                Me.UpdateOrderBy(columnList)
                ' A fresh list replaces the cache before querying; if any later step throws, the
                ' Catch resets it to Nothing.
                Me._DataSource = New ArrayList


                ' process each cluster and append result to the final datasource
                Dim datelist As New List(Of DateTime)
                ' One query per cluster, with results appended in cluster order. Without
                ' SetClusters _clusterSize is 1 and the loop runs once with no date bounds; a size
                ' of 0 or less runs no query and leaves an empty list.
                For indexOfCluster = 0 To _clusterSize - 1

                    Dim cloneFilter As CompoundFilter = Nothing
                    Dim clusterWhere As New WhereClause

                    ' The nested instance created by GetFirstStartDate carries this name and uses
                    ' the where filter object itself, while other instances work on a clone for
                    ' each cluster.
                    If (Name = "StartDateDataSource") Then
                        cloneFilter = CType(sqlFilter, CompoundFilter)
                    Else
                        cloneFilter = CType(sqlFilter.Clone(), CompoundFilter)
                    End If

                    clusterWhere.AddFilter(cloneFilter, CompoundFilter.CompoundingOperators.And_Operator)


                    ' Skew if cluster is enabled. Otherwise always hit the database even thought there is no cluster value
                    '
                    If _HasCluster Then
                        ' Date bounds for this cluster, both inclusive, ANDed with the copied
                        ' where filter; they are passed as short date strings in the current
                        ' culture.
                        Dim tempWhere As New WhereClause
                        tempWhere.iAND(_clusterItem.Column, BaseClasses.Data.BaseFilter.ComparisonOperator.Greater_Than_Or_Equal, clusterstartdate.ToShortDateString())
                        tempWhere.iAND(_clusterItem.Column, BaseClasses.Data.BaseFilter.ComparisonOperator.Less_Than_Or_Equal, clusterenddate.ToShortDateString())

                        ' Records the start of each cluster for the labels; _ClusterDate receives
                        ' this list after the loop.
                        datelist.Add(clusterstartdate)

                        ' Add expression if cluster is enabled
                        '
                        clusterWhere.AddFilter(tempWhere.GetFilter(), BaseClasses.Data.CompoundFilter.CompoundingOperators.And_Operator)
                    End If

                    ' Same query with and without the REST JSON; the paging values apply to each
                    ' cluster's query separately.
                    If (ApplicationSettings.Current.RestfulEnabled) Then
                        recordlist = newTable.GetRecordList(selectCols, workingCols, distinctCols, sourceFilter, clusterWhere.GetFilter(), Me.GroupBy, Me.OrderBy, pageIndex, pageSize, maxRecordCount, True, myserializedJSON)
                    Else
                        recordlist = newTable.GetRecordList(selectCols, workingCols, distinctCols, sourceFilter, clusterWhere.GetFilter(), Me.GroupBy, Me.OrderBy, pageIndex, pageSize, maxRecordCount, True)
                    End If

                    ' Copies each non-null result row into a new output record of newTable2,
                    ' appended to the cache in query order.
                    For index = 0 To recordlist.Count - 1

                        If Not recordlist(index) Is Nothing Then
                            Dim rec As BaseRecord = CType(recordlist(index), BaseRecord)

                            Dim VirtualName As String = ""

                            If Not (Me.IndexField Is Nothing) Then
                                VirtualRecord = New KeylessVirtualRecord(newTable2)
                                Me._DataSource.Add(VirtualRecord)
                            End If

                            If (VirtualName = "") Then
                                VirtualRecord = New KeylessVirtualRecord(newTable2)
                                Me._DataSource.Add(VirtualRecord)
                            ElseIf (VirtualRecordDictionary.ContainsKey(VirtualName.ToString())) Then
                                VirtualRecord = VirtualRecordDictionary(VirtualName.ToString())
                            Else
                                VirtualRecord = New KeylessVirtualRecord(newTable2)
                                VirtualRecordDictionary.Add(VirtualName.ToString(), VirtualRecord)
                                Me._DataSource.Add(VirtualRecord)
                            End If

                            ' Output columns are made writable before values are set. A result
                            ' column with code name X fills the output column named X and the one
                            ' named X followed by this cluster's index. Example: in cluster 1 a
                            ' row's Total value goes to both Total and Total1; in cluster 0 only
                            ' Total matches, since Total0 is not an output name.
                            For Each CVirtualCol As BaseColumn In newTable2.TableDefinition.Columns
                                CVirtualCol.SetReadOnly(False)
                                CVirtualCol.IsValuesReadOnly = False
                                For Each CCVirtualCol In newTable.TableDefinition.Columns
                                    If (CCVirtualCol.CodeName + indexOfCluster.ToString() = CVirtualCol.CodeName) Then
                                        VirtualRecord.SetValue(rec.GetValue(CCVirtualCol), CVirtualCol)
                                    End If
                                    If (CCVirtualCol.CodeName = CVirtualCol.CodeName) Then
                                        VirtualRecord.SetValue(rec.GetValue(CCVirtualCol), CVirtualCol)
                                    End If
                                Next
                                ' Label columns receive the bounds of the cluster the row came
                                ' from; they are matched by the cluster item's column code name
                                ' plus _From or _To.
                                If (Me._HasCluster) Then
                                    If (CVirtualCol.CodeName = _clusterItem.Column.CodeName.ToString() + "_From") Then
                                        VirtualRecord.SetValue(New ColumnValue(clusterstartdate), CVirtualCol)
                                    End If
                                    If (CVirtualCol.CodeName = _clusterItem.Column.CodeName.ToString() + "_To") Then
                                        VirtualRecord.SetValue(New ColumnValue(clusterenddate), CVirtualCol)
                                    End If
                                End If
                            Next

                        End If


                    Next

                    ' Prepare parameters for database query
                    '
                    If Me._HasCluster Then
                        ' Moves to the next period: the new start is the day after the previous
                        ' end and the end is recomputed from it, so clusters neither overlap nor
                        ' leave gaps. Example with Month: the last day of month 4 leads to day 1
                        ' of month 5 and an end on the last day of month 5.
                        clusterstartdate = clusterenddate.AddDays(1)
                        clusterenddate = GetNextInterval(clusterstartdate).AddDays(-1)
                    End If
                Next

                ' Empty when clustering is off, in which case FormatByPagination falls back to the
                ' current date for every row.
                _ClusterDate = datelist.ToArray()

                ' Calculate total and append to the final result
                ' only if the option is chosen
                'We will need a total row, if it is a vertical multidimention
                If (Me.GenerateTotal = True AndAlso Me._DataSource IsNot Nothing AndAlso Me._DataSource.Count > 0) Then
                    ' Replaces the three selection lists through ByRef with lists built for the
                    ' totals query and refills AverageColumns; plain columns go into distinctCols
                    ' only.
                    Dim columnListForTotal As List(Of BaseColumn) = CreateColumnSelectionsForTotal(selectCols, workingCols, distinctCols)

                    ' No aggregate column was selected, so there is nothing to total.
                    If columnListForTotal.Count = 0 Then
                        'No total line
                        Me.TotalRecordArray = Nothing
                    Else
                        Dim totalTable As KeylessVirtualTable = Me.CreateVirtualTable(columnListForTotal.ToArray())

                        ' The REST request is serialized again with isTotalRecordArray set, so the
                        ' totals query is described separately from the row queries.
                        If (ApplicationSettings.Current.RestfulEnabled) Then
                            If (Not IsNothing(myserializedJSObject)) Then
                                myserializedJSObject.isTotalRecordArray = True
                                myserializedJSON = JsonConvert.SerializeObject(myserializedJSObject)
                            End If
                            ' The totals query uses the where clause without cluster bounds, no
                            ' grouping, no sorting, page 0 and size 0 with a record limit of 1, so
                            ' it aggregates over all matching data rather than over the loaded
                            ' page or clusters.
                            Me.TotalRecordArray = totalTable.GetRecordList(selectCols, workingCols, distinctCols, sourceFilter, Me.WhereClause.GetFilter(), New GroupBy(Me.ExpandForeignKeyColumns, Me.IsCaseInSensitive), New OrderBy(Me.ExpandForeignKeyColumns, Me.IsCaseInSensitive), 0, 0, 1, True, myserializedJSON)
                        Else
                            Me.TotalRecordArray = totalTable.GetRecordList(selectCols, workingCols, distinctCols, sourceFilter, Me.WhereClause.GetFilter(), New GroupBy(Me.ExpandForeignKeyColumns, Me.IsCaseInSensitive), New OrderBy(Me.ExpandForeignKeyColumns, Me.IsCaseInSensitive), 0, 0, 1, True)
                        End If

                        ' Anything other than exactly one totals row is treated as no total.
                        If TotalRecordArray Is Nothing OrElse TotalRecordArray.Count <> 1 Then
                            TotalRecordArray = Nothing
                        End If

                        ' If the total row exists, add it to the final datasource
                        If TotalRecordArray IsNot Nothing Then
                            ' The remainder row is built from the loaded rows and the totals row
                            ' and appended last; if CreateMiscRecord returns Nothing, no row is
                            ' appended but TotalRecordArray stays set.
                            Dim rec As BaseRecord = CreateMiscRecord(newTable, totalTable)
                            If (Not rec Is Nothing) Then
                                Me._DataSource.Add(rec)
                            End If
                        Else
                            'reset datasource
                            Me._DataSource = Nothing
                        End If
                    End If
                End If

                If (Not Me._DataSource Is Nothing AndAlso Me._DataSource.Count > 0) Then
                    ' Counts the query columns of newTable, not the output columns of newTable2.
                    Me.Dimention = newTable.TableDefinition.Columns.Length
                Else
                    Me.Dimention = 0
                End If

            Catch e As Exception
                ' Every failure in the pipeline ends here: the message is kept and the cache
                ' cleared, which makes later unforced loads return immediately.
                Me.ErrorMessage = e.Message
                Me._DataSource = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Same pipeline as LoadData but with a single query: no cluster date bounds, no label
        ''' values and no update of _ClusterDate. The Lookup methods and column readers call
        ''' LoadData, not this method.
        ''' </summary>
        Public Overridable Sub LoadDataWithNoCluster(ByVal enforce As Boolean, Optional ByVal pageSize As Integer = 0, Optional ByVal pageIndex As Integer = 0)
            Dim myserializedJSON As String = ""
            Dim myserializedJSObject As JSONDataSource = Nothing

            If (ApplicationSettings.Current.RestfulEnabled) Then
                myserializedJSObject = DeConstructDataSourceObjectForPostRequest(enforce)
                myserializedJSON = JsonConvert.SerializeObject(myserializedJSObject)
            End If

            If (pageSize <> Me.PageSize) Then
                enforce = True
                Me.PageSize = pageSize
            End If

            If (pageIndex <> Me.PageIndex) Then
                enforce = True
                Me.PageIndex = pageIndex
            End If

            If (enforce = True) Then
                Me.ErrorMessage = ""
                Me._DataSource = Nothing
            End If

            If (enforce = False) Then
                If (Not Me._DataSource Is Nothing) Then
                    Exit Sub
                ElseIf (Not Me.ErrorMessage = "") Then
                    Exit Sub
                End If
            End If

            Try
                Me.ErrorMessage = ""

                ' If the TableInstance is a virtual table, this method selects the physical table
                ' used in the FROM clause and moves any applicable joins of the virtual table
                ' into the datasource's joins collection.
                '
                Me.ProcessCustomQuery()
                Me.Validate()
                Me.AddColumnsIfNecessary()
                Me.CreateGroupBy()

                Dim sourceFilter As CompoundFilter = Me.CreateCompoundFilter

                ' Create the column lists that will be used to generate the column selection lists
                ' used in the SqlBuilder to construct the SQL SELECT command and to build the view table.
                Dim paginationRequested As Boolean = False
                If pageIndex > 0 OrElse pageSize < BaseTable.MAX_BATCH_SIZE Then
                    paginationRequested = True
                End If

                ' maxRecordCount 1073741824= 0x40000000
                If (pageSize > BaseTable.MAX_BATCH_SIZE) Then
                    pageSize = BaseTable.MAX_BATCH_SIZE
                End If
                Dim maxRecordCount As Integer = pageIndex + 1

                If pageSize > 0 Then
                    maxRecordCount = System.Math.Max(pageSize, pageIndex * pageSize)
                End If

                Dim distinctCols As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(ExpandForeignKeyColumns, IsDistinct)
                Dim selectCols As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(ExpandForeignKeyColumns, IsDistinct)
                Dim workingCols As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(ExpandForeignKeyColumns, IsDistinct)

                ' This is used to build the column selection list collection passed into the
                ' SQL command in the datasource adapter; and to create the view table.
                Dim columnList As List(Of BaseColumn) = CreateColumnSelections(selectCols, workingCols, distinctCols)

                ' Process the where clause.  Each ColumnValueFilter of the where clause gets
                ' the table alias of the matching selected or joined column.
                Me.ProcessWhereClause(columnList)


                ' Create the new virtual table to hold the query results..
                Dim newTable As KeylessVirtualTable = Me.CreateVirtualTable(columnList.ToArray())
                Dim newColList2 As List(Of BaseColumn) = CreateMultipDimColumn()
                newColList2.AddRange(CreateClusterLabelColumn().ToArray())

                Dim newTable2 As KeylessVirtualTable = Me.CreateVirtualTable(newColList2.ToArray())

                ' Generate the name of the virtual record if the dimentional column is IndexField
                Dim VirtualRecord As KeylessVirtualRecord
                Dim VirtualRecordDictionary As New Dictionary(Of String, KeylessVirtualRecord)
                Dim sqlFilter As BaseFilter = _WhereClause.GetFilter()
                Dim recordlist As ArrayList

                Me.UpdateOrderBy(columnList)
                Me._DataSource = New ArrayList

                Dim cloneFilter As CompoundFilter
                Dim clusterWhere As New WhereClause

                ' Unlike LoadData there is no special case for the nested start-date source; the
                ' where filter is cloned in every case.
                cloneFilter = CType(sqlFilter.Clone(), CompoundFilter)
                clusterWhere.AddFilter(cloneFilter, CompoundFilter.CompoundingOperators.And_Operator)

                If (ApplicationSettings.Current.RestfulEnabled) Then
                    recordlist = newTable.GetRecordList(selectCols, workingCols, distinctCols, sourceFilter, clusterWhere.GetFilter(), Me.GroupBy, Me.OrderBy, pageIndex, pageSize, maxRecordCount, True, myserializedJSON)
                Else
                    recordlist = newTable.GetRecordList(selectCols, workingCols, distinctCols, sourceFilter, clusterWhere.GetFilter(), Me.GroupBy, Me.OrderBy, pageIndex, pageSize, maxRecordCount, True)
                End If

                For index = 0 To recordlist.Count - 1

                    If Not recordlist(index) Is Nothing Then
                        Dim rec As BaseRecord = CType(recordlist(index), BaseRecord)

                        Dim VirtualName As String = ""

                        If Not (Me.IndexField Is Nothing) Then
                            VirtualRecord = New KeylessVirtualRecord(newTable2)
                            Me._DataSource.Add(VirtualRecord)
                        End If

                        If (VirtualName = "") Then
                            VirtualRecord = New KeylessVirtualRecord(newTable2)
                            Me._DataSource.Add(VirtualRecord)
                        ElseIf (VirtualRecordDictionary.ContainsKey(VirtualName.ToString())) Then
                            VirtualRecord = VirtualRecordDictionary(VirtualName.ToString())
                        Else
                            VirtualRecord = New KeylessVirtualRecord(newTable2)
                            VirtualRecordDictionary.Add(VirtualName.ToString(), VirtualRecord)
                            Me._DataSource.Add(VirtualRecord)
                        End If

                        For Each CVirtualCol As BaseColumn In newTable2.TableDefinition.Columns
                            CVirtualCol.SetReadOnly(False)
                            CVirtualCol.IsValuesReadOnly = False
                            For Each CCVirtualCol In newTable.TableDefinition.Columns
                                Dim columnCodeName = CCVirtualCol.CodeName
                                Dim clusterIndex = 0
                                ' With the index fixed at 0, a result column X fills the output
                                ' columns named X and X0.
                                If (columnCodeName + clusterIndex.ToString() = CVirtualCol.CodeName) Then
                                    VirtualRecord.SetValue(rec.GetValue(CCVirtualCol), CVirtualCol)
                                End If
                                If (CCVirtualCol.CodeName = CVirtualCol.CodeName) Then
                                    VirtualRecord.SetValue(rec.GetValue(CCVirtualCol), CVirtualCol)
                                End If
                            Next

                        Next

                    End If

                Next

                ' Calculate total and append to the final result
                ' only if the option is chosen
                'We will need a total row, if it is a vertical multidimention
                If (Me.GenerateTotal = True AndAlso Me._DataSource IsNot Nothing AndAlso Me._DataSource.Count > 0) Then
                    ' columnList is reused for the total columns; its earlier content is not
                    ' needed past this point.
                    columnList = CreateColumnSelectionsForTotal(selectCols, workingCols, distinctCols)

                    If columnList.Count = 0 Then
                        'No total line
                        Me.TotalRecordArray = Nothing
                    Else
                        Dim totalTable As KeylessVirtualTable = Me.CreateVirtualTable(columnList.ToArray())

                        If (ApplicationSettings.Current.RestfulEnabled) Then
                            If (Not IsNothing(myserializedJSObject)) Then
                                myserializedJSObject.isTotalRecordArray = True
                                myserializedJSON = JsonConvert.SerializeObject(myserializedJSObject)
                            End If
                            Me.TotalRecordArray = totalTable.GetRecordList(selectCols, workingCols, distinctCols, sourceFilter, Me.WhereClause.GetFilter(), New GroupBy(Me.ExpandForeignKeyColumns, Me.IsCaseInSensitive), New OrderBy(Me.ExpandForeignKeyColumns, Me.IsCaseInSensitive), 0, 0, 1, True, myserializedJSON)
                        Else
                            Me.TotalRecordArray = totalTable.GetRecordList(selectCols, workingCols, distinctCols, sourceFilter, Me.WhereClause.GetFilter(), New GroupBy(Me.ExpandForeignKeyColumns, Me.IsCaseInSensitive), New OrderBy(Me.ExpandForeignKeyColumns, Me.IsCaseInSensitive), 0, 0, 1, True)
                        End If

                        If TotalRecordArray Is Nothing OrElse TotalRecordArray.Count <> 1 Then
                            TotalRecordArray = Nothing
                        End If

                        ' If the total row exists, add it to the final datasource
                        If TotalRecordArray IsNot Nothing Then
                            Dim rec As BaseRecord = CreateMiscRecord(newTable, totalTable)
                            If (Not rec Is Nothing) Then
                                Me._DataSource.Add(rec)
                            End If
                        Else
                            'reset datasource
                            Me._DataSource = Nothing
                        End If
                    End If
                End If


                If (Not Me._DataSource Is Nothing AndAlso Me._DataSource.Count > 0) Then
                    Me.Dimention = newTable.TableDefinition.Columns.Length
                Else
                    Me.Dimention = 0
                End If

            Catch e As Exception
                Me.ErrorMessage = e.Message
                Me._DataSource = Nothing
            End Try
        End Sub

#End Region

#Region "Internal Members For Total"
        Private Function GetDataSourceSubSet(ByVal colsToInclude As BaseColumn(), ByVal record As BaseRecord, ByVal cols As BaseColumn()) As BaseRecord
            Dim newTable As KeylessVirtualTable = Me.CreateVirtualTable(colsToInclude)
            Dim newRecord As KeylessVirtualRecord = New KeylessVirtualRecord(newTable)

            For Each tableCol As BaseColumn In cols
                For Each col As BaseColumn In colsToInclude
                    If tableCol.CodeName = col.CodeName Then
                        newRecord.SetValue(record.GetValue(tableCol), col)
                    End If
                Next
            Next

            GetDataSourceSubSet = newRecord
        End Function

        ''' <summary>
        ''' Adds one period of the current interval. An unrecognized interval returns
        ''' DateTime.MinValue, and LoadData's subtraction of a day from that value throws, which
        ''' ends the load with an error message.
        ''' </summary>
        Private Function GetNextInterval(ByVal d As DateTime) As DateTime
            Select Case _clusterInterval
                Case "Year"
                    Return Convert.ToDateTime(d).AddYears(1)
                Case "Quarter"
                    Return Convert.ToDateTime(d).AddMonths(3)
                Case "Month"
                    Return Convert.ToDateTime(d).AddMonths(1)
                Case "Week"
                    Return Convert.ToDateTime(d).AddDays(7)
                Case "Day"
                    Return Convert.ToDateTime(d).AddDays(1)
            End Select
            Return DateTime.MinValue
        End Function

        Private Function GetPreviousInterval(ByVal d As DateTime) As DateTime
            Select Case _clusterInterval
                Case "Year"
                    Return Convert.ToDateTime(d).AddYears(-1)
                Case "Quarter"
                    Return Convert.ToDateTime(d).AddMonths(-3)
                Case "Month"
                    Return Convert.ToDateTime(d).AddMonths(-1)
                Case "Week"
                    Return Convert.ToDateTime(d).AddDays(-7)
                Case "Day"
                    Return Convert.ToDateTime(d).AddDays(-1)
            End Select
            Return DateTime.MinValue
        End Function

        ''' <summary>
        ''' Finds the latest value of the cluster column and goes back the number of clusters
        ''' to get the start date of the first cluster.
        ''' </summary>
        Private Function GetFirstStartDate() As DateTime
            ' Runs a nested one-row query sorted descending on the cluster column to find its
            ' latest value, then steps back _clusterSize - 1 periods. Example: Month interval,
            ' three clusters, latest value on day 20 of month 9 gives day 20 of month 7, which
            ' LoadData snaps to day 1 of month 7, giving clusters for months 7, 8 and 9.
            Dim lastDate As DateTime
            Dim notNullFilter As CompoundFilter
            Dim startDateDataSource As DataSource = New DataSource()
            ' The nested instance has no clusters, so its LoadData runs a single query and does
            ' not call back into this method.
            startDateDataSource.Initialize("StartDateDataSource", TableInstance, 1, 0, False)
            ' The cluster item is added first, then the select list; items already present are
            ' skipped by AddSelectItem.
            startDateDataSource.AddSelectItem(_clusterItem)

            If _Select IsNot Nothing Then
                For Each sItem As SelectItem In _Select
                    startDateDataSource.AddSelectItem(sItem)
                Next
            End If

            ' The same TableJoin objects are added to the nested list, and this instance's where
            ' filter is ANDed into the nested where clause.
            startDateDataSource.Joins.AddRange(Joins)
            startDateDataSource.WhereClause.AddFilter(Me.WhereClause.GetFilter(), CompoundFilter.CompoundingOperators.And_Operator)
            notNullFilter = New CompoundFilter(CompoundFilter.CompoundingOperators.And_Operator, Nothing)
            notNullFilter.AddFilter(New ColumnValueFilter(_clusterItem.Column, CType(Nothing, String), BaseFilter.ComparisonOperator.Not_Equals, False))
            startDateDataSource.WhereClause.AddFilter(notNullFilter, CompoundFilter.CompoundingOperators.And_Operator)
            ' Registered by UniqueName, which UpdateOrderBy in the nested load matches against the
            ' selected columns, so the first returned row carries the latest date.
            startDateDataSource.AddAggregateOrderBy(_clusterItem.Column.UniqueName, OrderByItem.OrderDir.Desc)
            startDateDataSource.LoadData(True, 1, 0)

            If startDateDataSource.aa.Count > 0 Then
                Dim rec As BaseRecord = CType(startDateDataSource.aa(0), BaseRecord)
                ' The value is read back as text and parsed with the current culture.
                lastDate = DateTime.Parse(rec.GetValue(_clusterItem.Column).Value.ToString())
            Else
                ' With no rows, the periods are counted back from the current moment.
                lastDate = DateTime.Now
            End If

            Select Case _clusterInterval
                Case "Year"
                    Return Convert.ToDateTime(lastDate).AddYears(-1 * (_clusterSize - 1))
                Case "Quarter"
                    Return Convert.ToDateTime(lastDate).AddMonths(-3 * (_clusterSize - 1))
                Case "Month"
                    Return Convert.ToDateTime(lastDate).AddMonths(-1 * (_clusterSize - 1))
                Case "Week"
                    Return Convert.ToDateTime(lastDate).AddDays(-7 * (_clusterSize - 1))
                Case "Day"
                    Return Convert.ToDateTime(lastDate).AddDays(-1 * (_clusterSize - 1))
            End Select
            Return DateTime.MinValue
        End Function

        ''' <summary>
        ''' Makes the sort follow the current flags, then adds a candidate to OrderBy for each
        ''' selected column whose CodeName, Name, UniqueName or InternalName equals its key ignoring
        ''' case. Columns already in OrderBy are not added again, so repeated loads do not duplicate
        ''' sort keys.
        ''' </summary>
        Public Sub UpdateOrderBy(ByVal columnList As List(Of BaseColumn))
            If (Me.OrderBy IsNot Nothing) Then
                Me.OrderBy.IsCaseInSensitive = Me.IsCaseInSensitive
                Me.OrderBy.ExpandForeignKeyColums = Me.ExpandForeignKeyColumns
            End If
            If (OrderByCandidates IsNot Nothing) Then
                ' With no candidates the sort is left exactly as configured.
                If OrderByCandidates.Count = 0 Then
                    Return
                End If
                Dim dicEntry As DictionaryEntry
                For Each tmp As DictionaryEntry In OrderByCandidates
                    dicEntry = tmp
                    For Each baseCol As BaseColumn In columnList
                        If Not String.Equals(baseCol.CodeName, dicEntry.Key.ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        AndAlso Not String.Equals(baseCol.Name, dicEntry.Key.ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        AndAlso Not String.Equals(baseCol.UniqueName, dicEntry.Key.ToString(), StringComparison.InvariantCultureIgnoreCase) _
                        AndAlso Not String.Equals(baseCol.InternalName, dicEntry.Key.ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                            Continue For
                        End If
                        If Me.OrderBy.GetColumn(baseCol) Is Nothing Then
                            Me.OrderBy.Add(baseCol, CType(dicEntry.Value, OrderByItem.OrderDir))
                        End If
                    Next
                Next
            End If
        End Sub


#End Region

#Region "Internal Members"

        Private Function EndOfMonth(ByVal valDate As DateTime) As DateTime
            Dim dt As DateTime
            Dim outDt As DateTime
            dt = valDate.AddMonths(1)
            outDt = New DateTime(dt.Year, dt.Month, 1, 23, 59, 59)
            outDt = outDt.AddDays(-1)
            EndOfMonth = outDt
        End Function

        ''' <summary>
        ''' Default lookup: the id is searched in column 0 and the value is read from column 1.
        ''' </summary>
        Public Function Lookup(ByVal id As Object) As Object
            Return Lookup(id, 1)
        End Function


        Public Function Lookup(ByVal id As Object, ByVal valueColumn As Integer) As Object
            ' Passing Nothing for the id column lets the main overload substitute index 0.
            Return Lookup(id, Nothing, valueColumn)
        End Function

        ''' <summary>
        ''' Given the id of a row and column names, returns the value in the "value column" for the row.
        ''' </summary>
        ''' <param name="id">An id of a row whose values we want to retrieve.</param>
        ''' <param name="idC">Column name or the index of the column in the Data Source's view table
        ''' Id or index must be in [0, number of columns)</param>
        ''' <param name="valueC">Column name or the index of the column in the Data Source's view table
        ''' Id or index must be in [0, number of columns)</param>
        ''' <returns>Value of the value column for the row with id. The empty value of the value column
        ''' is returned in case the row is not found. An exception is thrown if a column is not found.</returns>
        ''' <remarks>By default idColumn is the 0th column and value column is 1st column.</remarks>
        Public Function Lookup(ByVal id As Object, ByVal idC As Object, ByVal valueC As Object) As Object

            Dim errorStringBuilder As New StringBuilder
            Dim emptyValue As Object

            ' Missing column arguments default to index 0 for the id and 1 for the value; an
            ' Integer argument is a column index, anything else is matched by code name.
            If (idC Is Nothing) Then
                idC = 0
            End If

            If (valueC Is Nothing) Then
                valueC = 1
            End If

            ' An empty or missing id asks for the total. When the first select item is an
            ' aggregate and a totals row exists, the value comes from column 0 after a load with
            ' paging arguments of 0; otherwise totals are switched on, which drops the cache if
            ' they were off, and the stored page is loaded.
            If (id Is Nothing OrElse String.IsNullOrEmpty(id.ToString())) Then
                If (Me.IsOnlyAggregtates() AndAlso Not TotalRecordArray Is Nothing) Then
                    Me.LoadData(False, 0, 0)
                    valueC = 0
                Else
                    If (Not Me.GenerateTotal) Then
                        Me.GenerateTotal = True
                    End If
                    Me.LoadData(False, _PageSize, _PageIndex)
                End If
            Else
                Me.LoadData(False, _PageSize, _PageIndex)
            End If


            If Not Me._DataSource Is Nothing AndAlso Me._DataSource.Count > 0 Then
                Dim record As BaseRecord

                Try
                    Dim empColumn As BaseColumn
                    record = CType(Me._DataSource(0), BaseRecord)
                    ' Both columns are resolved on the first record to validate them and to get
                    ' the value column's empty value; a missing id column is recorded and reported
                    ' together with the value-column check.
                    If TypeOf idC Is Integer Then
                        empColumn = CType(record.TableAccess.TableDefinition.ColumnList(CType(idC, Integer)), BaseColumn)
                    Else
                        empColumn = record.TableAccess.TableDefinition.ColumnList.GetByCodeName(idC.ToString())
                    End If
                    If empColumn Is Nothing Then
                        errorStringBuilder.AppendLine("Id column index " + idC.ToString() + " is out of range.")
                    End If

                    If TypeOf valueC Is Integer Then
                        empColumn = CType(record.TableAccess.TableDefinition.ColumnList(CType(valueC, Integer)), BaseColumn)
                    Else
                        empColumn = record.TableAccess.TableDefinition.ColumnList.GetByCodeName(valueC.ToString())
                    End If

                    If empColumn Is Nothing Then
                        errorStringBuilder.AppendLine("Value column index " + valueC.ToString() + " is out of range.")
                        ' Jumping to _Exit skips the empty value, and the non-empty message there
                        ' is thrown.
                        GoTo _Exit
                    End If

                    emptyValue = GetEmptyValueForColumn(empColumn)

                Catch ex As Exception
                    ' Exceptions raised while resolving a column are rethrown with the data source
                    ' name prefixed.
                    errorStringBuilder.AppendLine(ex.Message)
                    errorStringBuilder.Insert(0, "DataSource " + Name + ": " + vbCrLf)
                    Throw New Exception(errorStringBuilder.ToString())
                End Try
_Exit:
                If errorStringBuilder.Length > 0 Then
                    errorStringBuilder.Insert(0, "DataSource " + Name + ": " + vbCrLf)
                    Throw New Exception(errorStringBuilder.ToString())
                End If

                Dim returnTargetArray As ArrayList
                ' Nothing, or an empty id when the first select item is a plain column, reads the
                ' totals row. An empty id with an aggregate first item reads the loaded rows and
                ' returns the value of the first row with a non-null id value. Any other id is
                ' searched for in the loaded rows.
                If id Is Nothing OrElse (String.IsNullOrEmpty(id.ToString()) AndAlso Not IsOnlyAggregtates()) Then
                    returnTargetArray = Me.TotalRecordArray
                    If returnTargetArray Is Nothing Then
                        Return emptyValue
                    End If
                Else
                    returnTargetArray = Me._DataSource
                End If
                ' Rows are scanned in order and the first match wins; a row whose table lacks the
                ' id or value column ends the search with Nothing.
                For Each rec As BaseRecord In returnTargetArray
                    Dim col As BaseColumn
                    If TypeOf idC Is Integer Then
                        col = CType(rec.TableAccess.TableDefinition.ColumnList(CType(idC, Integer)), BaseColumn)
                    Else
                        col = rec.TableAccess.TableDefinition.ColumnList.GetByCodeName(idC.ToString())
                    End If
                    If col Is Nothing Then
                        Return Nothing
                    End If

                    Dim value As ColumnValue = rec.GetValue(col)

                    If Not value Is Nothing Then

                        If Not id Is Nothing Then

                            If String.IsNullOrEmpty(id.ToString()) Then
                                GoTo _GetValue
                            Else
                                ' CompareObjects compares numerically when the stored value
                                ' converts to Decimal, so an id of "5" matches a stored 5.
                                If Not CompareObjects(value.Value, id) Then
                                    Continue For
                                End If
                            End If
                        End If
_GetValue:
                        If TypeOf valueC Is Integer Then
                            col = CType(rec.TableAccess.TableDefinition.ColumnList(CType(valueC, Integer)), BaseColumn)
                        Else
                            col = rec.TableAccess.TableDefinition.ColumnList.GetByCodeName(valueC.ToString())
                        End If

                        If col Is Nothing Then
                            Return Nothing
                        End If

                        Dim foundValue As ColumnValue = rec.GetValue(col)

                        ' A missing ColumnValue gives the column's empty value, empty text gives
                        ' Nothing, and otherwise the raw value is returned.
                        If foundValue Is Nothing Then
                            Return emptyValue
                        End If

                        If (String.IsNullOrEmpty(foundValue.ToString())) Then
                            Return Nothing
                        End If

                        Return foundValue.Value
                    End If
                Next
                ' No row matched: the value column's empty value is returned, for example 0 for a
                ' numeric column.
                Return emptyValue
            Else
                ' No rows at all: a recorded load error is thrown, otherwise Nothing is returned.
                If Not Me.ErrorMessage = "" Then
                    Throw New Exception(Me.ErrorMessage)
                End If
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Given the row ordinal, and the column name, returns the value of the column
        ''' for the row number
        ''' </summary>
        ''' <param name="rowNumber">The row number.</param>
        ''' <param name="valueC">Column name or index of the column in the Data Source's view table
        ''' Column index must be in [0, number of columns).</param>
        ''' <returns>The value for the row number if rowNumber is within bound. If rowNumber is beyond
        ''' the last row, the empty value of the column is returned. If there are no rows, nothing is
        ''' returned. An exception is thrown if the column is not found.</returns>
        Public Function Lookup(ByVal rowNumber As Integer, ByVal valueC As Object) As Object
            ' Loads with the stored page; here a missing value column defaults to index 0, unlike
            ' the id overload's 1. A negative rowNumber makes the ArrayList index throw.
            Me.LoadData(False, _PageSize, _PageIndex)
            If Not Me._DataSource Is Nothing AndAlso Me._DataSource.Count > 0 Then
                If (valueC Is Nothing) Then
                    valueC = 0
                End If
                Dim record As BaseRecord
                Dim value As ColumnValue
                Dim col As BaseColumn
                Dim useDefault As Boolean = False
                ' Example: with three rows, rowNumber 5 resolves the column on row 0 and returns
                ' that column's empty value instead of a row value.
                If rowNumber > Me._DataSource.Count - 1 Then
                    record = CType(Me._DataSource(0), BaseRecord)
                    useDefault = True
                Else
                    record = CType(Me._DataSource(rowNumber), BaseRecord)
                End If

                If TypeOf valueC Is Integer Then
                    col = CType(record.TableAccess.TableDefinition.ColumnList(CType(valueC, Integer)), BaseColumn)
                Else
                    col = record.TableAccess.TableDefinition.ColumnList.GetByCodeName(valueC.ToString())
                End If
                If Not col Is Nothing Then
                    value = record.GetValue(col)
                Else
                    Throw New Exception("DataSource " + Name + ": " + "Column name or index" + valueC.ToString() + " is out of bound.")
                End If

                If useDefault Then
                    Return GetEmptyValueForColumn(col)
                End If
                ' A row without a value for the column returns the column's empty value rather
                ' than Nothing.
                If value Is Nothing OrElse value.Value Is Nothing Then
                    Return GetEmptyValueForColumn(col)
                Else
                    Return value.Value
                End If
            Else
                If Not Me.ErrorMessage = "" Then
                    Throw New Exception(Me.ErrorMessage)
                End If
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Overload method of Lookup. This method first attempts to use rowNumber as an integer
        ''' to call the lookup with valueColumn. If that fails, it uses the lookup based on id
        ''' with idColumn and valueColumn.
        ''' </summary>
        ''' <param name="rowNumber">A row number as int or string</param>
        ''' <param name="id">or Id as string</param>
        ''' <param name="idColumn">Column name or index of column in Data Source's view.
        ''' If a column index is chosen it must be 0 or above</param>
        ''' <param name="valueColumn">Column name or index of column in Data Source's view.
        ''' If a column index is chosen it must be 0 or above</param>
        ''' <returns>value or nothing if row is empty or illegal column passed or if lookup fails
        ''' do to Not supported type passed.</returns>
        ''' <remarks>Lookup Based on row number uses Load Data and not Load Data With No Cluster</remarks>
        Public Function Lookup(ByVal rowNumber As Object, ByVal id As Object, ByVal idColumn As Object, ByVal valueColumn As Object) As Object
            ' A rowNumber that parses as a non-negative integer selects a row, so "2" reads row 2;
            ' Nothing, "-1" or "abc" fall through to the id lookup with the given columns.
            Dim n As Integer = -1
            If Not rowNumber Is Nothing Then
                If Integer.TryParse(rowNumber.ToString(), n) Then
                    If n >= 0 Then
                        GoTo _Num
                    End If
                End If
            End If
_ID:
            Return Lookup(id, idColumn, valueColumn)
_Num:
            Return Lookup(n, valueColumn)
        End Function

        ''' <summary>
        ''' Returns one column of the loaded rows as an array. includeReminder turns totals on,
        ''' which drops the cache if they were off; returnedType receives the runtime type of the
        ''' first row's value and is left unchanged when that value is missing.
        ''' </summary>
        Public Function GetColumn(ByVal column As Object, ByRef returnedType As Type, Optional ByVal includeReminder As Boolean = False, Optional ByVal dimention As Integer = 0) As Object()
            If (Me.GenerateTotal = False) Then
                If (includeReminder = True) Then
                    Me.GenerateTotal = True
                End If
            End If
            Me.LoadData(False, _PageSize, _PageIndex)
            If Not Me._DataSource Is Nothing AndAlso Me._DataSource.Count > 0 Then
                Dim emptyValue As Object
                Dim col As BaseColumn
                Try
                    Dim record As BaseRecord
                    Dim value As ColumnValue

                    record = CType(Me._DataSource(0), BaseRecord)
                    If TypeOf column Is Integer Then
                        col = CType(record.TableAccess.TableDefinition.ColumnList(CType(column, Integer)), BaseColumn)
                    Else
                        col = record.TableAccess.TableDefinition.ColumnList.GetByCodeName(column.ToString())
                    End If

                    ' An unknown column, or any exception while resolving it on the first row,
                    ' returns Nothing.
                    If col Is Nothing Then
                        Return Nothing
                    End If

                    ' Initialize the return type
                    emptyValue = GetEmptyValueForColumn(col)

                    value = record.GetValue(col)

                    If Not value Is Nothing AndAlso Not value.Value Is Nothing Then
                        returnedType = value.Value.GetType()
                    End If
                Catch
                    Return Nothing
                End Try

                Dim resultList As ArrayList = New ArrayList()
                ' When a totals row exists, the last loaded row is the remainder row; it is left
                ' out unless includeReminder is True.
                Dim m As Integer = Me._DataSource.Count - 1
                If (Me.GenerateTotal = True AndAlso includeReminder = False AndAlso Me.TotalRecordArray IsNot Nothing) Then
                    'exclude the last (total) row
                    m = m - 1
                End If
                For i As Integer = 0 To m
                    Dim rowColumn As BaseColumn
                    If TypeOf column Is Integer Then
                        rowColumn = CType(CType(Me._DataSource(i), BaseRecord).TableAccess.TableDefinition.ColumnList(CType(column, Integer)), BaseColumn)
                    Else
                        rowColumn = CType(Me._DataSource(i), BaseRecord).TableAccess.TableDefinition.ColumnList.GetByCodeName(column.ToString())
                    End If

                    If rowColumn Is Nothing Then
                        Return Nothing
                    End If

                    Dim rowValue As ColumnValue = (CType(Me._DataSource(i), BaseRecord).GetValue(rowColumn))
                    ' Empty text in a column typed Int16, Int32, Int64 or Decimal is set to 0 on
                    ' the ColumnValue before it is collected; other types keep the empty text.
                    If (Not rowValue Is Nothing AndAlso Not rowValue.Value Is Nothing AndAlso rowValue.Value.ToString() = "") Then
                        If (col.ColumnValueType = TypeCode.Int16 OrElse col.ColumnValueType = TypeCode.Int32 OrElse col.ColumnValueType = TypeCode.Int64 OrElse col.ColumnValueType = TypeCode.Decimal) Then
                            rowValue.Value = 0
                        End If
                    End If
                    If (rowValue Is Nothing) Then
                        resultList.Add(emptyValue)
                    Else
                        resultList.Add(rowValue.Value)
                    End If
                Next

                ' Pads to the requested length. Example: three values with dimention 5 get two of
                ' the column's empty values appended; a longer result is not cut.
                If (dimention > 0 AndAlso resultList.Count < dimention) Then
                    For diff As Integer = resultList.Count To dimention - 1
                        resultList.Add(emptyValue)
                    Next
                End If
                Return resultList.ToArray()
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Returns each row's share of the grand total taken from the totals row. Totals are
        ''' switched on first; when no totals row came back, plain decimal values are returned
        ''' instead. Example: rows of 30 and 70 with a total of 100 give 0.3 and 0.7.
        ''' </summary>
        Public Function GetPercentageColumn(ByVal column As Object, ByVal includeReminder As Boolean, ByVal dimention As Integer) As Decimal()
            Me.GenerateTotal = True
            Me.LoadData(False, _PageSize, _PageIndex)
            If Not Me._DataSource Is Nothing AndAlso Me._DataSource.Count > 0 Then
                If (Me.TotalRecordArray Is Nothing) Then
                    Return GetDecimalColumn(column, False, dimention)
                End If
                Dim col As BaseColumn
                Dim totalColumn As BaseColumn
                Try
                    Dim firstRecord As BaseRecord = CType(Me._DataSource(0), BaseRecord)
                    Dim totalRecord As BaseRecord = CType(Me.TotalRecordArray(0), BaseRecord)
                    If TypeOf column Is Integer Then
                        col = CType(firstRecord.TableAccess.TableDefinition.ColumnList(CType(column, Integer)), BaseColumn)
                    Else
                        ' Unlike GetColumn, names are matched by any of the column's names; the
                        ' totals column is then found by the chosen column's code name.
                        col = firstRecord.TableAccess.TableDefinition.ColumnList.GetByAnyName(column.ToString())
                    End If
                    totalColumn = totalRecord.TableAccess.TableDefinition.ColumnList.GetByAnyName(col.CodeName)

                    If col Is Nothing OrElse totalColumn Is Nothing Then
                        Return Nothing
                    End If
                Catch
                    Return Nothing
                End Try

                Dim resultList As New List(Of Decimal)()
                Dim totalValue As ColumnValue = CType(Me.TotalRecordArray(0), BaseRecord).GetValue(totalColumn)
                Dim total As Decimal = New Decimal(0)
                If (Not totalValue Is Nothing AndAlso Not IsNothing(totalValue.ToDecimal())) Then
                    total = totalValue.ToDecimal()
                End If

                Dim m As Integer = Me._DataSource.Count - 1
                ' The last row is dropped unless includeReminder is True.
                If includeReminder = False Then
                    m = m - 1
                End If

                For i As Integer = 0 To m
                    Dim rowColumn As BaseColumn
                    If TypeOf column Is Integer Then
                        rowColumn = CType(CType(Me._DataSource(i), BaseRecord).TableAccess.TableDefinition.ColumnList(CType(column, Integer)), BaseColumn)
                    Else
                        rowColumn = CType(Me._DataSource(i), BaseRecord).TableAccess.TableDefinition.ColumnList.GetByAnyName(column.ToString())
                    End If
                    If rowColumn Is Nothing OrElse totalColumn Is Nothing Then
                        Return Nothing
                    End If

                    Dim rowValue As ColumnValue = CType(Me._DataSource(i), BaseRecord).GetValue(rowColumn)
                    Dim subvalue As Decimal = New Decimal(0)

                    If (Not rowValue Is Nothing AndAlso Not IsNothing(rowValue.ToDecimal)) Then
                        subvalue = rowValue.ToDecimal
                    End If

                    'subvalue, total: decimal
                    If (total > 0) Then
                        ' With a positive total each row adds its fraction. When the total is not
                        ' positive, a row adds 0 only if both it and the total are 0 and otherwise
                        ' adds nothing, so the array can be shorter than the row count.
                        resultList.Add(subvalue / total)
                    Else
                        If (subvalue = 0 And total = 0) Then
                            resultList.Add(0)
                        End If
                    End If
                Next

                ' Pads with zeros up to dimention.
                If (dimention > 0 AndAlso resultList.Count < dimention) Then
                    For diff As Integer = resultList.Count To dimention - 1
                        resultList.Add(0)
                    Next
                End If

                Return resultList.ToArray()
            End If
            Return Nothing
        End Function

        Public Function GetPercentageColumn(ByVal column As Object, ByVal includeReminder As Boolean) As Decimal()
            Return GetPercentageColumn(column, includeReminder, 0)
        End Function

        ''' <summary>
        ''' Returns the column as decimals; inclusion of the remainder row follows the same rules as
        ''' in GetColumn.
        ''' </summary>
        Public Function GetDecimalColumn(ByVal column As Object, Optional ByVal includeReminder As Boolean = False, Optional ByVal dimention As Integer = 0) As Decimal()
            If (Me.GenerateTotal = False) Then
                If (includeReminder = True) Then
                    Me.GenerateTotal = True
                End If
            End If
            Me.LoadData(False, _PageSize, _PageIndex)
            If Not Me._DataSource Is Nothing AndAlso Me._DataSource.Count > 0 Then
                Dim col As BaseColumn
                Try
                    Dim record As BaseRecord = CType(Me._DataSource(0), BaseRecord)

                    If TypeOf column Is Integer Then
                        col = CType(record.TableAccess.TableDefinition.ColumnList(CType(column, Integer)), BaseColumn)
                    Else
                        col = record.TableAccess.TableDefinition.ColumnList.GetByCodeName(column.ToString())
                    End If

                    If col Is Nothing Then
                        Return Nothing
                    End If
                Catch
                    Return Nothing
                End Try

                Dim resultList As New List(Of Decimal)()

                Dim m As Integer = Me._DataSource.Count - 1
                If (Me.GenerateTotal = True AndAlso includeReminder = False AndAlso Me.TotalRecordArray IsNot Nothing) Then
                    'exclude the last (total) row
                    m = m - 1
                End If

                For i As Integer = 0 To m
                    Dim rowColumn As BaseColumn
                    If TypeOf column Is Integer Then
                        rowColumn = CType(CType(Me._DataSource(i), BaseRecord).TableAccess.TableDefinition.ColumnList(CType(column, Integer)), BaseColumn)
                    Else
                        rowColumn = CType(Me._DataSource(i), BaseRecord).TableAccess.TableDefinition.ColumnList.GetByCodeName(column.ToString())
                    End If
                    If rowColumn Is Nothing Then
                        Return Nothing
                    End If

                    Dim rowValue As ColumnValue = CType(Me._DataSource(i), BaseRecord).GetValue(rowColumn)
                    ' Rows with no value contribute 0, so the array keeps one entry per included
                    ' row.
                    If (rowValue Is Nothing OrElse IsNothing(rowValue.ToDecimal)) Then
                        resultList.Add(0)
                    Else
                        resultList.Add(rowValue.ToDecimal())
                    End If
                Next

                If (dimention > 0 AndAlso resultList.Count < dimention) Then
                    For diff As Integer = resultList.Count To dimention - 1
                        resultList.Add(0)
                    Next
                End If

                Return resultList.ToArray()
            End If
            Return Nothing
        End Function


        ''' <summary>
        ''' One label per loaded row, including a remainder row when present; rows past the last
        ''' stored cluster start are labelled with the current date.
        ''' </summary>
        Public Function GetFormatedCluster() As String()
            Me.LoadData(False, _PageSize, _PageIndex)
            If Not Me._DataSource Is Nothing AndAlso Me._DataSource.Count > 0 Then

                Dim resultLabelList As List(Of String) = New List(Of String)()
                Dim m As Integer = Me._DataSource.Count - 1
                For i As Integer = 0 To m
                    Dim FromToDate As String = ""
                    ' The row index tells FormatByPagination which cluster start to use. Example:
                    ' for a start in month 5, Quarter gives Q2 followed by the year, and Week
                    ' gives W, the week number, the word of and the year.
                    Me._EvaluatingDataSourceIndex = i

                    'Apply formatting here
                    FromToDate = Me.FormatByPagination("yyyy", "\QQ yyyy", "M/yyyy", "\WW o\f yyyy", "M/d/yyyy")

                    resultLabelList.Add(FromToDate)
                Next
                Return resultLabelList.ToArray()
            End If
            Return Nothing
        End Function


        ''' <summary>
        ''' Returns the column as text. A non-empty miscName turns totals on, keeps the last row and
        ''' writes miscName over the final entry; without it the remainder row is dropped when
        ''' totals exist. Example: rows A and B plus a remainder row with miscName Other give A, B,
        ''' Other.
        ''' </summary>
        Public Function GetStringColumn(ByVal column As Object, Optional ByVal dimention As Integer = 0, Optional ByVal miscName As String = "") As String()
            If (Me.GenerateTotal = False) AndAlso Not String.IsNullOrEmpty(miscName) Then
                Me.GenerateTotal = True
            End If
            Me.LoadData(False, _PageSize, _PageIndex)
            If Not Me._DataSource Is Nothing AndAlso Me._DataSource.Count > 0 Then
                Dim col As BaseColumn
                Try
                    Dim record As BaseRecord = CType(Me._DataSource(0), BaseRecord)
                    If TypeOf column Is Integer Then
                        col = CType(record.TableAccess.TableDefinition.ColumnList(CType(column, Integer)), BaseColumn)
                    Else
                        col = record.TableAccess.TableDefinition.ColumnList.GetByAnyName(column.ToString())
                    End If
                    If col Is Nothing Then
                        Return Nothing
                    End If
                Catch
                    Return Nothing
                End Try

                Dim resultList As New List(Of String)()

                Dim m As Integer = Me._DataSource.Count - 1
                If (Me.GenerateTotal = True AndAlso String.IsNullOrEmpty(miscName) AndAlso Me.TotalRecordArray IsNot Nothing) Then
                    'exclude the last (total) row
                    m = m - 1
                End If

                For i As Integer = 0 To m
                    Dim rowColumn As BaseColumn
                    If TypeOf column Is Integer Then
                        rowColumn = CType(CType(Me._DataSource(i), BaseRecord).TableAccess.TableDefinition.ColumnList(CType(column, Integer)), BaseColumn)
                    Else
                        rowColumn = CType(Me._DataSource(i), BaseRecord).TableAccess.TableDefinition.ColumnList.GetByAnyName(column.ToString())
                    End If
                    If rowColumn Is Nothing Then
                        Return Nothing
                    End If
                    Dim rowValue As ColumnValue = CType(Me._DataSource(i), BaseRecord).GetValue(rowColumn)

                    If (rowValue Is Nothing OrElse IsNothing(rowValue.ToString)) Then
                        resultList.Add("")
                    Else
                        resultList.Add(rowValue.ToString)
                    End If
                Next
                ' Padding with empty strings happens before miscName is written, so with padding
                ' the name lands on the last padded entry.
                If (dimention > 0 AndAlso resultList.Count < dimention) Then
                    For diff As Integer = resultList.Count To dimention - 1
                        resultList.Add("")
                    Next
                End If

                If Not Me.TotalRecordArray Is Nothing AndAlso Not String.IsNullOrEmpty(miscName) AndAlso Me._GenerateTotal = True AndAlso resultList.Count > 0 Then
                    resultList(resultList.Count - 1) = miscName
                End If
                Return resultList.ToArray()
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Callback that renders a formula against one record with a display format and named
        ''' variables and returns the resulting text.
        ''' </summary>
        Delegate Function EvaluateFormulaDelegate(ByVal formula As String, ByVal dataSourceForEvaluate As BaseClasses.Data.BaseRecord, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String

        ''' <summary>
        ''' Evaluates composedString for each loaded row. Any non-Nothing miscName, even an empty
        ''' one, turns totals on and replaces the last entry; a Nothing miscName drops the remainder
        ''' row instead. The first row is evaluated once as a probe: if it throws the method returns
        ''' Nothing, while failures on later rows propagate.
        ''' </summary>
        Public Function GetComposedStringColumn(ByVal composedString As String, ByVal evaluateFormula As EvaluateFormulaDelegate, ByVal miscName As String, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String()
            If (Me.GenerateTotal = False) AndAlso miscName IsNot Nothing Then
                Me.GenerateTotal = True
            End If
            Me.LoadData(False, _PageSize, _PageIndex)
            If Not Me._DataSource Is Nothing AndAlso Me._DataSource.Count > 0 Then
                Dim firstText As String
                Dim resultList As New List(Of String)()
                Try
                    firstText = evaluateFormula(composedString, CType(Me._DataSource(0), BaseRecord), format, variables)
                Catch
                    Return Nothing
                End Try
                Dim m As Integer = Me._DataSource.Count - 1
                If Me._GenerateTotal = True AndAlso miscName Is Nothing AndAlso Me.TotalRecordArray IsNot Nothing Then
                    m = m - 1
                End If
                For i As Integer = 0 To m
                    Dim res As String = ""
                    ' Lets formula callbacks such as FormatByPagination know which row is being
                    ' evaluated.
                    Me._EvaluatingDataSourceIndex = i
                    res = evaluateFormula(composedString, CType(Me._DataSource(i), BaseRecord), format, variables)

                    resultList.Add(res)
                Next
                If Not miscName Is Nothing AndAlso Me._GenerateTotal = True AndAlso resultList.Count > 0 AndAlso Me.TotalRecordArray IsNot Nothing Then
                    resultList(resultList.Count - 1) = miscName
                End If
                Return resultList.ToArray()
            End If
            Return Nothing
        End Function

        Public Function GetComposedStringColumn(ByVal composedString As String, ByVal evaluateFormula As EvaluateFormulaDelegate, ByVal miscName As String) As String()
            ' Empty format and no variables.
            Return GetComposedStringColumn(composedString, evaluateFormula, miscName, "", Nothing)
        End Function

        ''' <summary>
        ''' Evaluates the formula on each row and on the totals row and returns each row's share.
        ''' Totals are switched on first; with no totals row the plain decimal values are returned
        ''' instead.
        ''' </summary>
        Public Function GetComposedPercentageColumn(ByVal composedString As String, ByVal evaluateFormula As EvaluateFormulaDelegate, ByVal includeReminder As Boolean, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As Decimal()
            Me.GenerateTotal = True
            Me.LoadData(False, _PageSize, _PageIndex)
            If Not Me._DataSource Is Nothing AndAlso Me._DataSource.Count > 0 Then
                If (Me.TotalRecordArray Is Nothing) Then
                    Return GetComposedDecimalColumn(composedString, evaluateFormula, False, format, variables)
                End If
                Dim resultList As New List(Of Decimal)()
                Dim total As Decimal
                Dim totalText As String = ""
                Dim totalRecord As BaseRecord
                Try
                    totalRecord = CType(Me.TotalRecordArray(0), BaseRecord)
                    Dim firstText As String = evaluateFormula(composedString, CType(Me._DataSource(0), BaseRecord), format, variables)
                    totalText = evaluateFormula(composedString, totalRecord, format, variables)

                    If (String.IsNullOrEmpty(firstText) OrElse String.IsNullOrEmpty(totalText)) Then
                        Return Nothing
                    End If
                Catch
                    Return Nothing
                End Try

                total = New Decimal()
                ' The totals text must parse as a Decimal in the current culture, otherwise
                ' Nothing is returned.
                If (Not Decimal.TryParse(totalText, total) = True) Then Return Nothing
                Dim m As Integer = Me._DataSource.Count - 1
                ' GenerateTotal is True here, so the last row is dropped unless includeReminder is
                ' set.
                If (Me.GenerateTotal AndAlso Not includeReminder) Then
                    m = m - 1
                End If

                For i As Integer = 0 To m
                    Dim dblvalue As New Decimal(0)
                    Dim rowText As String = ""
                    rowText = evaluateFormula(composedString, CType(Me._DataSource(i), BaseRecord), format, variables)
                    If (Decimal.TryParse(rowText, dblvalue)) Then
                        ' A row adds its value divided by the total only when both are positive,
                        ' else 0, so every included row yields an entry. Example: 25 against a
                        ' total of 200 gives 0.125.
                        If (total > 0 And dblvalue > 0) Then
                            resultList.Add(dblvalue / total)
                        Else
                            resultList.Add(0)
                        End If
                    Else
                        resultList.Add(0)
                    End If
                Next
                Return resultList.ToArray()
            End If
            Return Nothing
        End Function

        Public Function GetComposedPercentageColumn(ByVal composedString As String, ByVal evaluateFormula As EvaluateFormulaDelegate, ByVal includeReminder As Boolean) As Decimal()
            Return GetComposedPercentageColumn(composedString, evaluateFormula, includeReminder, "", Nothing)
        End Function

        Public Function GetComposedPercentageColumn(ByVal composedString As String, ByVal evaluateFormula As EvaluateFormulaDelegate) As Decimal()
            Return GetComposedPercentageColumn(composedString, evaluateFormula, False, "", Nothing)
        End Function
        ''' <summary>
        ''' Evaluates the formula for each row and parses the text as a Decimal, using 0 for text
        ''' that does not parse; inclusion of the remainder row follows GetColumn's rules.
        ''' </summary>
        Public Function GetComposedDecimalColumn(ByVal composedString As String, ByVal evaluateFormula As EvaluateFormulaDelegate, ByVal includeReminder As Boolean, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As Decimal()
            If (Me.GenerateTotal = False) Then
                If (includeReminder = True) Then
                    Me.GenerateTotal = True
                End If
            End If
            Me.LoadData(False, _PageSize, _PageIndex)
            If Not Me._DataSource Is Nothing AndAlso Me._DataSource.Count > 0 Then
                Dim resultList As New List(Of Decimal)()

                Dim firstText As String = ""
                Dim resultarray(Me._DataSource.Count - 1) As Decimal
                Try
                    firstText = evaluateFormula(composedString, CType(Me._DataSource(0), BaseRecord), format, variables)
                Catch
                    ' If the probe on the first row throws, an array of zeros sized to all loaded
                    ' rows is returned, for example four zeros for four rows.
                    Return resultarray
                End Try

                Dim m As Integer = Me._DataSource.Count - 1
                If (Me.GenerateTotal = True AndAlso includeReminder = False AndAlso Me.TotalRecordArray IsNot Nothing) Then
                    'exclude the last (total) row
                    m = m - 1
                End If

                For i As Integer = 0 To m
                    Dim dblvalue As New Decimal(0)
                    Dim rowText As String = ""
                    rowText = evaluateFormula(composedString, CType(Me._DataSource(i), BaseRecord), format, variables)
                    If (Decimal.TryParse(rowText, dblvalue)) Then
                        resultList.Add(dblvalue)
                    Else
                        resultList.Add(0)
                    End If
                Next
                Return resultList.ToArray()
            End If
            Return Nothing
        End Function

        Public Function GetComposedDecimalColumn(ByVal composedString As String, ByVal evaluateFormula As EvaluateFormulaDelegate, ByVal includeReminder As Boolean) As Decimal()
            Return GetComposedDecimalColumn(composedString, evaluateFormula, includeReminder, "", Nothing)
        End Function

        Public Function GetComposedDecimalColumn(ByVal composedString As String, ByVal evaluateFormula As EvaluateFormulaDelegate) As Decimal()
            Return GetComposedDecimalColumn(composedString, evaluateFormula, False, "", Nothing)
        End Function

        Public Function GetPercentageColumns(ByVal column As Object, ByVal includeReminder As Boolean, ByVal dimention As Integer) As Decimal()()
            Return Nothing
        End Function
        Public Function GetPercentageColumns(ByVal column As Object, ByVal includeReminder As Boolean) As Decimal()()
            Return Me.GetPercentageColumns(column, includeReminder, 0)
        End Function
        Public Function GetDecimalColumns(ByVal column As Object, Optional ByVal includeReminder As Boolean = False, Optional ByVal dimention As Integer = 0) As Decimal()()
            Return Nothing
        End Function
        Public Function GetStringColumns(ByVal column As Object, Optional ByVal dimention As Integer = 0, Optional ByVal miscName As String = "") As String()()
            Return Nothing
        End Function
        Public Function GetComposedStringColumns(ByVal composedString As String, ByVal evaluateFormula As EvaluateFormulaDelegate, ByVal miscName As String, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As String()()
            Return Nothing
        End Function
        Public Function GetComposedStringColumns(ByVal composedString As String, ByVal evaluateFormula As EvaluateFormulaDelegate, ByVal miscName As String) As String()()
            Return Me.GetComposedStringColumns(composedString, evaluateFormula, miscName, "", Nothing)
        End Function
        Public Function GetComposedPercentageColumns(ByVal composedString As String, ByVal evaluateFormula As EvaluateFormulaDelegate, ByVal includeReminder As Boolean, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As Decimal()()
            Return Nothing
        End Function
        Public Function GetComposedPercentageColumns(ByVal composedString As String, ByVal evaluateFormula As EvaluateFormulaDelegate, ByVal includeReminder As Boolean) As Decimal()()
            Return GetComposedPercentageColumns(composedString, evaluateFormula, includeReminder, "", Nothing)
        End Function
        Public Function GetComposedPercentageColumns(ByVal composedString As String, ByVal evaluateFormula As EvaluateFormulaDelegate) As Decimal()()
            Return GetComposedPercentageColumns(composedString, evaluateFormula, False, "", Nothing)
        End Function
        Public Function GetComposedDecimalColumns(ByVal composedString As String, ByVal evaluateFormula As EvaluateFormulaDelegate, ByVal includeReminder As Boolean, ByVal format As String, ByVal variables As IDictionary(Of String, Object)) As Decimal()()
            Return Nothing
        End Function
        Public Function GetComposedDecimalColumns(ByVal composedString As String, ByVal evaluateFormula As EvaluateFormulaDelegate, ByVal includeReminder As Boolean) As Decimal()()
            Return Me.GetComposedDecimalColumns(composedString, evaluateFormula, includeReminder, "", Nothing)
        End Function
        Public Function GetComposedDecimalColumns(ByVal composedString As String, ByVal evaluateFormula As EvaluateFormulaDelegate) As Decimal()()
            Return Me.GetComposedDecimalColumns(composedString, evaluateFormula, False, "", Nothing)
        End Function

        ''' <summary>
        ''' Builds the remainder row: for each aggregate column, the grand total minus the sum of
        ''' the loaded rows, so with paging it stands for the rows outside the page. Example: a
        ''' total of 1000 and loaded rows of 300 and 500 give 200. Average columns take the grand
        ''' value itself, and negative results become 0.
        ''' </summary>
        Protected Function CreateMiscRecord(ByVal DStable As KeylessVirtualTable, ByVal TotalTable As KeylessVirtualTable) As BaseRecord
            If Not Me._DataSource Is Nothing AndAlso Me._DataSource.Count > 0 AndAlso Not Me.TotalRecordArray Is Nothing AndAlso Me.TotalRecordArray.Count = 1 Then
                Dim record As KeylessVirtualRecord = New KeylessVirtualRecord(DStable)
                ' set the delete flag to false so the data source column value does not get marked as being changed
                ' when we add it to the view data source table's column value collection.
                Dim Temptd As New TableDefinition(DStable.TableDefinition, False)
                For Each Tempcol As BaseColumn In Temptd.Columns
                    Tempcol.IsValuesReadOnly = False
                Next
                record.TableAccess.TableDefinition = Temptd
                Dim TotalRecord As BaseRecord = CType(Me.TotalRecordArray(0), BaseRecord)


                Dim value As ColumnValue

                Try
                    For Each tmprecord As BaseRecord In Me._DataSource
                        For Each col As BaseColumn In TotalTable.TableDefinition.Columns
                            value = tmprecord.GetValue(col)
                            ' this condition will make sure that value can be added.
                            If (Not value Is Nothing AndAlso Not IsNothing(value.ToDecimal)) Then
                                Dim total As Decimal = New Decimal(0)
                                ' Whatever the record holds so far is parsed as the running sum;
                                ' text that does not parse counts as 0.
                                Decimal.TryParse(record.GetValue(col).ToString(), total)
                                record.SetValue(Decimal.Add(total, value.ToDecimal()), col.UniqueName)
                            End If
                        Next
                    Next

                    For Each col As BaseColumn In TotalTable.TableDefinition.Columns
                        Dim dblpart As Decimal = New Decimal(0)
                        Dim dblpart2 As Decimal = New Decimal(0)
                        Decimal.TryParse(TotalRecord.GetValue(col).ToString(), dblpart)
                        ' A grand total of 0, or one whose text does not parse, leaves the
                        ' remainder at 0.
                        If (dblpart <> 0) Then
                            Decimal.TryParse(record.GetValue(col).ToString(), dblpart2)
                            dblpart2 = dblpart - dblpart2
                        End If
                        ' An average cannot be split by subtraction, so these columns show the
                        ' grand value from the totals row.
                        For Each _AverageColumn As BaseColumn In AverageColumns
                            If (_AverageColumn.UniqueName = col.UniqueName) Then
                                dblpart2 = dblpart
                                Exit For
                            End If
                        Next
                        If (dblpart2 < 0) Then
                            dblpart2 = New Decimal(0)
                        End If
                        record.SetValue(dblpart2, col.UniqueName)
                    Next

                Catch ex As Exception
                    ' Any failure yields Nothing, and LoadData then appends no remainder row.
                    Return Nothing
                End Try
                Return record
            Else
                Return Nothing
            End If
        End Function


        ''' <summary>
        ''' Fallback value by column kind: 0 for numbers, the column's DefaultValue for strings,
        ''' DateTime.MinValue for dates, Nothing otherwise.
        ''' </summary>
        Protected Function GetEmptyValueForColumn(ByVal col As BaseColumn) As Object
            If col.IsColumnValueTypeNumeric Then
                Return 0
            ElseIf col.IsColumnValueTypeString Then
                Return col.DefaultValue
            ElseIf col.IsColumnValueTypeDateTime Then
                Return DateTime.MinValue
            Else
                Return Nothing
            End If
        End Function


        ''' <summary>
        ''' Makes a new table object over the same columns, names, owner and connection, so
        ''' replacing TableInstance.TableDefinition later leaves the caller's table as it was. The
        ''' parent's InnerFilter reference is carried over for ProcessCustomQuery.
        ''' </summary>
        Protected Function CreateNewTableInstance(ByVal parentTable As BaseTable) As KeylessVirtualTable

            Dim newTable As KeylessVirtualTable
            Dim newTd As New TableDefinition(parentTable.TableDefinition.TableType, parentTable.TableDefinition.Name, parentTable.TableDefinition.Columns, False)

            newTd.AdapterMetaData = parentTable.TableDefinition.AdapterMetaData
            newTd.TableStoredProcPrefix = parentTable.TableDefinition.TableStoredProcPrefix
            newTd.TableAliasName = parentTable.TableDefinition.TableAliasName
            newTd.TableClassName = parentTable.TableDefinition.TableClassName
            newTd.TableCodeName = parentTable.TableDefinition.TableCodeName
            newTd.TableType = parentTable.TableDefinition.TableType
            newTd.Name = parentTable.TableDefinition.Name
            newTd.DefaultSort = parentTable.TableDefinition.DefaultSort

            newTd.VirtualFromClauseTable = parentTable.TableDefinition.VirtualFromClauseTable
            newTd.VirtualFromClauseTableAlias = parentTable.TableDefinition.VirtualFromClauseTableAlias
            newTd.Owner = parentTable.TableDefinition.Owner
            newTable = New KeylessVirtualTable(newTd, parentTable.DataAdapter)
            newTable.TableDefinition = newTd
            ' Make sure we add in any of the table's innate filters.
            '
            newTable.InnerFilter = parentTable.InnerFilter
            newTable.RecordClassName = parentTable.RecordClassName

            'Make sure we pass in the dynamic SQL directly
            If TypeOf parentTable.DataAdapter Is StoredProceduresSQLServerAdapter Then
                ' Stored-procedure adapters for SQL Server and Oracle are replaced by the matching
                ' dynamic SQL adapter on the same connection name, and the definition takes the
                ' new adapter's metadata; any other adapter is shared with the parent.
                newTable.DataAdapter = New DynamicSQLServerAdapter(parentTable.ConnectionName)
                newTd.AdapterMetaData = newTable.DataAdapter.AdapterMetaData
            ElseIf TypeOf parentTable.DataAdapter Is StoredProceduresOracleAdapter Then
                newTable.DataAdapter = New Oracle9DynamicSQLAdapter(parentTable.ConnectionName)
                newTd.AdapterMetaData = newTable.DataAdapter.AdapterMetaData
            Else
                newTable.DataAdapter = parentTable.DataAdapter
                newTd.AdapterMetaData = parentTable.TableDefinition.AdapterMetaData
            End If
            newTable.ApplicationName = parentTable.ApplicationName
            newTable.ConnectionName = parentTable.ConnectionName
            Return newTable


        End Function

        ''' <summary>
        ''' Builds a result table for the given columns, taking names, owner, connection and adapter
        ''' from TableInstance; unlike CreateNewTableInstance it copies no inner filter and no
        ''' virtual FROM table.
        ''' </summary>
        Public Function CreateVirtualTable(ByVal columns() As BaseColumn) As KeylessVirtualTable

            Dim newTable As KeylessVirtualTable
            Dim newTd As New TableDefinition(Me.TableInstance.TableDefinition.TableType, Me.TableInstance.TableDefinition.Name, columns, False)

            newTd.TableAliasName = Me.TableInstance.TableDefinition.TableAliasName
            newTd.TableClassName = Me.TableInstance.TableDefinition.TableClassName
            newTd.TableCodeName = Me.TableInstance.TableDefinition.TableCodeName
            newTd.TableType = Me.TableInstance.TableDefinition.TableType
            newTd.Name = Me.TableInstance.TableDefinition.Name
            newTd.DefaultSort = Me.TableInstance.TableDefinition.DefaultSort
            newTd.Owner = Me.TableInstance.TableDefinition.Owner
            newTable = New KeylessVirtualTable(newTd, Me.TableInstance.DataAdapter)
            newTable.TableDefinition = newTd
            'Make sure we pass in the dynamic SQL directly
            If TypeOf Me.TableInstance.DataAdapter Is StoredProceduresSQLServerAdapter Then
                newTable.DataAdapter = New DynamicSQLServerAdapter(Me.TableInstance.ConnectionName)
                newTd.AdapterMetaData = newTable.DataAdapter.AdapterMetaData
            ElseIf TypeOf Me.TableInstance.DataAdapter Is StoredProceduresOracleAdapter Then
                newTable.DataAdapter = New Oracle9DynamicSQLAdapter(Me.TableInstance.ConnectionName)
                newTd.AdapterMetaData = newTable.DataAdapter.AdapterMetaData
            Else
                newTable.DataAdapter = Me.TableInstance.DataAdapter
                newTd.AdapterMetaData = Me.TableInstance.TableDefinition.AdapterMetaData
            End If
            newTable.ApplicationName = Me.TableInstance.ApplicationName
            newTable.ConnectionName = Me.TableInstance.ConnectionName
            Return newTable
        End Function

        ''' <summary>
        ''' Process the Table Instance if it is a Virtual table.
        '''  - Ensures that we have a FROM clause in the select statement.
        '''  - The FROM clause is selected from the base tables of the selected columns,
        '''    or from the first join when it joins one of them.
        '''    
        ''' Process Select list 
        ''' 1. If any operation is performed on columns of a custom query:
        '''  a. We process all the unprocessed custom queries
        '''  b. Add the join clauses of the custom query's base tables to the data source. 
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub ProcessCustomQuery()
            ' Make sure that any custom queries defined in the Join Clause are processed.
            '
            Dim IsCustomQueryProcessed As Boolean = False
            ' Only a virtual table instance needs a physical FROM table chosen and its inner joins
            ' moved into _Joins.
            If Me.TableInstance.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.Virtual Then
                Try

                    ' Joins are sorted before and after custom-query processing, and the flag
                    ' stops the select-item pass below from doing it again.
                    TableJoin.Sort(Me._Joins)
                    TableJoin.ProcessCustomQueriesInJoins(Me._Joins, True)
                    TableJoin.Sort(Me._Joins)
                    IsCustomQueryProcessed = True

                    ' Now, run through the new virtual table's joins and make sure it has a "FROM" physical table defined.
                    Dim selectedFromClause As String = ""
                    Dim allBaseTablesInSelect As List(Of String) = New List(Of String)
                    Dim isAllOperations As Boolean = True

                    ' Collects the physical tables behind the plain selected columns, using the
                    ' inner column's table for virtual columns.
                    For Each sItem As SelectItem In Me._Select
                        If (sItem.Type = SelectItem.ItemType.Column) Then
                            isAllOperations = False
                            If sItem.Column.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.Virtual Then
                                If (Not allBaseTablesInSelect.Contains(sItem.Column.InnerColumn.TableDefinition.TableCodeName)) Then
                                    allBaseTablesInSelect.Add(sItem.Column.InnerColumn.TableDefinition.TableCodeName)
                                End If
                            Else
                                If Not allBaseTablesInSelect.Contains(sItem.Column.TableDefinition.TableCodeName) Then
                                    allBaseTablesInSelect.Add(sItem.Column.TableDefinition.TableCodeName)
                                End If
                            End If
                        End If
                    Next
                    ' If there was no column selected, we need to use the other methods to find the selected base tables
                    '
                    If (isAllOperations AndAlso allBaseTablesInSelect.Count = 0) Then
                        ' With only operations selected, their left operands supply the tables
                        ' instead.
                        For Each sItem As SelectItem In Me._Select
                            If (sItem.LeftItem.Type = SelectItem.ItemType.Column) Then

                                If sItem.LeftItem.Column.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.Virtual Then

                                    If (Not allBaseTablesInSelect.Contains(sItem.LeftItem.Column.InnerColumn.TableDefinition.TableCodeName)) Then

                                        allBaseTablesInSelect.Add(sItem.LeftItem.Column.InnerColumn.TableDefinition.TableCodeName)
                                    End If
                                Else
                                    If Not allBaseTablesInSelect.Contains(sItem.LeftItem.Column.TableDefinition.TableCodeName) Then
                                        allBaseTablesInSelect.Add(sItem.LeftItem.Column.TableDefinition.TableCodeName)
                                    End If
                                End If
                            End If
                        Next
                    End If

                    ' FROM table choice: the single selected table; else the left table of the
                    ' first join if it is selected; else the first selected table; else it stays
                    ' empty and the first inner join filter chooses it.
                    If allBaseTablesInSelect.Count = 1 Then
                        selectedFromClause = allBaseTablesInSelect(0)
                    ElseIf ((_Joins.Count > 0) AndAlso allBaseTablesInSelect.Contains(_Joins(0).LeftColumn.TableDefinition.TableCodeName)) Then
                        selectedFromClause = _Joins(0).LeftColumn.TableDefinition.TableCodeName
                    ElseIf allBaseTablesInSelect.Count > 0 Then
                        selectedFromClause = allBaseTablesInSelect(0)

                    ElseIf allBaseTablesInSelect.Count = 0 Then
                    End If

                    ' This collection will be used to resort the join clauses later on so that
                    ' the from and full outer join clauses are ordered correctly.
                    '
                    Dim unprocessedFilters As List(Of TableJoin) = New List(Of TableJoin)

                    ' Process the virtual table inner filter: the table instance's where clause without the joins.
                    ' We'll add it's joins to the datasource if they're not already there and shift the from table
                    ' to whatever is ActuallySelectedFromClause.
                    '
                    'This is ALWAYS like Equal, Compare 2 columns
                    If (Not Me.TableInstance.InnerFilter Is Nothing) Then
                        'We Cast to Compound Filter here
                        'The code will look up into the table instance table definition, get a list of already join objects
                        Dim filters() As BaseFilter = CType(Me.TableInstance.InnerFilter, CompoundFilter).GetFilters()

                        ' Each join filter of the virtual table's inner filter links two inner
                        ' columns. A filter is skipped when both tables are already joined or one
                        ' is joined and the other is the FROM table. A filter touching the FROM
                        ' table is added with the FROM side on the left and makes that table the
                        ' instance's definition; the rest wait in unprocessedFilters.
                        If Not filters Is Nothing AndAlso filters.Length > 0 Then
                            For Each bFilter As BaseFilter In filters
                                Dim addfilter As Boolean = True
                                If TypeOf bFilter Is ColumnJoinFilter Then

                                    Dim cjFilter As ColumnJoinFilter = CType(bFilter, ColumnJoinFilter)
                                    Dim column1 As BaseColumn = cjFilter.Column.InnerColumn
                                    Dim column2 As BaseColumn = cjFilter.Column2.InnerColumn

                                    ' Do not add joins to base tables both of whose columns are already defined in the table.
                                    '
                                    Dim allJoinedTables As List(Of String) = GetAllJoinedTables(Me._Joins, True)

                                    If (allJoinedTables.Contains(column1.TableDefinition.TableCodeName.ToLower(Globalization.CultureInfo.InvariantCulture)) AndAlso column2.TableDefinition.TableCodeName = selectedFromClause) _
                                        OrElse (allJoinedTables.Contains(column2.TableDefinition.TableCodeName.ToLower(Globalization.CultureInfo.InvariantCulture)) AndAlso column1.TableDefinition.TableCodeName = selectedFromClause) _
                                        OrElse (allJoinedTables.Contains(column1.TableDefinition.TableCodeName.ToLower(Globalization.CultureInfo.InvariantCulture)) AndAlso
                                               allJoinedTables.Contains(column2.TableDefinition.TableCodeName.ToLower(Globalization.CultureInfo.InvariantCulture))) Then
                                        addfilter = False
                                    End If

                                    ' Check if one of the tables is the selected From table.
                                    '
                                    Dim isFromLeft As Boolean = False
                                    Dim isFromRight As Boolean = False
                                    If String.IsNullOrEmpty(selectedFromClause) Then
                                        selectedFromClause = column1.TableDefinition.TableCodeName
                                    End If
                                    If String.Equals(selectedFromClause, column1.TableDefinition.TableCodeName, StringComparison.InvariantCultureIgnoreCase) Then
                                        isFromLeft = True
                                    ElseIf String.Equals(selectedFromClause, column2.TableDefinition.TableCodeName, StringComparison.InvariantCultureIgnoreCase) Then
                                        isFromRight = True
                                    End If

                                    If isFromLeft Then
                                        If addfilter Then
                                            Me.AddJoin(column1, Nothing, column2, Nothing)
                                        End If
                                        Me.TableInstance.TableDefinition = column1.TableDefinition
                                    ElseIf isFromRight Then
                                        If addfilter Then
                                            Me.AddJoin(column2, Nothing, column1, Nothing)
                                        End If
                                        Me.TableInstance.TableDefinition = column2.TableDefinition
                                    ElseIf addfilter Then
                                        ' The tables aren't already present and neither of them is join criteria.
                                        '
                                        Dim newJoin As TableJoin = New TableJoin
                                        newJoin.LeftColumn = column1
                                        newJoin.RightColumn = column2
                                        unprocessedFilters.Add(newJoin)
                                    End If

                                End If
                            Next

                            ' Deferred filters are added once one of their tables is present.
                            ' Example: FROM A with waiting filters B-C then A-B: the first pass
                            ' adds A-B, the second finds B and adds B-C. When the last waiting
                            ' filter of a pass cannot be placed either, processing stops and the
                            ' remaining filters are not added.
                            While (unprocessedFilters.Count > 0)
                                Dim allTable As List(Of String) = GetAllJoinedTables(Me._Joins, True)
                                If allTable.Contains(selectedFromClause.ToLower(Globalization.CultureInfo.InvariantCulture)) = False Then
                                    allTable.Add(selectedFromClause.ToLower(Globalization.CultureInfo.InvariantCulture))
                                End If
                                For i As Integer = 0 To unprocessedFilters.Count - 1
                                    Dim tJoin As TableJoin = unprocessedFilters(i)
                                    Dim leftJoinColumn As BaseColumn = tJoin.LeftColumn
                                    Dim rightJoinColumn As BaseColumn = tJoin.RightColumn

                                    ' First check if both tables exist in the join; if they do, remove the filter join.
                                    '
                                    If (allTable.Contains(leftJoinColumn.TableDefinition.TableCodeName.ToLower(Globalization.CultureInfo.InvariantCulture)) AndAlso rightJoinColumn.TableDefinition.TableCodeName = selectedFromClause) _
                                        OrElse (allTable.Contains(rightJoinColumn.TableDefinition.TableCodeName.ToLower(Globalization.CultureInfo.InvariantCulture)) AndAlso leftJoinColumn.TableDefinition.TableCodeName = selectedFromClause) _
                                        OrElse (allTable.Contains(leftJoinColumn.TableDefinition.TableCodeName.ToLower(Globalization.CultureInfo.InvariantCulture)) AndAlso
                                                allTable.Contains(rightJoinColumn.TableDefinition.TableCodeName.ToLower(Globalization.CultureInfo.InvariantCulture))) Then
                                        unprocessedFilters.Remove(tJoin)
                                        Exit For
                                    End If

                                    If allTable.Contains(leftJoinColumn.TableDefinition.TableCodeName.ToLower(Globalization.CultureInfo.InvariantCulture)) Then
                                        Me.AddJoin(leftJoinColumn, Nothing, rightJoinColumn, Nothing)
                                        unprocessedFilters.Remove(tJoin)
                                        Exit For
                                    ElseIf allTable.Contains(rightJoinColumn.TableDefinition.TableCodeName.ToLower(Globalization.CultureInfo.InvariantCulture)) Then
                                        Me.AddJoin(rightJoinColumn, Nothing, leftJoinColumn, Nothing)
                                        unprocessedFilters.Remove(tJoin)
                                        Exit For
                                    End If

                                    If i = unprocessedFilters.Count - 1 Then ' most likely dependency error.
                                        GoTo _Exit
                                    End If
                                Next
                            End While

                        ElseIf Me.TableInstance.TableDefinition.Columns.Length <> 0 Then
                            Me.TableInstance.TableDefinition = Me.TableInstance.TableDefinition.Columns(0).InnerColumn.TableDefinition
                        End If
                    End If

' Both normal completion and a stalled deferred join end here. An exception anywhere in this block
' is caught and ignored, leaving the joins as far as they got, and Validate then reports any table
' still missing a join.
_Exit:


                    ' Finally remove all of the customquery base table references from the join definitions
                    '
                    TableJoin.RemoveJoinsToTable(Me._Joins, selectedFromClause)
                Catch
                End Try
            End If

            ' Make sure that any custom queries defined in the expand column list are processed.
            ' Add Join clause if the operation is performed for custom query columns.
            '
            For Each sItem As SelectItem In Me._Select

                ' Second pass for aggregates other than COUNT over virtual columns: the join
                ' filters of the operand's table instance are added in one pass in list order
                ' wherever one side is already present. Example: with A present, filters A-B then
                ' B-C add both joins, since B is recorded as present after the first.
                If (sItem.Type = SelectItem.ItemType.Operation) AndAlso (sItem.GetOperation <> SelectItem.Operation.COUNT) Then
                    If (sItem.LeftItem.Type = SelectItem.ItemType.Column) AndAlso (sItem.LeftItem.Column.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.Virtual) Then

                        ' Check if we have already processed the custom queries in the data source.
                        If (Not IsCustomQueryProcessed) Then

                            TableJoin.Sort(Me._Joins)
                            TableJoin.ProcessCustomQueriesInJoins(Me._Joins, True)
                            TableJoin.Sort(Me._Joins)
                            IsCustomQueryProcessed = True
                        End If
                        'we are adding a virtual column provider for the custom query to the data source's table
                        'def. for the custom query, here we are adding the join clause for the same 
                        Dim allTable As List(Of String) = GetAllJoinedTables(Me._Joins, True)
                        ' The instance's own table counts as present, so filters touching it can
                        ' be attached.
                        allTable.Add(Me.TableInstance.TableDefinition.TableCodeName.ToLower(Globalization.CultureInfo.InvariantCulture))

                        If sItem.LeftItem.TableInstance.InnerFilter IsNot Nothing Then
                            Dim filters() As BaseFilter = CType(sItem.LeftItem.TableInstance.InnerFilter, CompoundFilter).GetFilters()

                            If Not filters Is Nothing AndAlso filters.Length > 0 Then
                                For Each bFilter As BaseFilter In filters

                                    If TypeOf bFilter Is ColumnJoinFilter Then
                                        Dim cjFilter As ColumnJoinFilter = CType(bFilter, ColumnJoinFilter)
                                        Dim leftJoinColumn As BaseColumn = cjFilter.Column.InnerColumn
                                        Dim rightJoinColumn As BaseColumn = cjFilter.Column2.InnerColumn

                                        ' First add the join clauses for any custom query columns that are selected indirectly,
                                        ' but exist in the query's present join list.
                                        If allTable.Contains(leftJoinColumn.TableDefinition.TableCodeName.ToLower(Globalization.CultureInfo.InvariantCulture)) AndAlso allTable.Contains(rightJoinColumn.TableDefinition.TableCodeName.ToLower(Globalization.CultureInfo.InvariantCulture)) Then
                                            Continue For
                                        End If

                                        If allTable.Contains(leftJoinColumn.TableDefinition.TableCodeName.ToLower(Globalization.CultureInfo.InvariantCulture)) Then
                                            Me.AddJoin(leftJoinColumn, Nothing, rightJoinColumn, Nothing)
                                            allTable.Add(rightJoinColumn.TableDefinition.TableCodeName.ToLower(Globalization.CultureInfo.InvariantCulture))
                                        ElseIf allTable.Contains(rightJoinColumn.TableDefinition.TableCodeName.ToLower(Globalization.CultureInfo.InvariantCulture)) Then
                                            Me.AddJoin(rightJoinColumn, Nothing, leftJoinColumn, Nothing)
                                            allTable.Add(leftJoinColumn.TableDefinition.TableCodeName.ToLower(Globalization.CultureInfo.InvariantCulture))
                                        End If
                                    End If
                                Next
                            End If
                        End If

                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Process the Where Clause by giving each filter column the table alias of the
        ''' matching selected or joined column.
        ''' </summary>
        ''' <param name="columnsList"></param>
        ''' <remarks></remarks>
        Protected Sub ProcessWhereClause(ByVal columnsList As List(Of BaseColumn))
            ' Walks the where clause and gives each column-value filter the alias of a selected or
            ' joined column from the same physical table; other filter types are left alone.
            If Not Me._WhereClause Is Nothing AndAlso Me._WhereClause.GetFilter() IsNot Nothing Then
                If TypeOf Me._WhereClause.GetFilter() Is CompoundFilter Then
                    ProcessCompoundFilter(CType(Me._WhereClause.GetFilter(), CompoundFilter), columnsList)
                ElseIf TypeOf Me._WhereClause.GetFilter() Is ColumnValueFilter Then
                    ProcessColumnValueFilter(CType(Me.WhereClause.GetFilter(), ColumnValueFilter), columnsList)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Nested compound filters are processed recursively, so filters at any depth are visited.
        ''' </summary>
        Protected Sub ProcessCompoundFilter(ByRef cf As CompoundFilter, ByVal columnsList As List(Of BaseColumn))
            If Not cf.GetFilters() Is Nothing AndAlso cf.GetFilters().Length > 0 Then
                For Each bFilter As BaseFilter In cf.GetFilters()
                    If TypeOf bFilter Is CompoundFilter Then
                        ProcessCompoundFilter(CType(bFilter, CompoundFilter), columnsList)
                    ElseIf TypeOf bFilter Is ColumnValueFilter Then
                        ProcessColumnValueFilter(CType(bFilter, ColumnValueFilter), columnsList)
                    End If
                Next
            End If
        End Sub

        Protected Sub ProcessColumnValueFilter(ByRef cvf As ColumnValueFilter, ByVal columnsList As List(Of BaseColumn))
            ' Selected columns are searched first, then both sides of each join. The first column
            ' from the same physical table decides: with the same alias the filter stays;
            ' otherwise the filter gets a clone carrying that alias. Example: a filter column with
            ' no alias and a selected column aliased o2 on the same table make the filter use o2.
            Dim oldColumn As BaseColumn = cvf.Column
            ' If the filter column's table is selected or joined under another alias,
            ' replace the filter column with a copy that uses that alias.
            '
            Dim columnList As List(Of BaseColumn) = New List(Of BaseColumn)()
            columnList.AddRange(columnsList)

            If (Not Me._Joins Is Nothing AndAlso Me._Joins.Count > 0) Then
                For Each join As TableJoin In Me._Joins
                    columnList.Add(join.LeftColumn)
                    columnList.Add(join.RightColumn)
                Next
            End If

            For Each col As BaseColumn In columnList
                If col.PhysicalTableDefinition.TableCodeName = oldColumn.PhysicalTableDefinition.TableCodeName Then

                    If oldColumn.PhysicalTableAlias = col.PhysicalTableAlias Then
                        Exit For
                    End If
                    'there might be multinstance of an object but user should be able to specifiy the 
                    ' right join object using aliasinfor(tablealias)
                    Dim newcol As BaseColumn = CType(oldColumn.Clone(), BaseColumn)
                    newcol.PhysicalTableAlias = col.PhysicalTableAlias
                    cvf.Column = newcol

                    Return

                End If
            Next
        End Sub


        ''' <summary>
        ''' Creates the compound filter of the join clauses, removing duplicate joins.
        ''' </summary>
        ''' <returns></returns>
        Protected Function CreateCompoundFilter() As CompoundFilter
            ' Turns the joins into one CompoundFilter of ColumnJoinFilters. With two or more joins
            ' they are first sorted and custom queries processed; a single join is used as it is.
            Dim newFilter As New CompoundFilter

            If Not Me._Joins Is Nothing AndAlso Me._Joins.Count > 0 Then
                If Me._Joins.Count > 1 Then
                    TableJoin.Sort(Me._Joins)
                    TableJoin.ProcessCustomQueriesInJoins(Me._Joins, True)
                    TableJoin.Sort(Me._Joins)

                    ' remove duplicate joins
                    '
                    Dim duplicatedIndexArry As List(Of Integer) = New List(Of Integer)()
                    Dim i As Integer
                    Dim j As Integer
                    Dim m As Integer
                    Dim k As Integer
                    ' A join that has an equal join later in the list, by EqualJoinTables, is
                    ' marked, so the last copy survives. Example: joins J0, J1, J2 with J0 equal
                    ' to J2 remove J0.
                    For i = 0 To Me._Joins.Count - 2
                        For j = i + 1 To Me._Joins.Count - 1
                            If Me._Joins(i).EqualJoinTables(Me._Joins(j), True) Then
                                duplicatedIndexArry.Add(i)
                                Exit For
                            End If
                        Next
                    Next

                    ' from back to front to delete the entry
                    If duplicatedIndexArry.Count > 0 Then
                        k = duplicatedIndexArry.Count - 1

                        ' Indices were collected in ascending order, so removing from the last one
                        ' backwards keeps the remaining indices valid.
                        For m = 0 To duplicatedIndexArry.Count - 1
                            Me._Joins.RemoveAt(duplicatedIndexArry(k - m))
                        Next
                    End If
                End If

                For Each join As TableJoin In Me._Joins
                    ' Each filter uses the data source's case setting and the join's type and
                    ' operator; an alias is attached only when it names a table.
                    Dim newFilter2 As ColumnJoinFilter = New ColumnJoinFilter(join.LeftColumn, join.RightColumn, join.JoinOperation, Me._IsCaseInSensitive, join.JoinType)
                    If (Not join.LeftAlias Is Nothing AndAlso Not String.IsNullOrEmpty(join.LeftAlias.CurrentTableAlias)) Then
                        newFilter2.AliasInfo = join.LeftAlias
                    End If
                    If (Not join.RightAlias Is Nothing AndAlso Not String.IsNullOrEmpty(join.RightAlias.CurrentTableAlias)) Then
                        newFilter2.AliasInfo2 = join.RightAlias
                    End If
                    newFilter.AddFilter(newFilter2)
                Next
            End If

            Return newFilter
        End Function

        ''' <summary>
        ''' Create the three Column Selection Lists used by the SqlBuillder class to build a SQL SELECT command
        ''' </summary>
        ''' <param name="selectCols"></param>
        ''' <param name="workingCols"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CreateColumnSelectionsForTotal(ByRef selectCols As SqlBuilderColumnSelection, ByRef workingCols As SqlBuilderColumnSelection, ByRef distinctCols As SqlBuilderColumnSelection) As List(Of BaseColumn)
            ' Builds selections for the totals query and replaces the ByRef lists. Plain columns
            ' go into distinctCols only and are not returned, so the returned list, and the totals
            ' table built from it, hold only aggregate and COUNT(*) columns; Average operations
            ' are recorded in AverageColumns.
            Dim columnList As List(Of BaseColumn) = New List(Of BaseColumn)
            selectCols = New SqlBuilderColumnSelection(Me._ExpandForeignKeyColumns, Me.IsDistinct)
            workingCols = New SqlBuilderColumnSelection(Me._ExpandForeignKeyColumns, Me.IsDistinct)
            distinctCols = New SqlBuilderColumnSelection(Me._ExpandForeignKeyColumns, Me.IsDistinct)
            Me.AverageColumns.Clear()

            For Each sItem As SelectItem In Me._Select

                Dim aliasInfo As IdentifierAliasInfo = New IdentifierAliasInfo

                Dim col As BaseColumn = Nothing

                If (sItem.Type = SelectItem.ItemType.Column) Then

                    If sItem.Column.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.Virtual Then
                        col = CType(sItem.Column.InnerColumn.Clone(), BaseColumn)
                        col.CodeName = sItem.Column.CodeName
                    Else
                        col = CType(sItem.Column.Clone(), BaseColumn)
                    End If

                    If (Not String.IsNullOrEmpty(sItem.GetAs)) Then
                        col.Name = sItem.GetAs
                        col.CodeName = sItem.GetAs
                    End If

                    If Not String.IsNullOrEmpty(sItem.TableAlias) Then
                        aliasInfo.CurrentTableAlias = sItem.TableAlias
                        aliasInfo.CurrentColumnAlias = col.InternalName
                    End If
                    If (String.IsNullOrEmpty(col.CodeName)) Then
                        col.CodeName = col.Name
                    End If
                    aliasInfo.ColumnOutputAlias = col.CodeName

                    distinctCols.AddColumn(col, aliasInfo, SqlBuilderColumnOperation.OperationType.None)

                ElseIf SelectItem.IsUnaryOperation(sItem.GetOperation) Then
                    If sItem.LeftItem.Type = SelectItem.ItemType.Column Then
                        If sItem.LeftItem.Column.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.Virtual Then
                            col = Me.CreateNewAggregateColumn(sItem.LeftItem.Column.InnerColumn)
                            col.CodeName = sItem.LeftItem.Column.CodeName
                        Else
                            col = Me.CreateNewAggregateColumn(sItem.LeftItem.Column)
                        End If

                        If (Not String.IsNullOrEmpty(sItem.GetAs)) Then
                            col.Name = sItem.GetAs
                            col.CodeName = sItem.GetAs
                        End If

                        If Not String.IsNullOrEmpty(sItem.LeftItem.TableAlias) Then
                            aliasInfo.CurrentTableAlias = sItem.LeftItem.TableAlias
                            aliasInfo.CurrentColumnAlias = col.InternalName
                        End If
                        If (String.IsNullOrEmpty(col.CodeName)) Then
                            col.CodeName = col.Name
                        End If
                        aliasInfo.ColumnOutputAlias = col.CodeName

                        selectCols.AddColumn(col, aliasInfo, SqlBuilderColumnOperation.OperationType.None)
                        ' workingCols carries the aggregate operation; selectCols and distinctCols
                        ' carry the column without one.
                        workingCols.AddColumn(col, CType(aliasInfo.Clone(), IdentifierAliasInfo), SelectItem.GetSqlBuilderOperationType(sItem.GetOperation))
                        distinctCols.AddColumn(col, CType(aliasInfo.Clone(), IdentifierAliasInfo), SqlBuilderColumnOperation.OperationType.None)
                        columnList.Add(col)

                        If (SelectItem.GetSqlBuilderOperationType(sItem.GetOperation) = SqlBuilderColumnOperation.OperationType.Average) Then
                            Me.AverageColumns.Add(col)
                        End If
                    ElseIf sItem.LeftItem.Type = SelectItem.ItemType.AllColumns AndAlso sItem.GetOperation = SelectItem.Operation.COUNT Then

                        Dim starCol As StarColumn = New StarColumn(1, sItem.GetAs(), sItem.GetAs(), sItem.LeftItem.TableInstance.TableDefinition, sItem.GetAs)
                        starCol.ColumnValueType = TypeCode.Int32
                        aliasInfo.ColumnOutputAlias = sItem.GetAs

                        selectCols.AddColumn(CType(starCol, BaseColumn), aliasInfo, SqlBuilderColumnOperation.OperationType.None)
                        workingCols.AddColumn(CType(starCol, BaseColumn), CType(aliasInfo.Clone(), IdentifierAliasInfo), SqlBuilderColumnOperation.OperationType.Count)
                        columnList.Add(CType(starCol, BaseColumn))
                    End If
                End If
            Next

            Return columnList

        End Function

        ''' <summary>
        ''' Clone of the operand; a Decimal NumberColumn gets NumberColumn.MAX_PRECISION so the
        ''' aggregate is not held to the source column's precision.
        ''' </summary>
        Private Function CreateNewAggregateColumn(ByVal originalColumn As BaseColumn) As BaseColumn
            Dim newColumn As BaseColumn = CType(originalColumn.Clone(), BaseColumn)

            If TypeOf newColumn Is NumberColumn AndAlso CType(newColumn, NumberColumn).ColumnValueType = TypeCode.Decimal Then
                ' Set the size of the aggregated decimal columns to the maximum precision allowed. 
                CType(newColumn, NumberColumn).Precision = NumberColumn.MAX_PRECISION
            End If

            Return newColumn
        End Function


        ''' <summary>
        ''' Create the three Column Selection Lists used by the SqlBuillder class to build a SQL SELECT command
        ''' </summary>
        ''' <param name="selectCols"></param>
        ''' <param name="workingCols"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function CreateColumnSelections(ByRef selectCols As SqlBuilderColumnSelection, ByRef workingCols As SqlBuilderColumnSelection, ByRef distinctCols As SqlBuilderColumnSelection) As List(Of BaseColumn)
            ' Builds the three selection lists and the query column list from the select items,
            ' repointing plain items and operation operands at the clones. Example: SUM over a
            ' column with alias Total adds a clone named Total, listed with the Sum operation in
            ' workingCols and without it in the other two. COUNT(*) goes into selectCols and
            ' workingCols only; other item kinds are skipped.
            Dim columnList As List(Of BaseColumn) = New List(Of BaseColumn)

            For Each sItem As SelectItem In Me._Select

                Dim aliasInfo As IdentifierAliasInfo = New IdentifierAliasInfo

                Dim col As BaseColumn = Nothing

                If (sItem.Type = SelectItem.ItemType.Column) Then
                    ' Virtual columns are replaced by their inner physical column but keep the
                    ' virtual code name, so results still answer to that name.
                    If sItem.Column.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.Virtual Then
                        col = CType(sItem.Column.InnerColumn.Clone(), BaseColumn)
                        col.CodeName = sItem.Column.CodeName
                    Else
                        col = CType(sItem.Column.Clone(), BaseColumn)
                    End If

                    If (Not String.IsNullOrEmpty(sItem.GetAs)) Then
                        col.Name = sItem.GetAs
                        col.CodeName = sItem.GetAs
                    End If

                    If Not String.IsNullOrEmpty(sItem.TableAlias) Then
                        aliasInfo.CurrentTableAlias = sItem.TableAlias
                        aliasInfo.CurrentColumnAlias = col.InternalName
                    End If
                    ' The code name defaults to Name; it becomes the output alias and the name
                    ' later used to copy values into the output table.
                    If (String.IsNullOrEmpty(col.CodeName)) Then
                        col.CodeName = col.Name
                    End If
                    aliasInfo.ColumnOutputAlias = col.CodeName
                    workingCols.AddColumn(col, aliasInfo, SqlBuilderColumnOperation.OperationType.None)
                    selectCols.AddColumn(col, CType(aliasInfo.Clone(), IdentifierAliasInfo), SqlBuilderColumnOperation.OperationType.None)
                    distinctCols.AddColumn(col, CType(aliasInfo.Clone(), IdentifierAliasInfo), SqlBuilderColumnOperation.OperationType.None)
                    columnList.Add(col)
                    sItem.Column = col


                ElseIf SelectItem.IsUnaryOperation(sItem.GetOperation) Then

                    If sItem.LeftItem.Type = SelectItem.ItemType.Column Then
                        If sItem.LeftItem.Column.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.Virtual Then
                            col = Me.CreateNewAggregateColumn(sItem.LeftItem.Column.InnerColumn)
                            col.CodeName = sItem.LeftItem.Column.CodeName
                        Else
                            col = Me.CreateNewAggregateColumn(sItem.LeftItem.Column)
                        End If

                        If (Not String.IsNullOrEmpty(sItem.GetAs)) Then
                            col.Name = sItem.GetAs
                            col.CodeName = sItem.GetAs
                        End If

                        If Not String.IsNullOrEmpty(sItem.LeftItem.TableAlias) Then
                            aliasInfo.CurrentTableAlias = sItem.LeftItem.TableAlias
                            aliasInfo.CurrentColumnAlias = col.InternalName
                        End If
                        If (String.IsNullOrEmpty(col.CodeName)) Then
                            col.CodeName = col.Name
                        End If
                        aliasInfo.ColumnOutputAlias = col.CodeName

                        selectCols.AddColumn(col, aliasInfo, SqlBuilderColumnOperation.OperationType.None)
                        workingCols.AddColumn(col, CType(aliasInfo.Clone(), IdentifierAliasInfo), SelectItem.GetSqlBuilderOperationType(sItem.GetOperation))
                        distinctCols.AddColumn(col, CType(aliasInfo.Clone(), IdentifierAliasInfo), SqlBuilderColumnOperation.OperationType.None)
                        columnList.Add(col)
                        sItem.LeftItem.Column = col
                    ElseIf sItem.LeftItem.Type = SelectItem.ItemType.AllColumns AndAlso sItem.GetOperation = SelectItem.Operation.COUNT Then

                        Dim starCol As StarColumn = New StarColumn(1, sItem.GetAs(), sItem.GetAs(), sItem.LeftItem.TableInstance.TableDefinition, sItem.GetAs)
                        starCol.ColumnValueType = TypeCode.Int32
                        aliasInfo.ColumnOutputAlias = sItem.GetAs
                        If Not String.IsNullOrEmpty(sItem.LeftItem.TableAlias) Then
                            aliasInfo.CurrentTableAlias = sItem.LeftItem.TableAlias
                        End If


                        selectCols.AddColumn(CType(starCol, BaseColumn), aliasInfo, SqlBuilderColumnOperation.OperationType.None)
                        workingCols.AddColumn(CType(starCol, BaseColumn), CType(aliasInfo.Clone(), IdentifierAliasInfo), SqlBuilderColumnOperation.OperationType.Count)
                        columnList.Add(CType(starCol, BaseColumn))

                    End If
                End If
            Next

            Return columnList

        End Function

        ''' <summary>
        ''' Verifies that a SELECT clause is specified and that every base table of the
        ''' select list is either a FROM table or joined.
        ''' Throws an exception listing all the problems found.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub Validate()

            ' Collects every problem before throwing one exception prefixed with the data source
            ' name.
            Dim errorStringBuilder As New System.Text.StringBuilder()
            If Me._Select Is Nothing OrElse Me._Select.Count = 0 Then
                errorStringBuilder.AppendLine("SELECT clause is not specified. ")
            End If


            ' Generate list of select columns
            Dim allTablesJoinedList As List(Of String) = GetAllJoinedTables(Me._Joins, True)

            Dim allTablesInSelect As List(Of String) = New List(Of String)

            For Each sItem As SelectItem In Me._Select
                sItem.GetAllSelectedTables(allTablesInSelect)
            Next

            Dim listOfFromTables As List(Of String) = New List(Of String)

            ' FROM tables of a virtual instance are its virtual FROM table plus the primary-key
            ' tables of foreign keys that reference the inner table's key; otherwise the
            ' instance's own table.
            If (Me.TableInstance.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.Virtual) Then
                If Not Me.TableInstance.TableDefinition.VirtualFromClauseTable Is Nothing AndAlso Not String.IsNullOrEmpty(Me.TableInstance.TableDefinition.VirtualFromClauseTable.TableCodeName) Then
                    listOfFromTables.Add(Me.TableInstance.TableDefinition.VirtualFromClauseTable.TableCodeName)
                End If

                ' Need to add the inner table of fk's that reference the innertable's pk
                ' to the from table list.
                '
                For Each fk As ForeignKey In Me.TableInstance.TableDefinition.ForeignKeys
                    If fk.IsReferenceToInnerTablePrimaryKey AndAlso Not listOfFromTables.Contains(fk.PrimaryKeyTableDefinition.TableCodeName) Then
                        listOfFromTables.Add(fk.PrimaryKeyTableDefinition.TableCodeName)
                    End If
                Next

            Else ' Non-custom query.
                listOfFromTables.Add(Me.TableInstance.TableDefinition.TableCodeName)
            End If

            ' Verify that we have a JOIN clause for every selected base table in the select list.
            '
            For Each tableName As String In allTablesInSelect
                Dim added As Boolean = False
                For Each fromName As String In listOfFromTables
                    If String.Equals(tableName, fromName, StringComparison.InvariantCultureIgnoreCase) Then
                        added = True
                        Exit For
                    End If

                Next
                ' FROM names match ignoring case; joined names are lowercased, so the table name
                ' is lowercased before that check. A table counts as joined only from the right
                ' side of some join, so a table found only on the left side must be a FROM table.
                If Not added AndAlso Not allTablesJoinedList.Contains(tableName.ToLower(Globalization.CultureInfo.InvariantCulture)) Then
                    errorStringBuilder.AppendLine("Missing JOIN clause for " + tableName + " table.")
                End If
            Next

            If errorStringBuilder.Length > 0 Then
                errorStringBuilder.Insert(0, "DataSource " + Me.Name + ": " + vbCrLf)
                Throw New Exception(errorStringBuilder.ToString())
            End If
        End Sub


        ''' <summary>
        ''' Lowercased names of the tables reachable through the joins: the right side of each join,
        ''' plus the left side of the first join when includeOriginalTable is set. A table alias
        ''' replaces the table name. A virtual table adds the primary-key tables of its foreign keys
        ''' that reference the inner table's key, and only when expandCustomQueries is set.
        ''' </summary>
        Public Shared Function GetAllJoinedTables(ByVal jList As List(Of TableJoin), ByVal expandCustomQueries As Boolean, Optional includeOriginalTable As Boolean = False) As List(Of String)
            Dim allTable As List(Of String) = New List(Of String)
            Dim i As Integer = 0
            If Not jList Is Nothing AndAlso jList.Count > 0 Then
                For Each join As TableJoin In jList
                    If includeOriginalTable AndAlso i = 0 Then
                        If join.LeftColumn.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.Virtual Then
                            If expandCustomQueries Then
                                For Each fk As ForeignKey In join.LeftColumn.TableDefinition.ForeignKeys
                                    If fk.IsReferenceToInnerTablePrimaryKey AndAlso Not allTable.Contains(fk.PrimaryKeyTableDefinition.TableCodeName.ToLower(Globalization.CultureInfo.InvariantCulture)) Then
                                        allTable.Add(fk.PrimaryKeyTableDefinition.TableCodeName.ToLower(Globalization.CultureInfo.InvariantCulture))
                                    End If
                                Next
                            End If
                        Else
                            Dim leftstr As String = join.LeftColumn.TableDefinition.TableCodeName.ToLower(Globalization.CultureInfo.InvariantCulture)
                            If (Not join.LeftAlias Is Nothing AndAlso Not String.IsNullOrEmpty(join.LeftAlias.CurrentTableAlias)) Then
                                leftstr = join.LeftAlias.CurrentTableAlias.ToLower(Globalization.CultureInfo.InvariantCulture)
                            End If
                            If Not allTable.Contains(leftstr) Then
                                allTable.Add(leftstr)
                            End If
                        End If
                    End If

                    If join.RightColumn.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.Virtual Then
                        If expandCustomQueries Then
                            For Each fk As ForeignKey In join.RightColumn.TableDefinition.ForeignKeys
                                If fk.IsReferenceToInnerTablePrimaryKey AndAlso Not allTable.Contains(fk.PrimaryKeyTableDefinition.TableCodeName.ToLower(Globalization.CultureInfo.InvariantCulture)) Then
                                    allTable.Add(fk.PrimaryKeyTableDefinition.TableCodeName.ToLower(Globalization.CultureInfo.InvariantCulture))
                                End If
                            Next
                        End If
                    Else
                        Dim rightstr As String = join.RightColumn.TableDefinition.TableCodeName.ToLower(Globalization.CultureInfo.InvariantCulture)
                        If (Not join.RightAlias Is Nothing AndAlso Not String.IsNullOrEmpty(join.RightAlias.CurrentTableAlias)) Then
                            rightstr = join.RightAlias.CurrentTableAlias.ToLower(Globalization.CultureInfo.InvariantCulture)
                        End If
                        If Not allTable.Contains(rightstr) Then
                            allTable.Add(rightstr)
                        End If
                    End If

                    i += 1
                Next
            End If
            Return allTable
        End Function

        ''' <summary>
        ''' Keeps the sort consistent with the select list. An order-by column already selected as a
        ''' column or an operand is kept, and a Star column matches a COUNT operand by alias. A
        ''' missing column of the instance's own table is added to the select list; a missing column
        ''' of another table is removed from the sort and the remaining items are re-added in their
        ''' order.
        ''' </summary>
        Protected Sub AddColumnsIfNecessary()

            ' Make sure that the orderBy clause columns are in the selection list
            If Not Me.OrderBy Is Nothing Then
                If Me.OrderBy.Items.Length > 0 Then
                    For Each o As OrderByItem In Me.OrderBy.Items
                        Dim columnInSelection As Boolean = False
                        For Each s As SelectItem In _Select
                            If s.Type = SelectItem.ItemType.Column Then
                                If BaseColumn.Equals(o.Column, s.Column) Then
                                    columnInSelection = True
                                    Exit For
                                End If
                            ElseIf s.Type = SelectItem.ItemType.Operation Then
                                If s.LeftItem.Type = SelectItem.ItemType.Column Then
                                    If BaseColumn.Equals(o.Column, s.LeftItem.Column) Then
                                        columnInSelection = True
                                        Exit For
                                    End If
                                ElseIf s.LeftItem.Type = SelectItem.ItemType.AllColumns Then
                                    If o.Column.ColumnType = BaseColumn.ColumnTypes.Star AndAlso o.Column.CodeName = s.LeftItem.GetAs Then
                                        columnInSelection = True
                                        Exit For
                                    End If
                                End If
                            End If
                        Next

                        If Not columnInSelection Then
                            If o.Column.TableDefinition.TableCodeName = Me.TableInstance.TableDefinition.TableCodeName Then
                                Me.AddSelectItem(New SelectItem(o.Column, Me.TableInstance, o.Column.SetDistinct))
                            Else
                                Dim columns As List(Of OrderByItem) = New List(Of OrderByItem)
                                For Each col As OrderByItem In Me.OrderBy.Items
                                    If Not BaseColumn.Equals(col.Column, o.Column) Then
                                        columns.Add(col)
                                    End If
                                Next
                                Me.OrderBy.RemoveAllColumns()
                                If columns.Count > 0 Then
                                    For Each col As OrderByItem In columns
                                        Me.OrderBy.Add(col.Column, col.OrderDirection)
                                    Next
                                End If
                            End If
                        End If
                    Next
                End If
            End If

        End Sub


        ''' <summary>
        ''' Adds a group-by entry for each plain selected column, cloned and renamed to the item's
        ''' alias; aggregates add none. Entries already present are skipped, so repeated loads do
        ''' not duplicate them.
        ''' </summary>
        Protected Sub CreateGroupBy()
            ' Add the Group By items
            Dim c As BaseColumn
            Dim bc As BaseColumn
            If Not Me._Select Is Nothing Then
                If Me._Select.Count = 0 Then
                    Exit Sub
                End If
                For Each s As SelectItem In Me._Select
                    If s.Type = SelectItem.ItemType.Column Then
                        If (s.Column.TableDefinition.TableType = BaseClasses.Data.TableDefinition.TableTypes.Virtual) Then
                            ' If the virtual column itself is already grouped, the group-by is
                            ' cleared and rebuilt from the start so it holds inner-column clones.
                            If Not Me.GroupBy.GetColumn(s.Column) Is Nothing Then
                                Me.GroupBy.RemoveAllColumns()
                                CreateGroupBy()
                                Return
                            Else
                                ' Need to create a new Column definition that is equivalent to the original column 
                                ' without the underlying virtual table as the parent table. We do this so that our group bys wont include
                                ' the virtual table.
                                c = CType(s.Column.InnerColumn.Clone(), BaseColumn)
                                c.CodeName = s.Column.CodeName

                                If (Not String.IsNullOrEmpty(s.GetAs)) Then
                                    c.Name = s.GetAs
                                    c.CodeName = s.GetAs
                                End If

                                If Not Me.GroupBy.GetColumn(c) Is Nothing Then
                                    ' Virtual table columns can only be grouped once.
                                    Continue For
                                Else
                                    Me.GroupBy.Add(c)
                                End If
                            End If
                        Else
                            bc = CType(s.Column.Clone(), BaseColumn)
                            If (Not String.IsNullOrEmpty(s.GetAs)) Then
                                bc.Name = s.GetAs
                                bc.CodeName = s.GetAs
                            End If

                            If Not Me.GroupBy.GetColumn(bc) Is Nothing Then
                                'Virtual table columns can only be grouped once.
                                Continue For
                            Else
                                Me.GroupBy.Add(bc)
                            End If
                        End If
                    End If
                Next
            End If
        End Sub


        ''' <summary>
        ''' Compares numerically when both values convert to Decimal; a pair where only the first
        ''' converts is unequal; when the first does not convert, the texts are compared with
        ''' invariant culture, ignoring case if IsCaseInSensitive. Example: 5 and "5.0" are equal,
        ''' and "abc" equals "ABC" only when case-insensitive. Convert.ToDecimal turns Nothing into
        ''' 0.
        ''' </summary>
        Protected Function CompareObjects(ByVal obj1 As Object, ByVal obj2 As Object) As Boolean
            Dim tryNumber As Boolean = False
            Try
                Dim firstNumber As Decimal = Convert.ToDecimal(obj1)
                Dim secondNumber As Decimal

                tryNumber = True

                secondNumber = Convert.ToDecimal(obj2)

                If 0 = Decimal.Compare(firstNumber, secondNumber) Then
                    Return True
                Else
                    Return False
                End If
            Catch e As Exception
                If tryNumber Then
                    Return False
                Else
                    Dim sc As StringComparison
                    If _IsCaseInSensitive Then
                        sc = StringComparison.InvariantCultureIgnoreCase
                    Else
                        sc = StringComparison.InvariantCulture
                    End If
                    Return String.Equals(obj1.ToString(), obj2.ToString(), sc)
                End If
            End Try
        End Function

        ''' <summary>
        ''' Follows left operands down to the first plain column and returns its column type.
        ''' </summary>
        Protected Function GetColumnType(ByVal sItem As SelectItem) As BaseColumn.ColumnTypes
            If sItem.Type = SelectItem.ItemType.Column Then
                Return sItem.Column.ColumnType
            End If

            Return Me.GetColumnType(sItem.LeftItem)
        End Function

        ''' <summary>
        ''' Readable text for a select item: table alias and code name for a column; SUM, AVG, MIN,
        ''' MAX and COUNT wrap their operand in the operation name and parentheses; other operations
        ''' put the operation between the left and right operand texts.
        ''' </summary>
        Protected Function GetColumnString(ByVal sItem As SelectItem) As String
            If sItem.Type = SelectItem.ItemType.Column Then
                Return sItem.Column.TableDefinition.TableAliasName & "." & sItem.Column.CodeName
            Else
                Dim result As String = ""
                Select Case sItem.GetOperation
                    Case SelectItem.Operation.SUM, SelectItem.Operation.AVG, SelectItem.Operation.MIN, SelectItem.Operation.MAX, SelectItem.Operation.COUNT
                        result = SelectItem.OperationDefinition.GetOperationString(sItem.GetOperation) & "(" & Me.GetColumnString(sItem.LeftItem) & ")"
                    Case Else
                        result = Me.GetColumnString(sItem.LeftItem) & " " & SelectItem.OperationDefinition.GetOperationString(sItem.GetOperation) & " " & Me.GetColumnString(sItem.RightItem)
                End Select
                Return result
            End If
        End Function

        ''' <summary>
        ''' Same left-operand walk as GetColumnType, returning the table definition.
        ''' </summary>
        Protected Function GetTableDefinition(ByVal sItem As SelectItem) As TableDefinition
            If sItem.Type = SelectItem.ItemType.Column Then
                Return sItem.Column.TableDefinition
            End If

            Return Me.GetTableDefinition(sItem.LeftItem)
        End Function


        ''' <summary>
        ''' Decides from the first select item alone: False when it is a plain column, True
        ''' otherwise, and False for an empty list. Example: SUM(x) followed by a plain column gives
        ''' True.
        ''' </summary>
        Protected Function IsOnlyAggregtates() As Boolean
            For Each sItem As SelectItem In Me._Select
                If sItem.Type = SelectItem.ItemType.Column Then
                    Return False
                End If
                Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' The date helpers take any object, parse its text, and fall back to today when it does
        ''' not parse.
        ''' </summary>
        Private Shared Function StartOfYear(ByVal valDate As Object) As DateTime
            Dim d As DateTime = DateTime.Today
            If Not DateTime.TryParse(valDate.ToString(), d) Then
                d = DateTime.Today
            End If
            Return New DateTime(d.Year, 1, 1)
        End Function

        Private Shared Function StartOfQuarter(ByVal valDate As Object) As DateTime
            Dim d As DateTime = DateTime.Today
            If Not DateTime.TryParse(valDate.ToString(), d) Then
                d = DateTime.Today
            End If

            ' Quarter from month: month 8 gives (8 - 1) \ 3 + 1 = 3, whose first month is 3 * 3 -
            ' 2 = 7.
            Dim quarterNumber As Integer = (d.Month - 1) \ 3 + 1

            Return New DateTime(d.Year, 3 * quarterNumber - 2, 1)
        End Function

        Private Shared Function StartOfMonth(ByVal valDate As Object) As DateTime
            Dim d As DateTime = DateTime.Today
            If Not DateTime.TryParse(valDate.ToString(), d) Then
                d = DateTime.Today
            End If
            Return New DateTime(d.Year, d.Month, 1)
        End Function

        Private Shared Function StartOfWeek(ByVal valDate As Object) As DateTime
            Dim d As DateTime = DateTime.Today
            If Not DateTime.TryParse(valDate.ToString(), d) Then
                d = DateTime.Today
            End If
            ' DayOfWeek is 0 for Sunday, so stepping back that many days lands on Sunday; a
            ' Wednesday (3) moves back three days. The time of day is dropped.
            d = d.AddDays(-Convert.ToDouble(d.DayOfWeek))
            Return New DateTime(d.Year, d.Month, d.Day, 0, 0, 0)
        End Function

        ' These functions are only used for Debugging purposes.
        '
        Protected Function GetSQLCommandText() As String
            ' Builds readable text of the SELECT, FROM, JOIN, GROUP BY and ORDER BY parts for
            ' inspection; the text is not executed and holds no where clause.
            Dim text As String

            text = ""
            text = text & GetSelectText() & vbCrLf
            text = text & GetFromText() & vbCrLf
            text = text & GetJoinText() & vbCrLf
            text = text & GetGroupByText() & vbCrLf
            text = text & GetOrderByText()
            GetSQLCommandText = text

        End Function

        Protected Function GetSelectText() As String
            Dim result As String = ""
            Dim i As Integer

            If Me._Select Is Nothing OrElse Me._Select.Count = 0 Then
                Return ""
            End If

            ' Items are joined with " , " in select order.
            result = "SELECT " + GetColumnString(Me._Select(0))
            If Me._Select.Count > 1 Then
                For i = 1 To Me._Select.Count - 1
                    result = result & " , " & GetColumnString(Me._Select(i))
                Next i
            End If
            Return result
        End Function

        Protected Function GetFromText() As String
            Dim result As String = ""
            ' Shows the current table definition, which ProcessCustomQuery may have switched to a
            ' physical table.
            result = result & "FROM " & Me.TableInstance.TableDefinition.TableCodeName & vbCrLf
            Return result
        End Function

        Protected Function GetJoinText() As String
            Dim result As String = ""

            ' Each join renders as its join keyword, the right table followed by its alias, and ON
            ' left.column = right.column, where an alias replaces the table name. Example: a join
            ' of A.Id to B.AId with right alias b gives the keyword, then B b ON A.Id = b.AId.
            If Me._Joins.Count > 0 Then
                Dim column1 As String = Me._Joins(0).RightColumn.TableDefinition.TableCodeName
                Dim column2 As String = Me._Joins(0).LeftColumn.TableDefinition.TableCodeName

                'A left table
                Dim table As String = Me._Joins(0).RightColumn.TableDefinition.TableCodeName
                If Not Me._Joins(0).RightAlias Is Nothing AndAlso Not String.IsNullOrEmpty(Me._Joins(0).RightAlias.CurrentTableAlias) Then
                    table = table & " " + Me._Joins(0).RightAlias.CurrentTableAlias
                    column1 = Me._Joins(0).RightAlias.CurrentTableAlias
                End If

                If (Not Me._Joins(0).LeftAlias Is Nothing AndAlso Not String.IsNullOrEmpty(Me._Joins(0).LeftAlias.CurrentTableAlias)) Then
                    column2 = Me._Joins(0).LeftAlias.CurrentTableAlias
                End If

                result = result & BaseFilter.joinStrConversion(Me._Joins(0).JoinType) & " " & table & " ON " & column2 & "." & Me._Joins(0).LeftColumn.CodeName & " = " & column1 & "." & Me._Joins(0).RightColumn.CodeName & vbCrLf

            End If

            If Me._Joins.Count > 1 Then
                Dim i As Integer
                For i = 1 To Me._Joins.Count - 1

                    Dim column1 As String = Me._Joins(i).RightColumn.TableDefinition.TableCodeName
                    Dim column2 As String = Me._Joins(i).LeftColumn.TableDefinition.TableCodeName
                    'A left table
                    Dim table As String = Me._Joins(i).RightColumn.TableDefinition.TableCodeName
                    If Not Me._Joins(i).RightAlias Is Nothing AndAlso Not String.IsNullOrEmpty(Me._Joins(i).RightAlias.CurrentTableAlias) Then
                        table = table & " " + Me._Joins(i).RightAlias.CurrentTableAlias
                        column1 = Me._Joins(i).RightAlias.CurrentTableAlias
                    End If

                    If Not Me._Joins(i).LeftAlias Is Nothing AndAlso Not String.IsNullOrEmpty(Me._Joins(i).LeftAlias.CurrentTableAlias) Then
                        column2 = Me._Joins(i).LeftAlias.CurrentTableAlias
                    End If
                    result = result & BaseFilter.joinStrConversion(Me._Joins(i).JoinType) & " " & table & " ON " & column2 & "." & Me._Joins(i).LeftColumn.CodeName & " = " & column1 & "." & Me._Joins(i).RightColumn.CodeName & vbCrLf

                Next i
            End If
            Return result
        End Function

        Protected Function GetGroupByText() As String
            Dim result As String = ""
            ' Columns are written as table code name and column code name, separated by " , ".
            If Me.GroupBy.Items.Length > 0 Then
                result = result & "GROUP BY " & Me.GroupBy.Items(0).Column.TableDefinition.TableCodeName & "." & Me.GroupBy.Items(0).Column.CodeName
            End If
            If Me.GroupBy.Items.Length > 1 Then
                Dim i As Integer
                For i = 1 To Me.GroupBy.Items.Length - 1
                    result = result & " , " & Me.GroupBy.Items(i).Column.TableDefinition.TableCodeName & "." & Me.GroupBy.Items(i).Column.CodeName
                Next
            End If
            Return result
        End Function

        Protected Function GetOrderByText() As String
            Dim result As String = ""

            ' A direction word is appended only for Asc or Desc.
            If Me.OrderBy.Items.Length > 0 Then
                result = result & ControlChars.CrLf & "ORDER BY " & Me.OrderBy.Items(0).Column.TableDefinition.TableCodeName & "." & Me.OrderBy.Items(0).Column.CodeName
                Select Case Me.OrderBy.Items(0).OrderDirection
                    Case OrderByItem.OrderDir.Asc
                        result = result & " ASC"
                    Case OrderByItem.OrderDir.Desc
                        result = result & " DESC"
                    Case Else
                End Select
            End If
            If Me.OrderBy.Items.Length > 1 Then
                Dim i As Integer
                For i = 1 To Me.OrderBy.Items.Length - 1
                    result = result & " , " & Me.OrderBy.Items(i).Column.TableDefinition.TableCodeName & "." & Me.OrderBy.Items(i).Column.CodeName
                    Select Case Me.OrderBy.Items(i).OrderDirection
                        Case OrderByItem.OrderDir.Asc
                            result = result & " ASC"
                        Case OrderByItem.OrderDir.Desc
                            result = result & " DESC"
                        Case Else
                    End Select
                Next
            End If
            Return result
        End Function

        ' So far there is not plan to add Where clause here.
        '
        Protected Function GetWhereText() As String
            Dim result As String = ""

            If Not Me.WhereClause Is Nothing Then
                Return result
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Row being evaluated, set by GetFormatedCluster and GetComposedStringColumn and read by
        ''' FormatByPagination.
        ''' </summary>
        Private _EvaluatingDataSourceIndex As Integer
        ''' <summary>
        ''' Date handed from FormatDate to the ProcessDateFormat callback, whose signature takes
        ''' only the match.
        ''' </summary>
        Private _DateToEvaluatedByProcessDateFormat As Date
        Private _OldValueForRename As String
        Private _NewValueForRename As String = ""

        ''' <summary>
        ''' Regex evaluator: a bare w or q, in either case, becomes the week or quarter number of
        ''' the stored date; escaped letters and other characters are returned as they are.
        ''' </summary>
        Private Function ProcessDateFormat(ByVal match As Match) As String
            ' This function is used in replacing week through evaluator of regex
            Dim value As Integer
            If match.Value.ToLower() = "w" Then
                value = StringUtils.ParseInteger(Week(_DateToEvaluatedByProcessDateFormat))
                Return value.ToString()
            ElseIf match.Value.ToLower() = "q" Then
                value = StringUtils.ParseInteger(Quarter(_DateToEvaluatedByProcessDateFormat))
                Return value.ToString()
            Else
                Return match.Value
            End If
        End Function

        'Director on choosing the right format
        Public Function FormatByPagination(ByVal yearFormat As String, ByVal quarterFormat As String, ByVal monthFormat As String, ByVal weekFormat As String, ByVal dayFormat As String) As String
            ' Picks this row's cluster start, or the current date when the row index is past the
            ' stored starts, and formats it with the pattern for the interval; an unknown interval
            ' gives the short date string.
            Dim clusterDate As Date

            clusterDate = DateTime.Now
            If _ClusterDate.Length > _EvaluatingDataSourceIndex Then
                clusterDate = _ClusterDate(_EvaluatingDataSourceIndex)
            End If


            Select Case _clusterInterval
                Case "Year"
                    Return FormatDate(clusterDate, yearFormat)
                Case "Quarter"
                    Return FormatDate(clusterDate, quarterFormat)
                Case "Month"
                    Return FormatDate(clusterDate, monthFormat)
                Case "Week"
                    Return FormatDate(clusterDate, weekFormat)
                Case "Day"
                    Return FormatDate(clusterDate, dayFormat)
                Case Else
                    Return clusterDate.ToShortDateString()
            End Select
        End Function


        Private Function FormatDate(ByVal date1 As Date, ByVal format As String) As String
            Dim s As String
            Dim pattern As String
            ' The pattern matches a letter with an optional backslash. Example: for a date in
            ' month 5, "\QQ yyyy" becomes "\Q2 yyyy", which prints Q2 and the year; in "\WW o\f
            ' yyyy" the bare W becomes the week number and the escaped letters stay literal.
            pattern = "\\?\w"
            _DateToEvaluatedByProcessDateFormat = date1
            s = date1.ToString(Regex.Replace(format, pattern, New MatchEvaluator(AddressOf ProcessDateFormat)))
            Return s
        End Function

        ''' <summary>
        ''' Maps months 1 to 3 to quarter 1 and so on up to quarter 4; 0 when no month can be found.
        ''' </summary>
        Private Shared Function Quarter(ByVal valDate As Object) As Decimal
            Try
                Dim monthValue As Decimal = Month(valDate)
                Select Case monthValue
                    Case 1, 2, 3
                        Return 1
                    Case 4, 5, 6
                        Return 2
                    Case 7, 8, 9
                        Return 3
                    Case 10, 11, 12
                        Return 4
                End Select
            Catch ex As Exception
                Return 0
            End Try
            Return 0
        End Function

        ''' <summary>
        ''' Week of year counted with Sunday as the first day; with DatePart's default week rule,
        ''' week 1 is the week containing the first day of the year. Text that does not parse gives
        ''' today's week.
        ''' </summary>
        Private Shared Function Week(ByVal valDate As Object) As Decimal
            Dim d As DateTime = DateTime.Today
            Try
                If (Not DateTime.TryParse(valDate.ToString(), d)) Then
                    Return Week(DateTime.Today)
                Else
                    Return DatePart(DateInterval.WeekOfYear, d, FirstDayOfWeek.Sunday)
                End If
            Catch ex As Exception
                Return 0
            End Try
        End Function

        Private Shared Function Year(ByVal valDate As Object) As Decimal
            Dim d As DateTime = DateTime.Today
            Try
                If Not DateTime.TryParse(valDate.ToString(), d) Then
                    Return DateTime.Now.Year
                End If
                Return d.Year
            Catch ex As Exception
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Month number of the parsed value, or the current month when the text does not parse.
        ''' </summary>
        Private Shared Function Month(ByVal valDate As Object) As Decimal
            Dim d As DateTime = DateTime.Today
            Try
                If Not DateTime.TryParse(valDate.ToString(), d) Then
                    Return DateTime.Now.Month
                End If
                Return d.Month
            Catch ex As Exception
                Return 0
            End Try
        End Function
#End Region

    End Class

End Namespace
