' Implements a SQL Server data adapter that sends reads, counts, statistics, exports, inserts,
' updates and deletes to per-table stored procedures, each named by the table's
' TableStoredProcPrefix plus a fixed suffix. Every overridden data operation first checks
' DisableStoredProcedures and, when it is set, hands the call to the inherited dynamic-SQL
' implementation. Query methods use GetParameters to turn selection, join, filter and sort objects
' into SQL text fragments, collecting joins in one shared TableJoinList, and pass those fragments
' as NVarChar parameters with a page number and batch size. Each command runs on the connection
' and transaction taken from the current SqlTransaction by ConnectionName. Any failure is rethrown
' after RDbAdapterUtils.ConvertDBException wraps it. The list procedures return a total-count row
' first and the page rows in a second result set.
Option Strict Off
Imports System.Collections
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Data.SqlProvider.SqlProvider
Imports BaseClasses.Resources
Imports BaseClasses.Utils

Namespace Data.SqlProvider
Public Class StoredProceduresSQLServerAdapter
	Inherits MicrosoftDynamicSQLAdapter
	
    ''' <summary>
    ''' Key passed to the current SqlTransaction to look up the ADO connection that every command in
    ''' this class runs on.
    ''' </summary>
    Private _ConnectionName As String
	
	Private _ApplicationName As String

    ''' <summary>
    ''' Marks the adapter as SQL Server with stored-procedure generation. It is read for error
    ''' conversion, parameter naming and sortability checks, and this class assigns it only on the
    ''' stored-procedure path of the constructor.
    ''' </summary>
    Private _AdapterMetaData As AdapterMetaData

    ''' <summary>
    ''' Context handed to every ToSql and Resolve call in this class. It is built once and shared by
    ''' all calls on this adapter instance.
    ''' </summary>
    Private _GenArgs As SqlGenerationArgs

    Public Overrides Property ConnectionName() As String
        Get
            Return _ConnectionName
        End Get
        Set(ByVal Value As String)
            _ConnectionName = Value
        End Set
    End Property

    Public Overridable Property ApplicationName() As String
        Get
            Return _ApplicationName
        End Get
        Set(ByVal Value As String)
            _ApplicationName = Value
        End Set
    End Property

    Public Overrides ReadOnly Property AdapterMetaData() As AdapterMetaData
        Get
            Return _AdapterMetaData
        End Get
    End Property

    ''' <summary>
    ''' Because this overrides the base property, code that reads GenArgs through the base type gets
    ''' the arguments built in this class's constructor.
    ''' </summary>
    Protected Overrides ReadOnly Property GenArgs() As SqlGenerationArgs
        Get
            Return _GenArgs
        End Get
    End Property

    Public Sub New()

        ' When stored procedures are disabled, Initialize runs instead and this constructor
        ' assigns none of the fields below. Every data method then delegates to MyBase under the
        ' same flag.
        If DisableStoredProcedures Then
            Initialize()
            Exit Sub
        End If

        _AdapterMetaData = New AdapterMetaData
        _AdapterMetaData.AdapterType = AdapterMetaData.SQLAdapterType.SQLServer
        _AdapterMetaData.SQLGeneration = AdapterMetaData.SQLGenerationType.StoredProcedure

        ' create the sql generation context class used when getting sql for fragments
        _GenArgs = New SqlGenerationArgs
        ' From here on, every fragment generated through GenArgs carries this adapter instance and
        ' a SqlFragmentEncoder.
        _GenArgs.Adapter = Me
        _GenArgs.Encoder = New SqlFragmentEncoder

    End Sub

    Public Sub New(ByVal connectionName As String, ByVal applicationName As String)

        ' Chaining first builds the metadata and GenArgs, so the names are stored only after the
        ' adapter is otherwise ready.
        Me.New()
        Me.ConnectionName = connectionName
        Me.ApplicationName = applicationName

    End Sub

    ''' <summary>
    ''' Gets the row count by reusing the GetList procedure with a zero batch size, so only the
    ''' count row is read and no record objects are built.
    ''' </summary>
    Public Overrides Function GetCount(ByVal table As TableDefinition, ByVal distinctSelection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter) As Long

        If DisableStoredProcedures Then
            Return MyBase.GetCount(table, distinctSelection, join, filter)
        End If

        ' you can use other variations of the GetStatistics function to get other
        ' values in addition to the count. Some functions require full filter and
        ' join lists.

        Dim totalCount As Int32 = 0
        ' Trace: startIndex 1 skips the primary-key shortcut in GetRecordValues. Count 0 gives
        ' pageNumber 2 and batchsize 0. The reader then opens with SingleResult and only reads the
        ' first row's Int32 into totalCount. A null sort order makes GetFinalOrderBy return at
        ' once, so the null requestedSelection is never touched.
        GetRecordValues(table, distinctSelection, Nothing, Nothing, join, filter, Nothing, Nothing, 1, 0, totalCount, False)

        Return totalCount

    End Function

    Public Overloads Overrides Function GetRecordValues(ByVal table As TableDefinition, ByVal requestedSelection As SqlBuilderColumnSelection, ByVal workingSelection As SqlBuilderColumnSelection, ByVal distinctSelection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal sortOrder As OrderBy, ByVal startIndex As Integer, ByVal count As Integer, ByRef totalCount As Integer, ByVal fromDataSource As Boolean) As ArrayList

        If DisableStoredProcedures Then
            Return MyBase.GetRecordValues(table, requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, fromDataSource)
        End If

        ' A primary-key filter on the first page is served by the single-record Get procedure
        ' instead of GetList. In that case totalCount is left unchanged if no record comes back.
        If startIndex = 0 AndAlso filter IsNot Nothing AndAlso TypeOf filter Is PrimaryKeyValueFilter Then

            Dim recValueList As ArrayList = New ArrayList(1)

            Dim recVal As RecordValue = GetRecordValue(table, filter)

            If recVal IsNot Nothing Then
                recValueList.Add(recVal)
                totalCount = 1
            End If
            Return recValueList
        End If

        Dim spName As String
        Dim reader As IDataReader = Nothing
        Dim cmd As IDbCommand
        Dim trans As IDbTransaction

        Dim cn As IDbConnection = Nothing

        ' Procedure name example: a prefix "pOrders" gives "pOrdersGetList". The procedure must
        ' accept the five parameters added below.
        spName = table.TableStoredProcPrefix & "GetList"

        Try
            Dim selectStr As String
            Dim whereStr As String
            Dim sortStr As String
            Dim joinStr As String
            Dim pageNumber As Integer
            Dim batchsize As Integer

            ' Connection and transaction both come from the ambient SqlTransaction. Reads pass
            ' False to GetADOTransaction, while the write methods further down pass True.
            cn = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(ConnectionName)
            trans = SqlTransaction.GetExistingTransaction().GetADOTransaction(cn, False)

            cmd = GetCommand(spName, cn)

            cmd.Transaction = trans

            cmd.CommandType = CommandType.StoredProcedure

            selectStr = Nothing
            sortStr = Nothing
            whereStr = Nothing
            joinStr = Nothing
            pageNumber = 0
            batchsize = 0

            ' No selection is passed, so selectStr stays Nothing and is never sent. The procedure
            ' decides the columns itself, and only the joins, filter and effective sort order
            ' become parameters.
            GetParameters(Nothing, join, filter, GetFinalOrderBy(table, requestedSelection, sortOrder), Nothing, startIndex, count, selectStr, whereStr, sortStr, joinStr, pageNumber, batchsize)

            Dim joinParam As IDataParameter
            joinParam = GetParameter("@p_join_str", SqlDbType.NVarChar, cn)
            ' In VB, Len of Nothing is 0, so both a null and an empty fragment are sent as DBNull.
            joinParam.Value = IIf(Len(joinStr) = 0, DBNull.Value, joinStr)
            cmd.Parameters.Add(joinParam)

            Dim whereParam As IDataParameter
            whereParam = GetParameter("@p_where_str", SqlDbType.NVarChar, cn)
            whereParam.Value = IIf(Len(whereStr) = 0, DBNull.Value, whereStr)
            cmd.Parameters.Add(whereParam)

            Dim sortParam As IDataParameter
            sortParam = GetParameter("@p_sort_str", SqlDbType.NVarChar, cn)
            sortParam.Value = IIf(Len(sortStr) = 0, DBNull.Value, sortStr)
            cmd.Parameters.Add(sortParam)

            Dim pageNumberParam As IDataParameter
            pageNumberParam = GetParameter("@p_page_number", SqlDbType.Int, cn)
            pageNumberParam.Value = pageNumber
            cmd.Parameters.Add(pageNumberParam)

            Dim batchsizeParam As IDataParameter
            batchsizeParam = GetParameter("@p_batch_size", SqlDbType.Int, cn)
            batchsizeParam.Value = batchsize
            cmd.Parameters.Add(batchsizeParam)

            ' With no batch requested, only the count result set is needed, so SingleResult is
            ' asked for. SequentialAccess means each row's columns have to be read in order.
            If batchsize < 1 Then
                reader = SqlTransaction.ExecuteReader(cmd, CommandBehavior.SingleResult Or CommandBehavior.SequentialAccess)
            Else
                reader = SqlTransaction.ExecuteReader(cmd, CommandBehavior.SequentialAccess)
            End If

            ' The procedure's first result set must hold one row whose first column is the total
            ' matching count as an Int32. That count is written to totalCount before any records
            ' are built.
            reader.Read()
            totalCount = reader.GetInt32(0)

            Dim arrayListObjects As ArrayList
            ' Capacity is the smaller of the page size and the total, plus one. For example, batch
            ' 20 with 7 matches gives 8, and TrimToSize later shrinks it to the actual count.
            arrayListObjects = New ArrayList(Math.Min(batchsize, totalCount) + 1)

            Dim sqlTx As SqlTransaction
            sqlTx = SqlTransaction.GetExistingTransaction()

            ' Rows are only in the second result set, so NextResult must run before MakeObjects.
            ' With batchsize 0 the list stays empty.
            If batchsize >= 1 Then
                reader.NextResult()
                RDbAdapterUtils.MakeObjects(requestedSelection, reader, arrayListObjects, totalCount)
            End If

            ' The caller receives a shallow copy of the trimmed list.
            arrayListObjects.TrimToSize()
            Return arrayListObjects.Clone()


        Catch ex As Exception

            Dim convertedEx As Exception
            ' Every failure, including ones raised inside this Try, is wrapped by
            ' ConvertDBException with the GetRecords message, and the connection is passed along.
            convertedEx = RDbAdapterUtils.ConvertDBException(cn, ex, RU.GetErrMsg(RU.ErrRes.GetRecords), Me.AdapterMetaData.AdapterType)

            Throw convertedEx

        Finally

            ' The reader is closed on both success and failure. The connection belongs to the
            ' ambient transaction and is not closed here.
            If reader IsNot Nothing Then
                reader.Close()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Returns the values of the requested column(s) for a drill-down list through the DrillDown
    ''' procedure. It sends two select lists: the resolved requested columns, and an extended list
    ''' that also holds order-by columns when the selection is distinct.
    ''' </summary>
    Public Overrides Function GetColumnValues(ByVal table As TableDefinition, ByVal requestedSelection As SqlBuilderColumnSelection, ByVal workingSelection As SqlBuilderColumnSelection, ByVal distinctSelection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal sortOrder As OrderBy, ByVal startIndex As System.Int32, ByVal count As System.Int32, ByRef totalCount As System.Int32) As ArrayList

        If DisableStoredProcedures Then
            Return MyBase.GetColumnValues(table, requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount)
        End If

        ' All four arguments must be present because each one is read below. workingSelection and
        ' the requested selection must also have at least one item, since Items(0) is read
        ' unconditionally.
        If table Is Nothing Then
            Throw New ArgumentNullException("table")
        End If

        If requestedSelection Is Nothing Then
            Throw New ArgumentNullException("requestedSelection")
        End If

        If workingSelection Is Nothing Then
            Throw New ArgumentNullException("workingSelection")
        End If

        If distinctSelection Is Nothing Then
            Throw New ArgumentNullException("distinctSelection")
        End If

        Dim unused As New TableJoinList
        Dim selectDistinct As Boolean
        Dim modifiedSortOrder As OrderBy
        Dim additionalJoinColumns As SqlBuilderColumnSelection

        ' run the passed in columns through the column resolver
        ' so that we are only using columns from the appropriate 
        ' business objects. The selection often just contains columns
        ' from the current business object.

        ' for now, we are bypassing SetupForClause because that rather complex
        ' logic is only needed for joins that are produced by the TableJoinForPath
        ' (calculated set joins from the properties window)

        selectDistinct = distinctSelection.IsDistinct

        ' Working on a clone keeps the caller's selection unchanged by the Resolve, flag and
        ' operation changes that follow.
        additionalJoinColumns = CType(requestedSelection.Clone, SqlBuilderColumnSelection)

        ' make sure the requested list is resolved
        additionalJoinColumns = CType(additionalJoinColumns.Resolve(GenArgs, unused), SqlBuilderColumnSelection)

        ' the drill down list only has the requested column. It does not have distinct column or
        '  additional join columns.
        additionalJoinColumns.IsDistinct = False

        ' we don't want to expand foreign key columns in a drilldown,
        ' only in a search.
        additionalJoinColumns.ExpandForeignKeyColums = False

        ' Propogate EmptyStrToNull option in the Drilldown
        If workingSelection.Items(0).Operation = SqlBuilderColumnOperation.OperationType.EmptyStrToNull Then
            ' Only the first item is checked and copied. This assumes the drill-down column is the
            ' first entry of both selections.
            additionalJoinColumns.Items(0).Operation = SqlBuilderColumnOperation.OperationType.EmptyStrToNull
        End If

        Dim requestedColumns As String
        Dim spName As String
        Dim cn As IDbConnection = Nothing
        Dim rd As IDataReader = Nothing
        Dim cmd As IDbCommand
        Dim trans As IDbTransaction
        Dim selectStr As String
        Dim whereStr As String
        Dim sortStr As String
        Dim joinStr As String
        Dim pageNumber As Integer
        Dim batchsize As Integer

        Dim columnValueList As ArrayList

        ' create the select list from the list of requested columns, making a small hack to the column selection
        ' object between calls in order to assure that EmptyStrToNull columns are handled correctly.

        requestedColumns = additionalJoinColumns.ToSql(GenArgs, unused)
        ' requestedColumns already holds the EmptyStrToNull form for @p_select_str. Resetting item
        ' 0 to None means the second rendering in GetParameters, sent as @p_select_str_b, uses the
        ' plain column.
        additionalJoinColumns.Items(0).Operation = SqlBuilderColumnOperation.OperationType.None

        ' A read-only sort order is used exactly as given. Any other sort order is cloned and
        ' resolved, so the caller's object is not changed.
        modifiedSortOrder = sortOrder

        If Not modifiedSortOrder Is Nothing Then
            Dim c As OrderByItem
            If Not modifiedSortOrder.IsReadOnly Then
                modifiedSortOrder = CType(sortOrder.Clone, OrderBy)
                modifiedSortOrder = CType(modifiedSortOrder.Resolve(GenArgs, unused), OrderBy)
            End If

            ' With SELECT DISTINCT, SQL Server requires ORDER BY columns to appear in the select
            ' list. Each sort column not already selected is therefore appended to the extended
            ' selection.
            If selectDistinct Then
                For Each c In modifiedSortOrder.Items
                    If additionalJoinColumns.GetColumn(c.Column) Is Nothing Then
                        ' add all order-by columns to the select list
                        additionalJoinColumns.AddColumn(c.Column, c.AliasInfo, SqlBuilderColumnOperation.OperationType.None)
                    End If
                Next
            End If
        End If

        selectStr = Nothing
        sortStr = Nothing
        whereStr = Nothing
        joinStr = Nothing
        pageNumber = 0
        batchsize = 0

        ' The same TableJoinList that gathered joins during Resolve and ToSql above is passed in.
        ' joinStr therefore covers the joins needed by the requested columns, the sort and the
        ' filter together.
        GetParameters(additionalJoinColumns, join, filter, modifiedSortOrder, unused, startIndex, count, selectStr, whereStr, sortStr, joinStr, pageNumber, batchsize)

        ' Uses the same paging parameters as GetList, plus the two select lists and the distinct
        ' flag.
        spName = table.TableStoredProcPrefix & "DrillDown"

        Try

            ' Get a connection
            cn = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(ConnectionName)
            trans = SqlTransaction.GetExistingTransaction().GetADOTransaction(cn, False)

            cmd = GetCommand(spName, cn)
            cmd.Transaction = trans
            cmd.CommandType = CommandType.StoredProcedure

            Dim selectStringParam As IDataParameter
            selectStringParam = GetParameter("@p_select_str", SqlDbType.NVarChar, cn)
            ' Carries the requested columns only, rendered before the sort columns were added and
            ' with EmptyStrToNull still applied.
            selectStringParam.Value = IIf(Len(requestedColumns) = 0, DBNull.Value, requestedColumns)
            cmd.Parameters.Add(selectStringParam)

            Dim isDistinctParam As IDataParameter
            isDistinctParam = GetParameter("@p_is_distinct", SqlDbType.Int, cn)
            ' Sent as the integer 1 or 0 rather than a bit.
            isDistinctParam.Value = IIf(selectDistinct, 1, 0)
            cmd.Parameters.Add(isDistinctParam)

            Dim selectStringBParam As IDataParameter
            selectStringBParam = GetParameter("@p_select_str_b", SqlDbType.NVarChar, cn)
            ' Carries the extended list built by GetParameters: the requested columns plus any
            ' distinct sort columns, with item 0 set back to no operation.
            selectStringBParam.Value = IIf(Len(selectStr) = 0, DBNull.Value, selectStr)
            cmd.Parameters.Add(selectStringBParam)

            Dim fromStringParam As IDataParameter
            fromStringParam = GetParameter("@p_join_str", SqlDbType.NVarChar, cn)
            fromStringParam.Value = IIf(Len(joinStr) = 0, DBNull.Value, joinStr)
            cmd.Parameters.Add(fromStringParam)

            Dim whereStringParam As IDataParameter
            whereStringParam = GetParameter("@p_where_str", SqlDbType.NVarChar, cn)
            whereStringParam.Value = IIf(Len(whereStr) = 0, DBNull.Value, whereStr)
            cmd.Parameters.Add(whereStringParam)

            Dim sortStringParam As IDataParameter
            sortStringParam = GetParameter("@p_sort_str", SqlDbType.NVarChar, cn)
            sortStringParam.Value = IIf(Len(sortStr) = 0, DBNull.Value, sortStr)
            cmd.Parameters.Add(sortStringParam)

            Dim requestedRowNumberParam As IDataParameter
            requestedRowNumberParam = GetParameter("@p_page_number", SqlDbType.Int, cn)
            requestedRowNumberParam.Value = pageNumber
            cmd.Parameters.Add(requestedRowNumberParam)

            Dim maxRowCountParam As IDataParameter
            maxRowCountParam = GetParameter("@p_batch_size", SqlDbType.Int, cn)
            maxRowCountParam.Value = batchsize
            cmd.Parameters.Add(maxRowCountParam)

            ' As with GetList, the first row's first column must be the total count, and the
            ' values come in a second result set.
            rd = SqlTransaction.ExecuteReader(cmd, CommandBehavior.SequentialAccess)
            rd.Read()
            totalCount = rd.GetInt32(0)

            ' Capacity uses the page size capped by the total, with no extra slot, and TrimToSize
            ' shrinks it afterwards.
            columnValueList = New ArrayList(Math.Min(batchsize, totalCount))
            If batchsize >= 1 Then
                rd.NextResult()
                RDbAdapterUtils.MakeObjects(requestedSelection, rd, columnValueList, totalCount)
            End If

            columnValueList.TrimToSize()
            Return columnValueList

        Catch ex As Exception
            Dim convertedEx As Exception
            convertedEx = RDbAdapterUtils.ConvertDBException(cn, ex, RU.GetErrMsg(RU.ErrRes.GetColumnValues), Me.AdapterMetaData.AdapterType)
            Throw convertedEx

        Finally
            If rd IsNot Nothing Then
                rd.Close()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Computes an aggregate row through the GetStats procedure and always returns exactly one
    ''' RecordValue. The requested selection supplies both the select fragment sent to the procedure
    ''' and the column layout used to read the result.
    ''' </summary>
    Public Overrides Function GetStatistic(ByVal table As TableDefinition, ByVal requestedSelection As SqlBuilderColumnSelection, ByVal workingSelection As SqlBuilderColumnSelection, ByVal distinctSelection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal sortOrder As OrderBy, ByVal startIndex As Integer, ByVal count As Integer, ByRef totalCount As Integer) As RecordValue

        If DisableStoredProcedures Then
            Return MyBase.GetStatistic(table, requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount)
        End If

        Dim whereStr As String
        Dim selectStr As String
        Dim sortStr As String
        Dim joinStr As String
        Dim pageNumber As Integer
        Dim batchsize As Integer

        ' note that GetStatistics always returns one item in the array list, so we need to return the value at zero

        Dim statisticCollection As ArrayList
        Dim spName As String
        Dim reader As IDataReader = Nothing
        Dim cn As IDbConnection = Nothing

        ' Get the list of parameters
        selectStr = Nothing
        whereStr = Nothing
        sortStr = Nothing
        joinStr = Nothing
        pageNumber = 0
        batchsize = 0

        ' Unlike GetList, the selection is rendered here, so the aggregate expressions reach the
        ' procedure as @p_select_str.
        GetParameters(requestedSelection, join, filter, GetFinalOrderBy(table, requestedSelection, sortOrder), Nothing, startIndex, count, selectStr, whereStr, sortStr, joinStr, pageNumber, batchsize)

        spName = table.TableStoredProcPrefix & "GetStats"

        Try

            Dim cmd As IDbCommand
            Dim trans As IDbTransaction

            ' Get a connection
            cn = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(ConnectionName)
            trans = SqlTransaction.GetExistingTransaction().GetADOTransaction(cn, False)

            cmd = GetCommand(spName, cn)
            cmd.Transaction = trans
            cmd.CommandType = CommandType.StoredProcedure

            Dim selectStrParam As IDataParameter
            selectStrParam = GetParameter("@p_select_str", SqlDbType.NVarChar, cn)
            selectStrParam.Value = IIf(Len(selectStr) = 0, DBNull.Value, selectStr)
            cmd.Parameters.Add(selectStrParam)

            Dim joinStrParam As IDataParameter
            joinStrParam = GetParameter("@p_join_str", SqlDbType.NVarChar, cn)
            joinStrParam.Value = IIf(Len(joinStr) = 0, DBNull.Value, joinStr)
            cmd.Parameters.Add(joinStrParam)

            Dim whereStrParam As IDataParameter
            whereStrParam = GetParameter("@p_where_str", SqlDbType.NVarChar, cn)
            whereStrParam.Value = IIf(Len(whereStr) = 0, DBNull.Value, whereStr)
            cmd.Parameters.Add(whereStrParam)

            Dim sortStrParam As IDataParameter
            sortStrParam = GetParameter("@p_sort_str", SqlDbType.NVarChar, cn)
            sortStrParam.Value = IIf(Len(sortStr) = 0, DBNull.Value, sortStr)
            cmd.Parameters.Add(sortStrParam)

            Dim requestedRowNumberParam As IDataParameter
            requestedRowNumberParam = GetParameter("@p_page_number", SqlDbType.Int, cn)
            requestedRowNumberParam.Value = pageNumber
            cmd.Parameters.Add(requestedRowNumberParam)

            Dim maxRowCountParam As IDataParameter
            maxRowCountParam = GetParameter("@p_batch_size", SqlDbType.Int, cn)
            maxRowCountParam.Value = batchsize
            cmd.Parameters.Add(maxRowCountParam)

            Dim cmdBehavior As CommandBehavior
            ' Only one row of one result set is expected, so the reader is opened with
            ' SingleResult and SingleRow.
            cmdBehavior = CommandBehavior.SingleResult Or CommandBehavior.SingleRow Or CommandBehavior.SequentialAccess
            reader = SqlTransaction.ExecuteReader(cmd, cmdBehavior)
            statisticCollection = New ArrayList(1)

            ' MakeObjects is given a limit of 1. A second record, if one still appears, is
            ' rejected by the check below.
            RDbAdapterUtils.MakeObjects(requestedSelection, reader, statisticCollection, 1)

            If statisticCollection.Count > 1 Then
                Throw New ArgumentOutOfRangeException("The GetStatistics function should not return more than one record.")
            End If

            ' An empty result becomes a single record with one null column value, so callers
            ' always get item zero.
            If statisticCollection.Count = 0 Then
                Dim tempColumnArray() As ColumnValue = New ColumnValue(0) {New ColumnValue(Nothing)}
                statisticCollection.Add(New RecordValue(tempColumnArray, Nothing))
            End If

            Return CType(statisticCollection(0), RecordValue)

        Catch ex As Exception
            Dim convertedEx As Exception
            convertedEx = RDbAdapterUtils.ConvertDBException(cn, ex, RU.GetErrMsg(RU.ErrRes.GetStatistics), Me.AdapterMetaData.AdapterType)
            Throw convertedEx

        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Builds a text export through the Export procedure. Each row of its result set is one already
    ''' formatted line, and the lines are joined with CRLF.
    ''' </summary>
    Public Overrides Function ExportRecordData(ByVal table As TableDefinition, ByVal requestedSelection As SqlBuilderColumnSelection, ByVal workingSelection As SqlBuilderColumnSelection, ByVal distinctSelection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter, ByVal groupBy As GroupBy, ByVal sortOrder As OrderBy, ByVal startIndex As Integer, ByVal count As Integer, ByRef totalCount As Integer, ByVal format As String) As String

        If DisableStoredProcedures Then
            Return MyBase.ExportRecordData(table, requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount, format)
        End If

        If table Is Nothing Then
            Throw New ArgumentNullException("table")
        End If

        If requestedSelection Is Nothing Then
            Throw New ArgumentNullException("requestedSelection")
        End If

        ' Sorting is refused outright instead of being ignored.
        If sortOrder IsNot Nothing Then
            Throw New NotImplementedException("Export does not currently support sorting.")
        End If

        ' a start index past the first row together with a limited count is a paged
        ' export operation. This is not currently supported by stored procedure providers.
        Dim startRowNumber As Integer = startIndex + 1
        ' Trace: startIndex 0 gives row 1 and is always accepted. startIndex 50 is accepted only
        ' when count is at least BaseTable.MAX_BATCH_SIZE, meaning the whole rest of the data.
        If startRowNumber > 1 AndAlso count < BaseTable.MAX_BATCH_SIZE Then
            Throw New NotImplementedException("Export does not currently support paging.")
        End If

        Dim spName As String
        Dim reader As IDataReader = Nothing
        Dim cn As IDbConnection = Nothing

        spName = table.TableStoredProcPrefix & "Export"

        Try

            Dim titleStr As String = Nothing
            Dim selectStr As String = Nothing
            Dim whereStr As String = Nothing
            Dim joinStr As String = Nothing
            Dim pageNumber As Integer = 0
            Dim batchsize As Integer = 0
            Dim joinList As New TableJoinList
            titleStr = ""
            selectStr = ""

            ' Only the joins and the filter are rendered. The Nothing passed for the select and
            ' sort outputs discards them, and the paging values are computed but not sent to this
            ' procedure.
            GetParameters(Nothing, join, filter, Nothing, joinList, startIndex, count, Nothing, whereStr, Nothing, joinStr, pageNumber, batchsize)

            Dim cmd As IDbCommand
            Dim trans As IDbTransaction

            ' Get a connection
            cn = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(ConnectionName)
            trans = SqlTransaction.GetExistingTransaction().GetADOTransaction(cn, False)

            cmd = GetCommand(spName, cn)
            cmd.Transaction = trans
            cmd.CommandType = CommandType.StoredProcedure

            Dim delimitedListSeparatorParam As IDataParameter
            delimitedListSeparatorParam = GetParameter("@p_separator_str", SqlDbType.NVarChar, cn)
            ' The column separator follows the current thread culture's list separator, for
            ' example a comma or a semicolon depending on the culture.
            delimitedListSeparatorParam.Value = Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator
            cmd.Parameters.Add(delimitedListSeparatorParam)

            Dim titleParam As IDataParameter
            titleParam = GetParameter("@p_title_str", SqlDbType.NVarChar, cn)
            ' titleStr and selectStr are set to empty strings above, so both parameters always go
            ' out as DBNull.
            titleParam.Value = IIf(Len(titleStr) = 0, DBNull.Value, titleStr)
            cmd.Parameters.Add(titleParam)

            Dim selectStringParam As IDataParameter
            selectStringParam = GetParameter("@p_select_str", SqlDbType.NVarChar, cn)
            selectStringParam.Value = IIf(Len(selectStr) = 0, DBNull.Value, selectStr)
            cmd.Parameters.Add(selectStringParam)

            Dim fromStringParam As IDataParameter
            fromStringParam = GetParameter("@p_join_str", SqlDbType.NVarChar, cn)
            fromStringParam.Value = IIf(Len(joinStr) = 0, DBNull.Value, joinStr)
            cmd.Parameters.Add(fromStringParam)

            Dim whereStringParam As IDataParameter
            whereStringParam = GetParameter("@p_where_str", SqlDbType.NVarChar, cn)
            whereStringParam.Value = IIf(Len(whereStr) = 0, DBNull.Value, whereStr)
            cmd.Parameters.Add(whereStringParam)

            Dim numExportedParam As IDataParameter
            ' Declared as an output, so the procedure must have a matching OUTPUT parameter.
            numExportedParam = GetParameter("@p_num_exported", SqlDbType.Int, cn)
            numExportedParam.Direction = ParameterDirection.Output
            cmd.Parameters.Add(numExportedParam)

            reader = SqlTransaction.ExecuteReader(cmd, CommandBehavior.SingleResult Or CommandBehavior.SequentialAccess)
            Dim sb As New Text.StringBuilder
            ' The first row is read and dropped before the loop. Only rows from the second one on
            ' go into the result, each followed by CRLF.
            reader.Read()
            While reader.Read
                sb.Append(reader(0))
                sb.Append(ControlChars.CrLf)
            End While

            ExportRecordData = sb.ToString()

        Catch ex As Exception
            Dim convertedEx As Exception
            convertedEx = RDbAdapterUtils.ConvertDBException(cn, ex, RU.GetErrMsg(RU.ErrRes.ExportRecords), Me.AdapterMetaData.AdapterType)
            Throw convertedEx

        Finally
            ' Unlike the other readers, this one is closed only if it is still open.
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then
                reader.Close()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Inserts one record through the Add procedure and returns its key. The key is built from
    ''' output parameters for identity, GUID-default and sequence-default key columns, plus any
    ''' primary-key values the caller supplied, and the method returns Nothing when no key can be
    ''' formed.
    ''' </summary>
    Public Overrides Function InsertRecord(ByVal table As TableDefinition, ByVal recVal As RecordValue, ByVal columnsChanged() As Boolean) As KeyValue

        If DisableStoredProcedures Then
            Return MyBase.InsertRecord(table, recVal, columnsChanged)
        End If

        Dim spName As String
        Dim cn As IDbConnection = Nothing

        spName = table.TableStoredProcPrefix & "Add"

        Try

            ' Get a connection
            Dim column As BaseColumn
            cn = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(ConnectionName)
            Dim trans As IDbTransaction = SqlTransaction.GetExistingTransaction().GetADOTransaction(cn, True)

            ' Runs SET ARITHABORT ON at most once, on the same connection and transaction, before
            ' the procedure and only when some column is computed but not an identity. SQL Server
            ' requires this setting when data changes touch indexes on computed columns.
            For Each column In table.ColumnList          'Possibly expensive. We should take the first computed column that Is Not an identity only If holds true for all computed columns - that Is, a computed column In the PK Is enough.
                If column.IsValuesComputed And Not column.IsIdentity Then
                    Dim cmd0 As IDbCommand = GetCommand(Nothing, cn)
                    cmd0.Transaction = trans
                    cmd0.CommandText = "SET ARITHABORT ON"
                    cmd0.ExecuteNonQuery()
                    Exit For
                End If
            Next column

            ' Parameters are added in ColumnList order. columnIndex keeps recVal.ColumnValues,
            ' columnsChanged and the generated parameter names aligned with that order.
            Dim cmd As IDbCommand = GetCommand(spName, cn)
            cmd.Transaction = trans

            cmd.CommandType = CommandType.StoredProcedure

            Dim value As Object
            Dim outputParams As ArrayList = New ArrayList
            Dim uniqueIdColumn As BaseColumn = Nothing
            Dim param As IDataParameter
            Dim paramName As String
            Dim paramType As Object
            Dim columnIndex As Integer = 0
            For Each column In table.ColumnList
                Dim uniqueIdentifierVar As Boolean = False
                ' A key column counts as a generated GUID when it is a Unique_Identifier whose
                ' database default, after upper-casing, contains NEWID(), NEWSEQUENTIALID() or
                ' GENGUID(). If several columns match, uniqueIdColumn keeps the last one.
                If (column.IsPrimaryKeyElement AndAlso (column.ColumnType = BaseColumn.ColumnTypes.Unique_Identifier) AndAlso (IsNothing(column.DatabaseDefaultValue) = False) AndAlso (((StringUtils.InvariantUCase(column.DatabaseDefaultValue).IndexOf("NEWID()", StringComparison.InvariantCulture)) >= 0) Or ((StringUtils.InvariantUCase(column.DatabaseDefaultValue).IndexOf("NEWSEQUENTIALID()", StringComparison.InvariantCulture)) >= 0) Or ((StringUtils.InvariantUCase(column.DatabaseDefaultValue).IndexOf("GENGUID()", StringComparison.InvariantCulture)) >= 0))) Then
                    uniqueIdentifierVar = True
                    uniqueIdColumn = column
                End If

                Dim sequenceVar As Boolean = False
                ' Any key column whose default draws from a SQL Server sequence is also treated as
                ' generated and becomes uniqueIdColumn.
                If (column.IsPrimaryKeyElement AndAlso (IsNothing(column.DatabaseDefaultValue) = False) AndAlso ((StringUtils.InvariantUCase(column.DatabaseDefaultValue).IndexOf("NEXT VALUE FOR", StringComparison.InvariantCulture)) >= 0)) Then
                    sequenceVar = True
                    uniqueIdColumn = column
                End If

                Dim isValuesGeneratedColumn As Boolean = False
                ' Computed columns get no input parameter, except generated GUID or sequence key
                ' columns. Those may still get one because the database fills them only when no
                ' value is given.
                If (column.IsValuesComputed And Not uniqueIdentifierVar And Not sequenceVar) Then
                    isValuesGeneratedColumn = True
                End If

                If (column.IsValuesReadOnly = False AndAlso isValuesGeneratedColumn = False) Then

                    ' Values are converted to database form by the column itself, using the same
                    ' index as the change flags.
                    value = column.ToDatabaseValue(recVal.ColumnValues(columnIndex))
                    Dim changed As Boolean = columnsChanged(columnIndex)
                    paramName = "@p_" & RDbAdapterUtils.GetSqlParameterName(column.InternalName(), columnIndex, Me.AdapterMetaData.AdapterType)
                    paramType = GetParameterType(column.DbDataType, cn)

                    param = GetParameter(paramName, paramType, cn)

                    ' Determine whether the value has actually changed
                    If Not changed AndAlso IsNothing(value) Then
                        ' For an untouched null value, the column formats an empty value. If that
                        ' produces text, such as a default the column supplies, the converted
                        ' default is sent instead of null.
                        Dim defaultFormattedValue As ColumnValue
                        defaultFormattedValue = New ColumnValue(Nothing)
                        Dim defaultFormattedValueStr As String = column.FormatValue(defaultFormattedValue)
                        If Len(defaultFormattedValueStr) > 0 Then
                            value = column.ToDatabaseValue(defaultFormattedValue)
                        End If
                    End If

                    ' SetParameterValue receives the resolved provider type, so conversion to that
                    ' type happens there.
                    SetParameterValue(param, paramType, value, cn)
                    cmd.Parameters.Add(param)

                End If

                ' Identity key columns, generated GUID keys and sequence keys each get an extra
                ' "_out" output parameter, recorded in outputParams in column order.
                If (column.IsIdentity AndAlso column.IsPrimaryKeyElement) OrElse uniqueIdentifierVar OrElse sequenceVar Then
                    ' An identity key typed as Unique_Identifier that is neither default-generated
                    ' nor computed gets no output parameter. The empty Then branch is how that
                    ' case is skipped.
                    If (column.ColumnType = BaseColumn.ColumnTypes.Unique_Identifier AndAlso Not uniqueIdentifierVar AndAlso Not column.IsValuesComputed AndAlso column.IsIdentity AndAlso column.IsPrimaryKeyElement) Then
                    Else
                        paramName = "@p_" & RDbAdapterUtils.GetSqlParameterName(column.InternalName(), columnIndex, Me.AdapterMetaData.AdapterType) & "_out"
                        paramType = GetParameterType(column.DbDataType, cn)
                        param = GetParameter(paramName, paramType, cn)
                        param.Direction = ParameterDirection.Output
                        outputParams.Add(param)
                        cmd.Parameters.Add(param)
                    End If
                End If

                columnIndex = columnIndex + 1
            Next column

            ' Executed directly on the command; the returned row count is not checked.
            Dim result As Integer = cmd.ExecuteNonQuery()

            Dim newKey As KeyValue = Nothing
            If outputParams.Count > 0 Then
                newKey = New KeyValue
                Dim paramIndex As Integer = 0
                For Each column In table.ColumnList
                    ' Output parameters are read back in the order they were added. A DBNull
                    ' output adds no key element, but it still uses up its slot in outputParams.
                    If (column.IsIdentity AndAlso column.IsPrimaryKeyElement) OrElse IsNothing(uniqueIdColumn) = False AndAlso column Is uniqueIdColumn Then
                        param = CType(outputParams(paramIndex), IDataParameter)

                        If param.Value IsNot DBNull.Value Then
                            newKey.AddElement(column, column.ParseDatabaseValue(param.Value))
                        End If
                        paramIndex += 1
                        If paramIndex >= outputParams.Count Then
                            Exit For
                        End If
                    End If
                Next column
            End If

            ' Caller-supplied key values are added too, so a key the client set itself, such as a
            ' natural key, is returned even when no output parameters exist.
            If table.IsHasPrimaryKey Then
                For Each column In table.PrimaryKey.Columns

                    Dim colIndex As Integer
                    colIndex = table.ColumnList.IndexOf(column)
                    If Not IsNothing(recVal.ColumnValues(colIndex)) Then
                        If newKey Is Nothing Then
                            newKey = New KeyValue
                        End If
                        newKey.AddElement(column, recVal.ColumnValues(colIndex))
                    End If
                Next column
            End If

            ' A key that was never created, or one that IsNull reports as empty, is returned as
            ' Nothing.
            If newKey Is Nothing OrElse newKey.IsNull Then
                Return Nothing
            End If

            Return newKey

        Catch ex As Exception
            Dim convertedEx As Exception
            ' Insert failures are converted with an empty message text, unlike the other
            ' operations, which pass a resource message.
            convertedEx = RDbAdapterUtils.ConvertDBException(cn, ex, "", Me.AdapterMetaData.AdapterType)
            Throw convertedEx
        End Try

    End Function

    ''' <summary>
    ''' Updates one record through the Update procedure, identified by recordId. When the table
    ''' defines a checksum, the update also sends the record's previous checksum value and a force
    ''' flag for concurrency.
    ''' </summary>
    Public Overrides Sub UpdateRecord(ByVal table As TableDefinition, ByVal recordId As KeyValue, ByVal recValue As RecordValue, ByVal columnsChanged() As Boolean)

        If DisableStoredProcedures Then
            MyBase.UpdateRecord(table, recordId, recValue, columnsChanged)
            Exit Sub
        End If

        Dim spName As String
        Dim cn As IDbConnection = Nothing

        spName = table.TableStoredProcPrefix & "Update"

        Try

            ' Get a connection
            Dim column As BaseColumn
            cn = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(ConnectionName)
            Dim trans As IDbTransaction = SqlTransaction.GetExistingTransaction().GetADOTransaction(cn, True)

            ' Same ARITHABORT step as in InsertRecord, for tables with non-identity computed
            ' columns.
            For Each column In table.ColumnList           'Possibly expensive. We should take the first computed column that Is Not an identity only If holds true for all computed columns - that Is, a computed column In the PK Is enough.
                If column.IsValuesComputed And Not column.IsIdentity Then
                    Dim cmd0 As IDbCommand = GetCommand(Nothing, cn)
                    cmd0.Transaction = trans
                    cmd0.CommandText = "SET ARITHABORT ON"
                    cmd0.ExecuteNonQuery()
                    Exit For
                End If
            Next column

            Dim cmd As IDbCommand = GetCommand(spName, cn)
            cmd.Transaction = trans
            cmd.CommandType = CommandType.StoredProcedure

            ' Key parameters go first, built from recordId, before the column parameters are
            ' added.
            RDbAdapterUtils.SetPrimaryKeyParameters(table, recordId, cmd, cn, AdapterMetaData.AdapterType)

            Dim value As Object
            Dim param As IDataParameter
            Dim paramName As String
            Dim paramType As Object

            For Each column In table.ColumnList
                ' This test uses DbDataType and DefaultValue, not the ColumnType and
                ' DatabaseDefaultValue that InsertRecord checks. Both flags require a primary-key
                ' column, so they are always False for non-key columns.
                Dim uniqueIdentifierVar As Boolean = column.IsPrimaryKeyElement AndAlso StringUtils.InvariantUCase(column.DbDataType) = "UNIQUEIDENTIFIER" AndAlso IsNothing(column.DefaultValue) = False AndAlso ((StringUtils.InvariantUCase(column.DefaultValue).IndexOf("NEWID()") >= 0) Or (StringUtils.InvariantUCase(column.DefaultValue).IndexOf("NEWSEQUENTIALID()") >= 0) Or (StringUtils.InvariantUCase(column.DefaultValue).IndexOf("GENGUID()") >= 0))
                Dim sequenceVar As Boolean = column.IsPrimaryKeyElement AndAlso (IsNothing(column.DefaultValue) = False) AndAlso (StringUtils.InvariantUCase(column.DefaultValue).IndexOf("NEXT VALUE FOR") >= 0)

                ' Because both flags are False off the key, every computed non-key column is
                ' skipped. Computed key columns still fall through to the test below.
                If Not column.IsPrimaryKeyElement Then
                    If (column.IsValuesComputed And Not uniqueIdentifierVar And Not sequenceVar) Then
                        Continue For
                    End If
                End If

                ' Identity and read-only columns are never sent as update values.
                If (column.IsIdentity = False AndAlso column.IsValuesReadOnly = False) Then
                    Dim index As Integer = table.ColumnList.IndexOf(column)
                    ' Changed values are converted with ToDatabaseValue. Unchanged ones pass their
                    ' raw Value without conversion.
                    If columnsChanged(index) = True Then
                        value = column.ToDatabaseValue(recValue.ColumnValues(index))
                    Else
                        value = recValue.ColumnValues(index).Value
                    End If

                    paramName = "@p_" & RDbAdapterUtils.GetSqlParameterName(column.InternalName(), table.ColumnList.IndexOf(column), Me.AdapterMetaData.AdapterType)
                    paramType = GetParameterType(column.DbDataType, cn)
                    param = GetParameter(paramName, paramType, cn)
                    SetParameterValue(param, paramType, value, cn)
                    cmd.Parameters.Add(param)

                End If
            Next column

            Dim hasCheckSum As Boolean
            ' The checksum parameters are added only when the table defines one. The procedure's
            ' parameter list has to match that.
            hasCheckSum = Not IsNothing(table.CheckSum)

            If hasCheckSum Then
                Dim prevConValue As CheckSumValue
                Dim prevConValueParam As IDataParameter
                Dim forceUpdateParam As IDataParameter

                prevConValue = recValue.CheckSumValue
                prevConValueParam = GetParameter("@p_prevConValue", SqlDbType.NVarChar, cn)
                forceUpdateParam = GetParameter("@p_force_update", SqlDbType.Char, cn)

                ' With a previous checksum present, it is sent with force flag "N". Without one,
                ' DBNull and "Y" are sent, so the procedure is asked to update regardless of the
                ' current value.
                If Not IsNothing(prevConValue) Then
                    prevConValueParam.Value = GetParameterValue(SqlDbType.VarChar, prevConValue.Value, cn)
                    forceUpdateParam.Value = "N"
                Else
                    prevConValueParam.Value = GetParameterValue(SqlDbType.VarChar, DBNull.Value, cn)
                    forceUpdateParam.Value = "Y"
                End If
                cmd.Parameters.Add(prevConValueParam)
                cmd.Parameters.Add(forceUpdateParam)
            End If

            ' Zero affected rows is treated as failure, which covers a record that is gone or a
            ' mismatched checksum. The exception raised here is caught by this method's own Catch
            ' and wrapped with the UpdateFailed message.
            Dim result As Integer = SqlTransaction.ExecuteNonQuery(cmd)

            If result < 1 Then
                Dim msg As String
                msg = RU.GetErrMsg(RU.ErrRes.UpdateRecord).Replace("{ID}", recordId.ToString())
                Throw New Exception(msg)
            End If

        Catch ex As Exception
            Dim convertedEx As Exception
            convertedEx = RDbAdapterUtils.ConvertDBException(cn, ex, RU.GetErrMsg(RU.ErrRes.UpdateFailed), Me.AdapterMetaData.AdapterType)
            Throw convertedEx

        End Try

    End Sub

    ''' <summary>
    ''' Deletes the single record whose key is in the filter, through the Delete procedure. It fails
    ''' if no row is affected.
    ''' </summary>
    Protected Sub DeleteRecord(ByVal table As TableDefinition, ByVal filter As PrimaryKeyValueFilter)


        Dim spName As String
        Dim cn As IDbConnection = Nothing

        spName = table.TableStoredProcPrefix & "Delete"

        Try

            ' Get a connection
            cn = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(ConnectionName)
            Dim trans As IDbTransaction = SqlTransaction.GetExistingTransaction().GetADOTransaction(cn, True)
            Dim cmd As IDbCommand = GetCommand(spName, cn)
            cmd.Transaction = trans

            cmd.CommandType = CommandType.StoredProcedure

            ' The filter's key value becomes the procedure's key parameters through the shared
            ' helper, so parameter names match those used for Update and Get.
            RDbAdapterUtils.SetPrimaryKeyParameters(table, filter.Value, cmd, cn, AdapterMetaData.AdapterType)

            Dim result As Integer = SqlTransaction.ExecuteNonQuery(cmd)

            ' The {ID} placeholder in the resource message is replaced with the key text. The
            ' exception is then rewrapped with DeleteFailed by the Catch below.
            If result < 1 Then
                Dim msg As String
                msg = RU.GetErrMsg(RU.ErrRes.DeleteRecord).Replace("{ID}", filter.Value.ToString())
                Throw New Exception(msg)
            End If


        Catch ex As Exception

            Dim convertedEx As Exception
            convertedEx = RDbAdapterUtils.ConvertDBException(cn, ex, RU.GetErrMsg(RU.ErrRes.DeleteFailed), Me.AdapterMetaData.AdapterType)

            Throw convertedEx

        End Try

    End Sub

    ''' <summary>
    ''' Loads one full record by primary key through the Get procedure. Its columns are read in
    ''' table ColumnList order, and the method fails unless exactly one row comes back.
    ''' </summary>
    Protected Function GetRecordValue(ByVal table As TableDefinition, ByVal filter As PrimaryKeyValueFilter) As RecordValue

        Dim spName As String
        Dim reader As IDataReader = Nothing
        Dim cn As IDbConnection = Nothing

        spName = table.TableStoredProcPrefix & "Get"

        Try

            Dim column As BaseColumn
            cn = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(ConnectionName)
            Dim trans As IDbTransaction = SqlTransaction.GetExistingTransaction().GetADOTransaction(cn, False)
            Dim cmd As IDbCommand

            cmd = GetCommand(spName, cn)
            cmd.Transaction = trans

            cmd.CommandType = CommandType.StoredProcedure

            RDbAdapterUtils.SetPrimaryKeyParameters(table, filter.Value, cmd, cn, AdapterMetaData.AdapterType)

            reader = SqlTransaction.ExecuteReader(cmd, CommandBehavior.SingleResult Or CommandBehavior.SingleRow Or CommandBehavior.SequentialAccess)

            Dim columnList As SqlBuilderColumnSelection
            ' The column list mirrors table.ColumnList so MakeObjects maps the procedure's result
            ' columns by that order.
            columnList = New SqlBuilderColumnSelection(False, False)

            For Each column In table.ColumnList
                columnList.AddColumn(column, SqlBuilderColumnOperation.OperationType.None)
            Next column

            Dim vals As ArrayList
            vals = New ArrayList(1)

            RDbAdapterUtils.MakeObjects(columnList, reader, vals, 1)

            ' A missing record raises an error here, and the error is rewrapped with the GetRecord
            ' message and the key text.
            If vals.Count = 0 Then
                Throw New ArgumentOutOfRangeException("One record should have been returned.")
            End If

            If vals.Count > 1 Then
                Throw New ArgumentOutOfRangeException("Multiple records got returned instead of one record returned.")
            End If

            ' vals holds Objects; under Option Strict Off the item is converted to RecordValue
            ' implicitly on return.
            Return vals.Item(0)


        Catch ex As Exception

            Dim convertedEx As Exception
            convertedEx = RDbAdapterUtils.ConvertDBException(cn, ex, RU.GetErrMsg(RU.ErrRes.GetRecord).Replace("{ID}", filter.Value.ToString()), Me.AdapterMetaData.AdapterType)

            Throw convertedEx

        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Deletes either one record by key or every record matching the filter, and reports the number
    ''' deleted through totalCount.
    ''' </summary>
    Public Overloads Overrides Sub DeleteRecords(ByVal table As TableDefinition, ByVal filter As BaseFilter, ByVal sortOrder As OrderBy, ByVal startIndex As Integer, ByVal count As Integer, ByRef totalCount As Integer)

        If DisableStoredProcedures Then
            MyBase.DeleteRecords(table, filter, sortOrder, startIndex, count, totalCount)
            Return
        End If

        ' A primary-key filter on the first page goes to DeleteRecord. Option Strict Off lets the
        ' BaseFilter argument narrow to PrimaryKeyValueFilter implicitly. totalCount is set to 1
        ' because DeleteRecord throws when nothing is deleted.
        If (filter IsNot Nothing AndAlso TypeOf filter Is PrimaryKeyValueFilter) AndAlso (startIndex = 0) Then
            DeleteRecord(table, filter)
            totalCount = 1

            Return
        End If

        Dim spName As String
        Dim cn As IDbConnection = Nothing

        spName = table.TableStoredProcPrefix & "DeleteRecords"

        Try

            Dim cmd As IDbCommand
            Dim trans As IDbTransaction

            Dim numDeletedParam As IDataParameter
            Dim whereStrParam As IDataParameter

            Dim whereStr As String
            whereStr = ""

            If Not filter Is Nothing Then
                Dim filterExpr As FilterExpression

                ' The filter is rendered with no join list, so only a plain WHERE expression
                ' reaches the procedure and no joined tables are added.
                filterExpr = filter.ToSql(GenArgs, Nothing)

                If Not filterExpr Is Nothing Then
                    whereStr = filterExpr.Expression
                End If
            End If


            ' Get a connection
            cn = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(ConnectionName)
            trans = SqlTransaction.GetExistingTransaction().GetADOTransaction(cn, True)

            cmd = GetCommand(spName, cn)
            cmd.Transaction = trans

            cmd.CommandType = CommandType.StoredProcedure

            whereStrParam = GetParameter("@p_where_str", SqlDbType.NVarChar, cn)
            ' A null filter, or one that renders nothing, is sent as DBNull.
            whereStrParam.Value = IIf(IsNothing(whereStr) Or (whereStr.Length = 0), DBNull.Value, whereStr)
            cmd.Parameters.Add(whereStrParam)

            numDeletedParam = GetParameter("@p_num_deleted", SqlDbType.Int, cn)
            numDeletedParam.Direction = ParameterDirection.Output
            cmd.Parameters.Add(numDeletedParam)
            cmd.ExecuteNonQuery()
            ' The deleted-row count comes from the procedure's OUTPUT parameter, not from
            ' ExecuteNonQuery's return value.
            totalCount = CType(numDeletedParam.Value, Integer)

        Catch ex As Exception
            Dim convertedEx As Exception
            convertedEx = RDbAdapterUtils.ConvertDBException(cn, ex, RU.GetErrMsg(RU.ErrRes.DeleteRecords), Me.AdapterMetaData.AdapterType)

            Throw convertedEx
        End Try

    End Sub

    ''' <summary>
    ''' Turns the query objects into SQL fragments and paging values for the stored procedures.
    ''' Selection, join, filter and sort all register the tables they need in one TableJoinList, and
    ''' joinStr is produced only after all four have run, so it covers every join.
    ''' </summary>
    Protected Sub GetParameters(ByVal selection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter, ByVal sortOrder As OrderBy, ByVal joinList As TableJoinList, ByVal startIndex As Integer, ByVal count As Integer, ByRef selectStr As String, ByRef whereStr As String, ByRef sortStr As String, ByRef joinStr As String, ByRef pageNumber As Integer, ByRef batchsize As Integer)

        ' A caller that passes no list still gets joins gathered, in a local list.
        If joinList Is Nothing Then
            joinList = New TableJoinList
        End If

        ' Each ByRef output is written only when its source object is present. Callers preset the
        ' outputs to Nothing so absent parts stay Nothing.
        If (Not selection Is Nothing) Then
            selectStr = selection.ToSql(GenArgs, joinList)
        End If

        ' The join's return value is not used; only the tables it adds to joinList matter.
        If (Not join Is Nothing) Then
            join.ToSql(GenArgs, joinList)
        End If

        If (Not filter Is Nothing) Then
            Dim where As FilterExpression

            where = filter.ToSql(GenArgs, joinList)
            If (Not where Is Nothing) Then
                whereStr = where.Expression
            End If
        End If

        ' The sort is resolved against the same join list before rendering, so sort columns from
        ' other tables add their joins too.
        If (Not sortOrder Is Nothing) Then
            Dim sortHelper As OrderBy
            sortHelper = CType(sortOrder.Resolve(GenArgs, joinList), OrderBy)
            sortStr = sortHelper.ToSql(GenArgs, joinList)
        End If

        ' Now unwind the join path list
        joinStr = RDbAdapterUtils.GenerateJoinedFromClause("", joinList, Me.AdapterMetaData.AdapterType)
        ' A blank FROM clause is returned as Nothing, which the callers then send as DBNull.
        If joinStr.Trim() = "" Then
            joinStr = Nothing
        End If

        ' Without a page size, pageNumber is just the one-based start row. Example: startIndex 0,
        ' count 0 gives page 1 and batch 0.
        pageNumber = startIndex + 1
        If count > 0 Then
            ' The page is the one containing startIndex. Example: startIndex 40, count 20 gives
            ' 40/20 = 2, so page 3; startIndex 45 also gives page 3 because the division is
            ' floored.
            pageNumber = (CType(Math.Floor(startIndex / CDbl(count)), Integer)) + 1
        End If
        batchsize = count

    End Sub

    ''' <summary>
    ''' Returns the sort order to send to the list procedures. It may add the table's default sort
    ''' as secondary columns, pick a default sort when none is given, or fall back to the first
    ''' sortable requested column.
    ''' </summary>
    Protected Function GetFinalOrderBy(ByVal table As TableDefinition, ByVal requestedSelection As SqlBuilderColumnSelection, ByVal sortOrder As OrderBy) As OrderBy

        Dim noKeySort As Boolean

        ' Null and read-only sort orders come back unchanged. A null sort order returns here
        ' before requestedSelection is read, so that argument may be Nothing in that case.
        If (sortOrder Is Nothing OrElse sortOrder.IsReadOnly = True) Then
            Return sortOrder
        End If

        ' if we're sorting by something other than a primary key sortable column
        ' and we've been asked to order by a table whose default implementation
        ' orders by a column that is not valid to sort against (binary or image fields
        ' for example), then we add the table's primary key as a secondary sort.
        noKeySort = True
        ' noKeySort is cleared only under RowNum paging when at least one requested sort column is
        ' sortable. For any other paging method it stays True.
        If table.PagingMethod = "RowNum" AndAlso (Not sortOrder Is Nothing AndAlso sortOrder.Items.Length > 0) Then
            Dim currentColumn As OrderByItem
            For Each currentColumn In sortOrder.Items
                If currentColumn.Column.IsValuesSortable(_AdapterMetaData) Then
                    noKeySort = False
                    Exit For
                End If
            Next
        End If

        Dim finalOrder As OrderBy
        Dim colItems As SqlBuilderColumnOperation
        Dim currentItem As OrderByItem
        finalOrder = Nothing

        ' An empty sort order means the table's default sort is cloned.
        If (sortOrder Is Nothing OrElse sortOrder.Items.Length = 0) Then
            finalOrder = CType(table.DefaultSort.Clone, OrderBy)

            ' No sort order was passed in and the table's default sort order 
            ' produced no results, so we'll just pick the first sortable column listed
            ' in the column selection to sort the data by.
            If finalOrder Is Nothing OrElse finalOrder.Items.Length = 0 Then
                ' Example: with no default sort and a selection of an image column followed by
                ' Name, the image column is skipped if it is not sortable, and Name ascending
                ' becomes the order.
                For Each colItems In requestedSelection.Items
                    If colItems.Column.IsValuesSortable(Me.AdapterMetaData) Then
                        finalOrder = New OrderBy(True, False)
                        finalOrder.AddColumn(colItems.Column, OrderByItem.OrderDir.Asc)
                        Exit For
                    End If
                Next colItems
            End If
        Else
            ' The caller's sort order is cloned, so appending columns never alters it.
            finalOrder = CType(sortOrder.Clone, OrderBy)
            ' Example: the caller sorts by Name while DefaultSort is ID ascending. When noKeySort
            ' is True, the result is Name then ID ascending.
            If noKeySort AndAlso table.DefaultSort IsNot Nothing AndAlso table.DefaultSort.Items.Length > 0 Then
                ' ROWNUM paging, with sort columns not based on the primary key has been
                ' requested, so we need to add some unique columns to the sort criteria.
                For Each currentItem In CType(table.DefaultSort.Clone, OrderBy).Items
                    ' Default-sort columns already present in the requested sort are not added
                    ' again, and their requested direction is kept.
                    If finalOrder.GetColumn(currentItem.Column) Is Nothing Then
                        finalOrder.AddColumn(currentItem.Column, currentItem.AliasInfo, currentItem.OrderDirection)
                    End If
                Next
            End If
        End If

        ' This can still be Nothing or empty when no default sort exists and no requested column
        ' is sortable.
        Return finalOrder

    End Function

End Class
End Namespace
