' Declares the table-level API: counts, paged record lists, column value lists, statistics,
' export, record creation and deletion, all driven by BaseFilter, GroupBy and OrderBy objects.
' Most queries come in two sets, a first that takes a separate join filter and a later one without
' it. Within each set, the overloads differ in whether they take one ID, an array of IDs or none,
' and in whether the total is returned through a ByRef argument. GetCountResponseForPost takes the
' TableDefinition explicitly and follows the parameter list of IRelationalDataAdapter.GetCount.
Imports BaseClasses.Data

Public Interface ITable

	Property TableDefinition() As TableDefinition

	Function GetCountResponseForPost(ByVal table As TableDefinition, ByVal selectCols As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal finalFilter As BaseFilter) As Long

	''' <summary>
	''' Takes the parameter set of IRelationalDataAdapter.GetRecordValues plus an IsGetColumnValues
	''' flag.
	''' </summary>
	Function GetRecordListResponseForPost(ByVal table As TableDefinition, requestedSelection As SqlBuilderColumnSelection, _
			 workingSelection As SqlBuilderColumnSelection, distinctSelection As SqlBuilderColumnSelection, _
			 join As BaseFilter, filter As BaseFilter, groupBy As GroupBy, sortOrder As OrderBy, _
			 startIndex As Integer, count As Integer, ByRef totalCount As Integer, fromDataSource As Boolean, IsGetColumnValues As Boolean) As ArrayList

	Function GetDataSourceResponseForPost(ByVal requestedSelection As SqlBuilderColumnSelection, workingSelection As SqlBuilderColumnSelection, distinctSelection As SqlBuilderColumnSelection, join As BaseFilter, filter As BaseFilter, _
			   groupBy As GroupBy, sortOrder As OrderBy, startIndex As Integer, count As Integer, ByRef totalCount As Integer, fromDataSource As Boolean) As ArrayList

	''' <summary>
	''' Paged lists use pageIndex and pageSize, not the adapter's startIndex and count. The
	''' overloads with a ByRef totalItems or totalRows also report a total; the last overload in
	''' this group omits it.
	''' </summary>
	Function GetRecordList(ids() As KeyValue, join As BaseFilter, filter As BaseFilter, groupBy As GroupBy, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer, ByRef totalItems As Integer) As ArrayList
	Function GetRecordList(id As KeyValue, join As BaseFilter, filter As BaseFilter, groupBy As GroupBy, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer, ByRef totalItems As Integer) As ArrayList
	Function GetRecordList(join As BaseFilter, filter As BaseFilter, groupBy As GroupBy, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer, ByRef totalRows As Integer) As ArrayList
	Function GetRecordList(join As BaseFilter, filter As BaseFilter, groupBy As GroupBy, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer) As ArrayList

	''' <summary>
	''' Count-only companion to GetRecordList, with the same join, filter, grouping and order,
	''' returned as a Long.
	''' </summary>
	Function GetRecordListCount(join As BaseFilter, filter As BaseFilter, groupBy As GroupBy, orderBy As OrderBy) As Long

	''' <summary>
	''' Values for the column picked by selectCol come back as a flat String array.
	''' </summary>
	Function GetColumnValues(selectCol As SqlBuilderColumnSelection, join As BaseFilter, filter As BaseFilter, groupBy As GroupBy, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer, ByRef totalItems As Integer) As String()
	Function GetColumnValues(selectCol As SqlBuilderColumnSelection, join As BaseFilter, filter As BaseFilter, groupBy As GroupBy, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer) As String()
	''' <summary>
	''' Statistics come back as one String, not the RecordValue that the adapter's GetStatistic
	''' returns.
	''' </summary>
	Function GetColumnStatistics(selectCol As SqlBuilderColumnSelection, join As BaseFilter, filter As BaseFilter, groupBy As GroupBy, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer) As String

	Function ExportRecordData(filter As BaseFilter) As String
	''' <summary>
	''' A new record can be made plain, or with a caller-supplied temporary ID string.
	''' </summary>
	Function CreateRecord() As IRecord
	Function CreateRecord(tempId As String) As IRecord

	Sub DeleteRecordList(filter As BaseFilter)

	''' <summary>
	''' From here the list, count, value and statistics members repeat without a join argument. This
	''' first GetColumnValues also drops grouping and paging.
	''' </summary>
	Function GetColumnValues(selectCol As SqlBuilderColumnSelection, filter As BaseFilter, orderBy As OrderBy) As String()
	Function GetRecordList(ids() As KeyValue, filter As BaseFilter, groupBy As GroupBy, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer, ByRef totalItems As Integer) As ArrayList
	Function GetRecordList(id As KeyValue, filter As BaseFilter, groupBy As GroupBy, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer, ByRef totalItems As Integer) As ArrayList
	Function GetRecordList(filter As BaseFilter, groupBy As GroupBy, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer, ByRef totalRows As Integer) As ArrayList
	Function GetRecordList(filter As BaseFilter, groupBy As GroupBy, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer) As ArrayList
	Function GetRecordListCount(filter As BaseFilter, groupBy As GroupBy, orderBy As OrderBy) As Long
	Function GetColumnValues(selectCol As SqlBuilderColumnSelection, filter As BaseFilter, groupBy As GroupBy, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer, ByRef totalItems As Integer) As String()
	Function GetColumnValues(selectCol As SqlBuilderColumnSelection, filter As BaseFilter, groupBy As GroupBy, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer) As String()
	Function GetColumnStatistics(selectCol As SqlBuilderColumnSelection, filter As BaseFilter, groupBy As GroupBy, orderBy As OrderBy, pageIndex As Integer, pageSize As Integer) As String
End Interface
