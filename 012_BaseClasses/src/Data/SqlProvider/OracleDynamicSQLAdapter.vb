Imports System
Imports System.Text
Imports System.Data
Imports System.Data.OracleClient
Imports System.Collections
Imports System.Data.Common
Imports System.Collections.Generic
Imports BaseClasses.Utils
Imports BaseClasses.Resources
Imports Configuration = BaseClasses.Configuration

Namespace Data.SqlProvider

	''' <summary>
	''' Every query runs on the connection that the existing SqlTransaction holds under
	''' ConnectionName, inside that transaction.
	''' </summary>
	Public MustInherit Class OracleDynamicSQLAdapter
	 Implements IRelationalDataAdapter
	
	
		Protected Const SQLRownumClause As String = "{0}, ROWNUM {1}"
		''' <summary>
		''' The ROWNUM layer names its column with this alias, and the range filter and final ORDER
		''' BY refer to it by the same encoded name.
		''' </summary>
		Protected Const SQLRownumAlias As String = "LANRODEX_ROW_NUMBER"
	
		Private _ConnectionName As String

        ' The DataSource Objects need to disable the use of stored procedures in the case of a DeriveDataSource
        Private _DisableStoredProcedure As Boolean = False

        Public Property DisableStoredProcedures() As Boolean Implements IRelationalDataAdapter.DisableStoredProcedures
            Get
                Return _DisableStoredProcedure
            End Get
            Set(ByVal value As Boolean)
                _DisableStoredProcedure = value
            End Set
        End Property

        Public Overridable Property ConnectionName() As String
            Get
                Return _ConnectionName
            End Get
            Set(ByVal value As String)
                _ConnectionName = value
            End Set
        End Property

        Private _GenArgs As SqlGenerationArgs
        Protected Overridable ReadOnly Property GenArgs() As SqlGenerationArgs
            Get
                Return _GenArgs
            End Get
        End Property

        ''' <summary>
        ''' GenArgs points back at this adapter, and AdapterMetaData marks it as Oracle with inline
        ''' SQL generation. Every encoding call below passes this adapter type.
        ''' </summary>
        Protected Sub New()
            _GenArgs = New SqlGenerationArgs
            _GenArgs.Adapter = Me
            _GenArgs.Encoder = New SqlFragmentEncoder
            _AdapterMetaData = New AdapterMetaData
            _AdapterMetaData.AdapterType = AdapterMetaData.SQLAdapterType.Oracle
            _AdapterMetaData.SQLGeneration = AdapterMetaData.SQLGenerationType.Inline
        End Sub

        Private _AdapterMetaData As AdapterMetaData
        Public Overridable ReadOnly Property AdapterMetaData() As AdapterMetaData Implements IRelationalDataAdapter.AdapterMetaData
            Get
                Return _AdapterMetaData
            End Get
        End Property

        ''' <summary>
        ''' Counts the rows for the given selection, joins and filter, using the same FROM, WHERE
        ''' and DISTINCT decision as the record query, inside the existing transaction.
        ''' </summary>
        Public Overridable Function GetCount(ByVal table As TableDefinition, ByVal selection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter) As Long Implements IRelationalDataAdapter.GetCount

            Dim sql, tableAndJoinClause, middleSelect As String

            ' This is the list of table joins generated from a filter
            Dim joins As New TableJoinList

            ' join.ToSql is called only for its effect on joins. The returned expression is not
            ' used, but the tables it adds appear in the FROM clause built below.
            If (join IsNot Nothing) Then
                Dim filterExp As FilterExpression = join.ToSql(Me.GenArgs, joins)
            End If

            Dim middleWhereClause As String = ""
            If (filter IsNot Nothing) Then
                Dim filterExp As FilterExpression = filter.ToSql(Me.GenArgs, joins)
                If (filterExp IsNot Nothing) Then
                    middleWhereClause = filterExp.Expression
                End If
            End If

            Dim countAlias As String = ""
            countAlias = RDbAdapterUtils.GetSubQueryAlias(table, Me.AdapterMetaData.AdapterType)
            Dim IDListAlias As String = RDbAdapterUtils.EncodeIdentifier(countAlias, Me.AdapterMetaData.AdapterType)

            ' Is the selection distinct
            Dim isDistinct As Boolean = False
            middleSelect = ""

            If (selection IsNot Nothing) Then
                ' The selection is cloned because its aliases and operations are rewritten below.
                Dim workingSelection As SqlBuilderColumnSelection = CType(selection.Clone, SqlBuilderColumnSelection)
                workingSelection = workingSelection.Resolve(Me.GenArgs, joins)

                ' We need to remove the statistics from the selection list: They will be evaluated in the 
                ' inner query and they will not be seen at the outer query, so their aliases should be undefined
                ' Otherwise they are getting confused in case of derived tables
                workingSelection.SetAllStatisticsOperations(SqlBuilderColumnOperation.OperationType.None)

                ' DISTINCT is dropped only when both checks agree and no join was added. A join
                ' can repeat rows of the base table, so with joins DISTINCT is kept.
                Dim distinctSelected As Boolean = RDbAdapterUtils.SelectedColumnsDistinct(table, selection, filter)

                ' If we the OMDS has computed that selection is distinct, and the SqlSelectClause has decided
                ' that selection is distinct, and there are no joins in the query, then we don't need distinct.
                If (distinctSelected = True AndAlso workingSelection.IsDistinct = True AndAlso joins.Count <= 0) Then
                    workingSelection.IsDistinct = False
                End If

                ' Create the column aliases -- Each column gets a new alias C1, C2, C3 etc.
                Dim columnCount As Integer = 1
                Dim colOp As SqlBuilderColumnOperation
                For Each colOp In workingSelection.Items
                    If colOp.AliasInfo Is Nothing Then colOp.AliasInfo = New IdentifierAliasInfo
                    colOp.AliasInfo.ColumnOutputAlias = RDbAdapterUtils.GetColumnAlias(columnCount)
                Next

                middleSelect = workingSelection.ToSql(Me.GenArgs, joins)
                isDistinct = workingSelection.IsDistinct
            End If

            ' The FROM clause is built only after the filters and the selection have run ToSql,
            ' since those calls add the joins it needs.
            tableAndJoinClause = RDbAdapterUtils.EncodeFromClause(Me.GenArgs, table)
            tableAndJoinClause = RDbAdapterUtils.GenerateJoinedFromClause(tableAndJoinClause, joins, Me.AdapterMetaData.AdapterType)
            sql = RDbAdapterUtils.EncodeCountQuery(isDistinct, middleSelect, tableAndJoinClause, middleWhereClause, IDListAlias, Me.AdapterMetaData.AdapterType)

            Dim count As Long
            Dim cmdReader As IDataReader = Nothing
            Dim cn As IDbConnection = Nothing
            Try
                ' The connection and transaction belong to the existing SqlTransaction. This
                ' method closes only its reader, never the connection.
                cn = SqlTransaction.GetExistingTransaction.GetADOConnectionByName(ConnectionName)
				Dim tran As IDbTransaction = SqlTransaction.GetExistingTransaction.GetADOTransaction(cn, False)
                Dim tmpCmd As IDbCommand = SqlProvider.GetCommand(Nothing, cn)
				
				tmpCmd.Transaction = tran
				tmpCmd.CommandText = sql
				' A negative DbCommandTimeout leaves the command's own timeout in place.
				If (Not Configuration.ApplicationSettings.Current.DbCommandTimeout < 0) Then
				    tmpCmd.CommandTimeout = Configuration.ApplicationSettings.Current.DbCommandTimeout
				End If
				SqlProvider.SubstituteParameterNames(tmpCmd)
                Dim totalItems As Integer = 0
				Dim behavior As CommandBehavior = CommandBehavior.SingleRow Or CommandBehavior.SingleResult Or CommandBehavior.SequentialAccess
                cmdReader = SqlTransaction.ExecuteReader(tmpCmd, behavior)
                ' With no row the count stays 0, while a NULL count raises an error, which the
                ' Catch below logs and converts.
                If (cmdReader.Read) Then
                    Dim valueObj As Object = cmdReader.GetValue(0)
                    If (Microsoft.VisualBasic.IsDBNull(valueObj)) Then valueObj = Nothing
                    If (Not Microsoft.VisualBasic.IsNothing(valueObj)) Then
                        totalItems = valueObj
                    Else
                        Throw New System.Exception("The totalItems count was Nothing.")
                    End If
                End If
                count = totalItems
            Catch ex As System.Exception
                ' The full SQL text is written to the application event log with the exception,
                ' then the exception is converted and rethrown.
                Dim msg As String = String.Format("Error in {0}.GetCount()" & vbCrLf & "Query: {1}", Me.GetType.ToString, sql)
                MiscUtils.LogApplicationEvent(msg & vbCrLf & ex.ToString(), EventLogEntryType.Warning, False)
                Dim tmpEx As System.Exception
                tmpEx = RDbAdapterUtils.ConvertDBException(cn, ex, "", Me.AdapterMetaData.AdapterType)
                Throw tmpEx
            Finally
                If cmdReader IsNot Nothing Then
                    If Not cmdReader.IsClosed Then
                        cmdReader.Close()
                    End If
                End If
            End Try

            Return count
        End Function

        ' The requestedSelection contains the columns about which the data is requested
        ' The workingSelection contains the columns on which the data is requested.
        ' workingSelection is always a superset of the requestedSelection
        ' It may have additional columns over and above requestedSelection columns. This facilitates the replacement 
        ' of computed/formula columns with their dependent columns in the workingSelection, thereby avoiding
        ' redundant computation of computed columns.
        Public Overridable Function GetRecordValues(ByVal table As TableDefinition, ByVal requestedSelection As SqlBuilderColumnSelection, ByVal workingSelection As SqlBuilderColumnSelection, ByVal distinctSelection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal sortOrder As OrderBy, ByVal startIndex As Integer, ByVal count As Integer, ByRef totalCount As Integer, ByVal fromDataSource As Boolean) As ArrayList Implements IRelationalDataAdapter.GetRecordValues
            ' A count of 0 skips the count query. The caller must then pass a positive totalCount:
            ' zero or less becomes 0 below, and GetRecordValuesEx returns an empty list for a
            ' totalCount of 0.
            If (count > 0 AndAlso totalCount <= 0) Then
                '0 is a special case that we do not want to call GetCount for. 0 means we want everything!
                totalCount = CType(Me.GetCount(table, distinctSelection, join, filter), Integer)
                ' there are no rows at start index
                If ((startIndex + 1) > totalCount) Then Return New ArrayList(0)
                If (totalCount = 0) Then Return New ArrayList(0)

                ' Temporarily making it max to return all records
                totalCount = Integer.MaxValue
            End If

            If (totalCount < 0) Then totalCount = 0

            Dim a As ArrayList = GetRecordValuesEx(table, requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, fromDataSource)
			
            ' Callers never receive Nothing; an empty list is returned instead.
            If (a Is Nothing) Then
                a = New ArrayList()
            End If
            Return (a)
        End Function

        Protected Function GetRecordValuesEx(ByVal table As TableDefinition, ByVal requestedSelection As SqlBuilderColumnSelection, ByVal workingSelection As SqlBuilderColumnSelection, ByVal distinctSelection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal sortOrder As OrderBy, ByVal startIndex As Integer, ByVal count As Integer, ByVal totalCount As Integer, ByVal fromDataSource As Boolean) As ArrayList

            ' Range check pageIndex
            Dim pageIndex As Integer = startIndex + 1
            ' pageIndex is the 1-based position of the first row, not a page number: startIndex 0
            ' gives 1. A negative startIndex is rejected before any SQL is built.
            If pageIndex < 1 Then
                Throw New ArgumentOutOfRangeException("pageIndex", pageIndex, Nothing)
            End If

            ' By default always assume a naive query
            Dim naiveQuery As Boolean = True

            ' If the sort order has one or more valuesortable items
            ' there is no need for a naive query

            If (sortOrder IsNot Nothing) Then
                If (sortOrder.Items.Length > 0) Then
                    ' The sortOrder columns are already resolved to the base table
                    ' due to the FromDataSource
                    For Each sortColumn As OrderByItem In sortOrder.Items
                        ' If any one of the columns is valuesortable
                        ' Set the flag to sortable query and return from here
                        If (sortColumn.Column.IsValuesSortable(Me._AdapterMetaData) = True) Then
                            naiveQuery = False
                            Exit For
                        End If
                    Next
                End If
            End If

            ' A totalCount of 0 always yields an empty list, also when count is 0.
            If (totalCount = 0) Then Return New ArrayList(0)

            Dim rowNumberClause As String
            Dim rowNumberMiddleClause As String
            Dim rowNumberInnerClause As String

            ' This is the list of table joins generated from a filter
            Dim joins As New TableJoinList

            Dim hasStatisticFunction As Boolean = False
            ' Each layer works on its own clone. Aliases and operations are rewritten per layer,
            ' and one layer's rewrite must not change another layer's SQL. The copies ending in 2
            ' are used only when the inner query reads all records.
            Dim requestedStatisticColumns As SqlBuilderColumnSelection = CType(requestedSelection.Clone, SqlBuilderColumnSelection)
            Dim requestedStatisticColumns2 As SqlBuilderColumnSelection = CType(requestedSelection.Clone, SqlBuilderColumnSelection)
            Dim workingStatisticColumns As SqlBuilderColumnSelection = CType(workingSelection.Clone, SqlBuilderColumnSelection)
            Dim workingStatisticColumns2 As SqlBuilderColumnSelection = CType(workingSelection.Clone, SqlBuilderColumnSelection)
            Dim distinctStatisticColumns As SqlBuilderColumnSelection = CType(distinctSelection.Clone, SqlBuilderColumnSelection)

            ' If the selection has a distinct operator applied then there 
            ' is no need to do distinct again in the select clause.
            Dim distinctSelected As Boolean = RDbAdapterUtils.SelectedColumnsDistinct(table, workingSelection, filter)
            ' If we the OMDS has computed that selection is distinct, and the SqlSelectClause has decided
            ' that selection is distinct, we don't need distinct.
            If (distinctSelected AndAlso distinctSelection.IsDistinct = True) Then distinctStatisticColumns.IsDistinct = False

            ' Compute the maximum rows to be returned by the outer query
            ' The maximum number of rows that may be returned by the query
            ' can not be more than totalCount returned by the total query
            Dim maxRows As Integer = totalCount

            Dim subAlias As String = ""
            ' One alias names every derived table in the generated SQL. Each layer reads only the
            ' layer directly inside it, so the shared name never clashes.
            subAlias = RDbAdapterUtils.GetSubQueryAlias(table, Me.AdapterMetaData.AdapterType)
            rowNumberMiddleClause = RDbAdapterUtils.EncodeIdentifier(subAlias, Me.AdapterMetaData.AdapterType)
            If (join IsNot Nothing) Then
                Dim filterExp As FilterExpression = join.ToSql(Me.GenArgs, joins)
            End If
            Dim middleWhereClause As String = ""
            If (filter IsNot Nothing) Then
                Dim filterExp As FilterExpression = filter.ToSql(Me.GenArgs, joins)
                If (filterExp IsNot Nothing) Then
                    middleWhereClause = filterExp.Expression
                End If
            End If

            ' Checking for Statistic function
            Dim IsInnerQueryReadAllRecords As Boolean = False
            Dim statisticFunctionExists As Boolean = False
            ' Only Sum, Count, Average, Min and Max count as statistics here. With one of them in
            ' a data-source query, grouping happens in the middle query and paging is applied
            ' above it.
            For Each item As SqlBuilderColumnOperation In workingStatisticColumns.Items
                Select Case item.Operation
                    Case SqlBuilderColumnOperation.OperationType.Sum, SqlBuilderColumnOperation.OperationType.Count, SqlBuilderColumnOperation.OperationType.Average, SqlBuilderColumnOperation.OperationType.Min, SqlBuilderColumnOperation.OperationType.Max
                        statisticFunctionExists = True
                        Exit For
                End Select
            Next

            ' If the query comes from a data source and a statistic function is selected then paging should
            ' be done on the middle clause
            If (fromDataSource = True And statisticFunctionExists = True) Then
                ' Since I have to do paging on my group by query
                ' I have to group up all the rows on the inner query
                IsInnerQueryReadAllRecords = True
            End If

            ' Initialize the clauses to empty strings.
            rowNumberClause = ""
            Dim selectDistinctClause As String = ""
            Dim outerSelectClause As String = ""
            rowNumberInnerClause = ""
            Dim fromClause As String = ""
            Dim middleGroupBy As String = ""
            Dim groupByClause As String = ""
            Dim orderByClause As String = ""

            ' If my query read all rows. Then I have to convert them to distinct rows.
            Dim isDistinct As Boolean = distinctStatisticColumns.IsDistinct

            ' from clause
            fromClause = RDbAdapterUtils.EncodeFromClause(Me.GenArgs, table)


            ' Create the column aliases -- Each column gets a new alias C1, C2, C3 etc.
            Dim columnCount As Integer = 1
            For Each item As SqlBuilderColumnOperation In workingStatisticColumns.Items
                Dim aliasInfo As New IdentifierAliasInfo()
                aliasInfo.ColumnOutputAlias = RDbAdapterUtils.GetColumnAlias(columnCount)
                If Not fromDataSource Then
                    aliasInfo.CurrentTableAlias = item.Column.PhysicalTableAlias
                End If
                item.AliasInfo = aliasInfo
            Next

            ' Every requested column must also be in the working selection, because its working
            ' entry supplies the alias the outer query reads from the derived table named
            ' subAlias.
            For Each item As SqlBuilderColumnOperation In requestedStatisticColumns.Items
                Dim workingColumnOp As SqlBuilderColumnOperation = workingStatisticColumns.GetColumn(item.Column)
                Dim aliasInfo2 As IdentifierAliasInfo
                If (fromDataSource) Then
                    aliasInfo2 = item.AliasInfo
                Else
                    aliasInfo2 = New IdentifierAliasInfo
                End If

                ' Do not change the output column name
                aliasInfo2.CurrentColumnAlias = workingColumnOp.AliasInfo.ColumnOutputAlias
                aliasInfo2.CurrentTableAlias = subAlias
                item.AliasInfo = aliasInfo2
                ' With a GROUP BY the aggregate is computed in an inner layer, so the outer query
                ' selects the computed value instead of aggregating it a second time.
                If Not groupBy Is Nothing Then
                    If groupBy.Items.Length > 0 Then
                        item.Operation = SqlBuilderColumnOperation.OperationType.None
                    End If
                End If
            Next

            ' This query run on the outer most layer hence,
            ' alias updations are needed for columns inside the outer query
            outerSelectClause = requestedStatisticColumns.ToSql(Me.GenArgs, joins)

            ' Set the Operation to NONE again
            For Each item As SqlBuilderColumnOperation In requestedStatisticColumns.Items
                ' After outerSelectClause is built the operations are cleared, so the middle
                ' select reads the same aliases without aggregating.
                item.Operation = SqlBuilderColumnOperation.OperationType.None
            Next

            ' Alias overwriting is not needed for middle layer
            If Not IsInnerQueryReadAllRecords Then
                rowNumberInnerClause = requestedStatisticColumns.ToSql(Me.GenArgs, joins)
            End If

            ' Reset the table alias name as they should not be used anywhere else
            ' this is to make sure NO alias is used ahead.
            For Each item As SqlBuilderColumnOperation In requestedStatisticColumns.Items
                item.AliasInfo.CurrentTableAlias = Nothing
                item.Operation = SqlBuilderColumnOperation.OperationType.None
            Next

            ' Check and see if we have more than one record
            Dim moreThanOneRecord As Boolean = False
            ' Check the Table's Default Sort Order, if the Default Sort Order is set
            ' Then check if the Sort Order that is passed is being maintained or not.
            If (table.DefaultSort IsNot Nothing) Then
                ' moreThanOneRecord ends True only when the table has a default sort, every
                ' default-sort column is among the requested columns, and this is not a
                ' data-source query with its own sort order.
                If (table.DefaultSort.Items.Length > 0) Then
                    ' Loop in the items of the Default Sort Order
                    For Each item As OrderByItem In table.DefaultSort.Items
                        ' Flag that the Default Sort Order can be, simply because there is something in
                        ' the Default Sort Order
                        moreThanOneRecord = True
                        ' If the item is not in the selected column, or it is in the selected column
                        ' but the sort order that is passed is different then set the flag to false.
                        If (requestedStatisticColumns.GetColumn(item.Column) Is Nothing _
                            OrElse (fromDataSource = True _
                            AndAlso sortOrder IsNot Nothing _
                            AndAlso sortOrder.Items.Length > 0)) Then
                            moreThanOneRecord = False
                            Exit For
                        End If
                    Next
                End If
            End If

            Dim groupBy2 As GroupBy = Nothing

            If groupBy IsNot Nothing Then
                groupBy2 = CType(groupBy.Clone(), GroupBy)
            End If
            If groupBy2 Is Nothing Then
                groupBy2 = New GroupBy(True, True)
            Else
                groupBy2 = groupBy2.Resolve(Me.GenArgs, joins)
            End If

            Dim sortOrder2 As OrderBy = Nothing

            If sortOrder IsNot Nothing AndAlso sortOrder.Items.Length > 0 Then
                ' No columns are appended to a read-only sort, neither here nor in the distinct
                ' branch below.
                If (sortOrder.IsReadOnly) Then
                    sortOrder2 = sortOrder
                Else
                    sortOrder2 = CType(sortOrder.Clone(), OrderBy)
                    ' Check if there are no sort columns which are not part of the Selected Columns
                    If (moreThanOneRecord AndAlso naiveQuery = True) Then
                        ' When the caller's sort has no value-sortable column, the default sort
                        ' columns it lacks are appended. Rows with equal sort values then keep a
                        ' fixed order from page to page.
                        Dim defSort As OrderBy = CType(table.DefaultSort.Clone(), OrderBy)
                        For Each item As OrderByItem In defSort.Items
                            If (sortOrder2.GetColumn(item.Column) Is Nothing) Then
                                sortOrder2.AddColumn(item.Column, item.AliasInfo, item.OrderDirection)
                            End If
                        Next
                    End If
                End If
            Else
                ' If there is no Sort Order and the Default Sort Order can be kept, we need
                ' to set the Default Sort Order on the inner query. This will ensure the Order of
                ' the records and constant population of records across pages.
                If (moreThanOneRecord) Then
                    sortOrder2 = CType(table.DefaultSort.Clone, OrderBy)
                End If
            End If

            ' If there is no Sort Order then create a NEW Sort Order
            If (sortOrder2 Is Nothing) Then
                ' An empty sort order is still an OrderBy object, so the loops below and ToSql
                ' need no null check.
                sortOrder2 = New OrderBy(True, False)
            Else
                sortOrder2 = sortOrder2.Resolve(Me.GenArgs, joins)
            End If

            ' If distinct is TRUE, 
            If (distinctStatisticColumns.IsDistinct = True) Then
                workingStatisticColumns = workingStatisticColumns.Resolve(Me.GenArgs, joins)
                ' Add the sort columns, which are not yet present in
                ' the sort list in DISTINCT query
                If Not sortOrder2.IsReadOnly Then
                    ' Up to three selected value-sortable columns that are not yet sorted are
                    ' appended ascending, in selection order. With five such columns, only the
                    ' first three are added.
                    Dim colCount As Integer = 0
                    For Each item As SqlBuilderColumnOperation In workingStatisticColumns.Items
                        If (item.Column.IsValuesSortable(Me.AdapterMetaData) = True) Then
                            If sortOrder2.GetColumn(item.Column) Is Nothing Then
                                Dim idInfo As IdentifierAliasInfo = Nothing
                                If (item.AliasInfo IsNot Nothing) Then
                                    idInfo = New IdentifierAliasInfo
                                    idInfo.CurrentTableAlias = item.AliasInfo.CurrentTableAlias
                                End If
                                sortOrder2.AddColumn(item.Column, idInfo, OrderByItem.OrderDir.Asc)
                                colCount = colCount + 1
                                ' Each distinct query can add upto 3 sort columns
                                If (colCount >= 3) Then
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End If

                ' Add the column to the selection list which is present in the sort
                ' list but is not explicitly selected by the UI layer.
                ' These columns are added to the Inner Query of the Derived Table only
                ' They are not visible as can be seen in the Request Object.
                For Each sortItem As OrderByItem In sortOrder2.Items
                    ' With SELECT DISTINCT, Oracle rejects an ORDER BY on an expression that is
                    ' not in the select list, so every sort column is added to the inner
                    ' selection. These extra columns exist only inside the derived table and are
                    ' not returned to the caller, whose columns come from requestedSelection.
                    If (workingStatisticColumns.GetColumn(sortItem.Column) Is Nothing) Then
                        workingStatisticColumns.AddColumn(sortItem.Column, sortItem.AliasInfo, SqlBuilderColumnOperation.OperationType.None)
                    End If
                Next
            Else
                If (Not fromDataSource) Then
                    ' From PageFromSql calling the sorts of a datapage returns the columns with specific identifiers using the AliasManager,
                    ' so it doesn't have the full tablename/columnname syntax. When we call it from SQLOMDS.getRecords in the middleGetRecords method,
                    ' the columns are already resolved as table.columnname. In this case we need to differentiate and search correctly.
                    Dim def As OrderBy = table.DefaultSort
                    ' Sort columns that are not selected are added so the sort-alias loop below
                    ' finds a working entry for each of them.
                    For Each sortItem As OrderByItem In sortOrder2.Items
                        If (workingStatisticColumns.GetColumn(sortItem.Column) Is Nothing) Then
                            workingStatisticColumns.AddColumn(sortItem.Column, sortItem.AliasInfo, SqlBuilderColumnOperation.OperationType.None)
                        End If
                    Next
                End If
            End If

            If (IsInnerQueryReadAllRecords) Then
                ' groupBy3 is copied before the inner grouping columns are added to groupBy2. The
                ' middle query therefore groups only by the caller's columns, while the inner
                ' query groups by everything it selects.
                Dim groupBy3 As New GroupBy(groupBy2.ExpandForeignKeyColums, groupBy2.IsCaseInSensitive)
                groupBy3.AddColumns(groupBy2)

                ' Alias the working columns for the middle query
                For Each item As SqlBuilderColumnOperation In workingStatisticColumns.Items
                    If item.AliasInfo Is Nothing Then
                        item.AliasInfo = New IdentifierAliasInfo
                    End If
                    Dim requestedItem As SqlBuilderColumnOperation = requestedStatisticColumns.GetColumn(item.Column)
                    ' The middle column keeps the requested alias as its output name, so the page
                    ' wrapping clause can select it by that name.
                    If requestedItem IsNot Nothing AndAlso requestedItem.AliasInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(requestedItem.AliasInfo.CurrentColumnAlias) Then
                        item.AliasInfo.ColumnOutputAlias = requestedItem.AliasInfo.CurrentColumnAlias
                    End If
                    item.AliasInfo.CurrentColumnAlias = RDbAdapterUtils.GetColumnAlias(columnCount)
                    item.AliasInfo.CurrentTableAlias = subAlias
                Next
                rowNumberInnerClause = workingStatisticColumns.ToSql(Me.GenArgs, joins)

                ' Create the group by clause for the middle query
                For Each grpByCol As GroupByItem In groupBy3.Items
                    Dim selOp As SqlBuilderColumnOperation = workingStatisticColumns.GetColumn(grpByCol.Column)
                    grpByCol.AliasInfo = New IdentifierAliasInfo
                    If selOp IsNot Nothing AndAlso selOp.AliasInfo IsNot Nothing Then
                        If (Not ([String].Equals(grpByCol.Column.TableDefinition.TableCodeName, table.TableCodeName, StringComparison.InvariantCultureIgnoreCase))) Then
                            grpByCol.AliasInfo.CurrentTableAlias = grpByCol.Column.PhysicalTableAlias
                        Else
                            grpByCol.AliasInfo.CurrentTableAlias = selOp.AliasInfo.CurrentTableAlias
                        End If
                        grpByCol.AliasInfo.CurrentColumnAlias = selOp.AliasInfo.CurrentColumnAlias
                    End If
                Next
                middleGroupBy = groupBy3.ToSql(Me.GenArgs, joins)

                ' The sort columns refer to the middle query aliases
                If count > 0 Then
                    ' When paging, the ORDER BY lands on the middle query in GeneratePagingQuery.
                    ' Each sort item therefore names the middle column alias and takes that
                    ' column's statistic operation, so an aggregated value can be sorted on.
                    For Each sortItem As OrderByItem In sortOrder2.Items
                        Dim sortColumnOp As SqlBuilderColumnOperation = workingStatisticColumns.GetColumn(sortItem.Column)
                        If sortColumnOp IsNot Nothing AndAlso sortColumnOp.AliasInfo IsNot Nothing Then
                            sortItem.AliasInfo = New IdentifierAliasInfo
                            sortItem.AliasInfo.CurrentColumnAlias = sortColumnOp.AliasInfo.CurrentColumnAlias
                            sortItem.AliasInfo.CurrentTableAlias = subAlias
                            sortItem.OperationType = sortColumnOp.Operation
                        End If
                    Next
                Else
                    ' Without paging the ORDER BY is on the top query, which only sees the
                    ' requested aliases, so the sort items are pointed at those instead.
                    For Each sortItem As OrderByItem In sortOrder2.Items
                        Dim requestedColumnOp As SqlBuilderColumnOperation = requestedStatisticColumns.GetColumn(sortItem.Column)
                        If requestedColumnOp IsNot Nothing AndAlso requestedColumnOp.AliasInfo IsNot Nothing Then
                            sortItem.AliasInfo = New IdentifierAliasInfo
                            sortItem.AliasInfo.CurrentColumnAlias = requestedColumnOp.AliasInfo.CurrentColumnAlias
                            sortItem.AliasInfo.CurrentTableAlias = subAlias
                            sortItem.OperationType = requestedColumnOp.Operation
                        End If
                    Next
                End If

                ' Collect the identifying columns of the tables on which statistics are computed
                Dim keyColumns As New Hashtable
                ' For every statistic column, the key columns of its table are added to the inner
                ' SELECT and GROUP BY. A table without a primary key uses its value-sortable
                ' columns instead. The inner query groups by every column it selects, so without
                ' these keys two source rows with equal values would merge into one, and the
                ' middle SUM, COUNT or AVG would see one row instead of two.
                Dim starColumns As New ArrayList
                For Each item As SqlBuilderColumnOperation In workingStatisticColumns2.Items
                    If item.Operation = SqlBuilderColumnOperation.OperationType.Average OrElse item.Operation = SqlBuilderColumnOperation.OperationType.Count OrElse item.Operation = SqlBuilderColumnOperation.OperationType.Max OrElse item.Operation = SqlBuilderColumnOperation.OperationType.Min OrElse item.Operation = SqlBuilderColumnOperation.OperationType.Sum Then
                        Dim statTable As TableDefinition = item.Column.TableDefinition
                        Dim keyAliasInfo As IdentifierAliasInfo
                        If item.AliasInfo IsNot Nothing Then
                            keyAliasInfo = CType(item.AliasInfo.Clone(), IdentifierAliasInfo)
                            keyAliasInfo.CurrentColumnAlias = ""
                            keyAliasInfo.ColumnOutputAlias = ""
                        Else
                            keyAliasInfo = New IdentifierAliasInfo(subAlias, "")
                        End If
                        If statTable.IsHasPrimaryKey Then
                            For Each keyCol As BaseColumn In statTable.PrimaryKey.Columns
                                If Not keyColumns.ContainsKey(keyCol) Then keyColumns.Add(keyCol, keyAliasInfo)
                            Next
                        Else
                            For Each col As BaseColumn In statTable.Columns
                                If col.IsValuesSortable(_AdapterMetaData) Then
                                    If Not keyColumns.ContainsKey(col) Then keyColumns.Add(col, keyAliasInfo)
                                End If
                            Next
                        End If
                        If item.Column.ColumnType = BaseColumn.ColumnTypes.Star Then
                            starColumns.Add(item)
                        End If
                    End If
                Next

                ' A star column has no single value the inner query could select or group by, so
                ' it is taken out of the inner selection. The statistic on it stays in the middle
                ' query, which was built from workingStatisticColumns above.
                If starColumns.Count > 0 Then
                    For Each item As SqlBuilderColumnOperation In starColumns
                        workingStatisticColumns2.RemoveColumn(item.Column)
                    Next
                End If

                ' The inner query emits plain values under the names the middle query reads. Each
                ' output alias is the middle query's current alias for that column, and every
                ' operation is None, so no aggregate runs before the middle layer.
                For Each item As SqlBuilderColumnOperation In workingStatisticColumns2.Items
                    Dim workingColumnOp As SqlBuilderColumnOperation = workingStatisticColumns.GetColumn(item.Column)
                    If workingColumnOp IsNot Nothing Then
                        item.AliasInfo.ColumnOutputAlias = workingColumnOp.AliasInfo.CurrentColumnAlias
                    End If
                    item.Operation = SqlBuilderColumnOperation.OperationType.None
                Next

                ' Add the distinct columns that are not yet selected
                For Each distinctItem As SqlBuilderColumnOperation In distinctStatisticColumns.Items
                    Dim isSelected As Boolean = False
                    For Each item As SqlBuilderColumnOperation In workingStatisticColumns.Items
                        If distinctItem.Column.ColumnType = item.Column.ColumnType AndAlso distinctItem.Column.InternalName = item.Column.InternalName AndAlso distinctItem.Column.PhysicalTableAlias = item.Column.PhysicalTableAlias Then
                            isSelected = True
                            Exit For
                        End If
                    Next
                    ' A distinct column not yet selected is added to the inner query, so the inner
                    ' grouping also separates rows by it. Matching uses column type, internal name
                    ' and physical table alias.
                    If Not isSelected Then
                        Dim distinctAliasInfo As IdentifierAliasInfo
                        If distinctItem.AliasInfo Is Nothing Then
                            distinctAliasInfo = New IdentifierAliasInfo(distinctItem.Column.PhysicalTableAlias, "")
                        Else
                            distinctAliasInfo = distinctItem.AliasInfo
                            distinctAliasInfo.CurrentColumnAlias = ""
                            distinctAliasInfo.ColumnOutputAlias = ""
                        End If
                        workingStatisticColumns2.AddColumn(distinctItem.Column, distinctAliasInfo, SqlBuilderColumnOperation.OperationType.None)
                    End If
                Next

                ' Add the identifying columns that are not yet selected
                Dim keyEnum As IDictionaryEnumerator = keyColumns.GetEnumerator()
                Do While keyEnum.MoveNext()
                    Dim keyColumn As BaseColumn = CType(CType(keyEnum.Key, BaseColumn).Clone(), BaseColumn)
                    keyColumn.Number += Short.Parse("1")
                    Dim keyFound As Boolean = False
                    For Each item As SqlBuilderColumnOperation In workingStatisticColumns2.Items
                        If keyColumn.ColumnType = item.Column.ColumnType AndAlso keyColumn.InternalName = item.Column.InternalName Then
                            If keyEnum.Value Is Nothing AndAlso item.AliasInfo Is Nothing Then
                                If keyColumn.PhysicalTableAlias = item.Column.PhysicalTableAlias Then
                                    keyFound = True
                                    Exit For
                                End If
                            ElseIf Not (keyEnum.Value IsNot Nothing And item.AliasInfo Is Nothing) Then
                                If keyEnum.Value Is Nothing AndAlso item.AliasInfo IsNot Nothing Then
                                    Continue For
                                End If
                                If CType(keyEnum.Value, IdentifierAliasInfo).CurrentTableAlias = item.AliasInfo.CurrentTableAlias AndAlso Not String.IsNullOrEmpty(item.AliasInfo.CurrentTableAlias) Then
                                    keyFound = True
                                    Exit For
                                End If
                                If CType(keyEnum.Value, IdentifierAliasInfo).CurrentTableAlias = item.AliasInfo.CurrentTableAlias AndAlso String.IsNullOrEmpty(item.AliasInfo.CurrentTableAlias) AndAlso keyColumn.PhysicalTableAlias = item.Column.PhysicalTableAlias Then
                                    keyFound = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    If Not keyFound Then
                        Dim keyAlias As IdentifierAliasInfo
                        If keyEnum.Value IsNot Nothing Then
                            keyAlias = CType(keyEnum.Value, IdentifierAliasInfo)
                            keyAlias.ColumnOutputAlias = ""
                            keyAlias.CurrentColumnAlias = ""
                        Else
                            keyAlias = New IdentifierAliasInfo
                            keyAlias.CurrentTableAlias = keyColumn.PhysicalTableAlias
                        End If
                        workingStatisticColumns2.AddColumn(keyColumn, keyAlias, SqlBuilderColumnOperation.OperationType.None)
                    End If
                Loop

                ' The inner query groups by every selected column
                For Each item As SqlBuilderColumnOperation In workingStatisticColumns2.Items
                    Dim groupTableAlias As String = ""
                    If item.AliasInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(item.AliasInfo.CurrentTableAlias) Then
                        groupTableAlias = item.AliasInfo.CurrentTableAlias
                    End If
                    ' A column is added to the inner GROUP BY only once per table alias.
                    If groupBy2.GetColumn(item.Column, groupTableAlias) Is Nothing Then
                        groupBy2.AddColumn(item.Column, item.AliasInfo)
                    End If
                Next
                selectDistinctClause = workingStatisticColumns2.ToSql(Me.GenArgs, joins)

                ' The column aliases are cleared so the GROUP BY names the underlying table
                ' columns rather than select-list aliases. Each group item is qualified by a table
                ' alias, falling back to the column's physical alias.
                For Each grpByCol As GroupByItem In groupBy2.Items
                    If grpByCol.AliasInfo Is Nothing Then
                        grpByCol.AliasInfo = New IdentifierAliasInfo
                    End If
                    If String.IsNullOrEmpty(grpByCol.AliasInfo.CurrentTableAlias) Then
                        grpByCol.AliasInfo.CurrentTableAlias = grpByCol.Column.PhysicalTableAlias
                    End If
                    grpByCol.AliasInfo.ColumnOutputAlias = ""
                    grpByCol.AliasInfo.CurrentColumnAlias = ""
                Next

                ' The page wrapping clause selects the requested columns by their output aliases
                For Each item As SqlBuilderColumnOperation In requestedStatisticColumns2.Items
                    If item.AliasInfo Is Nothing Then
                        item.AliasInfo = New IdentifierAliasInfo
                        item.AliasInfo.CurrentColumnAlias = item.Column.CodeName
                    End If
                    item.AliasInfo.CurrentColumnAlias = item.AliasInfo.ColumnOutputAlias
                    item.AliasInfo.CurrentTableAlias = subAlias
                Next
                rowNumberClause = requestedStatisticColumns2.ToSql(Me.GenArgs, joins)
            Else
                ' Create the column aliases -- Each column gets a new alias C1, C2, C3 etc.
                For Each item As SqlBuilderColumnOperation In workingStatisticColumns.Items
                    If (item.AliasInfo Is Nothing) Then
                        Dim newAliasInfo As New IdentifierAliasInfo()
                        newAliasInfo.ColumnOutputAlias = RDbAdapterUtils.GetColumnAlias(columnCount)
                        item.AliasInfo = newAliasInfo
                    ElseIf (item.AliasInfo.ColumnOutputAlias Is Nothing OrElse item.AliasInfo.ColumnOutputAlias.Trim = "") Then
                        item.AliasInfo.ColumnOutputAlias = RDbAdapterUtils.GetColumnAlias(columnCount)
                    End If
                    ' Alias each column on the working selection list. 
                    ' The Operation is made None as Group By will SQL_GROUP each Column selected 
                    ' I can not have another column with other operations like MAX, MIN, COUNT, ETC.
                    
                    If fromDataSource Then
                        ' Statistics function can be applied directly on GROUP BY columns
                    Else
                        If groupBy Is Nothing OrElse groupBy.Items.Length = 0 Then
                            item.Operation = SqlBuilderColumnOperation.OperationType.None
                        End If
                    End If
                Next
                selectDistinctClause = workingStatisticColumns.ToSql(Me.GenArgs, joins)

                For Each grpByCol As GroupByItem In groupBy2.Items
                    Dim selOp As SqlBuilderColumnOperation = workingStatisticColumns.GetColumn(grpByCol.Column)
                    grpByCol.AliasInfo = New IdentifierAliasInfo
                    If (Not ([String].Equals(grpByCol.Column.TableDefinition.TableCodeName, table.TableCodeName, StringComparison.InvariantCultureIgnoreCase))) Then
                        grpByCol.AliasInfo.CurrentTableAlias = grpByCol.Column.PhysicalTableAlias
                    Else
                        grpByCol.AliasInfo.CurrentTableAlias = selOp.AliasInfo.CurrentTableAlias
                    End If
                Next

                ' Each sort item takes the alias of its working column, so every sort column must
                ' be in the working selection. The distinct branch adds them; outside it, only
                ' non-data-source queries do.
                For Each sortOrderItem As OrderByItem In sortOrder2.Items
                    Dim require As SqlBuilderColumnOperation = workingStatisticColumns.GetColumn(sortOrderItem.Column)
                    sortOrderItem.AliasInfo = New IdentifierAliasInfo
                    sortOrderItem.AliasInfo.CurrentColumnAlias = require.AliasInfo.CurrentColumnAlias
                    If Not IsNothing(require.AliasInfo.CurrentTableAlias) Then
                        sortOrderItem.AliasInfo.CurrentTableAlias = require.AliasInfo.CurrentTableAlias
                    Else
                        sortOrderItem.AliasInfo.CurrentTableAlias = subAlias
                    End If
                Next
            End If

            groupByClause = groupBy2.ToSql(Me.GenArgs, joins)
            orderByClause = sortOrder2.ToSql(Me.GenArgs, joins)

            ' NOW we are finalizing the query to an extent
            fromClause = RDbAdapterUtils.GenerateJoinedFromClause(fromClause, joins, Me.AdapterMetaData.AdapterType)

            ' Select a pageful of data only from the DB
            Dim pageRowCount As Integer = System.Math.Min(totalCount - pageIndex + 1, count)
            ' The page never reaches past the last counted row. With totalCount 100, startIndex 20
            ' and count 10, pageIndex is 21 and the page holds Min(80, 10) = 10 rows; with
            ' totalCount 25 it holds Min(5, 10) = 5 rows. When GetRecordValues counted the rows
            ' itself, totalCount arrives as Integer.MaxValue and count alone sets the size. A
            ' count of 0 gives 0 here, which GeneratePagingQuery treats as no paging.
            maxRows = pageRowCount
            ' The last argument is IsInnerQueryReadAllRecords, not fromDataSource.
            ' GeneratePagingQuery uses its grouped layout only for a data-source query with a
            ' statistic; every other query gets the plain layout.
            Dim cmdText As String = GeneratePagingQuery(rowNumberClause, _
                                                        outerSelectClause, _
                                                        rowNumberInnerClause, _
                                                        selectDistinctClause, _
                                                        isDistinct, _
                                                        fromClause, _
                                                        middleWhereClause, _
                                                        groupByClause, _
                                                        orderByClause, _
                                                        rowNumberMiddleClause, _
                                                        pageIndex, _
                                                        maxRows, _
                                                        middleGroupBy, _
                                                        IsInnerQueryReadAllRecords)

            ' Now create the command on the connection and the transaction
            Dim cmdReader As IDataReader = Nothing
            Dim cn As IDbConnection = Nothing
            Dim retArray As ArrayList
            Try
                cn = SqlTransaction.GetExistingTransaction.GetADOConnectionByName(ConnectionName)
                Dim tran As IDbTransaction = SqlTransaction.GetExistingTransaction.GetADOTransaction(cn, False)
                Dim tmpCmd As IDbCommand = SqlProvider.GetCommand(Nothing, cn)
                tmpCmd.Transaction = tran
                tmpCmd.CommandText = cmdText
                ' Set command timeout
                If (Not Configuration.ApplicationSettings.Current.DbCommandTimeout < 0) Then
                    tmpCmd.CommandTimeout = Configuration.ApplicationSettings.Current.DbCommandTimeout
                End If
                SqlProvider.SubstituteParameterNames(tmpCmd)
                Dim cnt As Integer = 0

                ' Scroll through the rows of the result set saving in on the
                ' arraylist of records
                Dim behavior As CommandBehavior = CommandBehavior.SingleResult Or CommandBehavior.SequentialAccess
                ' A one-row page also asks the provider for a single row.
                If (count = 1) Then
                    behavior = behavior Or CommandBehavior.SingleRow
                End If
                ' With SequentialAccess each row's columns must be read in ascending order and
                ' only once, which MakeObjects has to follow.
                cmdReader = SqlTransaction.ExecuteReader(tmpCmd, behavior)

                ' If the back end returns all rows, it is necessary to skip the rows
                ' that are displayed on the previous pages.
                If (hasStatisticFunction AndAlso pageIndex > 1) Then
                    For index As Integer = 1 To pageIndex - 1
                        ' skip the rows before the current page
                        If (Not cmdReader.Read) Then
                            ' There are not enough rows in the result set to jump to the current page. So return an empty list.
                            retArray = New ArrayList(0)
                            Return (retArray)
                        End If
                    Next
                End If

                ' The initial capacity is capped at MAX_INITIAL_RESULTLIST_ALLOCATION, so a large
                ' count does not allocate a large list before any row is read.
                retArray = New ArrayList(System.Math.Min(maxRows, RDbAdapterUtils.MAX_INITIAL_RESULTLIST_ALLOCATION))
                RDbAdapterUtils.MakeObjects(requestedSelection, cmdReader, retArray, maxRows)
            Catch ex As System.Exception
                Dim msg As String = String.Format("Error in {0}.GetRecordValues()" & vbCrLf & "Query: {1}", Me.GetType.ToString, cmdText)
                MiscUtils.LogApplicationEvent(msg & vbCrLf & ex.ToString(), EventLogEntryType.Warning, False)
                Dim tmpEx As System.Exception
                tmpEx = RDbAdapterUtils.ConvertDBException(cn, ex, RU.GetErrMsg(RU.ErrRes.GetRecords), Me.AdapterMetaData.AdapterType)
                Throw tmpEx
            Finally
                If cmdReader IsNot Nothing Then
                    If Not cmdReader.IsClosed Then
                        cmdReader.Close()
                    End If
                End If
            End Try

            Return retArray
        End Function


        Public Overridable Function GetColumnValues(ByVal table As TableDefinition, ByVal requestedSelection As SqlBuilderColumnSelection, ByVal workingSelection As SqlBuilderColumnSelection, ByVal distinctSelection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal sortOrder As OrderBy, ByVal startIndex As Integer, ByVal count As Integer, ByRef totalCount As Integer) As ArrayList Implements IRelationalDataAdapter.GetColumnValues
            Dim recList As ArrayList

            recList = GetRecordValues(table, requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, fromDataSource:=False)
            Return recList
        End Function

        ' Get Statistics for group-by-able columns of the table
        ' Statistic functions will be
        ' SUM, MAX, MIN, AVERAGE, STANDARDDEVIATION, COUNT, DISTINCT, ALL, AND VARIANCE
        ' Typically users will call this on other than string, byte, integer, short etc types
        Public Overridable Function GetStatistic(ByVal table As TableDefinition, ByVal requestedSelection As SqlBuilderColumnSelection, ByVal workingSelection As SqlBuilderColumnSelection, ByVal distinctSelection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal sortOrder As OrderBy, ByVal startIndex As Integer, ByVal count As Integer, ByRef totalCount As Integer) As RecordValue Implements IRelationalDataAdapter.GetStatistic
            ' The statistic is read by the record query; a single record is expected

            Dim recs As ArrayList
            ' At most one record is expected. More than one raises ArgumentOutOfRangeException,
            ' and none yields a record holding a single null value, so a caller always receives a
            ' RecordValue.
            recs = GetRecordValues(table, requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, fromDataSource:=False)
            If (recs.Count > 1) Then
                Throw New ArgumentOutOfRangeException("The statistics function should not returm more than one record.")
            End If
            If (recs.Count = 0) Then
                recs.Add(New RecordValue(New ColumnValue() {New ColumnValue(Nothing)}, Nothing))
            End If
            GetStatistic = CType(recs.Item(0), RecordValue)
        End Function

        ''' <summary>
        ''' Returns the first column of each matching row as one text line ending in CRLF. Sorting
        ''' is rejected and paging is ignored.
        ''' </summary>
        Public Overridable Function ExportRecordData(ByVal table As TableDefinition, ByVal requestedSelection As SqlBuilderColumnSelection, ByVal workingSelection As SqlBuilderColumnSelection, ByVal distinctSelection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal sortOrder As OrderBy, ByVal startIndex As Integer, ByVal count As Integer, ByRef totalCount As Integer, ByVal format As String) As String Implements IRelationalDataAdapter.ExportRecordData
            ' in the Oracle Adapter this is only used for exporting to existing csv files,
            ' in principal this can be used for other exports to html and xml
            ' exportrecord currently also puts the join table code into the select statement

            If table Is Nothing Then
                Throw New ArgumentNullException("table")
            End If
            If requestedSelection Is Nothing Then
                Throw New ArgumentNullException("selection")
            End If

            If sortOrder IsNot Nothing Then
                Throw New ArgumentException("Export does not support sorting.")
            End If

            ' Range check pageIndex and pageSize
            Dim pageIndex As Integer = startIndex + 1
            ' An offset is accepted only together with a count of at least 1073741824 (2^30), and
            ' even then it is ignored, because the query has no row range. For example, startIndex
            ' 5 with count 100 throws, while startIndex 0 passes with any count.
            If pageIndex > 1 And count < BaseTable.MAX_BATCH_SIZE Then
                Throw New Exception("Export does not support paging.")
            End If

            Dim sql As String = Nothing
            Dim tableAndJoinClause As String
            Dim whereClause As String
            Dim middleSelect As String = Nothing

            Dim realWhereClause As String = Nothing

            tableAndJoinClause = Nothing

            ' This is the list of table joins generated from the filter
            Dim joins As New TableJoinList

            If (join IsNot Nothing) Then
                Dim filterExp As FilterExpression = join.ToSql(Me.GenArgs, joins)
            End If

            ' Where Clause
            whereClause = ""
            If (filter IsNot Nothing) Then
				Dim filterExp As FilterExpression = filter.ToSql(Me.GenArgs, joins)
                If (filterExp IsNot Nothing) Then
                    realWhereClause = filterExp.Expression
                    If (realWhereClause IsNot Nothing AndAlso realWhereClause.Trim <> "") Then
                        whereClause = "WHERE " & realWhereClause
                    End If
                End If
            End If

            middleSelect = RDbAdapterUtils.GenerateExportSelect(requestedSelection, joins, GenArgs)

            tableAndJoinClause = RDbAdapterUtils.EncodeFromClause(Me.GenArgs, table)
            tableAndJoinClause = RDbAdapterUtils.GenerateJoinedFromClause(tableAndJoinClause, joins, Me.AdapterMetaData.AdapterType)

            sql = String.Format(
                "SELECT {0} {1} FROM {2} {3} {4} {5}",
                "",
                middleSelect,
                tableAndJoinClause,
                whereClause,
                "",
                ""
            )

            Dim cmdReader As IDataReader = Nothing
            Dim cn As IDbConnection = Nothing

            Dim textRec As String

            Try
                cn = SqlTransaction.GetExistingTransaction.GetADOConnectionByName(ConnectionName)
                Dim tran As IDbTransaction = SqlTransaction.GetExistingTransaction.GetADOTransaction(cn, True)
                Dim tmpCmd As IDbCommand = SqlProvider.GetCommand(Nothing, cn)

                tmpCmd.Transaction = tran
                tmpCmd.CommandText = sql
                If (Not Configuration.ApplicationSettings.Current.DbCommandTimeout < 0) Then
                    tmpCmd.CommandTimeout = Configuration.ApplicationSettings.Current.DbCommandTimeout
                End If
                SqlProvider.SubstituteParameterNames(tmpCmd)
                Dim behavior As CommandBehavior = CommandBehavior.SingleResult Or CommandBehavior.SequentialAccess
                ' A count of 1 asks the provider for a single row, so at most one line is
                ' expected.
                If (count = 1) Then
                    behavior = behavior Or CommandBehavior.SingleRow
                End If
                cmdReader = SqlTransaction.ExecuteReader(tmpCmd, behavior)
                Dim concatRecords As New Text.StringBuilder
                Do While (cmdReader.Read())
                    ' Only column 0 of each row is written, so the export select has to produce
                    ' each line as a single column. A DBNull value appends an empty string,
                    ' leaving a blank line.
                    concatRecords.Append(CType(cmdReader, IDataRecord)(0))
                    concatRecords.Append(vbCrLf)
                Loop
                textRec = concatRecords.ToString()
            Catch ex As System.Exception
                Dim msg As String = String.Format("Error in {0}.ExportRecordValues()" & vbCrLf & "Query: {1}", Me.GetType.ToString, sql)
                MiscUtils.LogApplicationEvent(msg & vbCrLf & ex.ToString(), EventLogEntryType.Warning, False)
                Dim tmpEx As System.Exception
                tmpEx = RDbAdapterUtils.ConvertDBException(cn, ex, RU.GetErrMsg(RU.ErrRes.ExportRecords), Me.AdapterMetaData.AdapterType)
                Throw tmpEx
            Finally
                If cmdReader IsNot Nothing Then
                    If Not cmdReader.IsClosed Then
                        cmdReader.Close()
                    End If
                End If
            End Try

            Return textRec
        End Function
		
        Public Overridable Function InsertRecord(ByVal table As TableDefinition, ByVal recVal As RecordValue, ByVal columnsChanged() As Boolean) As KeyValue Implements IRelationalDataAdapter.InsertRecord
            Dim query As String = ""
            Dim cmdReader As IDataReader = Nothing
            Dim cn As IDbConnection = Nothing
			
            Try
                Dim newKey As KeyValue = Nothing
 			    ' Oracle does not have an identity, so manually set the key from 
				' values inserted
                ' Ensure the connection and the transaction is set to the command
                cn = SqlTransaction.GetExistingTransaction.GetADOConnectionByName(ConnectionName)
                Dim tran As IDbTransaction = SqlTransaction.GetExistingTransaction.GetADOTransaction(cn, True)
                Dim tmpCmd As IDbCommand = SqlProvider.GetCommand(Nothing, cn)
                tmpCmd.Transaction = tran
                Dim hasIdentity As Boolean = False
				
                RDbAdapterUtils.EncodeSQLInsert(tmpCmd, cn, table, recVal, columnsChanged, Me.GenArgs, hasIdentity)
                ' The text is captured for the error log before SubstituteParameterNames runs, so
                ' a logged insert shows the command text as encoded.
                query = tmpCmd.CommandText
                SqlProvider.SubstituteParameterNames(tmpCmd)
                SqlTransaction.ExecuteNonQuery(tmpCmd)
				
                ' The new key has a datafield named as the unique identifier which maps to 
                ' a seq.next value.                
                ' There is no concept of returning the last inserted record ID on the oracle
                ' If we do this then it returns the ID from the seq.current value which is 
                ' dangerous and gives a wrong value if the insert is not called
                ' Hence the ID has to be returned as a value inserted into the database.
				For Each col As BaseColumn In table.ColumnList
                    ' A key column is treated as sequence-filled only if it is an identity and its
                    ' database default ends with .nextval, compared case-insensitively. Its new
                    ' value is read back from the insert command's parameter, not from the
                    ' sequence.
                    If (col.IsPrimaryKeyElement() AndAlso col.IsIdentity AndAlso Not IsNothing(col.DatabaseDefaultValue) AndAlso col.DatabaseDefaultValue.EndsWith(".nextval", StringComparison.InvariantCultureIgnoreCase)) Then
                        ' The parameter name is built from the adapter's prefix, the column's
                        ' internal name and its index in ColumnList. It has to match the name that
                        ' parameter was given when the insert was encoded.
                        Dim paramName As String = RDbAdapterUtils.GetSqlParameterPrefix(Me.AdapterMetaData.AdapterType, False) & RDbAdapterUtils.GetSqlParameterName(col.InternalName, table.ColumnList.IndexOf(col), Me.AdapterMetaData.AdapterType)
                        Dim param As IDataParameter = CType(tmpCmd.Parameters(paramName), IDataParameter)
                        If (Not IsNothing(param)) Then
                            Dim newId As Object = param.Value
                            If IsNothing(newKey) Then newKey = New KeyValue
                            newKey.AddElement(col, col.ParseDatabaseValue(newId))
                        End If
                    End If
                Next
				
                ' Key values present in recVal are added too, so a key supplied by the caller
                ' comes back without a database read.
                If table.IsHasPrimaryKey Then
                    For Each col As BaseColumn In table.PrimaryKey.Columns
                        Dim idColIndex As Integer = table.ColumnList.IndexOf(col)
                        If (Not IsNothing(recVal.ColumnValues(idColIndex))) Then
                            If IsNothing(newKey) Then newKey = New KeyValue
                            newKey.AddElement(col, recVal.ColumnValues(idColIndex))
                        End If
                    Next
                End If
				
                ' Nothing is returned when no key element was found or the key is null.
                If IsNothing(newKey) OrElse newKey.IsNull Then
                    Return Nothing
                Else
                    Return newKey
                End If
            Catch ex As System.Exception
                Dim msg As String = String.Format("Error in {0}.InsertRecord()" & vbCrLf & "Query: {1}", Me.GetType.ToString, query)
                MiscUtils.LogApplicationEvent(msg & vbCrLf & ex.ToString(), EventLogEntryType.Warning, False)
                Dim tmpEx As System.Exception
                tmpEx = RDbAdapterUtils.ConvertDBException(cn, ex, "", Me.AdapterMetaData.AdapterType)
                Throw tmpEx
            Finally
                If cmdReader IsNot Nothing Then
                    If Not cmdReader.IsClosed Then
                        cmdReader.Close()
                    End If
                End If
            End Try
        End Function

        ''' <summary>
        ''' Updates the row identified by recordId inside the existing transaction; more than one
        ''' affected row is an error.
        ''' </summary>
        Public Overridable Sub UpdateRecord(ByVal table As TableDefinition, ByVal recordId As KeyValue, ByVal recValue As RecordValue, ByVal columnsChanged() As Boolean) Implements IRelationalDataAdapter.UpdateRecord
            Dim query As String = ""
            Dim cn As IDbConnection = Nothing
            Try
                ' Ensure the connection and the transaction is set to the command
                cn = SqlTransaction.GetExistingTransaction.GetADOConnectionByName(ConnectionName)
                Dim tran As IDbTransaction = SqlTransaction.GetExistingTransaction.GetADOTransaction(cn, True)
                Dim tmpCmd As IDbCommand = SqlProvider.GetCommand(Nothing, cn)
                tmpCmd.Transaction = tran
			
                RDbAdapterUtils.EncodeSQLUpdate(tmpCmd, cn, table, recordId, recValue, columnsChanged, Me.GenArgs)
                query = tmpCmd.CommandText
                SqlProvider.SubstituteParameterNames(tmpCmd)
                'Return Values Represent Rows Updated/Deleted
                Dim affectedRowCount As Integer = SqlTransaction.ExecuteNonQuery(tmpCmd)
                
                ' Zero updated rows is not an error here, but more than one raises. The throw is
                ' inside the Try, so it is logged and passed through ConvertDBException like a
                ' database error. By then the UPDATE has already run in the transaction, and this
                ' method does not roll it back.
                If affectedRowCount > 1 Then
                    Throw New ArgumentOutOfRangeException("Multiple records got updated instead of one record updated.")
                End If

            Catch ex As System.Exception
                Dim msg As String = String.Format("Error in {0}.UpdateRecord()" & vbCrLf & "Query: {1}", Me.GetType.ToString, query)
                MiscUtils.LogApplicationEvent(msg & vbCrLf & ex.ToString(), EventLogEntryType.Warning, False)
                Dim tmpEx As System.Exception
                tmpEx = RDbAdapterUtils.ConvertDBException(cn, ex, RU.GetErrMsg(RU.ErrRes.UpdateFailed), Me.AdapterMetaData.AdapterType)
                Throw tmpEx
            End Try
        End Sub

        ''' <summary>
        ''' Deletes every row matching the filter inside the existing transaction and returns the
        ''' deleted row count through totalCount.
        ''' </summary>
        Public Overridable Sub DeleteRecords(ByVal table As TableDefinition, ByVal filter As BaseFilter, ByVal sortOrder As OrderBy, ByVal startIndex As Integer, ByVal count As Integer, ByRef totalCount As Integer) Implements IRelationalDataAdapter.DeleteRecords
            ' Range check pageIndex and pageSize
            Dim pageIndex As Integer = startIndex + 1
            If pageIndex < 1 Then
                Throw New ArgumentOutOfRangeException("pageIndex", pageIndex, Nothing)
            End If
            If count < 1 Then
                Throw New ArgumentOutOfRangeException("count", count, Nothing)
            End If

            ' Only a whole delete is allowed: startIndex must be 0 and count at least 1073741824
            ' (2^30). Together with the checks above, a count of 10 or a startIndex of 1 both
            ' throw before any SQL is built.
            If (pageIndex > 1 OrElse count < BaseTable.MAX_BATCH_SIZE) Then
                Throw New InvalidOperationException("Paging is not supported in DeleteRecords")
            End If

            If sortOrder IsNot Nothing Then
                Throw New InvalidOperationException("Sorting is not supported in DeleteRecords")
            End If

            Dim cmdReader As IDataReader = Nothing
            Dim cn As IDbConnection = Nothing
            Dim cmdText As String = ""
            Try
                cn = SqlTransaction.GetExistingTransaction.GetADOConnectionByName(ConnectionName)
                Dim tran As IDbTransaction = SqlTransaction.GetExistingTransaction.GetADOTransaction(cn, True)
                Dim cmd As IDbCommand = SqlProvider.GetCommand(Nothing, cn)
                cmd.Transaction = tran
                cmdText = RDbAdapterUtils.EncodeDeleteQuery(table, filter, Me.GenArgs)
                cmd.CommandText = cmdText
                ' Set command timeout
                If (Not Configuration.ApplicationSettings.Current.DbCommandTimeout < 0) Then
                    cmd.CommandTimeout = Configuration.ApplicationSettings.Current.DbCommandTimeout
                End If
                SqlProvider.SubstituteParameterNames(cmd)
                ' The DELETE runs through a reader, and its RecordsAffected is passed back to the
                ' caller as totalCount.
                cmdReader = SqlTransaction.ExecuteReader(cmd, CommandBehavior.SingleResult Or CommandBehavior.SingleRow Or CommandBehavior.SequentialAccess)
                totalCount = cmdReader.RecordsAffected
            Catch ex As System.Exception
                Dim msg As String = String.Format("Error in {0}.DeleteRecords()" & vbCrLf & "Query: {1}", Me.GetType.ToString, cmdText)
                MiscUtils.LogApplicationEvent(msg & vbCrLf & ex.ToString(), EventLogEntryType.Warning, False)
                Dim tmpEx As System.Exception
                tmpEx = RDbAdapterUtils.ConvertDBException(cn, ex, RU.GetErrMsg(RU.ErrRes.UpdateFailed), Me.AdapterMetaData.AdapterType)
                Throw tmpEx
            Finally
                If cmdReader IsNot Nothing Then
                    cmdReader.Close()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Generate and append the row_num column to the SELECT statement
        ''' </summary>
        Protected Function GeneratePagingQuery( _
            ByVal pageWrappingClauseForDataSources As String, _
            ByVal outerSelectClause As String, _
            ByVal middleSelectClause As String, _
            ByVal innerSelectClause As String, _
            ByVal distinctClause As Boolean, _
            ByVal fromClause As String, _
            ByVal whereClause As String, _
            ByVal groupByClause As String, _
            ByVal orderByClause As String, _
            ByVal subQueryAlias As String, _
            ByVal startIndex As Integer, _
            ByVal count As Integer, _
            Optional ByVal middleGroupBy As String = "", _
            Optional ByVal fromDataSource As Boolean = False _
        ) As String

            Dim cmdText = ""
            Dim distinctTerm As String = ""

            ' DISTINCT applies only to the innermost query. The outer layers add the row number to
            ' rows the inner query already made distinct.
            If distinctClause Then
                distinctTerm = "DISTINCT"
            End If

            ' The following are used if we are doing paging
            Dim rowNumColEncoded As String = RDbAdapterUtils.EncodeIdentifier(SQLRownumAlias, Me.AdapterMetaData.AdapterType)
            ' Oracle numbers rows with ROWNUM as they are fetched, before the ORDER BY of the same
            ' query takes effect. A filter such as ROWNUM >= 21 in that same query never matches,
            ' because the first row fetched is always number 1. So the row number is taken in a
            ' layer that wraps the already ordered query, and the range filter is applied one
            ' layer further out, where it is an ordinary column.
            Dim middleSelectRowNum As String = middleSelectClause & ", ROWNUM " & rowNumColEncoded
            ' Row positions are 1-based and the range is half-open: with startIndex 21 and count
            ' 10 this keeps row numbers 21 to 30. The & operator binds looser than +, so
            ' startIndex + count is added as numbers and appended as 31.
            Dim paginatedWhereClause As String = "WHERE " & rowNumColEncoded & " >= " & startIndex & " AND " & rowNumColEncoded & " < " & startIndex + count
            Dim paginatedOrderByClause As String = "ORDER BY " & RDbAdapterUtils.EncodeIdentifier(SQLRownumAlias, Me.AdapterMetaData.AdapterType)

            ' An empty or whitespace clause stays empty, so no bare keyword is emitted.
            ' middleGroupBy is only checked for being empty.
            If (whereClause IsNot Nothing) AndAlso (whereClause.Trim <> "") Then
                whereClause = "WHERE " & whereClause
            End If
            If (groupByClause IsNot Nothing) AndAlso (groupByClause.Trim <> "") Then
                groupByClause = "GROUP BY " & groupByClause
            End If
            If (Not String.IsNullOrEmpty(middleGroupBy)) Then
                middleGroupBy = "GROUP BY " & middleGroupBy
            End If
            If (orderByClause IsNot Nothing) AndAlso (orderByClause.Trim <> "") Then
                orderByClause = "ORDER BY " & orderByClause
            End If

            If (fromDataSource = True) Then

                ' Data-source statistic query without paging. The inner query selects plain
                ' grouped rows, the middle query applies the statistics under middleGroupBy, and
                ' the top query selects the requested columns and carries the ORDER BY.
                If (count = 0) Then

                    ' for the bottom query
                    cmdText = String.Format( _
                        "SELECT {0} {1} FROM {2} {3} {4} {5}", _
                        distinctTerm, _
                        innerSelectClause, _
                        fromClause, _
                        whereClause, _
                        groupByClause, _
                        "" _
                    )

                    ' Second query: object name : T1, T2, T3, for each DataSource we use
                    cmdText = String.Format( _
                        "SELECT {0} {1} FROM ( {2} ) {3} {4} {5}", _
                        "", _
                        middleSelectClause, _
                        cmdText, _
                        subQueryAlias, _
                        middleGroupBy, _
                        "" _
                   )

                    ' Generate the top most page query
                    ' Outer Select Statement -- Top Query
                    ' Does not contain the rowNumber clause
                    cmdText = String.Format( _
                        "SELECT {0} {1} FROM ( {2} ) {3} {4} {5}", _
                        "", _
                        outerSelectClause, _
                        cmdText, _
                        subQueryAlias, _
                        orderByClause, _
                        "" _
                    )

                Else
                    ' This query contains the page number clause
                    ' Outer Select Clause - Top Query
                    middleSelectRowNum = outerSelectClause & ", ROWNUM " & rowNumColEncoded

                    ' This forms the whereClause for the bottom most query
                    ' This query contains the entire set of records being queried on
                    ' the db
                    cmdText = String.Format( _
                        "SELECT {0} {1} FROM {2} {3} {4} {5}", _
                        distinctTerm, _
                        innerSelectClause, _
                        fromClause, _
                        whereClause, _
                        groupByClause, _
                        "" _
                    )

                    ' In the paged data-source layout the ORDER BY sits on the middle, aggregating
                    ' query next to middleGroupBy, so the row number layer above numbers the
                    ' aggregated rows in sort order. This is why GetRecordValuesEx points the sort
                    ' items at the middle-query aliases when count is above 0.
                    cmdText = String.Format( _
                        "SELECT {0} {1} FROM ( {2} ) {3} {4} {5}", _
                        "", _
                        middleSelectClause, _
                        cmdText, _
                        subQueryAlias, _
                        middleGroupBy, _
                        orderByClause _
                    )

                    ' This forms the select part of the main query
                    cmdText = String.Format( _
                        "SELECT {0} {1} FROM ( {2} ) {3} {4} {5}", _
                        "", _
                        middleSelectRowNum, _
                        cmdText, _
                        subQueryAlias, _
                        "", _
                        "" _
                    )

                    ' The total query for filtering the records only for the page
                    cmdText = String.Format( _
                        "SELECT {0} {1} FROM ( {2} ) {3} {4} {5}", _
                        "", _
                        pageWrappingClauseForDataSources, _
                        cmdText, _
                        subQueryAlias, _
                        paginatedWhereClause, _
                        paginatedOrderByClause _
                    )

                End If

            Else


                ' Without paging, this inner query alone is returned with its DISTINCT, GROUP BY
                ' and ORDER BY. outerSelectClause and the row number layers are not used.
                cmdText = String.Format( _
                    "SELECT {0} {1} FROM {2} {3} {4} {5}", _
                    distinctTerm, _
                    innerSelectClause, _
                    fromClause, _
                    whereClause, _
                    groupByClause, _
                    orderByClause _
                )

                ' Paged shape: SELECT outer FROM ( SELECT middle, ROWNUM LANRODEX_ROW_NUMBER FROM (
                ' inner query with its ORDER BY ) sub ) sub WHERE row number in range ORDER BY row
                ' number. The final ORDER BY on the row number keeps the page in the inner sort
                ' order, because a wrapping SELECT without ORDER BY does not guarantee row order.
                If (count > 0) Then
                    ' Inner Select Statement -- Bottom Query
                    ' This query returns only the records which should 
                    ' be sent to the client. There is no need to send
                    ' all the records to the client

                    ' Cleanup select column - This removes the identifier from all columns
                    cmdText = String.Format( _
                        "SELECT {0} {1} FROM ( {2} ) {3} {4} {5}", _
                        "", _
                        middleSelectRowNum, _
                        cmdText, _
                        subQueryAlias, _
                        "", _
                        "" _
                    )

                    ' This forms the select part of the main query
                    cmdText = String.Format( _
                        "SELECT {0} {1} FROM ( {2} ) {3} {4} {5}", _
                        "", _
                        outerSelectClause, _
                        cmdText, _
                        subQueryAlias, _
                        paginatedWhereClause, _
                        paginatedOrderByClause _
                    )

                Else
                    ' Don't wrap with a double select for DB efficiency.
                End If
            End If
			
			Return cmdText

        End Function


    End Class
	
End Namespace
