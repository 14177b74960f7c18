Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Text
Imports System.Text.RegularExpressions

Imports MySql
Imports MySql.Data
Imports MySql.Data.MySqlClient


#Region "MySqlDynamicSqlAdapter class"

Namespace Data.SqlProvider
	''' <summary>
	''' Summary of MySqlDynamicSQLAdapter.
	''' </summary>
	Public MustInherit Class MySqlDynamicSQLAdapter
		Implements IRelationalDataAdapter

#Region "Constants"

		' SQL override templates
		Protected Const SQLRecordValuesNonPageSubQuery As String = "SELECT {0} {1} FROM ( {2} ) {3} {4} {5}"
		''' <summary>
		''' Placeholders: {0} DISTINCT or empty, {1} select list, {2} FROM source, {3} WHERE, {4}
		''' GROUP BY, {5} ORDER BY. Each clause must already carry its keyword.
		''' </summary>
		Protected Const SQLRecordValuesQuery As String = "SELECT {0} {1} FROM {2} {3} {4} {5}"
		''' <summary>
		''' Same as the plain query, but {1} is the row limit and the select list and the later
		''' clauses move up by one.
		''' </summary>
		Protected Const SQLRecordValuesTopQuery As String = "SELECT {0} {2} FROM {3} {4} {5} {6} LIMIT {1}"
		''' <summary>
		''' As the LIMIT template, with {3} a complete inner SELECT placed in parentheses and {4}
		''' its alias.
		''' </summary>
		Protected Const SQLRecordValuesTopSubQuery As String = "SELECT {0} {2} FROM ( {3} ) {4} {5} {6} LIMIT {1}"
		''' <summary>
		''' Selects every column of the inner query {2} under alias {3}, keeping the first {1} rows.
		''' </summary>
		Protected Const SQLRecordValuesNonPagedQuery As String = "SELECT {0} * FROM ( {2} ) {3} LIMIT {1}"


#End Region


		'''-------------------------------------------------------------------------------------
		''' <Summary>
		'''	Default constructor
		''' </Summary>
		'''-------------------------------------------------------------------------------------
		Protected Sub New()
			MyBase.New()
			' Initialize creates the generation arguments and metadata, so both are ready before
			' any query method is called.
			Initialize()
		End Sub

		'''--------------------------------------------------------------------------------
		''' <Summary>
		''' Intialization
		''' </Summary>
		'''--------------------------------------------------------------------------------
		Protected Sub Initialize()
			' Three separate argument objects with their own encoders are kept, so checksum and
			' internal settings set for one use never leak into another.
			Me._GenArgs = New SqlGenerationArgs()
			Me._GenArgs.Adapter = Me
			Me._GenArgs.Encoder = New SqlFragmentEncoder()
			Me._AdapterMetaData = New AdapterMetaData()

			' The internal checksum variant has its own encoder, used where the expanded key
			' builds the innermost select list.
			Me._GenArgsCheckSumInternal = New SqlGenerationArgs()
			Me._GenArgsCheckSumInternal.Adapter = Me
			Me._GenArgsCheckSumInternal.Encoder = New SqlFragmentEncoder()

			Me._GenArgsCheckSumExternal = New SqlGenerationArgs()
			Me._GenArgsCheckSumExternal.Adapter = Me
			Me._GenArgsCheckSumExternal.Encoder = New SqlFragmentEncoder()
		End Sub


#Region "DB Adapter Interface functions"

		'''------------------------------------------------------------------------------
		'''<Summary>
		'''
		'''</Summary>
		'''<param name="table"></param>
		'''<param name="join"></param>
		'''<param name="filter"></param>
		'''<returns></returns>
		'''------------------------------------------------------------------------------
		Public Overridable Function GetCount( _
		ByVal table As TableDefinition, _
		ByVal selection As SqlBuilderColumnSelection, _
		ByVal join As BaseFilter, _
		ByVal filter As BaseFilter) As Long Implements IRelationalDataAdapter.GetCount

			Dim tbls As New TableJoinList
			Dim joinx As FilterExpression
			If join IsNot Nothing Then
				joinx = join.ToSql(GenArgs, tbls)
			End If

			Dim whereClause As String = ""
			Dim wherex As FilterExpression
			If filter IsNot Nothing Then
				wherex = filter.ToSql(GenArgs, tbls)
				If wherex IsNot Nothing Then
					whereClause = wherex.Expression
				End If
			End If

			Dim subQueryAlias As String = ""
			' The alias comes from the same helper the FROM clause generator uses, so the count
			' wrapper and the FROM clause agree on it.
			subQueryAlias = RDbAdapterUtils.GetSubQueryAlias(table, AdapterMetaData.AdapterType)
			Dim tableAlias As String = RDbAdapterUtils.EncodeIdentifier(subQueryAlias, AdapterMetaData.AdapterType)

			Dim distinct As Boolean = False
			Dim selectClause As String = ""
			If selection IsNot Nothing Then
				' check to see if the distinct flag is going to make any
				' difference in the count.  If it is not pointless to count them all.
				Dim newselection As SqlBuilderColumnSelection = selection.Clone()
				newselection = newselection.Resolve(GenArgs, tbls)
				newselection.SetAllStatisticsOperations(SqlBuilderColumnOperation.OperationType.None)
				Dim distinctCheck As Boolean = RDbAdapterUtils.SelectedColumnsDistinct(table, selection, filter)
				' DISTINCT is dropped from the count only when the chosen columns are already
				' unique and no joined tables are involved. A join can repeat rows, so DISTINCT is
				' kept then.
				If distinctCheck AndAlso newselection.IsDistinct AndAlso tbls.Count() <= 0 Then
					newselection.IsDistinct = False
				End If

				' assign output aliases to columns
				Dim columnCount As Integer = 1
				' Each selected column gets a positional output alias so that the count wrapper
				' can refer to the inner columns by name.
				For Each [column] As SqlBuilderColumnOperation In newselection.Items
					If column.AliasInfo Is Nothing Then
						column.AliasInfo = New IdentifierAliasInfo()
					End If
					column.AliasInfo.ColumnOutputAlias = RDbAdapterUtils.GetColumnAlias(columnCount)
				Next
				selectClause = newselection.ToSql(Me.GenArgs, tbls)
				distinct = newselection.IsDistinct
			End If

			Dim fromClause As String
			fromClause = RDbAdapterUtils.EncodeFromClause(Me.GenArgs, table)
			fromClause = RDbAdapterUtils.GenerateJoinedFromClause(fromClause, tbls, Me.AdapterMetaData.AdapterType)

			' The count query takes the same filter, joins and selection as the value query, so
			' the total matches the rows that are paged.
			Dim cmdText As String = _
			RDbAdapterUtils.EncodeCountQuery(distinct, selectClause, fromClause, _
			whereClause, tableAlias, Me.AdapterMetaData.AdapterType)

			Dim reader As IDataReader = Nothing
			Dim cn As IDbConnection = Nothing

			Try
				' Every operation here runs on the connection and transaction already opened for
				' ConnectionName. No connection is opened or committed in this class.
				cn = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(Me.ConnectionName)
				Dim trans As IDbTransaction = SqlTransaction.GetExistingTransaction().GetADOTransaction(cn, False)
				Dim cmd As IDbCommand = SqlProvider.GetCommand(Nothing, cn)
				cmd.Transaction = trans
				cmd.CommandText = cmdText

				' A negative timeout setting leaves the provider's default command timeout in
				' place. 0 or more overrides it.
				If BaseClasses.Configuration.ApplicationSettings.Current.DbCommandTimeout >= 0 Then
					cmd.CommandTimeout = BaseClasses.Configuration.ApplicationSettings.Current.DbCommandTimeout
				End If

				Dim totalCount As Integer = 0
				Dim behavior As CommandBehavior = CommandBehavior.SingleResult Or CommandBehavior.SingleRow _
				 Or CommandBehavior.SequentialAccess

				reader = SqlTransaction.ExecuteReader(cmd, behavior)

				' With no row the count stays 0. A row holding NULL raises an error rather than
				' counting as zero.
				If reader.Read() Then
					Dim dbvalue As Object = reader.GetValue(0)

					If IsDBNull(dbvalue) Then
						dbvalue = Nothing
					End If

					If Not IsNothing(dbvalue) Then
						' CInt raises an overflow error for counts beyond the Integer range. It is
						' handled in the Catch below like any other failure.
						totalCount = CInt(dbvalue)
					Else
						Throw New Exception("The totalItems count was Nothing.")
					End If
				End If

				Return totalCount

			Catch e As Exception
				' The generated SQL is logged with the error so the failing statement can be rerun
				' by hand.
				Dim err = String.Format("Error in {0}.GetCount()" & vbCrLf & "Query: {1}", Me.GetType().ToString(), cmdText)
				BaseClasses.Utils.MiscUtils.LogApplicationEvent(err + vbCrLf + e.ToString(), EventLogEntryType.Warning, False)

				' Wrap the exception with one of our own
				Dim rex As Exception = _
				RDbAdapterUtils.ConvertDBException(cn, e, "", Me.AdapterMetaData.AdapterType)
				Throw rex

			Finally
				' The reader must be closed on every path. Otherwise the connection inside the
				' shared transaction stays busy for the next command.
				If reader IsNot Nothing AndAlso Not reader.IsClosed Then
					reader.Close()
				End If
			End Try

		End Function ' GetCount()


		''' <Summary>
		''' This works like GetRecordValues if fromDataSource is false, but treats the end result slightly
		''' differently if fromDataSource is true, a condition we expect when the call is coming indirectly
		''' from a list control bound to a data source.  It needs to be explained:
		'''
		''' We first do several things to the three column selections we were passed.
		'''
		''' A) If the table has a primary key and some former operations on the sql.  We
		'''		ask the former operations on the sql to fill the order by clause and we ask the
		'''			former operations on the sql to fill the group by clause.
		''' 	The following is applied to all three column selections
		'''				If entry fromDataSource is true, and CheckSumApplicable then complete the column selection with
		'''					with entries for the table's complete primary key, itself a candidate key for CheckSumApplicable.
		'''			In all cases:
		'''					Add the columns of the primary key, if there is one, to the column selection.
		'''					Add enough foreign key columns to the column selection requestedSelection so that we can join to
		'''						get the id expansion columns of the enumerated properites, like Project.CustomerNameSql.
		'''						As of this writing this is done only in the requestedSelection, not in the workingSelection,
		'''						or the distinctSelection.
		'''					Complete the workingSelection and distinct selection, as needed, so that it can be the group by
		'''						clause for all the select items in the final query.
		'''						As of this writing this is done for both the distinctSelection and the requestedSelection.  It would
		'''						not be necessary for the distinctSelection unless workingSelection or distinctSelection is has statistics
		'''						functions applied to any of its select items for a column that is not in the requestedSelection.
		'''
		''' The  workingSelection and distinctSelection:
		'''	of those column selections, then there are two things that can be done.  There are several rules that applied in all
		''' B) If we decide we do not need a subquery, we compute the distinct flag for the entire query:
		'''			If the workingSelection does not contain any operations that actually have to be done
		'''				in the second query and the distinctSelection flag is false then the entire query is not to be
		'''				considered distinct.
		'''			Otherwise use the distinct flag of whichever column selection is distinct.
		'''			If the query is to be distinct then the sort order is not allowed to contain extra columns.
		''' C) If we decide we do need a subquery (or two of them), then we compute their distinct flags as well as
		'''			the distinct flag of the entire query.
		'''			i. workingSelection--- its distinct flag will be false and it will contain the group by and sort columns.
		'''				However, if it performs a statistics function then StatsFunctionsApplied must be true.
		'''			ii. distinctSelection--- its distinct flag in the sub query will probably be true if we need a sub query
		'''				at all.  It will usually this if the workingSelection is not distinct and has a statistics function.
		'''				It will produce a group by clause of the requested selection list, so that the results will be distinct
		'''				as we required.  If there are no statistics functions, or if  uniqueColumn is true (There is sufficient
		'''				subset of the requested selection to guarantee distinct selection lists) then the distinctSelection is not
		'''				marked distinct, and no group by clause is generated for this sub query.
		'''
		''' Regardless we have to place the columns of primary key in the selection somewhere, and we have to place any foreign key
		''' columns in the selection so that getting joined data like Project.CustomerNameSql works.  These columns are add to both
		''' the workingSelection and the distinctSelection, if the later has any effect.
		'''
		''' B) We will not create a sub query
		''' The we generate sql with the requestedSelection list.  Then we add the group by clause and
		''' the sort order clause, with the workingSelection.  These clauses all come from the working selection
		''' and not the requestedSelection.
		''' C) We will create a sub query.
		''' Then generate sql with the requetedSelection as well as the select statistics
		''' using the subQueryAlias and depath values..
		'''
		''' </Summary>
		Public Overridable Function GetRecordValues( _
		 ByVal table As TableDefinition, _
		 ByVal requestedSelection As SqlBuilderColumnSelection, _
		 ByVal workingSelection As SqlBuilderColumnSelection, _
		 ByVal distinctSelection As SqlBuilderColumnSelection, _
		 ByVal join As BaseFilter, _
		 ByVal filter As BaseFilter, _
		 ByVal groupBy As GroupBy, _
		 ByVal sortOrder As OrderBy, _
		 ByVal startIndex As Integer, _
		 ByVal count As Integer, _
		 ByRef totalCount As Integer, _
		 ByVal fromDataSource As Boolean _
			 ) As ArrayList Implements IRelationalDataAdapter.GetRecordValues

			' Here we need to handle a number of special cases.
			'
			'	1. If no items of the request were wanted, totalCount will be returned as zero, and no records will be
			'		returned even though records might have been expected based on the count or the number of records
			'		that might match the filters.  So we try to handle this gracefully.
			'
			'  2. If requested records from beyond the end of the total count, we want to simply return no records, but we can
			'		do this without erroring by falso pretending no records matched the criteria.  However the totalCount
			'		should then be passed back as zero.  The calling routine will asume that we have only return the
			'		number of records asked for.
			'
			'	3.	If totalCount is less than zero, we hard set it to zero.
			'
			If count > 0 AndAlso totalCount <= 0 Then
				' A count is run only when a page size is given and the caller passed no positive
				' total. The new total flows back through the ByRef totalCount.
				totalCount = CInt(GetCount(table, distinctSelection, join, filter))
				' Example: startIndex 50 against a count of 40 asks for row 51, which is past the
				' end, so an empty list comes back and no value query is run.
				If startIndex + 1 > totalCount Then
					' These records have been deleted, return empty list
					Return New ArrayList(0)
				End If
				If totalCount = 0 Then
					' if the total count is already known to be zero, then don't issue a value query.
					Return New ArrayList(0)
				End If
			End If
			' A negative total passed in with count 0 is clamped to 0. Page size arithmetic below
			' treats 0 as unknown or empty, never as a negative row count.
			If totalCount < 0 Then
				totalCount = 0
			End If

			Dim values As ArrayList = GetRecordValuesEx( _
			table, requestedSelection, workingSelection, distinctSelection, _
			join, filter, groupBy, sortOrder, startIndex, count, totalCount, fromDataSource)

			If values Is Nothing Then
				values = New ArrayList()
			End If
			Return values

		End Function ' GetRecordValues()


		Protected Function GetRecordValuesEx( _
		 ByVal table As TableDefinition, _
		 ByVal requestedSelection As SqlBuilderColumnSelection, _
		 ByVal workingSelection As SqlBuilderColumnSelection, _
		 ByVal distinctSelection As SqlBuilderColumnSelection, _
		 ByVal join As BaseFilter, _
		 ByVal filter As BaseFilter, _
		 ByVal groupBy As GroupBy, _
		 ByVal sortOrder As OrderBy, _
		 ByVal startIndex As Integer, _
		 ByVal count As Integer, _
		 ByVal totalCount As Integer, _
		 ByVal fromDataSource As Boolean _
			 ) As ArrayList


			' Where does the grouping come in?
			' In the requested selection distinct works and is supported.
			' sorting works
			' In the workin selection sorting works
			' grouping works

			' If the requested selection is distinct, then the whole end result has to be distinct.
			' Selecting more distinct columns then distinct rows produces rows that are more distinct than the ones selected, but still
			' distinct on the selected.

			' All references implicitely to 'columns' below are to the sql columns, and not the BaseColumn.  Note that BaseColumn.Name returns the sql column name (from the database), not the base column name.

			' The Requested Select list and the working select list each contain a set of columns in an internal ordering defined for the table.
			' The working list includes the primary key column values and such.

			' The sort clause might contain columns that are not in either select list.
			' The groupBy contain might contain colums not in either select list.  For example suppose the user distincts on vendor and
			' and sorts by total billing, then in the distinct select list he would not want to include the total statistics column since that
			' would defeat the distinct.  Also he may want to group by city and order by total billing.  He should not be forced to
			' add the groupBy colum to the selection list or the order by column.  Note of course the vendor.totalbilling might be a different
			' value in different cities, but the group by city gives a set of values for vendor.totalbilling, which can be sorted.
			'
			' The select list or working select list  are not allowed to be empty.

			Dim c As Integer = startIndex + 1

			' startIndex must be 0 or more. c is the 1-based number of the first row wanted.
			If c < 1 Then
				Throw New ArgumentOutOfRangeException("pageIndex", c, Nothing)
			End If

			Dim needExpandedKey As Boolean = True
			needExpandedKey = False
			If Not BaseClasses.Configuration.ApplicationSettings.Current.SupportConcurrency Then
				needExpandedKey = False
			End If

			' If any of the three selections cannot carry a checksum, the expanded key is not
			' used.
			If Not requestedSelection.CheckSumApplicable() OrElse _
			 Not workingSelection.CheckSumApplicable() OrElse _
			 Not distinctSelection.CheckSumApplicable() Then
				needExpandedKey = False
			End If

			' Set when the rows before the requested page are read and skipped.
			Dim hasSubsetColumns As Boolean = False

			Dim newInnerSelection As SqlBuilderColumnSelection
			Dim newWorkingSelection As SqlBuilderColumnSelection
			Dim newRequestedSelection As SqlBuilderColumnSelection
			Dim newDistinctSelection As SqlBuilderColumnSelection
			Dim hasStats, distinct, useSubQuery As Boolean
			Dim query As String
			Dim result As ArrayList
			Dim useReverseSearch As Boolean = False

			useReverseSearch = False
			' Every selection is cloned before any alias or operation is changed, because the
			' steps below rewrite aliases in place several times. The caller's objects must stay
			' as they were passed.
			newRequestedSelection = requestedSelection.Clone()
			newWorkingSelection = workingSelection.Clone()
			newInnerSelection = workingSelection.Clone()
			newDistinctSelection = distinctSelection.Clone()
			Dim newDefaultSortOrder As BaseClasses.Data.OrderBy

			' If the final selection does not need to be distinct but does not allow null entries
			' then clear the working selection distinct flag.
			Dim uniqueColumn As Boolean

			uniqueColumn = RDbAdapterUtils.SelectedColumnsDistinct(table, workingSelection, filter)
			' When the working columns alone are already unique under this filter, DISTINCT cannot
			' remove rows. It is cleared on the copy only, and the caller's distinctSelection is
			' untouched.
			If uniqueColumn AndAlso distinctSelection.IsDistinct Then
				newDistinctSelection.IsDistinct = False
			End If

			Dim totCnt As Integer = totalCount

			' Determine the subQueryAlias by calling the method used by the from clause generator.
			Dim subQueryAlias As String = ""
			subQueryAlias = RDbAdapterUtils.GetSubQueryAlias(table, Me.AdapterMetaData.AdapterType)
			Dim tableAlias As String = RDbAdapterUtils.EncodeIdentifier(subQueryAlias, Me.AdapterMetaData.AdapterType)


			Dim tableHasUniqueColumns As Boolean = RDbAdapterUtils.TableHasUniqueColumns(table, Me.AdapterMetaData.AdapterType)
			useSubQuery = tableHasUniqueColumns
			If Not useSubQuery AndAlso distinctSelection.IsDistinct Then
				useSubQuery = True
			End If
			' If the total count is known to be small then don't use a subquery.
			If count = 0 Or totalCount <= count Then
				useSubQuery = False
			End If
			' Applies to a single aggregated column sorted by a GeoOrderBy, even when the page
			' would fit.
			If newRequestedSelection.Items IsNot Nothing AndAlso newRequestedSelection.Items.Length = 1 _
			 AndAlso newRequestedSelection.Items(0).Operation <> SqlBuilderColumnOperation.OperationType.None _
			 AndAlso TypeOf sortOrder Is GeoOrderBy Then
				' This results in an incorrect calculation of the total. So force it to always use the subselect.
				useSubQuery = True
			End If


			Dim joinx As FilterExpression
			Dim tbls As New TableJoinList
			Dim wherex As FilterExpression

			If join IsNot Nothing Then
				joinx = join.ToSql(GenArgs, tbls)
			End If

			Dim whereClause1 As String = ""
			If filter IsNot Nothing Then
				wherex = filter.ToSql(GenArgs, tbls)
				If wherex IsNot Nothing Then
					whereClause1 = wherex.Expression
				End If
			End If

			hasStats = False
			' Check the statistics flags and potentially enforce use of the subquery
			For Each op As SqlBuilderColumnOperation In newWorkingSelection.Items
				If op.Operation = SqlBuilderColumnOperation.OperationType.Sum _
				 OrElse op.Operation = SqlBuilderColumnOperation.OperationType.Count _
				 OrElse op.Operation = SqlBuilderColumnOperation.OperationType.Average _
				 OrElse op.Operation = SqlBuilderColumnOperation.OperationType.Min _
				 OrElse op.Operation = SqlBuilderColumnOperation.OperationType.Max Then
					hasStats = True
					Exit For
				End If
			Next
			' Statistics over joined tables for a data source always use the subquery, so the
			' grouping happens on the joined rows before the outer aggregate.
			If fromDataSource And tbls.Count() > 0 And hasStats Then
				useSubQuery = True
			End If

			'if any statistics operations are needed
			If hasStats Or fromDataSource Then
				' Statistics or a data-source call never use the checksum-expanded key. The
				' branches below then always take the GenArgs path.
				needExpandedKey = False
			End If

			If useSubQuery Then

				' We are preforming a distinct query, and using uniqueColumn = false
				' which means that the grouping has already assured that the rows in the
				' final selection were grouped to be distinct.
				' so requestedSelection.IsDistinct = false

				Dim groupBySelectClause As String = ""
				Dim selectClauseInner As String = ""
				Dim selectClauseMiddle As String = ""
				Dim selectClauseOuter As String = ""
				Dim fromClause As String = ""
				Dim selectClauseTmp As String = ""
				Dim fromClauseTmp As String = ""
				Dim whereClauseTmp As String = ""

				Dim groupByTmp As String = ""

				' We always create this "working" query which no matter what is going to have to have a GROUP BY clause, since
				' all of the select columns not used as group by clauses are used as sort keys, contain complex arithmetic, or have
				' statistics functions applied to them (Sum, Count, or Average).  The GROUP BY columns are used for  the original
				' selected columns without statistical functions.

				fromClause = RDbAdapterUtils.EncodeFromClause(Me.GenArgs, table)
				Dim newAnotherAlias As Integer = 1
				For Each col As SqlBuilderColumnOperation In newWorkingSelection.Items
					' Create a column list consisting only of columns of the inner query.
					Dim newAlias As New IdentifierAliasInfo()
					newAlias.ColumnOutputAlias = RDbAdapterUtils.GetColumnAlias(newAnotherAlias)
					col.AliasInfo = newAlias
				Next

				Dim workingSelColumn As SqlBuilderColumnOperation
				' Each requested column is pointed at its working column's output alias inside the
				' subquery. A data-source call keeps the caller's alias object, so that object is
				' changed in place.
				For Each col As SqlBuilderColumnOperation In newRequestedSelection.Items
					workingSelColumn = newWorkingSelection.GetColumn(col.Column)
					Dim als As IdentifierAliasInfo
					If fromDataSource Then
						als = col.AliasInfo
					Else
						als = New IdentifierAliasInfo()
					End If
					als.CurrentColumnAlias = workingSelColumn.AliasInfo.ColumnOutputAlias
					als.CurrentTableAlias = subQueryAlias
					col.AliasInfo = als
					' With an explicit GROUP BY the requested columns lose their own aggregate,
					' because the grouping already happens in the inner queries.
					If groupBy IsNot Nothing AndAlso groupBy.Items.Length > 0 Then
						col.Operation = SqlBuilderColumnOperation.OperationType.None
					End If
				Next
				Dim finalSelectDistinct As Boolean = False

				' .....ToSql should return with errorDetected = True
				' when applied to a sort column that can not be determined unique.

				' First produce the outermoset select list (qry)
				If needExpandedKey Then
					' The outer list is rendered while the columns still carry their operations.
					' The same columns are then rendered again without them for the step that only
					' cuts the page.
					selectClauseOuter = newRequestedSelection.ToSql(Me.GenArgsCheckSumExternal, tbls)
				Else
					selectClauseOuter = newRequestedSelection.ToSql(Me.GenArgs, tbls)
				End If

				' Erase any references of the given columns to a selectview for a table
				' It must be a base select query.
				For Each col As SqlBuilderColumnOperation In newRequestedSelection.Items
					col.Operation = SqlBuilderColumnOperation.OperationType.None
				Next

				Dim outerSelectDistinct As Boolean = False

				' Next produce the requested select list without its operations
				If needExpandedKey Then
					selectClauseTmp = newRequestedSelection.ToSql(Me.GenArgsCheckSumExternal, tbls)
				Else
					selectClauseTmp = newRequestedSelection.ToSql(Me.GenArgs, tbls)
				End If


				' Erase any references of the given columns to a selectview for a table
				' It must be a base select query.
				For Each col As SqlBuilderColumnOperation In newRequestedSelection.Items
					' The table alias is cleared after both lists are rendered, so later lookups
					' on these columns are not tied to the subquery alias.
					col.AliasInfo.CurrentTableAlias = Nothing
				Next

				Dim defaultSortKeysRequired As Boolean = False
				If table.DefaultSort IsNot Nothing AndAlso table.DefaultSort.Items.Length > 0 Then
					For Each cs As OrderByItem In table.DefaultSort.Items
						' If some defaultSortKeyColumn is not, for some reason, not in the select
						' List then don't used it.
						defaultSortKeysRequired = True
						' Default sort keys are used only when every one of them is in the
						' requested selection. A caller sort on a data-source call also turns them
						' off.
						If (newRequestedSelection.GetColumn(cs.Column) Is Nothing _
						 OrElse (fromDataSource AndAlso sortOrder IsNot Nothing AndAlso sortOrder.Items.Length > 0)) Then
							defaultSortKeysRequired = False
							Exit For
						End If
					Next
				End If

				' Next produce the list (tmp2) used for middle query.
				' Tmp2 does not requirethat its sort keys be included in the selectviews
				' If the new working query is distinct, then we also have to add its sort keys
				' to the selection list.  For a distinct selection, on the last query step, we
				' have to verify that the sortkeys are in the selection list, anyhow, if the
				' same query is used for counting, then we have to add the sort keys for
				' count queries too.  But for the new working query, all references to sort
				' keys must be asserted to be in the selection list.

				' subQuery Pass 3 creates newGroupBy
				Dim passThreeGroupBy As GroupBy = Nothing
				If groupBy IsNot Nothing Then
					passThreeGroupBy = CType(groupBy.Clone(), GroupBy)
				End If

				If passThreeGroupBy Is Nothing Then
					passThreeGroupBy = New GroupBy(True, True)
				Else
					passThreeGroupBy = CType(passThreeGroupBy.Resolve(GenArgs, tbls), GroupBy)
				End If

				' subQuery Pass 4 creates newDefaultSortOrder, or requires that defaultsort be referenced.
				newDefaultSortOrder = Nothing
				' A read-only caller sort is copied as it is. Otherwise default sort columns not
				' already present are appended as tie-breakers after the caller's columns.
				If sortOrder IsNot Nothing AndAlso sortOrder.Items.Length > 0 Then
					If sortOrder.IsReadOnly Then
						newDefaultSortOrder = CType(sortOrder.Clone(), OrderBy)
					Else
						newDefaultSortOrder = CType(sortOrder.Clone(), OrderBy)
						If defaultSortKeysRequired Then
							For Each defaultOrderByItem As OrderByItem In CType(table.DefaultSort.Clone(), OrderBy).Items
								If newDefaultSortOrder.GetColumn(defaultOrderByItem.Column) Is Nothing Then
									newDefaultSortOrder.AddColumn(defaultOrderByItem.Column, defaultOrderByItem.AliasInfo, defaultOrderByItem.OrderDirection)
								End If
							Next defaultOrderByItem
						End If
					End If
				ElseIf defaultSortKeysRequired Then
					newDefaultSortOrder = CType(table.DefaultSort.Clone(), OrderBy)
				End If

				' An empty order object is used when no sort applies, so ToSql below always has an
				' object to render.
				If newDefaultSortOrder Is Nothing Then
					newDefaultSortOrder = New OrderBy(True, False)
				Else
					newDefaultSortOrder = CType(newDefaultSortOrder.Resolve(GenArgs, tbls), OrderBy)
				End If

				' For a distinct result, up to three sortable working columns not yet sorted on
				' are appended in ascending order. This keeps paging stable without adding every
				' column.
				If newDistinctSelection.IsDistinct Then
					newWorkingSelection = newWorkingSelection.Resolve(GenArgs, tbls)
					If Not newDefaultSortOrder.IsReadOnly Then
						Dim cntColKey As Integer = 0
						For Each [column] As SqlBuilderColumnOperation In newWorkingSelection.Items
							If [column].Column.IsValuesSortable(AdapterMetaData) AndAlso newDefaultSortOrder.GetColumn([column].Column) Is Nothing Then
								Dim newColumn As IdentifierAliasInfo = Nothing
								If [column].AliasInfo IsNot Nothing Then
									newColumn = New IdentifierAliasInfo()
									newColumn.CurrentTableAlias = [column].AliasInfo.CurrentTableAlias
								End If
								newDefaultSortOrder.AddColumn([column].Column, newColumn, OrderByItem.OrderDir.Asc)
								cntColKey = cntColKey + 1
								If cntColKey >= 3 Then
									Exit For
								End If
							End If
						Next [column]
					End If
					' We add the sort columns to the selection list if it is distinct
					' Make sure the the order by keys --- these are sortable is the
					' Select statements
					For Each defaultOrderByItem As OrderByItem In newDefaultSortOrder.Items
						If newWorkingSelection.GetColumn(defaultOrderByItem.Column) Is Nothing Then
							newWorkingSelection.AddColumn(defaultOrderByItem.Column, defaultOrderByItem.AliasInfo, SqlBuilderColumnOperation.OperationType.None)
						End If
					Next
				Else
					' Without DISTINCT, and outside a data-source call, all default sort columns
					' are appended ascending, whatever their direction in the table's default
					' sort, and they are also made part of the working selection.
					If Not fromDataSource Then
						If Not newDefaultSortOrder.IsReadOnly Then
							Dim sortDefaultOrderBy As BaseClasses.Data.OrderBy = table.DefaultSort
							For Each defaultOrderByItem As OrderByItem In sortDefaultOrderBy.Items
								If newDefaultSortOrder.GetColumn(defaultOrderByItem.Column) Is Nothing Then
									newDefaultSortOrder.AddColumn(defaultOrderByItem.Column, CType(Nothing, IdentifierAliasInfo), OrderByItem.OrderDir.Asc)
								End If
							Next

							For Each defaultOrderByItem As OrderByItem In newDefaultSortOrder.Items
								If newWorkingSelection.GetColumn(defaultOrderByItem.Column) Is Nothing Then
									newWorkingSelection.AddColumn(defaultOrderByItem.Column, defaultOrderByItem.AliasInfo, SqlBuilderColumnOperation.OperationType.None)
								End If
							Next
						End If
					End If
				End If

				distinct = newDistinctSelection.IsDistinct

				' If the results in is not in sorted order then we will have a second working query, called
				' newInnerSelection (is this used only when we need to reset the value.
				Dim middleSelectDistinct As Boolean = False
				' On a data-source call the middle select regroups the inner rows. The caller's
				' grouping is copied so that the original GroupBy object is not changed.
				If fromDataSource Then
					' The primary key columns are already in the selection if it is tested.
					Dim gby As New GroupBy(passThreeGroupBy.ExpandForeignKeyColums, passThreeGroupBy.IsCaseInSensitive)
					gby.AddColumns(CType(passThreeGroupBy.Clone(), GroupBy))

					Dim matchingColumn As SqlBuilderColumnOperation
					For Each col As SqlBuilderColumnOperation In newWorkingSelection.Items
						If col.AliasInfo Is Nothing Then
							col.AliasInfo = New IdentifierAliasInfo()
						End If
						matchingColumn = newRequestedSelection.GetColumn(col.Column)
						If matchingColumn IsNot Nothing AndAlso matchingColumn.AliasInfo IsNot Nothing _
						 AndAlso Not String.IsNullOrEmpty(matchingColumn.AliasInfo.CurrentColumnAlias) Then
							' A working column reuses the requested column's alias as its output
							' name, so the record reader finds the values under the names it
							' expects.
							col.AliasInfo.ColumnOutputAlias = matchingColumn.AliasInfo.CurrentColumnAlias
						End If
						col.AliasInfo.CurrentColumnAlias = RDbAdapterUtils.GetColumnAlias(newAnotherAlias)
						col.AliasInfo.CurrentTableAlias = subQueryAlias
					Next

					' Assign aliases to the middle list select
					selectClauseMiddle = newWorkingSelection.ToSql(Me.GenArgs, tbls)

					' it turns out we should ask the tables for a group by clause
					' instead of asking out statistics selection with nothing to group by.
					' .....ToSql should return with errorDetected = True
					' when applied to a group By column that can not be determined unique.

					For Each col As GroupByItem In gby.Items
						matchingColumn = newWorkingSelection.GetColumn(col.Column)
						col.AliasInfo = New IdentifierAliasInfo()
						If matchingColumn IsNot Nothing AndAlso matchingColumn.AliasInfo IsNot Nothing Then
							col.AliasInfo.CurrentTableAlias = matchingColumn.AliasInfo.CurrentTableAlias
							col.AliasInfo.CurrentColumnAlias = matchingColumn.AliasInfo.CurrentColumnAlias
						End If
					Next
					groupByTmp = gby.ToSql(Me.GenArgs, tbls)

					' Now set the selectClauseOuter columns
					If count > 0 Then
						For Each defaultOrderByItem As OrderByItem In newDefaultSortOrder.Items
							matchingColumn = newWorkingSelection.GetColumn(defaultOrderByItem.Column)
							If matchingColumn IsNot Nothing AndAlso matchingColumn.AliasInfo IsNot Nothing Then
								defaultOrderByItem.AliasInfo = New IdentifierAliasInfo()
								defaultOrderByItem.AliasInfo.CurrentColumnAlias = matchingColumn.AliasInfo.CurrentColumnAlias
								defaultOrderByItem.AliasInfo.CurrentTableAlias = subQueryAlias
								defaultOrderByItem.OperationType = matchingColumn.Operation
							End If
						Next
					Else
						For Each defaultOrderByItem As OrderByItem In newDefaultSortOrder.Items
							Dim col As SqlBuilderColumnOperation = newRequestedSelection.GetColumn(defaultOrderByItem.Column)
							If col IsNot Nothing AndAlso col.AliasInfo IsNot Nothing Then
								defaultOrderByItem.AliasInfo = New IdentifierAliasInfo()
								defaultOrderByItem.AliasInfo.CurrentColumnAlias = col.AliasInfo.CurrentColumnAlias
								defaultOrderByItem.AliasInfo.CurrentTableAlias = subQueryAlias
								defaultOrderByItem.OperationType = col.Operation
							End If
						Next
					End If

					' Definition of working selection list:
					' 1. We only add columns that have a statistis function.
					' Since MySql does not allow any elements of the working list to be null
					' , we then add a first column if the select list would be otherwise empty.
					' Earlier selections of the recordValues are used to obtain this column.
					'
					' 2. We add the primary key columns if it is defined as a group by column
					' If the group by clause contains a column that has a statistics function applied
					' to it, then the primary key is ignored from the this selection, and made part of
					' the next selection list.
					'
					' 3. The outer selection list contains only statistic functions applies to columns.
					'
					' 4. We also add the select statistics columns for items in the modelView.
					' And they should be added in the same order to the working list, as to the requested list.

					' These are columns that the outer sql statement will use
					' The later select list just has the primary key columns
					' The earlier select list has the avg(...) columns.

					Dim hash As Hashtable = New Hashtable  ' to hash columns key by strings unknown
					Dim computeOtherSumColumns As ArrayList = New ArrayList

					' Each table that has an aggregated column contributes its primary key
					' columns, or all sortable columns if it has none, to the inner select.
					' Hashtable.Add throws on a key already present, so each key column can be
					' added only once.
					For Each col As SqlBuilderColumnOperation In newInnerSelection.Items
						If col.Operation = SqlBuilderColumnOperation.OperationType.Average _
						   OrElse col.Operation = SqlBuilderColumnOperation.OperationType.Count _
						   OrElse col.Operation = SqlBuilderColumnOperation.OperationType.Max _
						   OrElse col.Operation = SqlBuilderColumnOperation.OperationType.Min _
						   OrElse col.Operation = SqlBuilderColumnOperation.OperationType.Sum Then

							Dim w As TableDefinition = col.Column.TableDefinition
							Dim innerAliasInfo As IdentifierAliasInfo
							If col.AliasInfo IsNot Nothing Then
								innerAliasInfo = CType(col.AliasInfo.Clone(), IdentifierAliasInfo)
								innerAliasInfo.CurrentColumnAlias = ""
								innerAliasInfo.ColumnOutputAlias = ""
							Else
								innerAliasInfo = New IdentifierAliasInfo(subQueryAlias, "")
							End If
							If w.IsHasPrimaryKey Then
								For Each pk As BaseColumn In w.PrimaryKey.Columns
									hash.Add(pk, innerAliasInfo)
								Next
							Else
								For Each tbl As BaseColumn In w.Columns
									If tbl.IsValuesSortable(Me._AdapterMetaData) Then
										hash.Add(tbl, innerAliasInfo)
									End If
								Next
							End If
							' A statistics function over a star column cannot be produced as a
							' plain inner column. Such columns are collected and removed after the
							' loop, since removing inside the loop would change the list being
							' enumerated.
							If col.Column.ColumnType = BaseColumn.ColumnTypes.Star Then
								computeOtherSumColumns.Add(col)
							End If
						End If
					Next

					' Now physically remove any columns tagged as having a stats function called with
					' a ColumnType of Star
					If computeOtherSumColumns.Count > 0 Then
						For Each starColumn As SqlBuilderColumnOperation In computeOtherSumColumns
							newInnerSelection.RemoveColumn(starColumn.Column)
						Next
					End If

					' Clear the operation type of the working list, and put the correct column name into
					' the output column
					For Each col As SqlBuilderColumnOperation In newInnerSelection.Items
						Dim workingColumn As SqlBuilderColumnOperation = newWorkingSelection.GetColumn(col.Column)
						If workingColumn IsNot Nothing Then
							col.AliasInfo.ColumnOutputAlias = workingColumn.AliasInfo.CurrentColumnAlias
						End If
						col.Operation = SqlBuilderColumnOperation.OperationType.None
					Next

					' For Concommintant Columns for a distinct function we add the statistical columns to
					' Also add them

					For Each col As SqlBuilderColumnOperation In newDistinctSelection.Items
						Dim found As Boolean = False
						For Each wrkCol As SqlBuilderColumnOperation In newWorkingSelection.Items
							If col.Column.ColumnType = wrkCol.Column.ColumnType AndAlso col.Column.InternalName = wrkCol.Column.InternalName AndAlso col.Column.PhysicalTableAlias = wrkCol.Column.PhysicalTableAlias Then
								found = True
								Exit For
							End If
						Next
						If Not found Then
							Dim innerAliasInfo As IdentifierAliasInfo

							If col.AliasInfo Is Nothing Then
								innerAliasInfo = New IdentifierAliasInfo(col.Column.PhysicalTableAlias, "")
							Else
								innerAliasInfo = col.AliasInfo
								innerAliasInfo.CurrentColumnAlias = ""
								innerAliasInfo.ColumnOutputAlias = ""
							End If
							newInnerSelection.AddColumn(col.Column, innerAliasInfo, SqlBuilderColumnOperation.OperationType.None)
						End If
					Next

					Dim hashEnumerator As IDictionaryEnumerator = hash.GetEnumerator
					Do While hashEnumerator.MoveNext
						' Exclude any columns that the table column is already present.
						Dim originalColumn As BaseColumn = CType(CType(hashEnumerator.Key, BaseColumn).Clone(), BaseColumn)
						originalColumn.Number = originalColumn.Number + Short.Parse("1")
						Dim match As Boolean = False
						For Each col As SqlBuilderColumnOperation In newInnerSelection.Items
							If originalColumn.ColumnType = col.Column.ColumnType AndAlso originalColumn.InternalName = col.Column.InternalName Then
								If hashEnumerator.Value Is Nothing AndAlso col.AliasInfo Is Nothing Then
									' Matching when a primary key column and the table is present with no alias with matches that column
									If originalColumn.PhysicalTableAlias = col.Column.PhysicalTableAlias Then
										match = True
										Exit For
									Else
										Continue For
									End If
								ElseIf Not (Not hashEnumerator.Value Is Nothing And col.AliasInfo Is Nothing) Then
									' to match it, both must be null or neither
									If hashEnumerator.Value Is Nothing _
									 AndAlso Not col.AliasInfo Is Nothing Then
										Continue For
									End If
									If (CType(hashEnumerator.Value, IdentifierAliasInfo).CurrentTableAlias = col.AliasInfo.CurrentTableAlias _
									AndAlso Not String.IsNullOrEmpty(col.AliasInfo.CurrentTableAlias)) Then
										match = True
										Exit For
									ElseIf CType(hashEnumerator.Value, IdentifierAliasInfo).CurrentTableAlias _
									 = col.AliasInfo.CurrentTableAlias _
									 AndAlso String.IsNullOrEmpty(col.AliasInfo.CurrentTableAlias) _
									 AndAlso originalColumn.PhysicalTableAlias = col.Column.PhysicalTableAlias Then
										match = True
										Exit For
									End If
								End If
							End If
						Next
						' A key column not already in the inner list is added, with its aliases
						' cleared so that they are assigned again when rendered.
						If Not match Then
							' Add in any other columns needed to compute sums in the multiquery methods.
							'
							Dim innerAliasInfo As IdentifierAliasInfo
							If hashEnumerator.Value IsNot Nothing Then
								innerAliasInfo = CType(hashEnumerator.Value, IdentifierAliasInfo)
								innerAliasInfo.ColumnOutputAlias = ""
								innerAliasInfo.CurrentColumnAlias = ""
							Else
								innerAliasInfo = New IdentifierAliasInfo()
								innerAliasInfo.CurrentTableAlias = originalColumn.PhysicalTableAlias
							End If
							newInnerSelection.AddColumn(originalColumn, innerAliasInfo, SqlBuilderColumnOperation.OperationType.None)
						End If
					Loop ' (Dim hashEnumerator As IDictionaryEnumerator )

					' Now assure that the sort criteria are represented in a group by clause
					For Each innerColumn As SqlBuilderColumnOperation In newInnerSelection.Items
						Dim groupByTableAlias As String = ""

						If innerColumn.AliasInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(innerColumn.AliasInfo.CurrentTableAlias) Then
							groupByTableAlias = innerColumn.AliasInfo.CurrentTableAlias
						End If

						If passThreeGroupBy.GetColumn(innerColumn.Column, groupByTableAlias) Is Nothing Then
							passThreeGroupBy.AddColumn(innerColumn.Column, innerColumn.AliasInfo)
						End If
					Next

					selectClauseInner = newInnerSelection.ToSql(Me.GenArgs, tbls)

					' Duplicate the columns with the correct aliases.
					' Zero out the output alias, becuase it is used as a flag later.
					For Each col As GroupByItem In passThreeGroupBy.Items
						If col.AliasInfo Is Nothing Then
							col.AliasInfo = New IdentifierAliasInfo()
						End If
						If String.IsNullOrEmpty(col.AliasInfo.CurrentTableAlias) Then
							col.AliasInfo.CurrentTableAlias = col.Column.PhysicalTableAlias
						End If
						col.AliasInfo.ColumnOutputAlias = ""
						col.AliasInfo.CurrentColumnAlias = ""

					Next
				Else
					' Set the output columns numbers
					For Each [column] As SqlBuilderColumnOperation In newWorkingSelection.Items
						If [column].AliasInfo Is Nothing Then
							Dim newAliasInfo As IdentifierAliasInfo = New IdentifierAliasInfo()
							newAliasInfo.ColumnOutputAlias = RDbAdapterUtils.GetColumnAlias(newAnotherAlias)
							[column].AliasInfo = newAliasInfo
						Else
							If [column].AliasInfo.ColumnOutputAlias Is Nothing OrElse [column].AliasInfo.ColumnOutputAlias.Trim() = "" Then
								[column].AliasInfo.ColumnOutputAlias = RDbAdapterUtils.GetColumnAlias(newAnotherAlias)
							End If
						End If
					Next
					If needExpandedKey Then
						selectClauseInner = newWorkingSelection.ToSql(Me.GenArgsCheckSumInternal, tbls)
					Else
						selectClauseInner = newWorkingSelection.ToSql(Me.GenArgs, tbls)
					End If

					' Now erase any references of the given columns to the select columns
					' but  substituting the subquery for the view selector from the table.
					' It must be a base select query.
					For Each [column] As SqlBuilderColumnOperation In newWorkingSelection.Items
						[column].AliasInfo.CurrentColumnAlias = [column].AliasInfo.ColumnOutputAlias
						[column].AliasInfo.ColumnOutputAlias = ""
						[column].AliasInfo.CurrentTableAlias = subQueryAlias
						[column].Operation = SqlBuilderColumnOperation.OperationType.None
					Next
					If needExpandedKey Then
						selectClauseMiddle = newWorkingSelection.ToSql(Me.GenArgsCheckSumExternal, tbls)
					Else
						selectClauseMiddle = newWorkingSelection.ToSql(Me.GenArgs, tbls)
					End If

					' Now ask the tables for any group by clause columns
					' they reuq
					For Each col As GroupByItem In passThreeGroupBy.Items
						' Group columns from this table take the working column's table alias, so
						' the working selection must contain every such group column.
						Dim matchingColumn As SqlBuilderColumnOperation = newWorkingSelection.GetColumn(col.Column)
						col.AliasInfo = New IdentifierAliasInfo()
						If Not (String.Equals(col.Column.TableDefinition.TableCodeName, table.TableCodeName, StringComparison.InvariantCultureIgnoreCase)) Then
							col.AliasInfo.CurrentTableAlias = col.Column.PhysicalTableAlias

						Else
							col.AliasInfo.CurrentTableAlias = matchingColumn.AliasInfo.CurrentTableAlias
						End If

					Next
				End If

				groupBySelectClause = passThreeGroupBy.ToSql(Me.GenArgs, tbls)

				' Outside a data-source call the sort items are bound to the working columns'
				' aliases. This needs every sort column to be in the working selection, which was
				' ensured above.
				If Not fromDataSource Then
					' This selects the actual sort order clause from newWorkingSelection
					For Each defaultOrderByItem As OrderByItem In newDefaultSortOrder.Items
						Dim col As SqlBuilderColumnOperation = newWorkingSelection.GetColumn(defaultOrderByItem.Column)
						defaultOrderByItem.AliasInfo = New IdentifierAliasInfo()
						defaultOrderByItem.AliasInfo.CurrentColumnAlias = col.AliasInfo.CurrentColumnAlias
						defaultOrderByItem.AliasInfo.CurrentTableAlias = col.AliasInfo.CurrentTableAlias
					Next
				End If

				fromClauseTmp = newDefaultSortOrder.ToSql(Me.GenArgs, tbls)

				' If this is not the first record, the sort order is reversed so that the
				' records before the requested page can be cut off; the rows are turned
				' back after reading.
				If c > 1 Then
					' From the second row on, the middle query keeps the first totalItems rows in
					' forward order. The outer query then takes the last pageSize of them with
					' this reversed order, and the list is reversed back after reading.
					' fromClauseTmp was rendered before this call, so it keeps the forward order
					' and whereClauseTmp gets the reversed one.
					newDefaultSortOrder.Reverse()
					whereClauseTmp = newDefaultSortOrder.ToSql(Me.GenArgs, tbls)
					useReverseSearch = True
				End If

				' Joins collected while rendering filters and columns are added to the FROM clause
				' only now, so every table referenced so far is included.
				fromClause = RDbAdapterUtils.GenerateJoinedFromClause(fromClause, tbls, Me.AdapterMetaData.AdapterType)

				' Worked example for the page bounds: startIndex 20, count 10 and totalCount 100
				' give c = 21, totalItems = 30 and pageSize = min(100 - 21 + 1, 10) = 10. On a
				' short last page, totalCount 25 gives pageSize = min(5, 10) = 5 while totalItems
				' stays 30, so the reversed LIMIT 5 still picks rows 21 to 25.
				Dim totalItems As Integer = c + count - 1
				Dim pageSize As Integer = Math.Min(totalCount - c + 1, count)

				totCnt = pageSize
				' fromClauseTmp carries the forward ORDER BY and whereClauseTmp the reversed one.
				' They land in the orderByClause and reversedOrderByClause parameters. finalSelectDistinct,
				' outerSelectDistinct and middleSelectDistinct are always False here, so the final and middle
				' selects are never marked DISTINCT. Only the inner one follows distinct.
				query = Me.GeneratePageingQuery(selectClauseOuter, finalSelectDistinct, selectClauseInner, distinct, selectClauseMiddle, middleSelectDistinct, selectClauseTmp, outerSelectDistinct, fromClause, whereClause1, groupBySelectClause, fromClauseTmp, whereClauseTmp, tableAlias, totalItems, totCnt, groupByTmp)
			Else '// subQueryNotNeeded


				' Assign the results selection list to the same as the requested list.
				' If we needed to use a subquery then this would have occured within at the middle
				' query.
				If fromDataSource Then
					' A data-source call reads back the working selection, which includes the key
					' columns added for it.
					newRequestedSelection = newWorkingSelection
				End If

				Dim newGroupBy1 As GroupBy = groupBy
				Dim newSortOrder As OrderBy = Nothing
				If sortOrder IsNot Nothing AndAlso sortOrder.Items.Length > 0 Then
					newSortOrder = CType(sortOrder.Clone(), OrderBy)
				End If

				' The single query is distinct if either the requested selection or the distinct
				' selection asks for it.
				distinct = newRequestedSelection.IsDistinct Or newDistinctSelection.IsDistinct

				' We need to generate a default sortOrdr for the selection.
				If Not fromDataSource Then
					' A default sort is built only from default sort columns that are in the
					' requested selection. For a distinct query the new order object gets Not
					' distinct, so it is not locked as read-only.
					If newSortOrder Is Nothing OrElse (newSortOrder.Items.Length = 0 And Not newSortOrder.IsReadOnly) Then
						If table.DefaultSort IsNot Nothing AndAlso table.DefaultSort.Items.Length > 0 Then
							For Each defaultOrderByItem As OrderByItem In table.DefaultSort.Items
								Dim col As SqlBuilderColumnOperation = newRequestedSelection.GetColumn(defaultOrderByItem.Column)
								If col IsNot Nothing Then
									If newSortOrder Is Nothing Then
										newSortOrder = New OrderBy(Not distinct, False)
									End If
									newSortOrder.AddColumn(col.Column, defaultOrderByItem.OrderDirection)
								End If
							Next
						End If
					End If
				End If
				' A page after the first that asks for statistics without a GROUP BY cannot take
				' its totals from LIMIT on the aggregate itself. So the totals are built from row
				' ranges in CreateSumNonPagedQuery instead.
				If c > 1 AndAlso newRequestedSelection.IsHasStatisticsOperations() AndAlso groupBy Is Nothing Then

					' We need to perform a two level sub-select to properly handle the operation.
					Dim selectClause As String = ""
					Dim commandText As String = ""
					Dim selectClauseCols As String = ""
					Dim fromClause As String = ""
					Dim orderByClauseCols As String = ""
					Dim groupByClause As String = ""
					Dim orderByClause As String = ""

					Dim start As Integer
					Dim noQueryCount As Integer

					' STEP (1) Create line for Step 1)

					For Each selectedColumn As SqlBuilderColumnOperation In newRequestedSelection.Items
						Dim columnAliasInfo As New IdentifierAliasInfo
						columnAliasInfo.CurrentColumnAlias = BaseTable.GetUniqueTableAlias(selectedColumn.Column)
						columnAliasInfo.CurrentTableAlias = subQueryAlias
						selectedColumn.AliasInfo = columnAliasInfo
					Next

					' Project.ToSql cols but with CurrentColumnAlias, and FromTableAlias alternate for aliases are the long
					' unique table alias
					selectClause = newRequestedSelection.ToSql(Me.GenArgs, tbls)

					' STEP (2)Create line for step 2) (commandText1)
					' Generates
					' SELECT max([familyName]) as [xzf_Vendor_Core], max([vendorNumber]) as [xzi_Vendor_Core], [primaryKey]
					For Each selectedColumn As SqlBuilderColumnOperation In newWorkingSelection.Items
						Dim columnAliasInfo As New IdentifierAliasInfo
						columnAliasInfo.ColumnOutputAlias = BaseTable.GetUniqueTableAlias(selectedColumn.Column)
						selectedColumn.AliasInfo = columnAliasInfo
					Next
					selectClauseCols = newWorkingSelection.ToSql(Me.GenArgs, tbls)

					' STEP (3)  Create line for step3)
					' Generates
					' SELECT -[familySysName], -[vendorNumber], [primaryKey] FROM ( line2 ) as [3_xz0]
					' Notice that the alias info table name here is the outer most alias since we do not refer to the innermost alias
					' for naming the columns from this selection command.  The alias info column name is the long unique table alias
					' established above.
					For Each selectedColumn As SqlBuilderColumnOperation In newWorkingSelection.Items
						' Only numeric columns get Negate. Other types keep their value in the
						' negated list, so their position in both halves of the UNION stays the
						' same.
						If DataTypes.IsTypeCodeNumeric(selectedColumn.Column.DbDataSystemType) Then
							selectedColumn.Operation = SqlBuilderColumnOperation.OperationType.Negate
						End If
					Next
					orderByClauseCols = newWorkingSelection.ToSql(Me.GenArgs, tbls)

					' STEP (4)  Create line for Step 4)
					' Generates
					' SELECT -[familyName], -[vendorNumber], [primaryKey] YES do not show the Count or Max increments here
					For Each selectedColumn As SqlBuilderColumnOperation In newWorkingSelection.Items
						selectedColumn.AliasInfo.CurrentColumnAlias = Nothing
						selectedColumn.AliasInfo.CurrentTableAlias = Nothing
						selectedColumn.Operation = SqlBuilderColumnOperation.OperationType.None
					Next
					commandText = newWorkingSelection.ToSql(Me.GenArgs, tbls)

					' STEP (5)  create line line for Step 5)
					fromClause = RDbAdapterUtils.EncodeFromClause(Me.GenArgs, table)

					If groupBy IsNot Nothing Then
						groupByClause = groupBy.ToSql(Me.GenArgs, tbls)
					End If

					If sortOrder IsNot Nothing Then
						orderByClause = sortOrder.ToSql(Me.GenArgs, tbls)
					End If

					' Sort and Groupby items completed with Contonation and now ready for printing
					fromClause = RDbAdapterUtils.GenerateJoinedFromClause(fromClause, tbls, Me.AdapterMetaData.AdapterType)
					' Example: startIndex 20 and count 10 give c = 21, start = 30 and noQueryCount
					' = 20. The statistics are taken over the first 30 rows, and a negated set
					' over the first 20 rows is joined to them.
					start = c + count - 1
					noQueryCount = c - 1
					query = Me.CreateSumNonPagedQuery(selectClause, commandText, selectClauseCols, orderByClauseCols, fromClause, whereClause1, groupByClause, orderByClause, tableAlias, start, noQueryCount)
				Else
					Dim generatedSql As String = ""

					Dim onePassSelectClause As String = ""
					Dim onePassFromClause As String = ""
					Dim onePassGroupByClause As String = ""
					Dim onePassOrderByClause As String = ""

					' Turns on row skipping in the reader. This single query always starts at the
					' first matching row.
					hasSubsetColumns = True

					' Need to add aliases so that row data can be retrieved
					Dim newAnotherAlias As Integer = 1

					For Each requestedColumn As SqlBuilderColumnOperation In newRequestedSelection.Items
						requestedColumn.AliasInfo = New IdentifierAliasInfo()
						requestedColumn.AliasInfo.ColumnOutputAlias = RDbAdapterUtils.GetColumnAlias(newAnotherAlias)

						If fromDataSource Then
							' On a data-source call the alias of the working column is kept, so
							' the values are returned under the names the data source uses. A
							' column without an alias is output under its CodeName.
							Dim orignalSelectItem As SqlBuilderColumnOperation = workingSelection.GetColumn(requestedColumn.Column)
							' Do not set the output aliases if the column is not in the working select selection.
							' The columns in the order by clause need only be present in the working select list.
							If orignalSelectItem IsNot Nothing Then
								If orignalSelectItem.AliasInfo IsNot Nothing Then
									requestedColumn.AliasInfo = CType(orignalSelectItem.AliasInfo.Clone(), IdentifierAliasInfo)
								Else
									requestedColumn.AliasInfo.ColumnOutputAlias = orignalSelectItem.Column.CodeName
								End If
							End If
						End If
					Next ' requestedColumn

					If needExpandedKey Then
						onePassSelectClause = newRequestedSelection.ToSql(Me.GenArgsCheckSumInternal, tbls)
					Else
						onePassSelectClause = newRequestedSelection.ToSql(Me.GenArgs, tbls)
					End If

					onePassFromClause = RDbAdapterUtils.EncodeFromClause(Me.GenArgs, table)

					' The caller's GroupBy is resolved into a new object and is not changed in
					' place.
					If newGroupBy1 IsNot Nothing Then
						newGroupBy1 = CType(newGroupBy1.Resolve(Me.GenArgs, tbls), GroupBy)
						onePassGroupByClause = newGroupBy1.ToSql(Me.GenArgs, tbls)
					End If

					' The new order object gets Not distinct, so a distinct query is not given a
					' read-only empty sort.
					If newSortOrder Is Nothing Then
						newSortOrder = New OrderBy(Not distinct, False)
					Else
						newSortOrder = CType(newSortOrder.Resolve(Me.GenArgs, tbls), OrderBy)
					End If

					' On a data-source call, sort items that match working columns drop their
					' alias and take the column's operation, so they sort by the same expression
					' the select uses.
					If fromDataSource Then
						Dim orignalSelectItem As SqlBuilderColumnOperation
						For Each defaultSortTypeOrderByItem As OrderByItem In newSortOrder.Items
							orignalSelectItem = workingSelection.GetColumn(defaultSortTypeOrderByItem.Column)
							' Prepare the columns in the order by clause to be present in the working select list.
							If orignalSelectItem IsNot Nothing Then
								defaultSortTypeOrderByItem.AliasInfo = Nothing
								defaultSortTypeOrderByItem.OperationType = orignalSelectItem.Operation
							End If
						Next defaultSortTypeOrderByItem
					ElseIf newRequestedSelection.IsHasStatisticsOperations() Then

						Dim newSortOrderColumns As ArrayList = New ArrayList()
						Dim newDefaultSortOrderItems As ArrayList = New ArrayList()

						Dim allColumnsAreStats As Boolean = True

						' allColumnsAreStats stays True only when every requested column carries
						' an aggregate.
						For Each requestedSelectItem As SqlBuilderColumnOperation In newRequestedSelection.Items
							Select Case requestedSelectItem.Operation
								Case SqlBuilderColumnOperation.OperationType.Sum, SqlBuilderColumnOperation.OperationType.Count, SqlBuilderColumnOperation.OperationType.Average, SqlBuilderColumnOperation.OperationType.Min, SqlBuilderColumnOperation.OperationType.Max
									' No action, do not turn off the next flag
								Case Else
									allColumnsAreStats = False
									Exit For
							End Select
						Next requestedSelectItem

						' A sort column in the requested list sorts by that column's aggregate. A
						' sort column outside it is kept aside only when every requested column is
						' aggregated.
						For Each sortOrderItem As OrderByItem In newSortOrder.Items
							' get the coressponding column and see if it is inverted.
							Dim temWorkingSelectionItem As SqlBuilderColumnOperation = newRequestedSelection.GetColumn(sortOrderItem.Column)
							' If for some reason the sort column is not in the requested list, then it can not be used.
							'  In this condition do not update the logic and assume it is a bad sort order to be ignored
							If Not IsNothing(temWorkingSelectionItem) AndAlso Not IsNothing(temWorkingSelectionItem.AliasInfo) Then
								sortOrderItem.OperationType = temWorkingSelectionItem.Operation
								newDefaultSortOrderItems.Add(sortOrderItem)
							Else
								If allColumnsAreStats Then
									newSortOrderColumns.Add(sortOrderItem)
								End If
							End If
						Next sortOrderItem


						' Now take the default order by fields and create a new order by structure
						' All the columns in this object should already exist in the working columns select list.
						If newSortOrderColumns.Count > 0 And Not newSortOrder.IsReadOnly Then

							' we must sort by the statistical function results, since every group by with sort not in the stats descriptiion
							' can be said to be trivially there between max and min of the group.

							newSortOrder.RemoveAllColumns()
							' Only the removal above is certain here. The caller's sort columns
							' are added back only if this count test holds.
							If newDefaultSortOrderItems.Count > 0 Then
								For Each sorter As OrderByItem In newDefaultSortOrderItems
									newSortOrder.AddOrderByItem(sorter)
								Next sorter
							End If

						End If ' newDefaultSortOrderItems.Count > 0 And Not newDefaultSortOrder.IsReadOnly
					End If ' fromDataSource

					' The order is rendered after all changes to the items above, so the SQL shows
					' their final operations.
					onePassOrderByClause = newSortOrder.ToSql(Me.GenArgs, tbls)

					onePassFromClause = RDbAdapterUtils.GenerateJoinedFromClause(onePassFromClause, tbls, Me.AdapterMetaData.AdapterType)

					Dim pageSize As Integer = Math.Min(totalCount - c + 1, count)
					totCnt = pageSize
					' In the single-pass query the database returns every row up to the end of the
					' page, and the reader skips the rows before it. Example: c = 21, count 10 and
					' totalCount 25 give totCnt = 5 and rowLimit = 25. With count 0 and totalCount
					' 0 the limit is 0, and the query then gets no LIMIT.
					Dim rowLimit As Integer = c + totCnt - 1

					query = Me.GenerateOnePassRecordValuesQuery(onePassSelectClause, _
					 distinct, _
					 onePassFromClause, _
					 whereClause1, _
					 onePassGroupByClause, _
					 onePassOrderByClause, _
					 rowLimit)
				End If
			End If

			Dim reader As IDataReader = Nothing
			Dim cn As IDbConnection = Nothing

			Try
				' The value query uses the same connection and transaction lookup as the count, so
				' both see the same uncommitted changes.
				cn = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(Me.ConnectionName)
				Dim trans As IDbTransaction = SqlTransaction.GetExistingTransaction().GetADOTransaction(cn, False)
				Dim cmd As IDbCommand = SqlProvider.GetCommand(Nothing, cn)
				cmd.Transaction = trans
				cmd.CommandText = query

				If BaseClasses.Configuration.ApplicationSettings.Current.DbCommandTimeout >= 0 Then
					cmd.CommandTimeout = BaseClasses.Configuration.ApplicationSettings.Current.DbCommandTimeout
				End If

				Dim ndx As Integer = 0

				Dim behavior As CommandBehavior = CommandBehavior.SingleResult Or CommandBehavior.SequentialAccess
				' A page size of 1 tells the provider to expect a single row, unless earlier rows
				' are skipped in the reader.
				If count = 1 AndAlso Not (hasSubsetColumns AndAlso c > 1) Then
					behavior = behavior Or CommandBehavior.SingleRow
				End If
				reader = SqlTransaction.ExecuteReader(cmd, behavior)
				Dim recs As ArrayList

				' hasSubsetColumns is set only on the single-pass path. There the query starts at
				' the first row, so the c - 1 rows before the page are read and thrown away. If
				' fewer rows exist now than were counted, an empty list is returned instead of a
				' short page.
				If hasSubsetColumns AndAlso c > 1 Then
					Dim readIndex As Integer
					For readIndex = 1 To c - 1
						If Not reader.Read() Then
							' It is possible that we are in a multi-user situation and that
							' these records have been deleted by another user since we
							' did the initial count of them.
							Return New ArrayList(0)
						End If
					Next
				End If

				' The initial capacity is capped so that a very large totCnt does not allocate a
				' huge list before any row is read.
				recs = New ArrayList(Math.Min(totCnt, RDbAdapterUtils.MAX_INITIAL_RESULTLIST_ALLOCATION))

				' Records are built with the caller's original requestedSelection, not the
				' rewritten copy. At most totCnt rows are read from the current reader position.
				RDbAdapterUtils.MakeObjects(requestedSelection, reader, recs, totCnt)

				If useReverseSearch Then
					' If this flag is true, then the value records were retrieved backwards.  Reverse them again.
					recs.Reverse()
				End If

				result = recs

			Catch e As Exception
				' The generated query is logged with the error, and the caller receives the
				' wrapped exception with the GetRecords message.
				Dim err = String.Format("Error in {0}.GetRecordValues()" & vbCrLf & "Query: {1}", Me.GetType().ToString(), query)
				BaseClasses.Utils.MiscUtils.LogApplicationEvent(err + vbCrLf + e.ToString(), EventLogEntryType.Warning, False)

				' Wrap the exception with one of our own
				Dim rex As Exception = _
				RDbAdapterUtils.ConvertDBException(cn, e, Resources.RU.GetErrMsg(Resources.RU.ErrRes.GetRecords), Me.AdapterMetaData.AdapterType)
				Throw rex

			Finally
				If reader IsNot Nothing AndAlso Not reader.IsClosed Then
					reader.Close()
				End If
			End Try

			' result is set only on success. Every failure path ends in the Throw above.
			Return result

		End Function ' GetRecordValues(int, int)

		''' <Summary>
		''' Summary of GetColumnValues.
		''' </Summary>
		Public Overridable Function GetColumnValues( _
		ByVal table As TableDefinition, _
		ByVal requestedSelection As SqlBuilderColumnSelection, _
		ByVal workingSelection As SqlBuilderColumnSelection, _
		ByVal distinctSelection As SqlBuilderColumnSelection, _
		ByVal join As BaseFilter, _
		ByVal filter As BaseFilter, _
		ByVal groupBy As GroupBy, _
		ByVal sortOrder As OrderBy, _
		ByVal startIndex As Integer, _
		ByVal count As Integer, _
		ByRef totalCount As Integer) As ArrayList Implements IRelationalDataAdapter.GetColumnValues


			' Column values are always read with fromDataSource False, so the default table sort
			' is used when the caller gives none.
			Return GetRecordValues(table, requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, False)
		End Function


		''' <Summary>
		''' Returns the single record produced by a statistics query.
		''' </Summary>
		Public Overridable Function GetStatistic( _
		 ByVal table As TableDefinition, _
		 ByVal requestedSelection As SqlBuilderColumnSelection, _
		 ByVal workingSelection As SqlBuilderColumnSelection, _
		 ByVal distinctSelection As SqlBuilderColumnSelection, _
		 ByVal join As BaseFilter, _
		 ByVal filter As BaseFilter, _
		 ByVal groupBy As GroupBy, _
		 ByVal sortOrder As OrderBy, _
		 ByVal startIndex As Integer, _
		 ByVal count As Integer, _
		 ByRef totalCount As Integer _
		 ) As RecordValue Implements IRelationalDataAdapter.GetStatistic

			Dim values As ArrayList = GetRecordValues _
			(table, requestedSelection, workingSelection, distinctSelection, _
			join, filter, groupBy, sortOrder, startIndex, count, totalCount, False)

			' A statistics query must collapse to one row. More than one means a grouping produced
			' several groups, and that is reported as an error.
			If values.Count > 1 Then
				Throw New Exception("The statistics function should not return more than one record.")
			End If

			' With no rows, a record with a single null value is returned, so callers can always
			' read values(0).
			If values.Count = 0 Then
				' We still need a RecordValue object to return even if there is no data
				Dim colVals As ColumnValue() = New ColumnValue(0) {}
				colVals(0) = New ColumnValue(Nothing)
				values.Add(New RecordValue(colVals, CType(Nothing, CheckSumValue)))
			End If
			Return CType(values(0), RecordValue)

		End Function

		''' <Summary>
		''' Returns a string containing the representation of the export data.
		''' </Summary>
		Public Overridable Function ExportRecordData( _
		ByVal table As TableDefinition, _
		ByVal requestedSelection As SqlBuilderColumnSelection, _
		ByVal workingSelection As SqlBuilderColumnSelection, _
		ByVal distinctSelection As SqlBuilderColumnSelection, _
		ByVal join As BaseFilter, _
		ByVal filter As BaseFilter, _
		ByVal groupBy As GroupBy, _
		ByVal sortOrder As OrderBy, _
		ByVal startIndex As Integer, _
		ByVal count As Integer, _
		ByRef totalCount As Integer, _
		ByVal format As String) As String _
		 Implements IRelationalDataAdapter.ExportRecordData


			If table Is Nothing Then
				Throw New ArgumentNullException("table")
			End If

			If requestedSelection Is Nothing Then
				Throw New ArgumentNullException("selection")
			End If

			' Any sort order, even an empty one, is rejected. The export query has no ORDER BY.
			If sortOrder IsNot Nothing Then
				Throw New ArgumentException("Export does not support sorting.")
			End If

			Dim c As Integer = startIndex + 1

			' Export accepts paging arguments only when they mean everything: a start of 0, or a
			' count of at least 1073741824 (2^30).
			If c > 1 AndAlso count < BaseTable.MAX_BATCH_SIZE Then
				Throw New NotImplementedException("Export does not currently support paging.")
			End If

			Dim tbls As TableJoinList
			Dim joinx As FilterExpression
			Dim wherex As FilterExpression
			Dim whereClause As String
			Dim fromClause As String
			Dim selectClause As String = Nothing
			Dim whereClauseTmp As String = Nothing
			fromClause = Nothing

			tbls = New TableJoinList()

			If join IsNot Nothing Then
				joinx = join.ToSql(GenArgs, tbls)
			End If

			whereClause = ""

			If filter IsNot Nothing Then
				wherex = filter.ToSql(GenArgs, tbls)
				If wherex IsNot Nothing Then
					whereClauseTmp = wherex.Expression
					' WHERE is added only for a non-blank filter expression, so an empty filter
					' exports every row.
					If whereClauseTmp IsNot Nothing AndAlso whereClauseTmp.Trim() <> "" Then
						whereClause = "WHERE " + whereClauseTmp
					End If
				End If
			End If

			' The export select list comes from a helper and not from the selection's own ToSql.
			' Its joins are collected into tbls before the FROM clause is built.
			selectClause = RDbAdapterUtils.GenerateExportSelect(requestedSelection, tbls, GenArgs)
			fromClause = RDbAdapterUtils.EncodeFromClause(GenArgs, table)
			fromClause = RDbAdapterUtils.GenerateJoinedFromClause(fromClause, tbls, Me.AdapterMetaData.AdapterType)

			' The template gets no DISTINCT, GROUP BY or ORDER BY here.
			Dim command As String = String.Format( _
			SQLRecordValuesQuery, "", selectClause, fromClause, _
			whereClause, "", "")

			Dim reader As IDataReader = Nothing
			Dim cn As IDbConnection = Nothing

			Try
				cn = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(Me.ConnectionName)
				Dim trans As IDbTransaction = SqlTransaction.GetExistingTransaction().GetADOTransaction(cn, True)
				Dim cmd As IDbCommand = SqlProvider.GetCommand(Nothing, cn)
				cmd.Transaction = trans
				cmd.CommandText = command

				If BaseClasses.Configuration.ApplicationSettings.Current.DbCommandTimeout >= 0 Then
					cmd.CommandTimeout = BaseClasses.Configuration.ApplicationSettings.Current.DbCommandTimeout
				End If

				Dim behavior As CommandBehavior = CommandBehavior.SingleResult Or CommandBehavior.SequentialAccess
				' A count of 1 tells the provider to expect a single row.
				If count = 1 Then
					behavior = behavior Or CommandBehavior.SingleRow
				End If

				reader = SqlTransaction.ExecuteReader(cmd, behavior)

				Dim result As New StringBuilder()

				' Only the first column of each row is written, each followed by CRLF. With no
				' rows the result is an empty string.
				While reader.Read()
					result.Append(reader(0))
					result.Append(vbCrLf)
				End While

				Return result.ToString()

			Catch e As Exception
				Dim err = String.Format("Error in {0}.ExportRecordValues()" & vbCrLf & "Query: {1}", Me.GetType().ToString(), command)
				BaseClasses.Utils.MiscUtils.LogApplicationEvent(err + vbCrLf + e.ToString(), EventLogEntryType.Warning, False)

				' Wrap the exception with one of our own
				Dim rex As Exception = _
				RDbAdapterUtils.ConvertDBException(cn, e, Resources.RU.GetErrMsg(Resources.RU.ErrRes.ExportRecords), Me.AdapterMetaData.AdapterType)
				Throw rex

			Finally
				If reader IsNot Nothing AndAlso Not reader.IsClosed Then
					reader.Close()
				End If
			End Try

		End Function ' ExportRecordData()


		''' <Summary>
		''' Summary of InsertRecord.
		''' </Summary>
		Public Overridable Function InsertRecord(ByVal table As TableDefinition, ByVal recVal As RecordValue, ByVal columnsChanged() As Boolean) As KeyValue Implements IRelationalDataAdapter.InsertRecord

			Dim commandText As String = ""

			Dim reader As IDataReader = Nothing
			Dim cn As IDbConnection = Nothing

			Try
				Dim key As KeyValue = Nothing

				cn = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(Me.ConnectionName)
				Dim trans As IDbTransaction = SqlTransaction.GetExistingTransaction().GetADOTransaction(cn, True)
				Dim cmd As IDbCommand = SqlProvider.GetCommand(Nothing, cn)
				cmd.Transaction = trans
				Dim HasIdentitySelectCommand As Boolean = False
				' DEV NOTE: Although it would appear more efficient to return from
				' here with the cmd text directly, currently we must execute and close 
				' the connection to prevent a dangling connection to be left open 
				' via the pooling service.  See the comments in the if block below.
				RDbAdapterUtils.EncodeSQLInsert(cmd, cn, table, recVal, columnsChanged, GenArgs, HasIdentitySelectCommand)

				' If HasIdentitySelectCommand then additional commands
				' will be encoded into the command text to retrieve
				' the value of cmd.  In this case, it will return
				' a result set and it won't be properly added to
				' the connection pool until this resultset is closed
				' via reader.close().
				If HasIdentitySelectCommand Then
					' ExecuteNonQuery is thrown away but cannot execute this same
					' command twice as it generates a lot of churn in the app
					' log and DB error log.
					SqlTransaction.ExecuteNonQuery(cmd)
					' The insert has already run through ExecuteNonQuery. The same command object
					' is reused to read the identity, so the insert is not sent twice.
					cmd.CommandText = RDbAdapterUtils.EncodeGetSQLIdentity(Me.AdapterMetaData.AdapterType, cn)

					If BaseClasses.Configuration.ApplicationSettings.Current.DbCommandTimeout >= 0 Then
						cmd.CommandTimeout = BaseClasses.Configuration.ApplicationSettings.Current.DbCommandTimeout
					End If

					' This reader is closed in Finally. Until then the connection stays busy with
					' the open result set.
					reader = SqlTransaction.ExecuteReader(cmd, CommandBehavior.SingleResult Or CommandBehavior.SingleRow _
					 Or CommandBehavior.SequentialAccess)
				Else
					SqlTransaction.ExecuteNonQuery(cmd)
				End If

				Dim col As BaseColumn
				' Check for identity key columns and set them.
				For Each col In table.ColumnList
					' Only identity columns that are part of the primary key take their value from
					' the identity reader.
					If col.IsIdentity AndAlso col.IsPrimaryKeyElement() Then
						Dim assignValue As Boolean = col.ColumnType <> BaseColumn.ColumnTypes.Unique_Identifier

						' A unique-identifier key is read back only when its database default
						' contains NEWSEQUENTIALID(). Other identity key columns are always read.
						If assignValue Or _
						 (col.ColumnType = BaseColumn.ColumnTypes.Unique_Identifier AndAlso _
						 Not IsNothing(col.DatabaseDefaultValue) AndAlso _
						 BaseClasses.Utils.StringUtils.InvariantUCase(col.DatabaseDefaultValue).IndexOf("NEWSEQUENTIALID()", StringComparison.InvariantCulture) >= 0) Then
							' Each row left in the reader adds one element for this column, and
							' DBNull becomes Nothing before parsing.
							While reader.Read()

								Dim dbvalue As Object = reader.GetValue(0)

								If IsDBNull(dbvalue) Then
									dbvalue = Nothing
								End If

								If key Is Nothing Then
									key = New KeyValue()
								End If
								key.AddElement(col, col.ParseDatabaseValue(dbvalue))
							End While
						End If
					End If
				Next

				' If the primary key of the newly created row is set in the controls then we would see
				' those changes in the RecordValue. We should use these values in the primary key to
				' load the newly created row in the controls.
				If table.IsHasPrimaryKey Then
					Dim keyColumn As BaseColumn
					' Primary key values present in the record are added after the identity
					' values. A key set by the caller is therefore part of the returned key too.
					For Each keyColumn In table.PrimaryKey.Columns
						Dim colIndex As Integer = table.ColumnList.IndexOf(keyColumn)
						' The record's values are indexed by the column's position in ColumnList,
						' so recVal must follow that column order.
						If Not IsNothing(recVal.ColumnValues(colIndex)) Then
							If key Is Nothing Then
								key = New KeyValue()
							End If
							key.AddElement(keyColumn, recVal.ColumnValues(colIndex))
						End If
					Next
				End If

				' Nothing is returned when no key element was found or the key counts as null.
				' Callers cannot then reload the new row by key.
				If key Is Nothing OrElse key.IsNull Then
					Return Nothing
				Else
					Return key
				End If

			Catch e As Exception
				' commandText is never assigned in this method, so the log shows an empty query
				' for insert failures.
				Dim err = String.Format("Error in {0}.InsertRecord()" & vbCrLf & "Query: {1}", Me.GetType().ToString(), commandText)
				BaseClasses.Utils.MiscUtils.LogApplicationEvent(err + vbCrLf + e.ToString(), EventLogEntryType.Warning, False)


				' Wrap the exception with one of our own
				Dim rex As Exception = _
				RDbAdapterUtils.ConvertDBException(cn, e, "", Me.AdapterMetaData.AdapterType)
				Throw rex

			Finally
				If Not reader Is Nothing AndAlso Not reader.IsClosed Then
					reader.Close()
				End If
			End Try

		End Function ' InsertRecord()


		''' <Summary>
		''' Summary of UpdateRecord.
		''' </Summary>
		Public Overridable Sub UpdateRecord( _
		 ByVal table As TableDefinition, _
		 ByVal recordId As KeyValue, _
		 ByVal recValue As RecordValue, _
		 ByVal columnsChanged() As Boolean) Implements IRelationalDataAdapter.UpdateRecord

			Dim commandText As String = ""

			Dim cn As IDbConnection = Nothing

			Try
				cn = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(Me.ConnectionName)
				Dim trans As IDbTransaction = SqlTransaction.GetExistingTransaction().GetADOTransaction(cn, True)
				Dim cmd As IDbCommand

				' DEV NOTE: Although it would appear more efficient to return from
				' here with the cmd text directly, currently we must execute and close 
				' the connection to prevent a dangling connection to be left open 
				' via the pooling service.

				cmd = SqlProvider.GetCommand(Nothing, cn)
				cmd.Transaction = trans
				RDbAdapterUtils.EncodeSQLUpdate(cmd, cn, table, recordId, recValue, columnsChanged, GenArgs)
				' The text is taken before execution so the statement can be logged if it fails.
				commandText = cmd.CommandText

				Dim rows As Integer = SqlTransaction.ExecuteNonQuery(cmd)
				' No row updated is treated as a failure, with {ID} in the resource message
				' replaced by the key. This exception is caught just below, logged and wrapped
				' with the UpdateFailed message like a database error.
				If rows < 1 Then
					Dim [error] As String = Resources.RU.GetErrMsg(Resources.RU.ErrRes.UpdateRecord).Replace("{ID}", recordId.ToString())
					Throw New Exception([error])
				End If

			Catch e As Exception
				Dim err = String.Format("Error in {0}.UpdateRecord()" & vbCrLf & "Query: {1}", Me.GetType().ToString(), commandText)
				BaseClasses.Utils.MiscUtils.LogApplicationEvent(err + vbCrLf + e.ToString(), EventLogEntryType.Warning, False)

				' Wrap the exception with one of our own
				Dim rex As Exception = _
				RDbAdapterUtils.ConvertDBException(cn, e, Resources.RU.GetErrMsg(Resources.RU.ErrRes.UpdateFailed), Me.AdapterMetaData.AdapterType)
				Throw rex

			End Try
		End Sub ' UpdateRecord()


		''' <Summary>
		''' Summary of DeleteRecords.
		''' </Summary>
		Public Overridable Sub DeleteRecords( _
		 ByVal table As TableDefinition, _
		 ByVal filter As BaseFilter, _
		 ByVal sortOrder As OrderBy, _
		 ByVal startIndex As Integer, _
		 ByVal count As Integer, _
		 ByRef totalCount As Integer _
		 ) Implements IRelationalDataAdapter.DeleteRecords

			Dim c As Integer = startIndex + 1
			' startIndex must be 0 or more, and count at least 1.
			If c < 1 Then
				Throw New ArgumentOutOfRangeException("pageIndex", c, Nothing)
			End If

			If count < 1 Then
				Throw New ArgumentOutOfRangeException("count", count, Nothing)
			End If

			' CAVEAT: There is an unchecked error condition where there is a filter of
			' the form col IN (Select ...) and the subselect uses the same table as the outer
			' select and it includes paging.  This is not currently supported in the column parser
			' since the user should use the col IN ( select ... ) function, rather than specifying
			' the sql as a string.  If the UI supported a non-programmatic method of specifying
			' the subquery, then this should be checked for and handled, somehow gracefully.

			' Paging is not supported if a delete is a query joined though a join with multiplicity.
			If c > 1 OrElse count < BaseTable.MAX_BATCH_SIZE Then
				' Together with the checks above, this means a delete always needs startIndex 0
				' and a count of at least 1073741824 (2^30). Any real page is refused before SQL
				' is built.
				Throw New NotImplementedException("Paging is not supported in DeleteRecords")
			End If

			' Sorting is not supported if a delete is a query joined though a join with multiplicity.
			If sortOrder IsNot Nothing Then
				' Any sort order, even an empty one, is refused.
				Throw New NotImplementedException("Sorting is not supported in DeleteRecords")
			End If

			Dim reader As IDataReader = Nothing
			Dim commandText As String = ""

			Dim cn As IDbConnection = Nothing

			Try
				cn = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(Me.ConnectionName)
				Dim trans As IDbTransaction = SqlTransaction.GetExistingTransaction().GetADOTransaction(cn, True)
				Dim cmd As IDbCommand = SqlProvider.GetCommand(Nothing, cn)
				cmd.Transaction = trans

				' The delete statement is built only from the table and filter, so all matching
				' rows are removed in one statement.
				commandText = RDbAdapterUtils.EncodeDeleteQuery(table, filter, GenArgs)

				cmd.CommandText = commandText

				If BaseClasses.Configuration.ApplicationSettings.Current.DbCommandTimeout >= 0 Then
					cmd.CommandTimeout = BaseClasses.Configuration.ApplicationSettings.Current.DbCommandTimeout
				End If

				' The number of rows the provider reports as affected is returned through the
				' ByRef totalCount.
				totalCount = SqlTransaction.ExecuteNonQuery(cmd)

			Catch e As Exception
				Dim err = String.Format("Error in {0}.DeleteRecords()" & vbCrLf & "Query: {1}", Me.GetType().ToString(), commandText)
				BaseClasses.Utils.MiscUtils.LogApplicationEvent(err + vbCrLf + e.ToString(), EventLogEntryType.Warning, False)

				' Wrap the exception with one of our own
				Dim rex As Exception = _
				RDbAdapterUtils.ConvertDBException(cn, e, Resources.RU.GetErrMsg(Resources.RU.ErrRes.UpdateFailed), _
				 Me.AdapterMetaData.AdapterType)
				Throw rex

			Finally
				If reader IsNot Nothing Then
					reader.Close()
				End If
			End Try

		End Sub ' DeleteRecords()

#End Region


#Region "Protected static functions"

		''' <summary>
		''' Builds a single SELECT statement, limited to count rows when count is positive.
		''' </summary>
		Protected Function GenerateOnePassRecordValuesQuery(ByVal selectClause As String, _
		 ByVal selectClauseDistinct As Boolean, _
		 ByVal fromClause As String, _
		 ByVal whereClause As String, _
		 ByVal groupByClause As String, _
		 ByVal orderByClause As String, _
		 ByVal count As Integer) As String

			Dim selectCommand As String = ""

			Dim optionString As String = ""
			If selectClauseDistinct Then
				optionString = "DISTINCT"
			End If

			' Keywords are added only to non-blank clauses, so empty parts leave just spaces in
			' the template.
			If whereClause IsNot Nothing AndAlso whereClause.Trim() <> "" Then
				whereClause = "WHERE " + whereClause
			End If

			If groupByClause IsNot Nothing AndAlso groupByClause.Trim() <> "" Then
				groupByClause = "GROUP BY " + groupByClause
			End If

			If orderByClause IsNot Nothing AndAlso orderByClause.Trim() <> "" Then
				orderByClause = "ORDER BY " + orderByClause
			End If

			' A positive count becomes a LIMIT, for example count 25 ends the statement with LIMIT
			' 25. 0 or less returns every row.
			If count > 0 Then
				selectCommand = String.Format(SQLRecordValuesTopQuery, _
				 optionString, _
				 count, _
				 selectClause, _
				 fromClause, _
				 whereClause, _
				 groupByClause, _
				 orderByClause)
			Else
				selectCommand = String.Format(SQLRecordValuesQuery, _
				 optionString, _
				 selectClause, _
				 fromClause, _
				 whereClause, _
				 groupByClause, _
				 orderByClause)
			End If

			Return selectCommand
		End Function ' GenerateOnePassRecordValuesQuery()

		''' <Summary>
		''' If the whole query needs to be generated this puts it together and encodes it
		''' This select query uses group by to configure all the standard sql uses and a second query
		''' to order the results descendingly by the sort order, and then select the top items from those
		''' results ascendingly.
		'''
		''' If there are statistical selectview columns, then they are used at the top level
		''' to verify that the total has not changed since the actual data acess at the most inner
		''' level.  In general if some other location inserts new records this insertion
		''' could have no effect on some queries obtaining total but change the total for
		''' other queries.  This will possibly result in no records being displayed, even though
		''' some should, or some being displayed even though because of the statistical clause
		''' they should not be.  In multi-user situations, regardless, the problems of consistency
		''' result.  A TimeStamp column would be needed for consistency checking and could
		''' be added if the ClientTierGenerator gave an option.  at present it doues not and
		''' alhtough the behavior is discomcerting, it is proper.
		'''
		''' </Summary>
		''' <param name="outerSelectClause">a coma separated list of operations performed on the columns.</param>
		''' <param name="innerSelectClause">a coma separated list of columns.</param>
		''' <param name="fromClause">A table, a left join----potentially many in a complex selection query, or pure join.</param>
		''' <param name="whereClause">A simple outer join and inequality, or more complex expression with functions.</param>
		''' <param name="groupByClause">a comma separatad list of columns to group by, presumably many of the columns listed in the first select clause.</param>
		''' <param name="orderByClause">A comma seperated list of columns in order of significance, presumably selected in the second (third) select clause.</param>
		''' <param name="innerSelectStatClause">A comma separated list of columns that are slected with the full selection set in a select clause innermore
		''' than the first select clause.  Note that some select statistic criteria are included in the first</param>
		''' <param name="subQueryAlias">identifier used by table alias naming library function.</param>
		''' <param name="topUpToNeededPage">specifies in General the number of records including all the preceding pages, so as to allow using the correct
		''' aggregate statistic functions in the topmost select clause, the one that actually obtains the database records data.</param>
		''' <param name="topOnePageBeforeNeededPage">specifies in general the number of records including all the preceding pages but not including the desired page.
		''' This number is the initial startIndex and is used, in the absence of group by clauses to guarantee that there is no change in the data.</param>
		Protected Function CreateSumNonPagedQuery(ByVal outerSelectClause As String, _
		 ByVal innerSelectClause As String, _
		 ByVal innerSelectStatClause As String, _
		 ByVal innerNegativeClause As String, _
		 ByVal fromClause As String, _
		 ByVal whereClause As String, _
		 ByVal groupByClause As String, _
		 ByVal orderByClause As String, _
		 ByVal subQueryAlias As String, _
		 ByVal topUpToNeededPage As Integer, _
		 ByVal topOnePageBeforeNeededPage As Integer) As String

			' STEP(1) Create line for Step 1)
			' Generates
			' SELECT [primaryKey] FROM [ModelView] ORDER BY [VendorNumber] desc
			' Set whereClause to "where criteria" if not empty
			If whereClause IsNot Nothing AndAlso whereClause.Trim() <> "" Then
				whereClause = "WHERE " + whereClause
			End If
			If groupByClause IsNot Nothing AndAlso groupByClause.Trim() <> "" Then
				groupByClause = "GROUP BY " + groupByClause
			End If
			' Set orderByClause to "Order by" of not empty
			If orderByClause IsNot Nothing AndAlso orderByClause.Trim() <> "" Then
				orderByClause = "ORDER BY " + orderByClause
			End If

			Dim unoin As String
			Dim selectCommand As String = ""
			selectCommand = String.Format(SQLRecordValuesQuery, _
			 "", _
			 innerSelectClause, _
			 fromClause, _
			 whereClause, _
			 groupByClause, _
			 orderByClause)

			' STEP(2)Create line for Step 2)
			' Generates
			' SELECT (Sum(VendorNumber)) as [SumOfVendorNumber] FROM ( line1 ) as [3_xz0]

			Dim rangesql As String
			rangesql = ""
			' The inner ordered query is limited to the first topUpToNeededPage rows before the
			' statistics are applied, so totals cover all rows up to the end of the wanted page.
			rangesql = String.Format(SQLRecordValuesNonPagedQuery, _
			 "", _
			 topUpToNeededPage, _
			 selectCommand, _
			 subQueryAlias)

			rangesql = String.Format(SQLRecordValuesNonPageSubQuery, _
			 "", _
			 innerSelectStatClause, _
			 rangesql, _
			 subQueryAlias, _
			 "", _
			 "")

			' STEP (3)
			' Generates the statistics items over the records before the requested page

			Dim selectCommand1 As String
			selectCommand1 = ""
			selectCommand1 = String.Format(SQLRecordValuesNonPagedQuery, _
			 "", _
			 topOnePageBeforeNeededPage, _
			 selectCommand, _
			 subQueryAlias)

			' The statistics over the earlier rows are wrapped once more with innerNegativeClause.
			' This negates the numeric columns, as set up by the Negate operations in the caller.
			selectCommand1 = String.Format(SQLRecordValuesNonPageSubQuery, _
			 "", _
			 innerSelectStatClause, _
			 selectCommand1, _
			 subQueryAlias, _
			 "", _
			 "")
			'Negation of the statistics items for step 3)

			selectCommand1 = String.Format(SQLRecordValuesNonPageSubQuery, _
			 "", _
			 innerNegativeClause, _
			 selectCommand1, _
			 subQueryAlias, _
			 "", _
			 "")

			' STEP (4)  create line for Step 4)
			' Generates
			' SELECT orig select -(sum(VendorNumber)) FROM (gen2 UNION gen3) as [3_xz0]

			unoin = ""
			' The outer select combines two single-row results under one alias. One row holds the
			' statistics up to topUpToNeededPage and the other holds the negated statistics up to
			' topOnePageBeforeNeededPage. This relies on both inner selects producing the same
			' number and order of columns.
			unoin = String.Format("SELECT {0} FROM ( {1} UNION {2} ) {3}", _
			 outerSelectClause, _
			 rangesql, _
			 selectCommand1, _
			 subQueryAlias)

			Return unoin
		End Function

		''' <Summary>
		''' If the whole query needs to be generated this puts it together and encodes it
		''' This select query uses group by to configure all the standard sql uses and a second query
		''' to order the results descendingly by the sort order, and then select the top items from those
		''' results ascendingly.
		'''
		''' If there are statistical selectview columns, then they are used at the top level
		''' to verify that the total has not changed since the actual data acess at the most inner
		''' level.  In general if some other location inserts new records this insertion
		''' could have no effect on some queries obtaining total but change the total for
		''' other queries.  This will possibly result in no records being displayed, even though
		''' some should, or some being displayed even though because of the statistical clause
		''' they should not be.  In multi-user situations, regardless, the problems of consistency
		''' result.  A TimeStamp column would be needed for consistency checking and could
		''' be added if the ClientTierGenerator gave an option.  at present it doues not and
		''' alhtough the behavior is discomcerting, it is proper.
		'''
		''' </Summary>
		''' <param name="finalSelectClause">a coma separated list of operations performed on the columns.</param>
		''' <param name="finalSelectClauseDistinct">If this flag is true, then only distinct final values will be presented. This is separate and distinct from the other clauses.</param>
		''' <param name="innerSelectClause">a coma separated list of columns.</param>
		''' <param name="innerSelectClauseDistinct">If this flag is true, then only distinct inner values will be presented. This is separate and distinct from the other clauses.</param>
		''' <param name="middleClause">a comma separated list of columns that are slected with the full selection set in a select clause not innermore
		''' than the first select clause.  Note that some select statistic criteria are included in an earlySelect query if they are to be the group by criteria.</param>
		''' <param name="middleClauseDistinct">If this flag is true, then only distinct middle values will be presented. This is separate and distinct from the other clauses.</param>
		''' <param name="outerSelectClause">a coma separated list of operations performed on the columns.</param>
		''' <param name="outerSelectClauseDistinct">If this flag is true, then only distinct final values will be presented. This is separate and distinct from the other clauses.</param>
		''' <param name="fromClause">A table, a left join----potentially many in a complex selection query, or pure join.</param>
		''' <param name="whereClause">A simple outer join and inequality, or more complex expression with functions.</param>
		''' <param name="groupByClause">a comma separatad list of columns to group by, presumably many of the columns listed in the first select clause.</param>
		''' <param name="orderByClause">A comma seperated list of columns in order of significance, presumably selected in the second (third) select clause.</param>
		''' <param name="reversedOrderByClause">A comma seperated list of columns in reverse rder of significance, presumably selected in the second (third) select clause.</param>
		''' <param name="subQueryAlias">The alias of the subselect query.</param>
		''' <param name="upToPageIndex">specifies in General the number of records that will be iterated up to include the last record on the page desired.</param>
		''' <param name="pageSize">The number of records on the page desired.</param>
		''' <param name="middleGroupBy">The group by columns of the middle query.</param>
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
		 ByVal upToPageIndex As Integer, _
		 ByVal pageSize As Integer, _
		 Optional ByVal middleGroupBy As String = "") As String

			Dim selectCommand5 As String = ""

			Dim finalSelectClauseOptionString As String = ""
			If finalSelectClauseDistinct Then
				finalSelectClauseOptionString = "DISTINCT"
			End If

			Dim innerSelectClauseOptionString As String = ""
			If innerSelectClauseDistinct Then
				innerSelectClauseOptionString = "DISTINCT"
			End If

			Dim middleClauseOptionString As String = ""
			If middleClauseDistinct Then
				middleClauseOptionString = "DISTINCT"
			End If

			Dim outerSelectClauseOptionString As String = ""
			If outerSelectClauseDistinct Then
				outerSelectClauseOptionString = "DISTINCT"
			End If

			If whereClause IsNot Nothing AndAlso whereClause.Trim() <> "" Then
				whereClause = "WHERE " + whereClause
			End If

			If groupByClause IsNot Nothing AndAlso groupByClause.Trim() <> "" Then
				groupByClause = "GROUP BY " + groupByClause
			End If

			' The middle GROUP BY is optional. The caller passes groupByTmp, which is empty except
			' on the data-source path.
			If Not String.IsNullOrEmpty(middleGroupBy) Then
				middleGroupBy = "GROUP BY " + middleGroupBy
			End If

			If orderByClause IsNot Nothing AndAlso orderByClause.Trim() <> "" Then
				orderByClause = "ORDER BY " + orderByClause
			End If

			If reversedOrderByClause IsNot Nothing AndAlso reversedOrderByClause.Trim() <> "" Then
				reversedOrderByClause = "ORDER BY " + reversedOrderByClause
			End If

			' Three shapes are built. With pageSize 0 there is no LIMIT at all. When upToPageIndex
			' equals pageSize, which happens on a first page that is full, one forward LIMIT is
			' enough. Otherwise the forward LIMIT upToPageIndex is wrapped in a reversed LIMIT
			' pageSize, and the caller reverses the rows again.
			If pageSize = 0 Then
				'If pageSize is 0 then we want to return all records after startIndex
				' STEP(1) Create line for Step 1)
				' Generates
				' SELECT [primaryKey] from [ModelView]
				selectCommand5 = String.Format(SQLRecordValuesQuery, _
				 innerSelectClauseOptionString, _
				 innerSelectClause, _
				 fromClause, _
				 whereClause, _
				 groupByClause, _
				 "")

				' STEP (2) create line for Step 2)
				' Generates from the first line so that the SortOrderOveralldI takes the total top vlaues and the
				' select statistics clause in the orignal query are applied to the results.
				selectCommand5 = String.Format(SQLRecordValuesNonPageSubQuery, _
				 middleClauseOptionString, _
				 middleClause, _
				 selectCommand5, _
				 subQueryAlias, _
				 middleGroupBy, _
				 "")

				' STEP (3)  generate cvommand for Step 3
				' Generates after selectCommand
				' SELECT [PrimaryKey], [VendorNumber] FROM ( line2 ) as [3_xz0] ORDER BY [VendorNumber] desc
				' Returns All Columns from line 2.
				selectCommand5 = String.Format(SQLRecordValuesNonPageSubQuery, _
				 outerSelectClauseOptionString, _
				 finalSelectClause, _
				 selectCommand5, _
				 subQueryAlias, _
				 orderByClause, _
				 "")
			ElseIf upToPageIndex = pageSize Then
				' STEP(1) Create line for Step 1)
				' Generates
				' SELECT [primaryKey] from [ModelView]
				selectCommand5 = String.Format(SQLRecordValuesQuery, _
				 innerSelectClauseOptionString, _
				 innerSelectClause, _
				 fromClause, _
				 whereClause, _
				 groupByClause, _
				 "")

				' STEP (2) create line for Step 2)
				' Generates from the first line so that the SortOrderOveralldI takes the total top vlaues and the
				' select statistics clause in the orignal query are applied to the results.
				selectCommand5 = String.Format(SQLRecordValuesTopSubQuery, _
				 middleClauseOptionString, _
				 upToPageIndex, _
				 middleClause, _
				 selectCommand5, _
				 subQueryAlias, _
				 middleGroupBy, _
				 orderByClause)
				' shorthand step (3)(4) for this case
				selectCommand5 = String.Format(SQLRecordValuesNonPageSubQuery, _
				 outerSelectClauseOptionString, _
				 finalSelectClause, _
				 selectCommand5, _
				 subQueryAlias, _
				 "", _
				 "")
			Else
				' STEP(1) Create line for Step 1)
				' Generates
				' SELECT [primaryKey] from [ModelView]
				selectCommand5 = String.Format(SQLRecordValuesQuery, _
				 innerSelectClauseOptionString, _
				 innerSelectClause, _
				 fromClause, _
				 whereClause, _
				 groupByClause, _
				 "")

				' STEP (2) create line for Step 2)
				' Generates from the first line so that the SortOrderOveralldI takes the total top vlaues and the
				' select statistics clause in the orignal query are applied to the results.
				selectCommand5 = String.Format(SQLRecordValuesTopSubQuery, _
				 middleClauseOptionString, _
				 upToPageIndex, _
				 middleClause, _
				 selectCommand5, _
				 subQueryAlias, _
				 middleGroupBy, _
				 orderByClause)

				' STEP (3)  generate line for Step 3
				' Generates after selectCommand5
				' SELECT [PrimaryKey], [VendorNumber] FROM ( line2 ) as [3_xz0] ORDER BY [VendorNumber] DESC LIMIT 40
				' Then chooses only the top records available within the overall ordering range determined above
				selectCommand5 = String.Format(SQLRecordValuesTopSubQuery, _
				 outerSelectClauseOptionString, _
				 pageSize, _
				 outerSelectClause, _
				 selectCommand5, _
				 subQueryAlias, _
				 "", _
				 reversedOrderByClause)

				' STEP (4)  create line for Step 4)
				' Generates line 3 as a subquery to the tmp2
				' SELECT [PrimaryKey], [VendorNumber] FROM ( line3 ) as [3_xz0]
				' Then adjusts the portion of the outer most select selection to be the original select clauses
				' from SortOrderView with the proper table select view.
				selectCommand5 = String.Format(SQLRecordValuesNonPageSubQuery, _
				 finalSelectClauseOptionString, _
				 finalSelectClause, _
				 selectCommand5, _
				 subQueryAlias, _
				 "", _
				 "")
			End If

			Return selectCommand5

		End Function ' GeneratePageingQuery()

#End Region


#Region "Properties"

		' Property: DisableStoredProcedures
		''' <summary>
		''' DisableStoredProcedures indicates if stored procedures are disabled.
		''' </summary>
		''' <value>bool</value>
		''' <remarks>
		''' </remarks>
		Public Property DisableStoredProcedures() As Boolean Implements IRelationalDataAdapter.DisableStoredProcedures
			Get
				' The flag is only stored on this adapter. No method of this class reads it.
				Return _DisableStoredProcedure
			End Get
			Set(ByVal Value As Boolean)
				_DisableStoredProcedure = Value
			End Set
		End Property
		Private _DisableStoredProcedure As Boolean = False

		' Property: ConnectionName
		''' <summary>
		''' ConnectionName specifies the name of the connection from the config file that will be used for accessing data.
		''' </summary>
		''' <value>string</value>
		''' <remarks>
		''' </remarks>
		Public Overridable Property ConnectionName() As String
			Get
				' The name is looked up in the existing transaction by every data method. It must
				' be set before the first call.
				Return _ConnectionName
			End Get
			Set(ByVal Value As String)
				_ConnectionName = Value
			End Set
		End Property
		Private _ConnectionName As String

		''' <Summary>
		''' The Generation Args object available for use as input to SqlGenerationArgs
		''' when not concerned with generating select or insert statements, but some update statement.
		''' Don't generate the checksum since this is used for generating most delete and update statements.
		''' Setting the Internal flag to false means that the generated SQL is executable and has the
		''' entire database name before the table name, appended with a period.  The adapter should not have any dependence
		''' on the value of gbInternalDb.
		''' </Summary>
		Protected Overridable ReadOnly Property GenArgs() As SqlGenerationArgs
			Get
				' The flags are reset on every access. A change a caller makes to the returned
				' object lasts only until the next read of this property.
				_GenArgs.Internal = False
				_GenArgs.GenerateCheckSum = False
				Return _GenArgs
			End Get
		End Property

		''' <Summary>
		''' The Generation Args object available for use as input to SqlGenerationArgs
		''' when adding the checksumValue to a select list.
		''' </Summary>
		Protected Overridable ReadOnly Property GenArgsCheckSumInternal() As SqlGenerationArgs
			Get
				' Internal True with checksum, used for the innermost select lists when the
				' expanded key is wanted.
				_GenArgsCheckSumInternal.Internal = True
				_GenArgsCheckSumInternal.GenerateCheckSum = True
				Return _GenArgsCheckSumInternal
			End Get
		End Property

		''' <Summary>
		''' The Generation Args object available for use as input to SqlGenerationArgs
		''' when adding the checksumValue to a select list.
		''' </Summary>
		Protected Overridable ReadOnly Property GenArgsCheckSumExternal() As SqlGenerationArgs
			Get
				' External with checksum, used for the outer select lists built over a subquery.
				_GenArgsCheckSumExternal.Internal = False
				_GenArgsCheckSumExternal.GenerateCheckSum = True
				Return _GenArgsCheckSumExternal
			End Get
		End Property

		Private _GenArgs As SqlGenerationArgs
		Private _GenArgsCheckSumInternal As SqlGenerationArgs
		Private _GenArgsCheckSumExternal As SqlGenerationArgs

#End Region

		''' <summary>
		''' Property to hold the AdapterMetaData
		''' </summary>
		''' <value>AdapterMetaData value</value>
		''' <remarks>
		''' </remarks>
		Public Overridable ReadOnly Property AdapterMetaData() As AdapterMetaData Implements IRelationalDataAdapter.AdapterMetaData
			Get
				' This is created once in Initialize and shared by all queries of this adapter.
				' AdapterType decides how aliases and identifiers are encoded.
				Return _AdapterMetaData
			End Get
		End Property

		' Private variable for the AdapterMetaData
		Private _AdapterMetaData As AdapterMetaData

	End Class

End Namespace

#End Region
