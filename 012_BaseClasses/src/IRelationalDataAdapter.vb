' Declares the data-access back end that runs counts, reads, statistics, exports and writes
' against one TableDefinition. The reads share one parameter shape: requested, working and
' distinct column selections, a join filter and a row filter, grouping, sort, and a
' startIndex/count window, with the full match count returned through ByRef totalCount. Writes
' take a RecordValue plus a Boolean array of column changes.
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider


Public Interface IRelationalDataAdapter

	ReadOnly Property AdapterMetaData() As AdapterMetaData

	Function GetCount(table As TableDefinition, distinctSelection As SqlBuilderColumnSelection, join As BaseFilter, filter As BaseFilter) As Long

	''' <summary>
	''' Rows come back as an untyped ArrayList; fromDataSource is the only input this method has
	''' beyond those of GetColumnValues.
	''' </summary>
	Function GetRecordValues(table As TableDefinition, requestedSelection As SqlBuilderColumnSelection, workingSelection As SqlBuilderColumnSelection, _
			 distinctSelection As SqlBuilderColumnSelection, join As BaseFilter, filter As BaseFilter, _
			 groupBy As GroupBy, sortOrder As OrderBy, startIndex As Integer, count As Integer, _
			 ByRef totalCount As Integer, fromDataSource As Boolean) As ArrayList

	Function GetColumnValues(table As TableDefinition, requestedSelection As SqlBuilderColumnSelection, workingSelection As SqlBuilderColumnSelection, _
			 distinctSelection As SqlBuilderColumnSelection, join As BaseFilter, filter As BaseFilter, _
			 groupBy As GroupBy, sortOrder As OrderBy, startIndex As Integer, count As Integer, _
			 ByRef totalCount As Integer) As ArrayList

	Function GetStatistic(table As TableDefinition, requestedSelection As SqlBuilderColumnSelection, workingSelection As SqlBuilderColumnSelection, _
			 distinctSelection As SqlBuilderColumnSelection, join As BaseFilter, filter As BaseFilter, _
			 groupBy As GroupBy, sortOrder As OrderBy, startIndex As Integer, count As Integer, _
			 ByRef totalCount As Integer) As RecordValue

	''' <summary>
	''' Takes the same read parameters plus a format string, and returns the export as one String.
	''' </summary>
	Function ExportRecordData(table As TableDefinition, requestedSelection As SqlBuilderColumnSelection, workingSelection As SqlBuilderColumnSelection, _
			 distinctSelection As SqlBuilderColumnSelection, _
			 join As BaseFilter, filter As BaseFilter, groupBy As GroupBy, sortOrder As OrderBy, startIndex As Integer, count As Integer, _
			 ByRef totalCount As Integer, format As String) As String

	Function InsertRecord(table As TableDefinition, recValue As RecordValue, columnsChanges As Boolean()) As KeyValue
	Sub UpdateRecord(table As TableDefinition, recordId As KeyValue, recValue As RecordValue, columnsChanges As Boolean())
	''' <summary>
	''' Deletion takes the same filter, sort and window as the reads, and reports a count through
	''' ByRef totalCount.
	''' </summary>
	Sub DeleteRecords(table As TableDefinition, filter As BaseFilter, sortOrder As OrderBy, startIndex As Integer, count As Integer, ByRef totalCount As Integer)

	Property DisableStoredProcedures() As Boolean

End Interface
