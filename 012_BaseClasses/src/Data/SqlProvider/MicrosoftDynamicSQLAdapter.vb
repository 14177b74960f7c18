' Generates SQL text at run time and runs it to count, read, export, insert, update and delete
' records. Each call takes its connection and transaction from the current SqlTransaction, looked
' up by ConnectionName. Reads pass from GetColumnValues or GetStatistic into GetRecordValues,
' which may call GetCount for a total and then hands over to GetRecordValuesEx. That method turns
' selections, filters, grouping and sorting into clause strings with ToSql on the shared
' SqlGenerationArgs. It then chooses a nested paging query, a summed query or a one-pass TOP
' query, and turns the rows into RecordValue objects. Every database method logs a failure as a
' warning and rethrows the exception built by RDbAdapterUtils.ConvertDBException.
Option Strict On
Option Explicit On

Imports BaseClasses.Configuration

Namespace Data.SqlProvider

  ''' <summary>
  ''' Holds the SQL templates, the three generation-argument objects and the adapter metadata that
  ''' every read and write method below relies on. Being MustInherit, it is only created through a
  ''' derived adapter, and that construction always runs Initialize first.
  ''' </summary>
  Public MustInherit Class MicrosoftDynamicSQLAdapter
    Implements BaseClasses.IRelationalDataAdapter

#Region "SQL Statement Templates"

    ''' <summary>
    ''' Placeholders: {0} is DISTINCT or empty, {1} the select list, {2} a complete inner statement,
    ''' {3} the inner statement's alias, and {4} and {5} trailing clauses such as GROUP BY or ORDER
    ''' BY. It wraps a subquery without any row limit.
    ''' </summary>
    Protected Const SQLRecordValuesNonPageSubQuery As String = "SELECT {0} {1} FROM ( {2} ) {3} {4} {5}"

    ''' <summary>
    ''' Plain select: {0} is DISTINCT or empty, {1} the select list, {2} the FROM text, {3} WHERE,
    ''' {4} GROUP BY and {5} ORDER BY. Each clause arrives already prefixed with its keyword, or as
    ''' an empty string.
    ''' </summary>
    Protected Const SQLRecordValuesQuery As String = "SELECT {0} {1} FROM {2} {3} {4} {5}"

    ''' <summary>
    ''' Row-limited select: {1} is the TOP row count, and every later slot sits one place further
    ''' right than in SQLRecordValuesQuery.
    ''' </summary>
    Protected Const SQLRecordValuesTopQuery As String = "SELECT {0} TOP {1} {2} FROM {3} {4} {5} {6}"

    ''' <summary>
    ''' Same as SQLRecordValuesTopQuery, but with the count in parentheses. This form is chosen
    ''' whenever the connection is found to be SQL Server Compact.
    ''' </summary>
    Protected Const SQLRecordValuesTopQueryCE As String = "SELECT {0} TOP ({1}) {2} FROM {3} {4} {5} {6}"

    ''' <summary>
    ''' Row-limited select over a subquery: {3} is the inner statement and {4} its alias, followed
    ''' by {5} for GROUP BY and {6} for ORDER BY.
    ''' </summary>
    Protected Const SQLRecordValuesTopSubQuery As String = "SELECT {0} TOP {1} {2} FROM ( {3} ) {4} {5} {6}"

    ''' <summary>
    ''' Parenthesized TOP form of SQLRecordValuesTopSubQuery, selected for SQL Server Compact
    ''' connections.
    ''' </summary>
    Protected Const SQLRecordValuesTopSubQueryCE As String = "SELECT {0} TOP ({1}) {2} FROM ( {3} ) {4} {5} {6}"

    ''' <summary>
    ''' Has no TOP at all. GeneratePageingQuery uses it for Compact connections that read from a
    ''' data source, and applies the TOP limit on the next select outward instead.
    ''' </summary>
    Protected Const SQLRecordValuesTopSubQueryCEDS As String = "SELECT {0} {1} FROM ( {2} ) {3} {4} " ' For SqlCe limit changes

    ''' <summary>
    ''' Takes the first {1} rows of an already ordered statement {2} under alias {3}.
    ''' CreateSumNonPagedQuery uses it to cut both the positive branch and the negated branch.
    ''' </summary>
    Protected Const SQLRecordValuesNonPagedQuery As String = "SELECT {0} TOP {1} * FROM ( {2} ) {3}"

    ''' <summary>
    ''' Parenthesized TOP form of SQLRecordValuesNonPagedQuery, selected for SQL Server Compact
    ''' connections.
    ''' </summary>
    Protected Const SQLRecordValuesNonPagedQueryCE As String = "SELECT {0} TOP ({1}) * FROM ( {2} ) {3}"

    ''' <summary>
    ''' {0} is the select list, {1} the FROM text and {2} the WHERE clause. It forms the innermost
    ''' distinct step of row-number paging.
    ''' </summary>
    Protected Const SQLRecordValuesDistinctQuery As String = "SELECT DISTINCT {0} FROM {1} {2}"

    ''' <summary>
    ''' Numbers each row using the ORDER BY text passed in {0}. The number column is called ROWNUM
    ''' so that SQLRecordValuesRownumQuery can filter on it.
    ''' </summary>
    Protected Const SQLRecordValuesRownumSubQuery As String = "SELECT ROW_NUMBER() OVER ( {0} ) AS ROWNUM, {1} FROM {2} {3}"

    ''' <summary>
    ''' Keeps the rows whose ROWNUM lies between {4} and {5}, both bounds inclusive and 1-based. For
    ''' startIndex 20 and count 10 these bounds are 21 and 30.
    ''' </summary>
    Protected Const SQLRecordValuesRownumQuery As String = "SELECT {0} {1} FROM ( {2} ) {3} WHERE ROWNUM >= {4} and ROWNUM <= {5}"

#End Region

#Region "state variables and accessor"

    Private _DisableStoredProcedure As Boolean = False

    Public Property DisableStoredProcedures() As Boolean Implements BaseClasses.IRelationalDataAdapter.DisableStoredProcedures
      Get
        Return _DisableStoredProcedure
      End Get

      Set(value As Boolean)
        _DisableStoredProcedure = value
      End Set
    End Property

#End Region

#Region "Connection Name for ID Bridge"

    ''' <summary>
    ''' Passed to SqlTransaction.GetExistingTransaction.GetADOConnectionByName and to
    ''' ApplicationSettings.Current.GetConnectionType. It therefore decides both the connection used
    ''' and the SQL dialect chosen on every call.
    ''' </summary>
    Private _ConnectionName As String

    Public Overridable Property ConnectionName() As String
      Get
        Return _ConnectionName
      End Get
      Set(value As String)
        _ConnectionName = value
      End Set
    End Property

#End Region

#Region "Helper functions for dealing with sql clauses for running multiple steps within a  table"

    ''' <summary>
    ''' Shared arguments for ordinary clause text. The getter forces Internal and GenerateCheckSum
    ''' back to False on every read, so a flag left set by earlier generation does not reach the
    ''' next clause.
    ''' </summary>
    Private _GenArgs As SqlGenerationArgs

    Protected Overridable ReadOnly Property GenArgs() As SqlGenerationArgs
      Get
        _GenArgs.Internal = False
        _GenArgs.GenerateCheckSum = False
        Return _GenArgs
      End Get
    End Property

    Private _GenArgsCheckSumInternal As SqlGenerationArgs

    ''' <summary>
    ''' Returns the same object on every read, with Internal and GenerateCheckSum forced to True. It
    ''' is used for inner select lists when concurrency checksums are wanted.
    ''' </summary>
    Protected Overridable ReadOnly Property GenArgsCheckSumInternal() As SqlGenerationArgs
      Get
        _GenArgsCheckSumInternal.Internal = True
        _GenArgsCheckSumInternal.GenerateCheckSum = True
        Return _GenArgsCheckSumInternal
      End Get
    End Property

    Private _GenArgsCheckSumExternal As SqlGenerationArgs

    ''' <summary>
    ''' Checksum generation on and Internal off. It is used for the final, outer and middle select
    ''' lists, while the matching inner list uses GenArgsCheckSumInternal.
    ''' </summary>
    Protected Overridable ReadOnly Property GenArgsCheckSumExternal() As SqlGenerationArgs
      Get
        _GenArgsCheckSumExternal.Internal = False
        _GenArgsCheckSumExternal.GenerateCheckSum = True
        Return _GenArgsCheckSumExternal
      End Get
    End Property

#End Region

#Region "Initialization and Lifetime Functions"

    ''' <summary>
    ''' Creates the three SqlGenerationArgs objects, each bound to this adapter with its own
    ''' SqlFragmentEncoder, and creates the AdapterMetaData. The GenArgs properties and
    ''' AdapterMetaData return these same objects, so they are Nothing until this method runs.
    ''' </summary>
    Protected Sub Initialize()
      ' These objects are set as instance variables since GenerateSqlArgs are mutate in calls to ToSql

      _GenArgs = New SqlGenerationArgs
      _GenArgs.Adapter = Me
      _GenArgs.Encoder = New SqlFragmentEncoder

      _AdapterMetaData = New AdapterMetaData

      _GenArgsCheckSumInternal = New SqlGenerationArgs
      _GenArgsCheckSumInternal.Adapter = Me
      _GenArgsCheckSumInternal.Encoder = New SqlFragmentEncoder

      _GenArgsCheckSumExternal = New SqlGenerationArgs
      _GenArgsCheckSumExternal.Adapter = Me
      _GenArgsCheckSumExternal.Encoder = New SqlFragmentEncoder
    End Sub

    ''' <summary>
    ''' The constructor is protected, so only derived adapters construct this class. Calling
    ''' Initialize here means no property getter can run before the fields are set.
    ''' </summary>
    Protected Sub New()
      Me.Initialize()
    End Sub

#End Region

#Region "Adapter Wide Meta Data"

    ''' <summary>
    ''' Created once in Initialize. Its AdapterType is passed to RDbAdapterUtils to choose
    ''' identifier encoding, subquery aliases, FROM text and the identity query.
    ''' </summary>
    Private _AdapterMetaData As AdapterMetaData

    Public Overridable ReadOnly Property AdapterMetaData As AdapterMetaData Implements BaseClasses.IRelationalDataAdapter.AdapterMetaData
      Get
        Return Me._AdapterMetaData
      End Get
    End Property

#End Region

#Region "Count Algorithms"

    ''' <summary>
    ''' Counts the rows that the join and filter return for the given selection, using one query
    ''' built by RDbAdapterUtils.EncodeCountQuery. It returns 0 when the query yields no row and
    ''' throws when the value is DBNull. The value passes through Integer, so a count above
    ''' Integer.MaxValue raises an overflow, which is logged and converted like any other error.
    ''' </summary>
    Public Overridable Function GetCount(table As TableDefinition, _
      selection As SqlBuilderColumnSelection, join As BaseFilter, filter As BaseFilter) As Long _
      Implements BaseClasses.IRelationalDataAdapter.GetCount

      Dim strSql As String ' non parameterized query to fill
      Dim strTableAlias As String ' table alias for outer select clause
      Dim count As Long

      Dim isDistinct As Boolean

      'code for building query

      ' Build up the JOIN clauses and the WHERE clause
      '  Do the WHERE clause first because the JOIN clauses have to be added to the 
      '	 join builder
      Dim tableJoinList As New TableJoinList
      Dim joinClause As FilterExpression
      If (Not (join Is Nothing)) Then
        ' ToSql adds the joined tables to tableJoinList. That list, rather than any returned text,
        ' is what later puts the joins into the FROM clause.
        joinClause = join.ToSql(Me.GenArgs, tableJoinList)
      End If

      ' Stays empty when there is no filter or the filter produces no expression, which gives a
      ' count over all joined rows.
      Dim whereClause As String = ""
      Dim whereClauseExpression As FilterExpression
      If (Not (filter Is Nothing)) Then
        whereClauseExpression = filter.ToSql(Me.GenArgs, tableJoinList)
        If Not (whereClauseExpression Is Nothing) Then
          whereClause = whereClauseExpression.Expression
        End If
      End If


      'code for building query:		

      Dim subQueryName As String = ""
      ' The count query wraps its inner select under this alias, encoded for the adapter type.
      subQueryName = RDbAdapterUtils.GetSubQueryAlias(table, Me.AdapterMetaData.AdapterType)
      strTableAlias = RDbAdapterUtils.EncodeIdentifier(subQueryName, Me.AdapterMetaData.AdapterType)

      isDistinct = False
      Dim selectedFields As String = ""

      Dim columnIndex As Integer
      If Not (selection Is Nothing) Then
        Dim countSelection As SqlBuilderColumnSelection = CType(selection.Clone, SqlBuilderColumnSelection)
        countSelection = CType(countSelection.Resolve(Me.GenArgs, tableJoinList), SqlBuilderColumnSelection)

        ' Aggregates are cleared so that the count runs over plain column values. For example, a
        ' Sum(Amount) column is counted as Amount rows rather than as a single aggregate row.
        countSelection.SetAllStatisticsOperations(SqlBuilderColumnOperation.OperationType.None)

        ' DISTINCT is dropped only when the selected columns already make rows distinct and
        ' tableJoinList is empty, because joined rows can repeat the base table's columns.
        Dim isSelectedColumnsDistinct As Boolean = RDbAdapterUtils.SelectedColumnsDistinct(table, selection, filter)
        If isSelectedColumnsDistinct AndAlso countSelection.IsDistinct AndAlso tableJoinList.Count <= 0 Then
          countSelection.IsDistinct = False
        End If

        columnIndex = 1

        ' Each column receives the output alias from RDbAdapterUtils.GetColumnAlias(columnIndex).
        ' Alias info is created first for columns that have none.
        For Each column As SqlBuilderColumnOperation In countSelection.Items
          If column.AliasInfo Is Nothing Then
            column.AliasInfo = New IdentifierAliasInfo()
          End If
          column.AliasInfo.ColumnOutputAlias = RDbAdapterUtils.GetColumnAlias(columnIndex)
        Next

        selectedFields = countSelection.ToSql(GenArgs, tableJoinList)

        ' Read after the change above, so a DISTINCT that the columns already imply is not sent.
        isDistinct = countSelection.IsDistinct
      End If

      Dim fromClause As String
      ' The FROM text is finished only after the join, the filter and the selection have all been
      ' turned into SQL, because each of them may add tables to tableJoinList.
      fromClause = RDbAdapterUtils.EncodeFromClause(GenArgs, table)
      fromClause = RDbAdapterUtils.GenerateJoinedFromClause(fromClause, tableJoinList, Me.AdapterMetaData.AdapterType)
      strSql = RDbAdapterUtils.EncodeCountQuery(isDistinct, selectedFields, fromClause, _
                              whereClause, strTableAlias, Me.AdapterMetaData.AdapterType)

      Dim reader As IDataReader = Nothing
      Dim cmd As IDbCommand
      Dim connection As IDbConnection = Nothing
      Try
        ' The connection and transaction come from the current SqlTransaction. This method closes
        ' only its own reader, never the connection.
        connection = SqlTransaction.GetExistingTransaction.GetADOConnectionByName(Me.ConnectionName)
        Dim trans As IDbTransaction = SqlTransaction.GetExistingTransaction.GetADOTransaction(connection, False)

        cmd = SqlProvider.GetCommand(Nothing, connection)
        cmd.Transaction = trans

        cmd.CommandText = strSql

        ' Override command timeout if specified
        If (ApplicationSettings.Current.DbCommandTimeout >= 0) Then
          ' A negative DbCommandTimeout setting leaves the provider's default timeout in place;
          ' zero or more replaces it.
          cmd.CommandTimeout = ApplicationSettings.Current.DbCommandTimeout
        End If

        Dim totalItems As Integer = 0

        Dim totalItemsResultCount As Object

        ' A count query returns one value in one row, so SingleResult and SingleRow tell the
        ' provider that nothing more is expected.
        Dim cmdBehavior As CommandBehavior = CommandBehavior.SingleResult Or CommandBehavior.SingleRow Or CommandBehavior.SequentialAccess
        reader = SqlTransaction.ExecuteReader(cmd, cmdBehavior)
        ' If no row comes back, totalItems stays 0. A DBNull value becomes Nothing and then raises
        ' an exception, which the Catch below logs and converts.
        If reader.Read() Then
          totalItemsResultCount = reader.GetValue(0)
          If IsDBNull(totalItemsResultCount) Then
            totalItemsResultCount = Nothing
          End If
          If Not IsNothing(totalItemsResultCount) Then
            totalItems = CInt(totalItemsResultCount)
          Else
            Throw New Exception("The totalItems count was Nothing.")
          End If
        End If

        count = totalItems


      Catch ex As Exception
        ' The failing query text and the full exception are written as a warning before
        ' conversion, so the SQL is recorded together with the error.
        Dim msg, msg1 As String
        msg1 = "Error in {0}.GetCount()" & vbNewLine & "Query: {1}"
        msg = String.Format(msg1, Me.GetType().ToString(), strSql)
        Utils.MiscUtils.LogApplicationEvent((msg & vbNewLine & ex.ToString), EventLogEntryType.Warning, False)

        ' The connection may still be Nothing here if the failure happened while it was being
        ' obtained.
        Dim retEx As Exception = RDbAdapterUtils.ConvertDBException(connection, ex, _
          "", Me.AdapterMetaData.AdapterType)

        Throw retEx


      Finally
        ' The reader is closed on success and on failure alike; reader stays Nothing when
        ' execution never started.
        If Not (reader Is Nothing) Then
          If Not reader.IsClosed Then
            reader.Close()
          End If
        End If
      End Try

      Return count

    End Function

#End Region

#Region "Single Pass Get algorithm shared between GetRecordValues and GetColumnValues"

    ''' <summary>
    ''' Entry point for paged reads. It decides whether a total count is needed, calls
    ''' GetRecordValuesEx, and returns an empty list rather than Nothing. totalCount is both input
    ''' and output: a positive value passed in is used as it stands and no count query runs, while
    ''' zero or less asks this method to work the total out.
    ''' </summary>
    Public Overridable Function GetRecordValues(table As TableDefinition, _
      requestedSelection As SqlBuilderColumnSelection, workingSelection As SqlBuilderColumnSelection, _
      distinctSelection As SqlBuilderColumnSelection, _
      join As BaseFilter, filter As BaseFilter, _
      groupBy As GroupBy, sortOrder As OrderBy, _
      startIndex As Integer, count As Integer, ByRef totalCount As Integer, fromdataSource As Boolean) _
      As System.Collections.ArrayList _
      Implements BaseClasses.IRelationalDataAdapter.GetRecordValues

      Dim getCount As Boolean = False

      ' Only a paged request (count > 0) with no known total leads to counting. With count 0 no
      ' row limit applies, so the total is not needed to build the query.
      If count > 0 Then
        If totalCount <= 0 Then
          ' Paging that is not RowNum counts first, because the TOP and reverse-order queries size
          ' their selects from totalCount.
          If (table.PagingMethod <> "RowNum") Then
            ' Get the total number of items that match the request
            totalCount = CInt(Me.GetCount(table, distinctSelection, join, filter))

            ' See if we can just return an empty set because the start index is too high.
            If (startIndex + 1) > totalCount Then
              ' For startIndex 20 and a counted total of 15, 21 > 15, so the empty list is
              ' returned without running the record query.
              Return New ArrayList(0)
            End If

            ' See if we can return an empty set because there is no data
            If (totalCount = 0) Then
              Return New ArrayList(0)
            End If
          Else
            ' RowNum paging skips the up-front count. totalCount becomes Integer.MaxValue so that
            ' GetRecordValuesEx never treats the page as holding all the data. The real count is
            ' fetched afterwards unless the caller passed Integer.MinValue.
            If totalCount <> Integer.MinValue Then ' Integer.MinValue indicates MICROSOFTDYNAMIC
              getCount = True
            End If
            totalCount = Integer.MaxValue
          End If
        End If
      End If

      ' Only reachable with a negative total passed in, mostly with count <= 0. It gives
      ' GetRecordValuesEx a total that is not negative.
      If totalCount < 0 Then
        totalCount = 0
      End If

      ' totalCount is passed by value here, so nothing inside GetRecordValuesEx changes what the
      ' caller gets back.
      Dim results As ArrayList = Me.GetRecordValuesEx(table, requestedSelection, _
          workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, fromdataSource)

      If results Is Nothing Then
        results = New ArrayList
      End If

      ' After a RowNum read, the count query runs only when startIndex is not 0 or no rows came
      ' back. A first page that returns rows leaves totalCount at Integer.MaxValue.
      If getCount Then
        ' Return the full count when requested.
        If startIndex <> 0 OrElse results.Count <= 0 Then
          ' Get the total number of items the requested selection
          totalCount = CInt(Me.GetCount(table, distinctSelection, join, filter))

          ' See if we can just return an empty set because the start index is too high.
          If (startIndex + 1) > totalCount Then
            ' Rows already read are discarded when the counted total shows that the start index
            ' lies past the end of the data.
            Return New ArrayList(0)
          End If
        End If
      End If

      Return results


    End Function

    ''' <summary>
    ''' Builds one SQL statement for the requested page and reads it into RecordValue objects. It
    ''' works on clones of the selections and decides whether a nested subquery is required. It then
    ''' takes one of three paths: a nested query from GeneratePageingQuery, a summed query from
    ''' CreateSumNonPagedQuery for later pages of an ungrouped aggregate selection, or a one-pass
    ''' TOP query whose leading rows are skipped on the reader. totalCount must be the real total or
    ''' Integer.MaxValue, because page sizes are derived from it.
    ''' </summary>
    Protected Function GetRecordValuesEx(table As TableDefinition, _
      requestedSelection As SqlBuilderColumnSelection, workingSelection As SqlBuilderColumnSelection, _
      distinctSelection As SqlBuilderColumnSelection, _
      join As BaseFilter, filter As BaseFilter, _
      groupBy As GroupBy, sortOrder As OrderBy, _
      startIndex As Integer, count As Integer, totalCount As Integer, fromDataSource As Boolean) _
      As System.Collections.ArrayList

      ' set up flag to determine method of paging
      Dim isRowNum As Boolean = (table.PagingMethod = "RowNum")
      ' isTop stays True unless RowNum paging has a sortable sort column. While it is True, the
      ' table's default sort columns are appended to the sort order.
      Dim isTop As Boolean = True
      Dim isSqlCeConn As Boolean = False
      '-------------------------------------------------------------------------------
      ' declarations that appear at top to avoid compiler warnings for jump into scope

      Dim useChecksum As Boolean
      Dim connection As IDbConnection

      Dim hasUniqueColumns As Boolean ' flag to check if there are any unique columns in the table

      Dim requiresSubQuery As Boolean

      Dim isWorkingSelectionDistinct As Boolean ' whether the selected columns make a unqiue / distinct row

      ' cmd text variables
      Dim strSql As String
      Dim finalSelectClause As String

      Dim innerSelectClause As String ' string that contains the columns to be selected by the inner and middle clauses

      Dim fromClause As String

      Dim whereClause As String
      Dim whereClauseExpression As FilterExpression


      Dim outerSelectClause As String

      Dim middleClause As String
      Dim orderByClause As String

      Dim groupByClause As String

      '-------------------------------------------------------------------------------
      ' declarations that appear after first goto

      Dim tableJoinList As TableJoinList
      Dim joinClause As FilterExpression
      Dim requestedSelectionWithoutStats As SqlBuilderColumnSelection
      Dim workingSelectionCopy As SqlBuilderColumnSelection
      Dim statsWorkingSelection As SqlBuilderColumnSelection
      Dim distinctSelectionClone As SqlBuilderColumnSelection
      Dim isOnePassQuery As Boolean
      Dim isShouldReverseOrdering As Boolean
      Dim hasStatisticsOperations As Boolean
      Dim resultCount As Integer

      'use and adjust output alias description

      Dim subQueryName As String
      Dim subQueryAlias As String


      'calculate the requested page index
      Dim requestPageIndex As Integer ' index of 1 sucks, action is right here before we need to adjust count.
      ' startIndex is 0-based; requestPageIndex is the 1-based position of the first wanted row. A
      ' negative startIndex gives 0 or less here and is rejected.
      requestPageIndex = startIndex + 1
      If requestPageIndex < 1 Then Throw New ArgumentOutOfRangeException("pageIndex", requestPageIndex, Nothing)

      ' set up the checksum parameters for the query       
      useChecksum = True
      ' Checksums are generated only when concurrency support is on and all three selections are
      ' checksum-applicable. Any single failing test turns them off.
      If Not ApplicationSettings.Current.SupportConcurrency Then
        useChecksum = False
      End If
      If requestedSelection.CheckSumApplicable Then
        If workingSelection.CheckSumApplicable Then
          If distinctSelection.CheckSumApplicable Then
            ' do nothing if all there.
          Else
            useChecksum = False
          End If
        Else
          useChecksum = False
        End If
      Else
        useChecksum = False
      End If

      ' A SQL Server Compact connection changes which subqueries are forced below and turns
      ' checksums off.
      connection = SqlTransaction.GetExistingTransaction.GetADOConnectionByName(Me.ConnectionName)

      If Not connection Is Nothing Then
        If SqlCEProvider.IsSqlCEConnection(connection) Then
          isSqlCeConn = True
        End If
      End If

      ' With RowNum paging, one sortable sort column is enough to clear isTop; the scan stops at
      ' the first one it finds.
      If isRowNum AndAlso Not sortOrder Is Nothing AndAlso sortOrder.Items.Length > 0 Then
        For Each sortItem As OrderByItem In sortOrder.Items
          If sortItem.Column.IsValuesSortable(_AdapterMetaData) Then
            isTop = False
            Exit For
          End If
        Next
      End If

      tableJoinList = New TableJoinList()
      isOnePassQuery = False
      isShouldReverseOrdering = False

      ' The steps below rewrite aliases and operations on these clones. workingSelectionCopy
      ' carries the columns needed for paging and ordering, while statsWorkingSelection is
      ' reworked separately for data-source statistics.
      requestedSelectionWithoutStats = CType(requestedSelection.Clone(), SqlBuilderColumnSelection)
      workingSelectionCopy = CType(workingSelection.Clone(), SqlBuilderColumnSelection)
      statsWorkingSelection = CType(workingSelection.Clone(), SqlBuilderColumnSelection)
      distinctSelectionClone = CType(distinctSelection.Clone(), SqlBuilderColumnSelection)

      ' Determine if the columns selected are distinct
      isWorkingSelectionDistinct = RDbAdapterUtils.SelectedColumnsDistinct(table, workingSelection, filter)
      ' When the working columns already make rows distinct, the DISTINCT request is cleared on
      ' the clone only; distinctSelection itself keeps its flag and is still read below.
      If isWorkingSelectionDistinct AndAlso distinctSelection.IsDistinct Then
        distinctSelectionClone.IsDistinct = False
      End If

      ' resultCount starts as the total and is narrowed to the page size on the nested and
      ' one-pass paths, before MakeObjects receives it.
      resultCount = totalCount

      subQueryAlias = ""
      subQueryAlias = RDbAdapterUtils.GetSubQueryAlias(table, Me.AdapterMetaData.AdapterType)
      subQueryName = RDbAdapterUtils.EncodeIdentifier(subQueryAlias, Me.AdapterMetaData.AdapterType)

      ' Unique columns in the table make a subquery necessary, and so does a DISTINCT request.
      hasUniqueColumns = RDbAdapterUtils.TableHasUniqueColumns(table, Me.AdapterMetaData.AdapterType)

      requiresSubQuery = hasUniqueColumns
      If Not requiresSubQuery Then
        If distinctSelection.IsDistinct Then
          requiresSubQuery = True
        End If
      End If

      ' if that's all the data that's there, don't necessarily need to do the outer selecct clause.
      If ((count = 0) Or ((totalCount <= count))) Then
        ' No paging (count 0), or a total that fits in one page, needs no nesting. With totalCount
        ' 8 and count 10 the one-pass query is used instead.
        requiresSubQuery = False
      End If

      ' If a single item is being sorted by a spatial function, a nested query is required.
      If (Not (requestedSelectionWithoutStats.Items Is Nothing) AndAlso _
          (requestedSelectionWithoutStats.Items.Length = 1) AndAlso _
          (requestedSelectionWithoutStats.Items(0).Operation <> SqlBuilderColumnOperation.OperationType.None) AndAlso _
          (TypeOf sortOrder Is GeoOrderBy)) Then
        ' A single aggregate sorted by a geographic order needs nesting. This check comes after
        ' the shortcut above, so it overrides it.
        requiresSubQuery = True
      End If

      ' Build up the JOIN clauses and the WHERE clause
      '  Do the WHERE clause first because the JOIN clauses have to be added to the 
      '	 join builder
      If Not (join Is Nothing) Then
        ' Join tables are added to tableJoinList before the filter is converted, as the later FROM
        ' generation expects.
        joinClause = join.ToSql(Me.GenArgs, tableJoinList)
      End If

      whereClause = ""
      If Not (filter Is Nothing) Then
        whereClauseExpression = filter.ToSql(Me.GenArgs, tableJoinList)
        If Not (whereClauseExpression Is Nothing) Then
          whereClause = whereClauseExpression.Expression
        End If
      End If

      'code for building query: 
      ' need to determine the working selection 
      '  these are the columns we need to compute the ordering and paging
      '  so construct a parallel selection with asterisk expanded and stats columns removed
      hasStatisticsOperations = False
      ' Only Sum, Count, Average, Min and Max count as statistics here; any other operation,
      ' Negate included, does not.
      For Each column As SqlBuilderColumnOperation In workingSelectionCopy.Items
        Select Case column.Operation
          Case SqlBuilderColumnOperation.OperationType.Sum, _
             SqlBuilderColumnOperation.OperationType.Count, _
             SqlBuilderColumnOperation.OperationType.Average, _
             SqlBuilderColumnOperation.OperationType.Min, _
             SqlBuilderColumnOperation.OperationType.Max
            hasStatisticsOperations = True
            Exit For
        End Select
      Next

      ' check if it is a view that added (added join , join status is greater than 0) and 
      ' the working selection has stats, we always need a subquery (outer sql sum/count/avg/min/max)
      If fromDataSource = True And tableJoinList.Count > 0 And hasStatisticsOperations = True Then
        ' A joined data-source selection with aggregates has to be regrouped in an outer select,
        ' so the subquery is forced even when the data fits in one page.
        requiresSubQuery = True
      End If

      'forced to put sort outer in ms Ce
      If isSqlCeConn Then
        ' On Compact, only data-source reads with aggregates force the subquery; other Compact
        ' reads keep the decision made above.
        If fromDataSource Then ' only change the CE when  read from data source
          If hasStatisticsOperations Then
            requiresSubQuery = True
          End If
        End If
      End If

      If hasStatisticsOperations _
         Or fromDataSource _
         Or isSqlCeConn Then
        ' Checksums are never combined with aggregates, data-source reads or Compact connections,
        ' whatever was decided above.
        useChecksum = False

      End If

      ' A. Handle simple queries that can be accomplished with a 'SELECT TOP' or 'SELECT DISTINCT TOP' statement.
      If requiresSubQuery Then

        ' Nested path: final, outer, middle and inner select lists are generated with different
        ' aliases, and GeneratePageingQuery then nests them into one statement.
        Dim middleGroupBy As String
        Dim reversedOrderClause As String
        Dim columnIndex As Integer

        innerSelectClause = ""
        middleClause = ""
        outerSelectClause = ""
        finalSelectClause = ""
        fromClause = ""
        groupByClause = ""
        middleGroupBy = ""
        orderByClause = ""
        reversedOrderClause = ""

        ' Starts as the base table only; the joins collected along the way are added near the end
        ' of this branch.
        fromClause = RDbAdapterUtils.EncodeFromClause(GenArgs, table)

        columnIndex = 1
        For Each column As SqlBuilderColumnOperation In workingSelectionCopy.Items
          Dim aliasInfo As IdentifierAliasInfo = New IdentifierAliasInfo
          aliasInfo.ColumnOutputAlias = RDbAdapterUtils.GetColumnAlias(columnIndex)
          column.AliasInfo = aliasInfo
        Next

        For Each column As SqlBuilderColumnOperation In requestedSelectionWithoutStats.Items

          Dim aliasInfo As IdentifierAliasInfo

          Dim workingSelectionColumn As SqlBuilderColumnOperation
          ' The aliases below are read from this match, so every requested column is expected to
          ' appear in the working selection.
          workingSelectionColumn = workingSelectionCopy.GetColumn(column.Column)

          ' In the from source case, since we are returning data from 
          '  another select statement the existing alias information
          '  if it exists must be used for the outer select clause
          '  this is to deal with the rename command for views.
          If fromDataSource Then
            aliasInfo = column.AliasInfo
          Else
            aliasInfo = New IdentifierAliasInfo()
          End If

          ' Handle the normal case
          aliasInfo.CurrentColumnAlias = workingSelectionColumn.AliasInfo.ColumnOutputAlias
          ' The requested column now refers to the working column's inner output name, qualified
          ' by the subquery alias, instead of to the base table column.
          aliasInfo.CurrentTableAlias = subQueryAlias
          column.AliasInfo = aliasInfo

          ' Since the select top item is not distinct we need to clear the statistics operation
          If Not (groupBy Is Nothing) AndAlso _
             (groupBy.Items.Length > 0) Then
            column.Operation = SqlBuilderColumnOperation.OperationType.None
          End If
        Next

        ' The final list is generated while the aggregates are still in place, so totals are
        ' computed in the outermost select. The operations are cleared afterwards for the outer
        ' list.
        Dim isFinalSelectDistinct As Boolean = False
        If (useChecksum) Then
          finalSelectClause = requestedSelectionWithoutStats.ToSql(GenArgsCheckSumExternal, tableJoinList)
        Else
          finalSelectClause = requestedSelectionWithoutStats.ToSql(GenArgs, tableJoinList)
        End If
        For Each column As SqlBuilderColumnOperation In requestedSelectionWithoutStats.Items
          column.Operation = SqlBuilderColumnOperation.OperationType.None
        Next
        Dim isOuterSelectDistinct As Boolean = False

        If (useChecksum) Then
          outerSelectClause = requestedSelectionWithoutStats.ToSql(GenArgsCheckSumExternal, tableJoinList)
        Else
          outerSelectClause = requestedSelectionWithoutStats.ToSql(GenArgs, tableJoinList)
        End If

        For Each column As SqlBuilderColumnOperation In requestedSelectionWithoutStats.Items
          column.AliasInfo.CurrentTableAlias = Nothing
        Next

        Dim hasSortOrder As Boolean = False

        ' hasSortOrder ends True only when every default sort column is in the requested selection
        ' and, for data-source reads, no explicit sort was given.
        If Not table.DefaultSort Is Nothing AndAlso table.DefaultSort.Items.Length > 0 Then

          For Each sortItem As OrderByItem In table.DefaultSort.Items
            hasSortOrder = True
            If requestedSelectionWithoutStats.GetColumn(sortItem.Column) Is Nothing OrElse
               (fromDataSource AndAlso sortOrder IsNot Nothing AndAlso sortOrder.Items.Length > 0) Then
              hasSortOrder = False
              Exit For
            End If
          Next
        End If

        Dim groupByClone As GroupBy = Nothing

        If Not groupBy Is Nothing Then
          groupByClone = CType(groupBy.Clone, GroupBy)
        End If
        ' Without a group by, an empty GroupBy is used, so the alias loops and ToSql calls below
        ' always have an object to work on.
        If groupByClone Is Nothing Then
          groupByClone = New GroupBy(True, True)
        Else
          groupByClone = CType(groupByClone.Resolve(GenArgs, tableJoinList), GroupBy)
        End If

        Dim orderByClone As OrderBy = Nothing
        ' need orderby clause for the outer queries
        If Not (sortOrder Is Nothing) AndAlso _
           (sortOrder.Items.Length > 0) Then
          ' A read-only sort is cloned unchanged. An editable one also receives any missing
          ' default sort columns, with their declared directions, when hasSortOrder and isTop both
          ' hold.
          If (sortOrder.IsReadOnly) Then
            orderByClone = CType(sortOrder.Clone, OrderBy)
          Else
            orderByClone = CType(sortOrder.Clone, OrderBy)
            If hasSortOrder Then ' if order by included in sortoder
              If isTop Then
                For Each defaultSortItem As OrderByItem In (CType(table.DefaultSort.Clone, OrderBy)).Items
                  If orderByClone.GetColumn(defaultSortItem.Column) Is Nothing Then
                    orderByClone.AddColumn(defaultSortItem.Column, defaultSortItem.AliasInfo, defaultSortItem.OrderDirection)
                  End If
                Next
              End If
            End If
          End If
        ElseIf hasSortOrder Then
          ' With no explicit sort, the table's default sort is used, provided hasSortOrder holds.
          orderByClone = CType(table.DefaultSort.Clone, OrderBy)
        End If

        ' When no order applies, an empty OrderBy is created so that orderByClone is never Nothing
        ' below; resolving only happens for a real order.
        If (orderByClone Is Nothing) Then
          orderByClone = New OrderBy(True, False)
        Else
          orderByClone = CType(orderByClone.Resolve(GenArgs, tableJoinList), OrderBy)
        End If

        ' For DISTINCT, every ORDER BY column must also be selected. Up to three sortable selected
        ' columns are added to the order, and then every order column missing from the working
        ' copy is added to the select list.
        If distinctSelectionClone.IsDistinct Then
          workingSelectionCopy = CType(workingSelectionCopy.Resolve(Me.GenArgs, tableJoinList), SqlBuilderColumnSelection)
          ' Handle select distinct: Add order by column to select list until distinct conditions are met

          If Not (orderByClone.IsReadOnly) Then
            Dim counter As Integer = 0
            For Each selectColumn As SqlBuilderColumnOperation In workingSelectionCopy.Items
              If selectColumn.Column.IsValuesSortable(Me.AdapterMetaData) Then
                If orderByClone.GetColumn(selectColumn.Column) Is Nothing Then

                  Dim aliaseInfo As IdentifierAliasInfo = Nothing
                  If Not selectColumn.AliasInfo Is Nothing Then
                    aliaseInfo = New IdentifierAliasInfo()
                    aliaseInfo.CurrentTableAlias = selectColumn.AliasInfo.CurrentTableAlias
                  End If

                  orderByClone.AddColumn(selectColumn.Column, aliaseInfo, OrderByItem.OrderDir.Asc)
                  counter = counter + 1

                  ' Performance optimization:
                  ' Select distinct adds the requested columns to the sort order.  Three columns is enough.
                  If counter >= 3 Then
                    Exit For
                  End If
                End If
              End If
            Next
          End If


          For Each sortItem As OrderByItem In orderByClone.Items
            If workingSelectionCopy.GetColumn(sortItem.Column) Is Nothing Then
              workingSelectionCopy.AddColumn(sortItem.Column, sortItem.AliasInfo, SqlBuilderColumnOperation.OperationType.None)
            End If
          Next
        Else
          ' The non-distinct case appends default sort columns in ascending order when isTop holds
          ' and the order is editable, then makes sure all sort columns are selected. Data-source
          ' reads skip both steps.
          If Not fromDataSource Then
            Dim defaultSort As OrderBy = table.DefaultSort

            If isTop And Not orderByClone.IsReadOnly Then
              For Each defaultSortItem As OrderByItem In defaultSort.Items
                If orderByClone.GetColumn(defaultSortItem.Column) Is Nothing Then
                  'Add this column to the sort order
                  orderByClone.AddColumn(defaultSortItem.Column, Nothing, OrderByItem.OrderDir.Asc)
                End If
              Next
            End If

            ' Now make sure that the columns that are being sorted by are in the select list
            For Each sortItem As OrderByItem In orderByClone.Items
              If workingSelectionCopy.GetColumn(sortItem.Column) Is Nothing Then
                workingSelectionCopy.AddColumn(sortItem.Column, sortItem.AliasInfo, SqlBuilderColumnOperation.OperationType.None)
              End If
            Next
          End If
        End If

        ' Becomes the DISTINCT flag of the inner select. The final, middle and outer DISTINCT
        ' flags stay False throughout this method.
        Dim isSelectTopItemDistinct As Boolean = distinctSelectionClone.IsDistinct
        Dim isMiddleClauseDistinct As Boolean = False

        If fromDataSource Then
          'grouping and stats from data source

          '
          ' When generating stats from data source we assume that the working,
          '  distinct and result selections are actually columns from the inner select statement of a query.
          '  we need to take those columns and regroup and resum them in an outer select statement
          ' also note that requested selection is expected to contain
          '  two copies of each column, one copy is from the outer select statment, the stats negation
          '  replaces these columns in the working, distinct, and result selections.
          '
          isRowNum = False

          ' The middle group by starts as a copy of the caller's grouping with the same options.
          ' groupByClone, used for the inner statement, is later extended with every working
          ' column.
          Dim middleGroupByClone As GroupBy = New GroupBy(groupByClone.ExpandForeignKeyColums, groupByClone.IsCaseInSensitive)
          middleGroupByClone.AddColumns(groupByClone)

          ' Working columns take the requested column's current alias as their output name when
          ' one exists, and are read from the subquery alias.
          For Each column As SqlBuilderColumnOperation In workingSelectionCopy.Items
            If column.AliasInfo Is Nothing Then
              column.AliasInfo = New IdentifierAliasInfo()
            End If
            Dim requestedColumn As SqlBuilderColumnOperation = requestedSelectionWithoutStats.GetColumn(column.Column)
            If requestedColumn IsNot Nothing AndAlso requestedColumn.AliasInfo IsNot Nothing AndAlso _
               Not String.IsNullOrEmpty(requestedColumn.AliasInfo.CurrentColumnAlias) Then
              column.AliasInfo.ColumnOutputAlias = requestedColumn.AliasInfo.CurrentColumnAlias
            End If
            column.AliasInfo.CurrentColumnAlias = RDbAdapterUtils.GetColumnAlias(columnIndex)
            column.AliasInfo.CurrentTableAlias = subQueryAlias
          Next

          middleClause = workingSelectionCopy.ToSql(GenArgs, tableJoinList)

          ' A middle group item from another table is qualified by its own physical alias,
          ' otherwise by the working column's table alias. Items without a matching working column
          ' keep empty alias info.
          For Each column As GroupByItem In middleGroupByClone.Items
            Dim colum As SqlBuilderColumnOperation = workingSelectionCopy.GetColumn(column.Column)

            column.AliasInfo = New IdentifierAliasInfo()

            If colum IsNot Nothing AndAlso colum.AliasInfo IsNot Nothing Then
              If Not (String.Equals(column.Column.TableDefinition.TableCodeName, table.TableCodeName, StringComparison.InvariantCultureIgnoreCase)) Then
                column.AliasInfo.CurrentTableAlias = column.Column.PhysicalTableAlias
              Else
                column.AliasInfo.CurrentTableAlias = (colum.AliasInfo.CurrentTableAlias)
              End If
              column.AliasInfo.CurrentColumnAlias = (colum.AliasInfo.CurrentColumnAlias)
            End If
          Next

          middleGroupBy = middleGroupByClone.ToSql(GenArgs, tableJoinList)

          ' With paging, sort items take their alias and aggregate from the working copy, or from
          ' the requested selection on Compact. Without paging they always take them from the
          ' requested selection.
          If count > 0 Then
            For Each column As OrderByItem In orderByClone.Items
              Dim sourceColumn As SqlBuilderColumnOperation = workingSelectionCopy.GetColumn(column.Column)
              If isSqlCeConn Then
                sourceColumn = requestedSelectionWithoutStats.GetColumn(column.Column)
              End If
              If sourceColumn IsNot Nothing AndAlso sourceColumn.AliasInfo IsNot Nothing Then
                column.AliasInfo = New IdentifierAliasInfo()
                column.AliasInfo.CurrentColumnAlias = sourceColumn.AliasInfo.CurrentColumnAlias
                column.AliasInfo.CurrentTableAlias = subQueryAlias
                column.OperationType = sourceColumn.Operation
              End If
            Next
          Else
            For Each column As OrderByItem In orderByClone.Items
              Dim sourceColumn As SqlBuilderColumnOperation = requestedSelectionWithoutStats.GetColumn(column.Column)
              If sourceColumn IsNot Nothing AndAlso sourceColumn.AliasInfo IsNot Nothing Then
                column.AliasInfo = New IdentifierAliasInfo()
                column.AliasInfo.CurrentColumnAlias = sourceColumn.AliasInfo.CurrentColumnAlias
                column.AliasInfo.CurrentTableAlias = subQueryAlias
                column.OperationType = sourceColumn.Operation
              End If
            Next
          End If

          ' Determine if there are stats
          Dim alisColumnCodeName As Hashtable = New Hashtable
          Dim colToNegate As ArrayList = New ArrayList

          ' For each aggregate column, the key columns of its table, or the table's sortable
          ' columns when it has no primary key, are collected so that they are selected and
          ' grouped in the inner statement. Hashtable.Add throws if the same column is added
          ' twice.
          For Each column As SqlBuilderColumnOperation In statsWorkingSelection.Items
            If column.Operation = SqlBuilderColumnOperation.OperationType.Average OrElse _
               column.Operation = SqlBuilderColumnOperation.OperationType.Count OrElse _
               column.Operation = SqlBuilderColumnOperation.OperationType.Max OrElse _
               column.Operation = SqlBuilderColumnOperation.OperationType.Min OrElse _
               column.Operation = SqlBuilderColumnOperation.OperationType.Sum Then

              Dim enclosingTable As TableDefinition
              enclosingTable = column.Column.TableDefinition
              Dim aliasInfo As IdentifierAliasInfo

              If column.AliasInfo IsNot Nothing Then
                aliasInfo = CType(column.AliasInfo.Clone, IdentifierAliasInfo)
                aliasInfo.CurrentColumnAlias = ""
                aliasInfo.ColumnOutputAlias = ""
              Else
                aliasInfo = New IdentifierAliasInfo(subQueryAlias, "")
              End If

              ' Make sure the current table primary key is in the working selection.
              If enclosingTable.IsHasPrimaryKey Then
                For Each primaryKeyItem As BaseColumn In enclosingTable.PrimaryKey.Columns
                  alisColumnCodeName.Add(primaryKeyItem, aliasInfo)
                Next
              Else
                ' If the table doesn't have a visible primary key make sure all of its columns are exposed 
                For Each col As BaseColumn In enclosingTable.Columns
                  If col.IsValuesSortable(_AdapterMetaData) Then
                    alisColumnCodeName.Add(col, aliasInfo)
                  End If
                Next
              End If

              ' Nothing is selected in the inner select statement 
              If column.Column.ColumnType = BaseColumn.ColumnTypes.Star Then
                colToNegate.Add(column)
              End If
            End If
          Next

          ' Star columns are taken out only after the scan over statsWorkingSelection has
          ' finished.
          If (colToNegate.Count > 0) Then
            For Each col As SqlBuilderColumnOperation In colToNegate
              statsWorkingSelection.RemoveColumn(col.Column)
            Next
          End If
          ' swap columns in the requestedSelection, distinctSelection, and workingSelection  from the first resolve
          For Each column As SqlBuilderColumnOperation In statsWorkingSelection.Items
            Dim cloumnAlias As SqlBuilderColumnOperation = workingSelectionCopy.GetColumn(column.Column)
            If cloumnAlias IsNot Nothing Then
              ' The working copy's current alias becomes each column's output name in the inner
              ' select, and the aggregate is cleared so that the inner statement returns raw
              ' values.
              column.AliasInfo.ColumnOutputAlias = cloumnAlias.AliasInfo.CurrentColumnAlias
            End If
            ' clear negative statistics 
            column.Operation = SqlBuilderColumnOperation.OperationType.None
          Next

          ' add working selection columns in the requestedSelection for the source of stats
          For Each distinctColumn As SqlBuilderColumnOperation In distinctSelectionClone.Items
            Dim bFound As Boolean = False

            For Each workingColumn As SqlBuilderColumnOperation In workingSelectionCopy.Items
              ' Two columns count as the same when their type, internal name and physical table
              ' alias all match.
              If distinctColumn.Column.ColumnType = workingColumn.Column.ColumnType AndAlso _
                 distinctColumn.Column.InternalName = workingColumn.Column.InternalName AndAlso _
                 distinctColumn.Column.PhysicalTableAlias = workingColumn.Column.PhysicalTableAlias Then
                bFound = True
                Exit For
              End If
            Next

            If bFound = False Then
              Dim aliasInfo As IdentifierAliasInfo

              If distinctColumn.AliasInfo Is Nothing Then
                aliasInfo = New IdentifierAliasInfo(distinctColumn.Column.PhysicalTableAlias, "")
              Else
                aliasInfo = distinctColumn.AliasInfo
                aliasInfo.CurrentColumnAlias = ""
                aliasInfo.ColumnOutputAlias = ""
              End If

              statsWorkingSelection.AddColumn(distinctColumn.Column, aliasInfo, SqlBuilderColumnOperation.OperationType.None)
            End If

          Next

          ' Each collected key column is cloned, and the clone's Number is raised by one before
          ' the comparison. Only the clone is added when no equal column is already selected.
          Dim aliasEnumerator As System.Collections.IDictionaryEnumerator = alisColumnCodeName.GetEnumerator()
          While aliasEnumerator.MoveNext()
            Dim colName As BaseColumn = CType(CType(aliasEnumerator.Key, BaseColumn).Clone(), BaseColumn)
            colName.Number = CType((colName.Number + 1S), Short)

            Dim bFound As Boolean = False
            For Each workingSelectionColumn As SqlBuilderColumnOperation In statsWorkingSelection.Items
              ' A selected column matches when type and internal name agree and one of three
              ' holds: both alias infos are absent with equal physical aliases; both are present
              ' with the same non-empty table alias; or both have an empty table alias and equal
              ' physical aliases. One present and one absent never matches.
              If colName.ColumnType = workingSelectionColumn.Column.ColumnType AndAlso _
                   colName.InternalName = workingSelectionColumn.Column.InternalName Then

                If (aliasEnumerator.Value Is Nothing AndAlso workingSelectionColumn.AliasInfo Is Nothing) Then
                  If colName.PhysicalTableAlias = workingSelectionColumn.Column.PhysicalTableAlias Then
                    bFound = True
                    Exit For
                  End If
                ElseIf aliasEnumerator.Value IsNot Nothing And workingSelectionColumn.AliasInfo Is Nothing Then
                  Continue For
                ElseIf aliasEnumerator.Value Is Nothing AndAlso workingSelectionColumn.AliasInfo IsNot Nothing Then
                  Continue For
                Else
                  If CType(aliasEnumerator.Value, IdentifierAliasInfo).CurrentTableAlias = workingSelectionColumn.AliasInfo.CurrentTableAlias AndAlso _
                     Not String.IsNullOrEmpty(workingSelectionColumn.AliasInfo.CurrentTableAlias) Then
                    bFound = True
                    Exit For
                  ElseIf CType(aliasEnumerator.Value, IdentifierAliasInfo).CurrentTableAlias = _
                         workingSelectionColumn.AliasInfo.CurrentTableAlias AndAlso _
                         String.IsNullOrEmpty(workingSelectionColumn.AliasInfo.CurrentTableAlias) AndAlso _
                         colName.PhysicalTableAlias = workingSelectionColumn.Column.PhysicalTableAlias Then

                    bFound = True
                    Exit For
                  End If
                End If
              End If
            Next

            If (bFound = False) Then
              Dim aliasInfo As IdentifierAliasInfo
              If aliasEnumerator.Value IsNot Nothing Then
                aliasInfo = CType(aliasEnumerator.Value, IdentifierAliasInfo)
                aliasInfo.ColumnOutputAlias = ""
                aliasInfo.CurrentColumnAlias = ""
              Else
                aliasInfo = New IdentifierAliasInfo
                aliasInfo.CurrentTableAlias = colName.PhysicalTableAlias
              End If
              statsWorkingSelection.AddColumn(colName, aliasInfo, SqlBuilderColumnOperation.OperationType.None)
            End If
          End While

          ' add workingSelection columns to the groupby clause if they aren't already there
          For Each workingSelectionColumn As SqlBuilderColumnOperation In statsWorkingSelection.Items
            Dim currentTableAlias As String = ""
            If (Not workingSelectionColumn.AliasInfo Is Nothing) AndAlso _
               (Not String.IsNullOrEmpty(workingSelectionColumn.AliasInfo.CurrentTableAlias)) Then
              currentTableAlias = workingSelectionColumn.AliasInfo.CurrentTableAlias
            End If

            ' The lookup includes the table alias, so the same column reached through two aliases
            ' is grouped twice.
            If (groupByClone.GetColumn(workingSelectionColumn.Column, currentTableAlias) Is Nothing) Then
              groupByClone.AddColumn(workingSelectionColumn.Column, workingSelectionColumn.AliasInfo)
            End If

          Next

          ' The inner select is generated before the group items are rewritten below. Those items
          ' are then qualified by a table alias, or by the physical alias when empty, and have
          ' their column aliases cleared for GROUP BY.
          innerSelectClause = statsWorkingSelection.ToSql(GenArgs, tableJoinList)

          For Each column As GroupByItem In groupByClone.Items
            If column.AliasInfo Is Nothing Then
              column.AliasInfo = New IdentifierAliasInfo()
            End If
            If String.IsNullOrEmpty(column.AliasInfo.CurrentTableAlias) Then
              column.AliasInfo.CurrentTableAlias = column.Column.PhysicalTableAlias
            End If
            column.AliasInfo.ColumnOutputAlias = ""
            column.AliasInfo.CurrentColumnAlias = ""
          Next
        Else
          ' Non-data-source path: every working column receives an output alias for the inner
          ' select unless it already has one that is not blank.
          For Each column As SqlBuilderColumnOperation In workingSelectionCopy.Items
            If column.AliasInfo Is Nothing Then
              Dim inDataSourceInnerSelAlias As IdentifierAliasInfo = New IdentifierAliasInfo()
              inDataSourceInnerSelAlias.ColumnOutputAlias = RDbAdapterUtils.GetColumnAlias(columnIndex)
              column.AliasInfo = inDataSourceInnerSelAlias
            ElseIf column.AliasInfo.ColumnOutputAlias Is Nothing OrElse _
                   column.AliasInfo.ColumnOutputAlias.Trim = "" Then
              column.AliasInfo.ColumnOutputAlias = RDbAdapterUtils.GetColumnAlias(columnIndex)
            End If
          Next

          If (useChecksum) Then
            innerSelectClause = workingSelectionCopy.ToSql(GenArgsCheckSumInternal, tableJoinList)
          Else
            innerSelectClause = workingSelectionCopy.ToSql(GenArgs, tableJoinList)
          End If

          For Each column As SqlBuilderColumnOperation In workingSelectionCopy.Items
            ' The output alias in the inner select clause becomes the current alias in the outer select clause
            column.AliasInfo.CurrentColumnAlias = column.AliasInfo.ColumnOutputAlias
            column.AliasInfo.ColumnOutputAlias = ""

            ' implicitly remove group by items from the inner select statement
            If Not isRowNum Or isSelectTopItemDistinct Then
              ' With RowNum paging and no inner DISTINCT, columns stay unqualified, because
              ' ROW_NUMBER's ORDER BY runs directly against the base tables, where the subquery
              ' alias does not exist.
              column.AliasInfo.CurrentTableAlias = subQueryAlias
            End If
            column.Operation = SqlBuilderColumnOperation.OperationType.None
          Next

          ' The middle list reads every working column by its inner output name; its operations
          ' were cleared above, so no aggregate is repeated here.
          If (useChecksum) Then
            middleClause = workingSelectionCopy.ToSql(GenArgsCheckSumExternal, tableJoinList)
          Else
            middleClause = workingSelectionCopy.ToSql(GenArgs, tableJoinList)
          End If

          ' Group items of the main table take the working column's table alias; items of other
          ' tables take their own physical alias.
          For Each column As GroupByItem In groupByClone.Items
            Dim colum As SqlBuilderColumnOperation = workingSelectionCopy.GetColumn(column.Column)

            column.AliasInfo = New IdentifierAliasInfo()

            If Not (String.Equals(column.Column.TableDefinition.TableCodeName, table.TableCodeName, StringComparison.InvariantCultureIgnoreCase)) Then
              column.AliasInfo.CurrentTableAlias = column.Column.PhysicalTableAlias
            Else
              column.AliasInfo.CurrentTableAlias = (colum.AliasInfo.CurrentTableAlias)
            End If
          Next

        End If

        groupByClause = groupByClone.ToSql(GenArgs, tableJoinList)

        If Not fromDataSource Then
          ' Resolve the sort order clause
          For Each column As OrderByItem In orderByClone.Items

            ' Every sort column was added to workingSelectionCopy earlier in this branch, so this
            ' lookup finds the column whose aliases the sort should use.
            Dim colum As SqlBuilderColumnOperation = workingSelectionCopy.GetColumn(column.Column)

            column.AliasInfo = New IdentifierAliasInfo()

            ' The same rule as for the select columns: non-distinct RowNum ordering must name base
            ' columns, so only the table alias is set.
            If Not isRowNum Or isSelectTopItemDistinct Then
              column.AliasInfo.CurrentColumnAlias = (colum.AliasInfo.CurrentColumnAlias)
            End If
            column.AliasInfo.CurrentTableAlias = (colum.AliasInfo.CurrentTableAlias)


          Next
        End If

        orderByClause = (orderByClone.ToSql(GenArgs, tableJoinList))

        'check if reverse is required
        If (Not isRowNum) AndAlso requestPageIndex > 1 Then
          ' For later pages without RowNum, the outer select takes the last rows of the middle
          ' result in reversed order. The rows are reversed again after reading; page 1 needs no
          ' reversal.
          orderByClone.Reverse()
          reversedOrderClause = orderByClone.ToSql(GenArgs, tableJoinList)
          isShouldReverseOrdering = True
        End If
        ' Joins are added only now, after every ToSql and Resolve call above has had the chance to
        ' register tables in tableJoinList.
        fromClause = RDbAdapterUtils.GenerateJoinedFromClause(fromClause, tableJoinList, Me.AdapterMetaData.AdapterType)

        ' Last wanted row, 1-based: startIndex 20 and count 10 give 21 + 10 - 1 = 30.
        Dim endIndex As Integer = requestPageIndex + count - 1

        Dim innerSelectDistinctCount As Integer
        If isRowNum Then
          innerSelectDistinctCount = count
        Else
          ' Rows actually left for the page: with totalCount 25, startIndex 20 and count 10 this
          ' is Min(25 - 21 + 1, 10) = 5. RowNum uses count as it is, since its total may be
          ' Integer.MaxValue.
          innerSelectDistinctCount = System.Math.Min(totalCount - requestPageIndex + 1, count)

        End If

        resultCount = innerSelectDistinctCount

        strSql = GeneratePageingQuery(finalSelectClause, isFinalSelectDistinct, innerSelectClause, isSelectTopItemDistinct, _
             middleClause, isMiddleClauseDistinct, outerSelectClause, _
             isOuterSelectDistinct, fromClause, whereClause, groupByClause, _
             orderByClause, reversedOrderClause, subQueryName, requestPageIndex, endIndex, resultCount, isRowNum, _
             middleGroupBy, fromDataSource)

      Else

        ' On a data-source read, the working copy replaces the requested list on both the summed
        ' and the one-pass path.
        If fromDataSource Then
          requestedSelectionWithoutStats = workingSelectionCopy
        End If

        Dim currGroupBy As GroupBy = groupBy


        Dim currOrderBy As OrderBy = Nothing

        ' redundant if we have a grouped select top, others can be done in the select list
        Dim selIsDistinct As Boolean = requestedSelectionWithoutStats.IsDistinct Or distinctSelectionClone.IsDistinct
        ' If the sort order is specified then use them for ordering
        If Not sortOrder Is Nothing AndAlso sortOrder.Items.Length > 0 Then
          currOrderBy = CType(sortOrder.Clone, OrderBy)
        End If

        If currOrderBy Is Nothing Then
          currOrderBy = New OrderBy(Not selIsDistinct, False)
        Else
          currOrderBy = CType(currOrderBy.Resolve(Me.GenArgs, tableJoinList), OrderBy)
        End If

        ' Add the default sort columns to the query if the select query is n't already distinct
        ' Sqlserver says: in order by items in select DISTINCT the must be a part of the result 
        ' set,therefore no new columns must be added to the selectlist. 
        If Not fromDataSource AndAlso Not isRowNum Then
          ' Default sort columns are added only when no usable order exists and the order is
          ' editable, and only for those also present in requestedSelectionWithoutStats, each with
          ' its declared direction.
          If currOrderBy Is Nothing OrElse _
            (currOrderBy.Items.Length = 0 And Not currOrderBy.IsReadOnly) Then

            If groupBy Is Nothing AndAlso _
              requestedSelectionWithoutStats.IsAllStatisticsOperations() Then
              ' An ungrouped selection made only of aggregates returns a single row, so default
              ' ordering is skipped.
              GoTo Jump
            End If

            If Not table.DefaultSort Is Nothing AndAlso table.DefaultSort.Items.Length > 0 Then
              For Each defaultSortItem As OrderByItem In table.DefaultSort.Items
                Dim localColumn As SqlBuilderColumnOperation = requestedSelectionWithoutStats.GetColumn(defaultSortItem.Column)
                If Not localColumn Is Nothing Then
                  If currOrderBy Is Nothing Then
                    currOrderBy = New OrderBy(True, False)
                  End If
                  currOrderBy.AddColumn(localColumn.Column, defaultSortItem.OrderDirection)
                End If
              Next
            End If

          End If
        End If
Jump:

        ' Taken only from the second page on, and only for an ungrouped selection with aggregates;
        ' the first page goes to the one-pass query below.
        If requestPageIndex > 1 AndAlso requestedSelectionWithoutStats.IsHasStatisticsOperations() AndAlso groupBy Is Nothing Then

          'For the next page query,We do a total sum computing and then the normal select query.
          'The sum is subtracted from the total statistics and the result is the statistics for the next view page, which 
          'are then appended to the statistics of the next view page, which are then appended to the regular select query.
          '
          Dim selectOuter As String = ""
          Dim selectInner As String = ""
          Dim selectInnerStats As String = ""
          Dim selectNegative As String = ""
          Dim fromClauseOuter As String = ""
          Dim groupByClauseOuter As String = ""
          Dim orderByClauseOuter As String = ""

          Dim tableAlias As IdentifierAliasInfo
          For Each column As SqlBuilderColumnOperation In requestedSelectionWithoutStats.Items
            tableAlias = New IdentifierAliasInfo
            ' Outer list: each requested column, with its aggregate, reads its column's unique
            ' alias from the union under subQueryAlias.
            tableAlias.CurrentColumnAlias = BaseTable.GetUniqueTableAlias(column.Column)
            tableAlias.CurrentTableAlias = subQueryAlias
            column.AliasInfo = tableAlias
          Next

          selectOuter = requestedSelectionWithoutStats.ToSql(GenArgs, tableJoinList)

          Dim inDataSourceInnerSelAlias As IdentifierAliasInfo
          For Each column As SqlBuilderColumnOperation In workingSelectionCopy.Items
            inDataSourceInnerSelAlias = New IdentifierAliasInfo()

            ' The stat-select lists of both branches output each working column under the same
            ' unique alias that the outer list reads.
            inDataSourceInnerSelAlias.ColumnOutputAlias = BaseTable.GetUniqueTableAlias(column.Column)
            column.AliasInfo = inDataSourceInnerSelAlias
          Next

          selectInnerStats = workingSelectionCopy.ToSql(GenArgs, tableJoinList)

          For Each column As SqlBuilderColumnOperation In workingSelectionCopy.Items

            If DataTypes.IsTypeCodeNumeric(column.Column.DbDataSystemType) Then
              ' The negated branch cancels the earlier rows: a Sum over rows 1 to 30 plus the
              ' negated values of rows 1 to 20 leaves the sum of rows 21 to 30.
              column.Operation = SqlBuilderColumnOperation.OperationType.Negate
            End If
          Next

          selectNegative = workingSelectionCopy.ToSql(GenArgs, tableJoinList)

          ' Aliases and operations are cleared so that selectInner lists the plain base columns
          ' for the innermost statement.
          For Each column As SqlBuilderColumnOperation In workingSelectionCopy.Items
            column.AliasInfo.CurrentColumnAlias = Nothing
            column.AliasInfo.CurrentTableAlias = Nothing
            column.Operation = SqlBuilderColumnOperation.OperationType.None
          Next

          selectInner = workingSelectionCopy.ToSql(GenArgs, tableJoinList)

          fromClauseOuter = RDbAdapterUtils.EncodeFromClause(GenArgs, table)
          If Not groupBy Is Nothing Then
            groupByClauseOuter = groupBy.ToSql(GenArgs, tableJoinList)
          End If
          If Not sortOrder Is Nothing Then
            ' The caller's sort orders the innermost statement, and that order decides which rows
            ' each TOP limit keeps.
            orderByClauseOuter = sortOrder.ToSql(GenArgs, tableJoinList)
          End If

          ' Joins are added after all selection, group and sort text has been generated for this
          ' path.
          fromClauseOuter = RDbAdapterUtils.GenerateJoinedFromClause(fromClauseOuter, tableJoinList, Me.AdapterMetaData.AdapterType)

          ' For startIndex 20 and count 10, the positive branch takes TOP 30 and the negated
          ' branch takes TOP 20.
          Dim toPageEndIndex As Integer = requestPageIndex + count - 1
          Dim toPageStartIndex As Integer = requestPageIndex - 1

          strSql = CreateSumNonPagedQuery(selectOuter, _
          selectInner, selectInnerStats, selectNegative, fromClauseOuter, _
          whereClause, groupByClauseOuter, orderByClauseOuter, subQueryName, _
          toPageEndIndex, toPageStartIndex)
        Else


          ' B. Handle the select distinct select top query
          'generate inner select, from, and where clause
          Dim onePassSelectClause As String = ""
          Dim onePassFromClause As String = ""
          Dim middleGroupBy As String = ""
          Dim orderByClauseOuter As String = ""
          Dim columnIndex As Integer

          ' One-pass path: a single TOP query returns rows 1 through the end of the page, and the
          ' reader skips the earlier rows.
          isOnePassQuery = True
          columnIndex = 1
          For Each column As SqlBuilderColumnOperation In requestedSelectionWithoutStats.Items
            column.AliasInfo = New IdentifierAliasInfo()
            column.AliasInfo.ColumnOutputAlias = RDbAdapterUtils.GetColumnAlias(columnIndex)

            ' Data-source reads reuse the caller's working alias, or the column's code name as
            ' output alias when the working column has no alias info.
            If fromDataSource Then
              Dim aStateWorkingColumn As SqlBuilderColumnOperation = workingSelection.GetColumn(column.Column)
              If Not (aStateWorkingColumn Is Nothing) Then
                If Not aStateWorkingColumn.AliasInfo Is Nothing Then
                  column.AliasInfo = CType(aStateWorkingColumn.AliasInfo.Clone, IdentifierAliasInfo)
                Else
                  column.AliasInfo.ColumnOutputAlias = aStateWorkingColumn.Column.CodeName
                End If
              End If
            End If

          Next

          If (useChecksum) Then
            onePassSelectClause = requestedSelectionWithoutStats.ToSql(GenArgsCheckSumInternal, tableJoinList)
          Else
            onePassSelectClause = requestedSelectionWithoutStats.ToSql(GenArgs, tableJoinList)
          End If
          onePassFromClause = RDbAdapterUtils.EncodeFromClause(GenArgs, table)

          ' Generate group by clause
          If Not (currGroupBy Is Nothing) Then
            ' The caller's grouping is resolved only here, on the one-pass path; the summed path
            ' converts groupBy without resolving it.
            currGroupBy = CType(currGroupBy.Resolve(Me.GenArgs, tableJoinList), GroupBy)
            middleGroupBy = currGroupBy.ToSql(GenArgs, tableJoinList)

          End If

          ' Resolve the sort order clause
          '  Note that the resolution must happen here to get join clause right
          If (currOrderBy Is Nothing) Then
            currOrderBy = New OrderBy(Not selIsDistinct, False)
          Else
            currOrderBy = CType(currOrderBy.Resolve(Me.GenArgs, tableJoinList), OrderBy)
          End If


          ' Data-source sort items drop their alias and take the aggregate of the matching working
          ' column, so they order by the aggregated value.
          If fromDataSource Then
            For Each column As OrderByItem In currOrderBy.Items
              Dim GroupFuncColumn As SqlBuilderColumnOperation = workingSelection.GetColumn(column.Column)
              If Not (GroupFuncColumn Is Nothing) Then
                column.AliasInfo = Nothing
                column.OperationType = GroupFuncColumn.Operation
              End If

            Next

          ElseIf requestedSelectionWithoutStats.IsHasStatisticsOperations() Then
            ' A. only return single value for each input view(page) row when with statistics
            Dim NoneStatOrderBy As New ArrayList
            Dim StatOrderBy As New ArrayList
            ' Ends True only when every requested column is an aggregate. Sort items that match a
            ' requested column keep that column's operation.
            Dim isNonStatColumnSelected As Boolean = True
            Dim selCol As SqlBuilderColumnOperation
            For Each col As SqlBuilderColumnOperation In requestedSelectionWithoutStats.Items
              Select Case col.Operation
                Case SqlBuilderColumnOperation.OperationType.Sum, _
                    SqlBuilderColumnOperation.OperationType.Count, _
                    SqlBuilderColumnOperation.OperationType.Average, _
                    SqlBuilderColumnOperation.OperationType.Min, _
                    SqlBuilderColumnOperation.OperationType.Max
                Case Else
                  isNonStatColumnSelected = False
                  Exit For
              End Select
            Next

            For Each column As OrderByItem In currOrderBy.Items
              selCol = requestedSelectionWithoutStats.GetColumn(column.Column)

              If Not (IsNothing(selCol)) AndAlso _
                Not IsNothing(selCol.AliasInfo) Then
                column.OperationType = selCol.Operation
                StatOrderBy.Add(column)
              Else
                ' rule2: only return single value for each input view(page) row 
                If isNonStatColumnSelected Then
                  NoneStatOrderBy.Add(column)
                End If
              End If
            Next

            ' An all-aggregate select cannot be ordered by a column that is neither selected nor
            ' grouped, so such sort items are dropped when the sort is not read-only.
            If NoneStatOrderBy.Count > 0 And Not currOrderBy.IsReadOnly Then
              currOrderBy.RemoveAllColumns()
              If StatOrderBy.Count > 0 Then
                For Each item As OrderByItem In StatOrderBy
                  currOrderBy.AddOrderByItem(item)
                Next
              End If
            End If
          End If


          ' Generated after the sort items have been trimmed or retargeted above, so the ORDER BY
          ' matches the final select list.
          orderByClauseOuter = currOrderBy.ToSql(GenArgs, tableJoinList)

          onePassFromClause = RDbAdapterUtils.GenerateJoinedFromClause(onePassFromClause, tableJoinList, Me.AdapterMetaData.AdapterType)


          ' With totalCount 25, startIndex 20 and count 10: Min(5, 10) = 5 rows, so
          ' lastInnerSelectDistinctIndex is 21 + 5 - 1 = 25 and the query reads TOP 25.
          Dim itemsNeeded As Integer = System.Math.Min(totalCount - requestPageIndex + 1, count)
          resultCount = itemsNeeded

          Dim lastInnerSelectDistinctIndex As Integer = requestPageIndex + resultCount - 1

          ' DISTINCT is used when either the requested or the distinct selection asks for it.
          Dim selDistinct As Boolean = requestedSelectionWithoutStats.IsDistinct Or distinctSelectionClone.IsDistinct
          strSql = GenerateOnePassRecordValuesQuery(onePassSelectClause, selDistinct, _
                onePassFromClause, whereClause, middleGroupBy, _
                 orderByClauseOuter, lastInnerSelectDistinctIndex)
        End If
      End If

      'code for executing query:		

      Dim selectReader As IDataReader = Nothing
      Dim selectCmd As IDbCommand

      Dim selectConnection As IDbConnection = Nothing
      Dim resultList As ArrayList
      Try
        ' Same connection and transaction handling as GetCount. The reader is closed in the
        ' Finally below, including on the early empty return.
        selectConnection = SqlTransaction.GetExistingTransaction.GetADOConnectionByName(Me.ConnectionName)
        Dim trans As IDbTransaction = SqlTransaction.GetExistingTransaction.GetADOTransaction(selectConnection, False)
        selectCmd = SqlProvider.GetCommand(Nothing, selectConnection)
        selectCmd.Transaction = trans

        selectCmd.CommandText = strSql

        If ApplicationSettings.Current.DbCommandTimeout >= 0 Then
          selectCmd.CommandTimeout = ApplicationSettings.Current.DbCommandTimeout
        End If

        Dim cmdBehavior As CommandBehavior = CommandBehavior.SingleResult Or CommandBehavior.SequentialAccess
        ' SingleRow is requested only when one row is wanted and no leading rows must be skipped,
        ' because the skip loop reads more than one row.
        If count = 1 AndAlso Not (isOnePassQuery AndAlso requestPageIndex > 1) Then
          cmdBehavior = cmdBehavior Or CommandBehavior.SingleRow
        End If
        selectReader = SqlTransaction.ExecuteReader(selectCmd, cmdBehavior)

        If isOnePassQuery AndAlso requestPageIndex > 1 Then
          ' Rows before the page are read and discarded; for requestPageIndex 21 that is 20 reads.
          ' If the data ends first, an empty list is returned.
          For index As Integer = 1 To requestPageIndex - 1
            If Not selectReader.Read Then
              Return New ArrayList(0)
            End If
          Next
        End If

        ' Initial capacity is capped by MAX_INITIAL_RESULTLIST_ALLOCATION, so a large resultCount
        ' such as a RowNum total of Integer.MaxValue does not size the list up front.
        Dim resultsList As ArrayList = New ArrayList(Math.Min(resultCount, RDbAdapterUtils.MAX_INITIAL_RESULTLIST_ALLOCATION))
        ' The rows are shaped by the caller's original requestedSelection, not by the clones
        ' rewritten above.
        RDbAdapterUtils.MakeObjects(requestedSelection, selectReader, resultsList, resultCount)
        If isShouldReverseOrdering Then
          ' Undoes the reversed outer ordering of later nested pages, restoring the requested
          ' order.
          resultsList.Reverse()
        End If
        resultList = resultsList

      Catch ex As Exception
        Dim msg, msg1 As String
        msg1 = "Error in {0}.GetRecordValues()" & vbNewLine & "Query: {1}"
        msg = String.Format(msg1, Me.GetType().ToString(), strSql)
        Utils.MiscUtils.LogApplicationEvent((msg & vbNewLine & ex.ToString), EventLogEntryType.Warning, False)

        Dim retEx As Exception = RDbAdapterUtils.ConvertDBException(selectConnection, ex, _
          Resources.RU.GetErrMsg(Resources.RU.ErrRes.GetRecords), Me.AdapterMetaData.AdapterType)

        Throw retEx


      Finally
        If Not (selectReader Is Nothing) Then
          If Not selectReader.IsClosed Then
            selectReader.Close()
          End If
        End If
      End Try

      Return resultList


    End Function

    ''' <summary>
    ''' Formats a single select statement, adding the WHERE, GROUP BY and ORDER BY keywords to
    ''' clauses that are not blank. A count above 0 adds TOP count, parenthesized on Compact; a
    ''' count of 0 or less adds no limit.
    ''' </summary>
    Protected Function GenerateOnePassRecordValuesQuery( _
         selectClause As String, _
         selectClauseDistinct As Boolean, _
         fromClause As String, _
         whereClause As String, _
         groupByClause As String, _
         orderByClause As String, _
         count As Integer) As String

      Dim sqlStatement As String = ""
      Dim uniqueClause As String = ""

      If (selectClauseDistinct) Then uniqueClause = "DISTINCT"
      If (Not (whereClause Is Nothing)) AndAlso (whereClause.Trim <> "") Then whereClause = "WHERE " & whereClause
      If (Not groupByClause Is Nothing AndAlso groupByClause.Trim <> "") Then groupByClause = "GROUP BY " & groupByClause
      If (Not (orderByClause Is Nothing)) AndAlso (orderByClause.Trim <> "") Then orderByClause = "ORDER BY " & orderByClause

      Dim queryTemplate As String
      If count > 0 Then
        ' The connection type comes from the settings. When the settings report UNKNOWN, the open
        ' connection is inspected instead, and a missing connection counts as not Compact.
        If ApplicationSettings.Current.GetConnectionType(Me.ConnectionName) = DatabaseConnection.ConnectionType.SQLCECLIENT Then
          queryTemplate = SQLRecordValuesTopQueryCE
        ElseIf ApplicationSettings.Current.GetConnectionType(Me.ConnectionName) = DatabaseConnection.ConnectionType.UNKNOWN Then
          Dim connection As IDbConnection = SqlTransaction.GetExistingTransaction.GetADOConnectionByName(Me.ConnectionName)
          If Not (connection Is Nothing) AndAlso SqlCEProvider.IsSqlCEConnection(connection) Then
            queryTemplate = SQLRecordValuesTopQueryCE
          Else
            queryTemplate = SQLRecordValuesTopQuery
          End If
        Else
          queryTemplate = SQLRecordValuesTopQuery
        End If
        sqlStatement = String.Format(queryTemplate, _
                                     uniqueClause, count, _
                                     selectClause, fromClause, _
                                     whereClause, groupByClause, orderByClause)
      Else
        sqlStatement = String.Format(SQLRecordValuesQuery, uniqueClause, _
                                     selectClause, fromClause, _
                                     whereClause, groupByClause, orderByClause)
      End If

      Return sqlStatement
    End Function

    ' Sql statement for somewhere deep inside the inner most select statement
    Protected Function CreateSumNonPagedQuery( _
             outerSelectClause As String, _
             innerSelectClause As String, _
             innerSelectStatClause As String, _
             innerNegativeClause As String, _
             fromClause As String, _
             whereClause As String, _
             groupByClause As String, _
             orderByClause As String, _
             subQueryAlias As String, _
             topUpToNeededPage As Integer, _
             topOnePageBeforeNeededPage As Integer) As String

      ' Builds SELECT outer FROM (positive UNION negated). The positive branch applies
      ' innerSelectStatClause to the first topUpToNeededPage rows of the ordered base query. The
      ' negated branch wraps the same stat select over the first topOnePageBeforeNeededPage rows
      ' in innerNegativeClause.
      If (Not (whereClause Is Nothing)) AndAlso (whereClause.Trim <> "") Then _
        whereClause = "WHERE " & whereClause
      If (Not groupByClause Is Nothing AndAlso groupByClause.Trim <> "") Then _
        groupByClause = "GROUP BY " & groupByClause
      If (Not (orderByClause Is Nothing)) AndAlso (orderByClause.Trim <> "") Then _
        orderByClause = "ORDER BY " & orderByClause

      Dim queryTemplate As String

      ' Chooses the parenthesized TOP template on Compact, using the same detection as
      ' GenerateOnePassRecordValuesQuery.
      If ApplicationSettings.Current.GetConnectionType(Me.ConnectionName) = DatabaseConnection.ConnectionType.SQLCECLIENT Then
        queryTemplate = SQLRecordValuesNonPagedQueryCE
      ElseIf ApplicationSettings.Current.GetConnectionType(Me.ConnectionName) = DatabaseConnection.ConnectionType.UNKNOWN Then
        Dim connection As IDbConnection = SqlTransaction.GetExistingTransaction.GetADOConnectionByName(Me.ConnectionName)
        If Not (connection Is Nothing) AndAlso SqlCEProvider.IsSqlCEConnection(connection) Then
          queryTemplate = SQLRecordValuesNonPagedQueryCE
        Else
          queryTemplate = SQLRecordValuesNonPagedQuery
        End If
      Else
        queryTemplate = SQLRecordValuesNonPagedQuery
      End If

      Dim nonpageSubQuery As String
      Dim pageSubQuery As String
      Dim pageSubQueryEnd As String
      Dim negativeSubQuery As String
      nonpageSubQuery = ""
      ' One ordered base query feeds both branches, so both TOP limits count rows in the same
      ' order.
      nonpageSubQuery = String.Format(SQLRecordValuesQuery, "", innerSelectClause, fromClause, whereClause, groupByClause, orderByClause)

      pageSubQuery = ""
      pageSubQuery = String.Format(queryTemplate, "", topUpToNeededPage, _
               nonpageSubQuery, subQueryAlias)

      ' Re-selects the first rows through the stat list, giving each column the alias that the
      ' outer select reads.
      pageSubQuery = String.Format(SQLRecordValuesNonPageSubQuery, "", innerSelectStatClause, pageSubQuery, subQueryAlias, "", "")

      pageSubQueryEnd = ""
      pageSubQueryEnd = String.Format(queryTemplate, "", topOnePageBeforeNeededPage, _
               nonpageSubQuery, subQueryAlias)
      pageSubQueryEnd = String.Format(SQLRecordValuesNonPageSubQuery, "", innerSelectStatClause, pageSubQueryEnd, subQueryAlias, "", "")

      ' The negated select reads the stat select of the shorter branch by its output aliases.
      negativeSubQuery = String.Format(SQLRecordValuesNonPageSubQuery, "", innerNegativeClause, pageSubQueryEnd, subQueryAlias, "", "")

      Dim sqlStatement As String = ""

      ' The outer select applies the requested aggregates across both branches combined.
      sqlStatement = String.Format("SELECT {0} FROM ( {1} UNION {2} ) {3}", outerSelectClause, pageSubQuery, negativeSubQuery, subQueryAlias)

      Return sqlStatement

    End Function


    ' Generate the sql statement targeting inner most select statement(We need not nest more for finner paging)
    Protected Function GeneratePageingQuery(ByVal finalSelectClause As String, _
      ByVal finalSelectClauseDistinct As Boolean, _
      ByVal innerSelectClause As String, _
      ByVal innerSelectClauseDistinct As Boolean, _
      ByVal middleClause As String, _
      ByVal middleClauseDistinct As Boolean, _
      ByVal outerSelectClause As String, _
      ByVal outerSelectClauseDistinct As Boolean, _
      ByVal fromClause As String, _
      ByVal whereClause As String, _
      ByVal groupByClause As String, _
      ByVal orderByClause As String, _
      ByVal reversedOrderByClause As String, _
      ByVal subQueryAlias As String, _
      ByVal startIndex As Integer, _
      ByVal upToPageIndex As Integer, _
      ByVal pageSize As Integer, _
      ByVal rowNumSupported As Boolean, _
      Optional ByVal middleGroupBy As String = "", _
      Optional fromDataSource As Boolean = False) _
      As String

      ' Nests the clause strings into one statement. With RowNum it filters on row numbers.
      ' Otherwise pageSize 0 nests three selects without limits, the first page takes TOP
      ' upToPageIndex in order, and later pages take TOP upToPageIndex in order and then TOP
      ' pageSize in reversed order.
      Dim strQuery As String = ""

      Dim selectClauseUniqueIdentifier As String = ""
      If (finalSelectClauseDistinct) Then selectClauseUniqueIdentifier = "DISTINCT"

      Dim strInnerUniq As String = ""
      If (innerSelectClauseDistinct) Then strInnerUniq = "DISTINCT"

      Dim strMiddleUniq As String = ""
      If (middleClauseDistinct) Then strMiddleUniq = "DISTINCT"

      Dim strOuterUniq As String = ""
      If (outerSelectClauseDistinct) Then strOuterUniq = "DISTINCT"

      ' Clauses arrive without keywords. Each keyword is added only when its clause is not blank,
      ' so empty clauses leave the template slots empty.
      If (Not (whereClause Is Nothing)) AndAlso (whereClause.Trim <> "") Then whereClause = "WHERE " & whereClause
      If (Not groupByClause Is Nothing AndAlso groupByClause.Trim <> "") Then groupByClause = "GROUP BY " & groupByClause
      If Not String.IsNullOrEmpty(middleGroupBy) Then middleGroupBy = "GROUP BY " & middleGroupBy
      If (Not (orderByClause Is Nothing)) AndAlso (orderByClause.Trim <> "") Then orderByClause = "ORDER BY " & orderByClause
      If (Not (reversedOrderByClause Is Nothing)) AndAlso (reversedOrderByClause.Trim <> "") Then reversedOrderByClause = "ORDER BY " & reversedOrderByClause

      ' Get the that returns all the rows from the inner join
      Dim queryTemplate As String
      Dim isSqlCe As Boolean = False
      ' Compact connections get the parenthesized TOP template, or the TOP-less one for
      ' data-source reads, and isSqlCe records that choice for the first-page branch.
      If ApplicationSettings.Current.GetConnectionType(Me.ConnectionName) = DatabaseConnection.ConnectionType.SQLCECLIENT Then
        queryTemplate = SQLRecordValuesTopSubQueryCE
        If fromDataSource Then
          queryTemplate = SQLRecordValuesTopSubQueryCEDS
        End If
        isSqlCe = True
      ElseIf ApplicationSettings.Current.GetConnectionType(Me.ConnectionName) = DatabaseConnection.ConnectionType.UNKNOWN Then
        Dim connection As IDbConnection = SqlTransaction.GetExistingTransaction.GetADOConnectionByName(Me.ConnectionName)
        If Not (connection Is Nothing) AndAlso SqlCEProvider.IsSqlCEConnection(connection) Then
          queryTemplate = SQLRecordValuesTopSubQueryCE
          If fromDataSource Then
            queryTemplate = SQLRecordValuesTopSubQueryCEDS
          End If
          isSqlCe = True
        Else
          queryTemplate = SQLRecordValuesTopSubQuery
        End If
      Else
        queryTemplate = SQLRecordValuesTopSubQuery
      End If

      If (rowNumSupported) Then

        ' With an inner DISTINCT, the distinct rows are produced first and numbered in a wrapping
        ' select, because ROW_NUMBER in the same select as DISTINCT would number rows before
        ' duplicates are removed.
        If innerSelectClauseDistinct Then
          strQuery = String.Format(SQLRecordValuesDistinctQuery, innerSelectClause, fromClause, whereClause)
          strQuery = String.Format(SQLRecordValuesRownumSubQuery, orderByClause, outerSelectClause, "( " & strQuery & " ) ", subQueryAlias)
        Else
          strQuery = String.Format(SQLRecordValuesRownumSubQuery, orderByClause, innerSelectClause, fromClause, whereClause)
        End If

        ' Keeps ROWNUM from startIndex through upToPageIndex, both inclusive, and applies the
        ' final select list.
        strQuery = String.Format(SQLRecordValuesRownumQuery, strOuterUniq, finalSelectClause, strQuery, subQueryAlias, startIndex, upToPageIndex)
      Else
        ' Without a page size, three selects are nested with no limit, and only the outermost one
        ' orders the rows.
        If pageSize = 0 Then ' Accounts for grouped inner most query

          strQuery = String.Format(SQLRecordValuesQuery, strInnerUniq, innerSelectClause, fromClause, whereClause, groupByClause, "")
          strQuery = String.Format(SQLRecordValuesNonPageSubQuery, strMiddleUniq, middleClause, strQuery, subQueryAlias, middleGroupBy, "")
          strQuery = String.Format(SQLRecordValuesNonPageSubQuery, strOuterUniq, finalSelectClause, strQuery, subQueryAlias, orderByClause, "")
        Else
          ' upToPageIndex can only be at most pageSize on the first page. For count 10 and total
          ' 25 that is 10 <= 10, and TOP 10 in the requested order is already the page.
          If upToPageIndex <= pageSize Then
            strQuery = String.Format(SQLRecordValuesQuery, strInnerUniq, innerSelectClause, fromClause, _
                      whereClause, groupByClause, "")

            ' Compact data-source reads use the TOP-less template in the middle and put TOP with
            ' ORDER BY on the outermost select.
            If isSqlCe AndAlso fromDataSource = True Then
              strQuery = String.Format(queryTemplate, strMiddleUniq, middleClause, _
                    strQuery, subQueryAlias, middleGroupBy)
              strQuery = String.Format("SELECT TOP ({0}){1} {2} FROM ( {3} ) {4} {5} {6}", upToPageIndex, strOuterUniq, finalSelectClause, _
                                       strQuery, subQueryAlias, "", orderByClause)

            Else
              strQuery = String.Format(queryTemplate, strMiddleUniq, upToPageIndex, middleClause, _
                    strQuery, subQueryAlias, middleGroupBy, orderByClause)
              ' Wraps the limited middle result so that the final list, with its aggregates, is
              ' computed over it.
              strQuery = String.Format(SQLRecordValuesNonPageSubQuery, strOuterUniq, finalSelectClause, strQuery, subQueryAlias, "", "")
            End If

          Else
            strQuery = String.Format(SQLRecordValuesQuery, strInnerUniq, innerSelectClause, fromClause, _
                      whereClause, groupByClause, "")

            ' For rows 21 to 25 of 25 with count 10, the middle select takes TOP 30 in order,
            ' which returns the 25 existing rows.
            strQuery = String.Format(queryTemplate, strMiddleUniq, upToPageIndex, middleClause, _
                                     strQuery, subQueryAlias, middleGroupBy, orderByClause)

            ' The outer select then takes TOP 5 in reversed order, that is rows 25 down to 21, and
            ' GetRecordValuesEx reverses them back after reading.
            strQuery = String.Format(queryTemplate, strOuterUniq, pageSize, _
                    outerSelectClause, strQuery, subQueryAlias, "", reversedOrderByClause)

            strQuery = String.Format(SQLRecordValuesNonPageSubQuery, selectClauseUniqueIdentifier, finalSelectClause, strQuery, subQueryAlias, "", "")
          End If
        End If
      End If

      Return strQuery

    End Function


#End Region

#Region "See BaseClasses.Data.IDataAdapter"

    ''' <summary>
    ''' Same as GetRecordValues for a table read, always with fromDataSource False.
    ''' </summary>
    Public Overridable Function GetColumnValues(table As TableDefinition, _
      requestedSelection As SqlBuilderColumnSelection, workingSelection As SqlBuilderColumnSelection, _
      distinctSelection As SqlBuilderColumnSelection, join As BaseFilter, filter As BaseFilter, _
      groupBy As GroupBy, sortOrder As OrderBy, _
      startIndex As Integer, count As Integer, _
      ByRef totalCount As Integer) As ArrayList _
      Implements BaseClasses.IRelationalDataAdapter.GetColumnValues

      Return Me.GetRecordValues(table, requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, False)
    End Function

    Public Overridable Function GetStatistic(table As TableDefinition, _
                                             requestedSelection As SqlBuilderColumnSelection, _
                                             workingSelection As SqlBuilderColumnSelection, _
                                             distinctSelection As SqlBuilderColumnSelection, _
                                             join As BaseFilter, filter As BaseFilter, _
                                             groupBy As GroupBy, sortOrder As OrderBy, _
                                             startIndex As Integer, count As Integer, _
                                             ByRef totalCount As Integer) As RecordValue _
      Implements BaseClasses.IRelationalDataAdapter.GetStatistic

      Dim result As ArrayList = Me.GetRecordValues(table, requestedSelection, _
                                                   workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, False)

      ' An aggregate read must yield at most one record; more than one raises an exception.
      If (result.Count > 1) Then
        Throw New Exception("The statistics function should not return more than one record.")
      ElseIf (result.Count = 0) Then
        ' No rows yields a record with one Nothing column value, so the caller always receives a
        ' RecordValue.
        Dim columnValues() As ColumnValue = New ColumnValue() {New ColumnValue(Nothing)}
        result.Add(New RecordValue(columnValues, Nothing))
      End If

      Return CType(result.Item(0), RecordValue)
    End Function

#End Region

#Region "Export Records Specific Functions"

    ''' <summary>
    ''' Runs an unlimited select built by GenerateExportSelect and joins the first column of every
    ''' row, each followed by a newline. A sort order is rejected. A start index above 0 is rejected
    ''' when count is below BaseTable.MAX_BATCH_SIZE, and otherwise has no effect, because the query
    ''' has no limit.
    ''' </summary>
    Public Overridable Function ExportRecordData(table As TableDefinition, _
      requestedSelection As SqlBuilderColumnSelection, workingSelection As SqlBuilderColumnSelection, _
      distinctSelection As SqlBuilderColumnSelection, join As BaseFilter, filter As BaseFilter, _
      groupBy As GroupBy, sortOrder As OrderBy, _
      startIndex As Integer, count As Integer, ByRef totalCount As Integer, format As String) As String _
      Implements BaseClasses.IRelationalDataAdapter.ExportRecordData

      If table Is Nothing Then Throw New ArgumentNullException("table")
      If requestedSelection Is Nothing Then Throw New ArgumentNullException("selection")
      If sortOrder IsNot Nothing Then Throw New ArgumentException("Export does not support sorting.")

      '-------------------------------------------------------------------------------
      ' declarations that appear at top to avoid compiler warnings for jump into scope
      Dim selectCmd As IDbCommand
      Dim exportCmd As String
      Dim connection As IDbConnection = Nothing
      Dim selectReader As IDataReader = Nothing
      Dim resultsList As String

      'calculate the requested page index
      Dim requestPageIndex As Integer = startIndex + 1 ' index of 1 sucks, action is right here before we need to adjust count.

      If requestPageIndex > 1 Then
        If count < BaseTable.MAX_BATCH_SIZE Then
          Throw New NotImplementedException("Export does not currently support paging.")
        End If
      End If

      '-------------------------------------------------------------------------------
      ' declarations that appear after first goto
      Dim whereClauseExpression As FilterExpression
      Dim joinClause As FilterExpression
      Dim exportSelectClause As String = Nothing
      Dim whereClauseString As String = Nothing
      Dim whereClause As String = Nothing
      Dim tableJoinList As TableJoinList
      Dim fromClause As String = Nothing

      tableJoinList = New TableJoinList()

      ' Build up the JOIN clauses and the WHERE clause
      'Do the WHERE clause first because the JOIN clauses have to be added to the 
      ' join builder
      If Not join Is Nothing Then
        ' Only tableJoinList is used from this call; it feeds GenerateJoinedFromClause below.
        joinClause = join.ToSql(GenArgs, tableJoinList)
      End If

      whereClause = ""
      If Not filter Is Nothing Then
        whereClauseExpression = filter.ToSql(Me.GenArgs, tableJoinList)
        If Not whereClauseExpression Is Nothing Then
          whereClauseString = whereClauseExpression.Expression
          If whereClauseString IsNot Nothing AndAlso whereClauseString.Trim <> "" Then
            whereClause = "WHERE " + whereClauseString
          End If
        End If
      End If

      exportSelectClause = RDbAdapterUtils.GenerateExportSelect(requestedSelection, tableJoinList, GenArgs)

      fromClause = RDbAdapterUtils.EncodeFromClause(GenArgs, table)
      fromClause = RDbAdapterUtils.GenerateJoinedFromClause(fromClause, tableJoinList, Me.AdapterMetaData.AdapterType)

      ' No DISTINCT, GROUP BY or ORDER BY is sent, so rows come back in whatever order the
      ' database returns them.
      exportCmd = String.Format(SQLRecordValuesQuery, "", exportSelectClause, fromClause, whereClause, "", "")

      Dim cmdBehavior As CommandBehavior

      Dim sbResults As System.Text.StringBuilder

      Try

        connection = SqlTransaction.GetExistingTransaction.GetADOConnectionByName(Me.ConnectionName)
        Dim trans As IDbTransaction = SqlTransaction.GetExistingTransaction.GetADOTransaction(connection, True)
        selectCmd = SqlProvider.GetCommand(Nothing, connection)
        selectCmd.Transaction = trans

        selectCmd.CommandText = exportCmd

        If ApplicationSettings.Current.DbCommandTimeout >= 0 Then
          selectCmd.CommandTimeout = ApplicationSettings.Current.DbCommandTimeout
        End If

        cmdBehavior = CommandBehavior.SingleResult Or CommandBehavior.SequentialAccess
        ' For count 1, SingleRow tells the provider that only the first row is expected.
        If count = 1 Then
          cmdBehavior = cmdBehavior Or CommandBehavior.SingleRow
        End If
        selectReader = SqlTransaction.ExecuteReader(selectCmd, cmdBehavior)

        sbResults = New System.Text.StringBuilder()

        Do While selectReader.Read()
          ' StringBuilder.Append(Object) is used, so a DBNull value adds its string form, which is
          ' empty, followed by the newline.
          sbResults.Append(selectReader.Item(0))
          sbResults.Append(vbNewLine)
        Loop

        resultsList = sbResults.ToString()

      Catch ex As Exception
        Dim msg, msg1 As String
        msg1 = "Error in {0}.ExportRecordValues()" & vbNewLine & "Query: {1}"
        msg = String.Format(msg1, Me.GetType().ToString(), exportCmd)
        Utils.MiscUtils.LogApplicationEvent((msg & vbNewLine & ex.ToString), EventLogEntryType.Warning, False)

        Dim retEx As Exception = RDbAdapterUtils.ConvertDBException(connection, ex, _
          Resources.RU.GetErrMsg(Resources.RU.ErrRes.ExportRecords), Me.AdapterMetaData.AdapterType)

        Throw retEx


      Finally
        If Not (selectReader Is Nothing) Then
          If Not selectReader.IsClosed Then
            selectReader.Close()
          End If
        End If
      End Try

      Return resultsList


    End Function

#End Region

#Region "Insert Algorithm"

    'Insert record
    ' the recvalue parameter contains the values to register ordered by the column Number of table.ColumnList
    Public Overridable Function InsertRecord(table As TableDefinition, recVal As RecordValue, columnsChanged As Boolean()) As KeyValue _
      Implements BaseClasses.IRelationalDataAdapter.InsertRecord


      ' Inserts one row and returns its key. Key values from sequence defaults are fetched first,
      ' identity values are read back after the insert, and key values present in recVal are
      ' added. Nothing is returned when no key value results.
      Dim strSql As String = "" ' non parameterized query to fill
      Dim col As BaseColumn
      Dim insertCmd As IDbCommand
      Dim reader As IDataReader = Nothing
      Dim connection As IDbConnection = Nothing
      Dim result As KeyValue
      Dim setIDinserted As Boolean

      'insert Row
      Try
        result = Nothing

        connection = SqlTransaction.GetExistingTransaction.GetADOConnectionByName(Me.ConnectionName)
        Dim trans As IDbTransaction = SqlTransaction.GetExistingTransaction.GetADOTransaction(connection, True)
        insertCmd = SqlProvider.GetCommand(Nothing, connection)
        insertCmd.Transaction = trans


        ' Only for SqlClient connections: computed columns cause ARITHABORT ON to be set for the
        ' session, and key columns that default to a NEXT VALUE FOR sequence are filled in
        ' beforehand.
        If TypeOf connection Is System.Data.SqlClient.SqlConnection Then
          For Each col In table.ColumnList

            Dim previousArithAbortOn As Boolean = False
            If col.IsValuesComputed And Not col.IsIdentity And Not previousArithAbortOn Then
              insertCmd.CommandText = "SET ARITHABORT ON"
              insertCmd.ExecuteNonQuery()
              previousArithAbortOn = True
            End If

            Dim ColIndex As Integer = table.ColumnList.IndexOf(col) ' important to get the column index from the table

            ' when inserting into an SQL Server Primary key obtain the SEQ value first and insert it explicitly
            If col.IsPrimaryKeyElement AndAlso _
               Not IsNothing(col.DatabaseDefaultValue) AndAlso _
               Utils.StringUtils.InvariantUCase(col.DatabaseDefaultValue).IndexOf("NEXT VALUE FOR") >= 0 AndAlso _
               recVal.ColumnValues(ColIndex) Is Nothing Then
              ' The default expression is run as a select, so the next sequence value is drawn now
              ' and parsed into recVal through ParseDatabaseValue.
              insertCmd.CommandText = "SELECT " + col.DatabaseDefaultValue
              reader = SqlTransaction.ExecuteReader(insertCmd, CommandBehavior.SingleResult Or CommandBehavior.SingleRow Or CommandBehavior.SequentialAccess)

              Dim returnSeqValue As Object
              While reader.Read
                returnSeqValue = reader.GetValue(0)
                recVal.ColumnValues(ColIndex) = col.ParseDatabaseValue(returnSeqValue)
              End While
              ' Closed before the same command and connection are reused for the insert.
              reader.Close()
            End If
          Next
        End If

        setIDinserted = False

        'only need to update/insert the columns that we need to 
        RDbAdapterUtils.EncodeSQLInsert(insertCmd, connection, table, recVal, columnsChanged, GenArgs, setIDinserted)

        ' Access and Compact run the insert and the identity query as two separate commands; other
        ' adapters append the identity query to the insert batch after a semicolon.
        If setIDinserted AndAlso _
           ((Me.AdapterMetaData.AdapterType = AdapterMetaData.SQLAdapterType.Access) Or _
            SqlCEProvider.IsSqlCEConnection(connection)) Then
          SqlTransaction.ExecuteNonQuery(insertCmd)
          insertCmd.CommandText = RDbAdapterUtils.EncodeGetSQLIdentity(Me.AdapterMetaData.AdapterType, connection)
          If ApplicationSettings.Current.DbCommandTimeout >= 0 Then
            insertCmd.CommandTimeout = ApplicationSettings.Current.DbCommandTimeout
          End If
          reader = SqlTransaction.ExecuteReader(insertCmd, CommandBehavior.SingleResult Or CommandBehavior.SingleRow Or CommandBehavior.SequentialAccess)

        ElseIf setIDinserted Then
          insertCmd.CommandText &= "; " & RDbAdapterUtils.EncodeGetSQLIdentity(Me.AdapterMetaData.AdapterType, connection) & ";"
          If ApplicationSettings.Current.DbCommandTimeout >= 0 Then
            insertCmd.CommandTimeout = ApplicationSettings.Current.DbCommandTimeout
          End If
          reader = SqlTransaction.ExecuteReader(insertCmd, CommandBehavior.SingleResult Or CommandBehavior.SingleRow Or CommandBehavior.SequentialAccess)
        Else
          SqlTransaction.ExecuteNonQuery(insertCmd)
        End If

        ' Each identity key column reads the returned rows. Unique_Identifier columns are read
        ' only when their default contains NEWSEQUENTIALID().
        For Each col In table.ColumnList
          Dim assignValuesToIds As Boolean = (col.IsIdentity AndAlso col.IsPrimaryKeyElement)

          'obtain all possible inserted values in identity columns
          If (assignValuesToIds) Then
            ' Microsoft SQL Server specific code for GUIDS
            If Not (col.ColumnType = BaseColumn.ColumnTypes.Unique_Identifier) Or _
               (col.ColumnType = BaseColumn.ColumnTypes.Unique_Identifier AndAlso _
                Not IsNothing(col.DatabaseDefaultValue) AndAlso _
                Utils.StringUtils.InvariantUCase(col.DatabaseDefaultValue).IndexOf("NEWSEQUENTIALID()", StringComparison.InvariantCulture) >= 0) Then
              Dim returnedValue As Object
              'close the reader and obtain data
              While reader.Read
                returnedValue = reader.GetValue(0)
                ' DBNull becomes Nothing before ParseDatabaseValue, and a KeyValue is created on
                ' the first value read.
                If IsDBNull(returnedValue) Then returnedValue = Nothing
                If (result Is Nothing) Then
                  result = New KeyValue
                End If
                result.AddElement(col, col.ParseDatabaseValue(returnedValue))
              End While
            End If
          End If
        Next

        ' Key values already in recVal, whether supplied by the caller or filled from a sequence
        ' above, are added to the result as well.
        If table.IsHasPrimaryKey Then
          Dim ColIndex As Integer

          For Each col In table.PrimaryKey.Columns
            ColIndex = table.ColumnList.IndexOf(col)
            If Not IsNothing(recVal.ColumnValues(ColIndex)) Then
              If result Is Nothing Then
                result = New KeyValue
              End If
              result.AddElement(col, recVal.ColumnValues(ColIndex))
            End If
          Next

        End If

        ' A key with no elements, or one that reports IsNull, is returned as Nothing.
        If result Is Nothing OrElse result.IsNull Then
          Return Nothing
        Else
          Return result
        End If

      Catch ex As Exception
        Dim msg, msg1 As String
        msg1 = "Error in {0}.InsertRecord()" & vbNewLine & "Query: {1}"
        msg = String.Format(msg1, Me.GetType().ToString(), strSql)
        Utils.MiscUtils.LogApplicationEvent((msg & vbNewLine & ex.ToString), EventLogEntryType.Warning, False)

        Dim retEx As Exception = RDbAdapterUtils.ConvertDBException(connection, ex, _
          "", Me.AdapterMetaData.AdapterType)

        Throw retEx

      Finally
        If Not (reader Is Nothing) Then
          If Not reader.IsClosed Then
            reader.Close()
          End If
        End If
      End Try

    End Function

#End Region

#Region "Update Algorithm"

    ''' <summary>
    ''' Updates the one row identified by recordId with the changed columns, and fails when no row
    ''' is affected.
    ''' </summary>
    Public Overridable Sub UpdateRecord(table As TableDefinition, _
        recordId As KeyValue, recValue As RecordValue, columnsChanged() As Boolean) _
        Implements BaseClasses.IRelationalDataAdapter.UpdateRecord


      'update sql statement
      Dim updateCmd As IDbCommand
      Dim updSqlState As String = ""

      Dim connection As IDbConnection = Nothing

      Try
        connection = SqlTransaction.GetExistingTransaction.GetADOConnectionByName(Me.ConnectionName)
        Dim trans As IDbTransaction = SqlTransaction.GetExistingTransaction.GetADOTransaction(connection, True)
        updateCmd = SqlProvider.GetCommand(Nothing, connection)
        updateCmd.Transaction = trans

        Dim count As Integer

        ' For SqlClient, ARITHABORT ON is set once when any column is computed and is not an
        ' identity.
        If TypeOf connection Is System.Data.SqlClient.SqlConnection Then
          For Each column As BaseColumn In table.ColumnList
            If column.IsValuesComputed And Not column.IsIdentity Then
              updateCmd.CommandText = "SET ARITHABORT ON"
              updateCmd.ExecuteNonQuery()
              Exit For
            End If
          Next

        End If

        ' EncodeSQLUpdate fills the command text and parameters from recValue and columnsChanged.
        RDbAdapterUtils.EncodeSQLUpdate(updateCmd, connection, table, recordId, recValue, columnsChanged, GenArgs)

        ' double check state
        updSqlState = updateCmd.CommandText

        count = SqlTransaction.ExecuteNonQuery(updateCmd)
        ' When no row is affected, an error is raised with the key in place of {ID}. The Catch
        ' below logs and converts it like a database error.
        If count < 1 Then
          ' no error was thrown, make sure it worked

          Throw New Exception(Resources.RU.GetErrMsg(Resources.RU.ErrRes.UpdateRecord).Replace("{ID}", recordId.ToString()))
        End If

      Catch ex As Exception
        Dim msg, msg1 As String
        msg1 = "Error in {0}.UpdateRecord()" & vbNewLine & "Query: {1}"
        msg = String.Format(msg1, Me.GetType().ToString(), updSqlState)
        Utils.MiscUtils.LogApplicationEvent((msg & vbNewLine & ex.ToString), EventLogEntryType.Warning, False)

        Dim retEx As Exception = RDbAdapterUtils.ConvertDBException(connection, ex, _
                  Resources.RU.GetErrMsg(Resources.RU.ErrRes.UpdateFailed), Me.AdapterMetaData.AdapterType)

        Throw retEx

      End Try

    End Sub

#End Region

#Region "Delete Algorithm"

    ''' <summary>
    ''' Deletes every row that matches filter in one statement and reports the number of affected
    ''' rows in totalCount. Only startIndex 0 with a count of at least BaseTable.MAX_BATCH_SIZE and
    ''' no sort order is accepted.
    ''' </summary>
    Public Overridable Sub DeleteRecords(table As TableDefinition, _
                                         filter As BaseFilter, sortOrder As OrderBy, _
      startIndex As Integer, count As Integer, ByRef totalCount As Integer) _
      Implements BaseClasses.IRelationalDataAdapter.DeleteRecords

      Dim requestPageIndex As Integer = startIndex + 1 ' index of 1 sucks, action is right here before we need to adjust count.

      If requestPageIndex < 1 Then Throw New ArgumentOutOfRangeException("pageIndex", requestPageIndex, Nothing)
      If count < 1 Then Throw New ArgumentOutOfRangeException("count", count, Nothing)

      ' For example, startIndex 0 with a count below MAX_BATCH_SIZE throws, because a delete
      ' cannot be limited to a page.
      If requestPageIndex > 1 OrElse count < BaseTable.MAX_BATCH_SIZE Then Throw New NotImplementedException("Paging is not supported in DeleteRecords")
      If sortOrder IsNot Nothing Then Throw New NotImplementedException("Sorting is not supported in DeleteRecords")

      ' executing query

      Dim reader As IDataReader = Nothing
      Dim deleteQuery As String = ""
      Dim connection As IDbConnection = Nothing
      Try
        connection = SqlTransaction.GetExistingTransaction.GetADOConnectionByName(Me.ConnectionName)
        Dim trans As IDbTransaction = SqlTransaction.GetExistingTransaction.GetADOTransaction(connection, True)
        Dim deleteCmd As IDbCommand
        deleteCmd = SqlProvider.GetCommand(Nothing, connection)
        deleteCmd.Transaction = trans

        ' The DELETE text, including the filter's WHERE clause, is built entirely by
        ' EncodeDeleteQuery.
        deleteQuery = RDbAdapterUtils.EncodeDeleteQuery(table, filter, GenArgs)
        deleteCmd.CommandText = deleteQuery
        ' Override command timeout if specified
        If (ApplicationSettings.Current.DbCommandTimeout >= 0) Then
          deleteCmd.CommandTimeout = ApplicationSettings.Current.DbCommandTimeout
        End If

        ' The affected-row count from ExecuteNonQuery replaces whatever totalCount held on entry.
        totalCount = SqlTransaction.ExecuteNonQuery(deleteCmd)

      Catch ex As Exception
        Dim msg, msg1 As String
        msg1 = "Error in {0}.DeleteRecords()" & vbNewLine & "Query: {1}"
        msg = String.Format(msg1, Me.GetType().ToString(), deleteQuery)
        Utils.MiscUtils.LogApplicationEvent((msg & vbNewLine & ex.ToString), EventLogEntryType.Warning, False)

        Dim retEx As Exception = RDbAdapterUtils.ConvertDBException(connection, ex, _
          Resources.RU.GetErrMsg(Resources.RU.ErrRes.UpdateFailed), Me.AdapterMetaData.AdapterType)

        Throw retEx


      Finally
        If Not (reader Is Nothing) Then
          reader.Close()
        End If
      End Try


    End Sub
#End Region

  End Class
End Namespace
