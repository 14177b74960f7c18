#Region " Imports "

Imports System.Data.OracleClient
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web

#End Region

#Region " StoredProceudresOracleAdapter "

Namespace Data.SqlProvider

	''' <summary>
	''' This Adapter class provides a set of methods for manipulating and retrieving data from
	''' an Oracle database using stored procedures.
	''' </summary>
	Public Class StoredProceduresOracleAdapter
		Inherits Oracle9DynamicSQLAdapter


#Region " Class Members "

		Private _DisableStoredProcedure As Boolean = False
		Private _ConnectionName As String
		Private _ApplicationName As String


#End Region

#Region " Properites "

		''' <summary>
		''' Gets the connection name.
		''' </summary>
		Public Overrides Property ConnectionName() As String
			Get
				' The connection for every call is looked up by this name on the current
				' SqlTransaction.
				Return _ConnectionName
			End Get
			Set(ByVal value As String)
				_ConnectionName = value
			End Set
		End Property

		''' <summary>
		''' Get/Set the application name. Required when ConnectionName is null.
		''' </summary>
		Public Overridable Property ApplicationName() As String
			Get
				Return _ApplicationName
			End Get
			Set(ByVal Value As String)
				_ApplicationName = Value
			End Set
		End Property

		Private _AdapterMetaData As AdapterMetaData
		Public Overrides ReadOnly Property AdapterMetaData() As AdapterMetaData
			Get
				If DisableStoredProcedures Then Return MyBase.AdapterMetaData
				Return _AdapterMetaData
			End Get
		End Property

		Private _GenArgs As SqlGenerationArgs
		Protected Overrides ReadOnly Property GenArgs() As SqlGenerationArgs
			Get
				If DisableStoredProcedures Then Return MyBase.GenArgs
				Return _GenArgs
			End Get
		End Property

#End Region

#Region " Constructors "

		''' <summary>
		''' Constructor.
		''' </summary>
		Public Sub New()
			MyBase.New()
			' When DisableStoredProcedures is true, _AdapterMetaData and _GenArgs stay Nothing and
			' the properties return the base adapter's values.
			' Every override below checks the flag first and hands the call to the base adapter
			' before touching either.
			If Not DisableStoredProcedures Then
				' Initialize the meta data for this type
				_AdapterMetaData = New AdapterMetaData()
				_AdapterMetaData.AdapterType = AdapterMetaData.SQLAdapterType.Oracle
				_AdapterMetaData.SQLGeneration = AdapterMetaData.SQLGenerationType.StoredProcedure

				'  Initialize the SqlGenerationArgs
				_GenArgs = New SqlGenerationArgs()
				_GenArgs.Adapter = Me
				_GenArgs.Encoder = New SqlFragmentEncoder()
			End If
		End Sub

		''' <summary>
		''' Constructor
		''' </summary>
		''' <param name="connectionName">A <see cref="String"/> value containing the name of the connection to use.</param>
		''' <param name="applicationName">A <see cref="String"/> value containing the application name</param>
		Public Sub New(ByVal connectionName As String, ByVal applicationName As String)
			' MyClass.New runs this class's parameterless constructor, so metadata and GenArgs
			' exist before the names are stored. The names are stored whether or not stored
			' procedures are disabled.
			MyClass.New()
			' We allow the user to specify the connection in two different ways, either
			' explicitly with a connectionstring name or whether they want to use the
			' first connection string that corresponds to the application
			Me.ConnectionName = connectionName
			Me.ApplicationName = applicationName
		End Sub

#End Region

#Region " Dynamic SQL overrides "

#Region "SELECT"

		''' <summary>
		'''     Override GetCount for dynamic SQL generation
		''' </summary>
		Public Overrides Function GetCount(ByVal table As TableDefinition, ByVal distinctSelection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter) As Long
			If DisableStoredProcedures Then
				Return MyBase.GetCount(table, distinctSelection, join, filter)
			End If

			Dim recCount As Int32 = 0
			' startIndex 1 keeps GetRecordValues off its primary-key shortcut, which only runs for
			' startIndex 0, so the count always comes from p_total_size. count 0 gives batch size
			' 0, which GetList treats as the whole list, and page number 2 (startIndex + 1).
			' distinctSelection is passed in the requested-selection slot, so it also feeds the
			' default sort in GetFinalOrderBy.
			GetRecordValues(table, distinctSelection, Nothing, Nothing, join, filter, Nothing, Nothing, 1, 0, recCount, False)
			Return recCount
		End Function

		''' <summary>
		'''		Override GetRecordValues for Dynamic SQL generation
		''' </summary>
		Public Overrides Function GetRecordValues(ByVal table As TableDefinition, ByVal requestedSelection As SqlBuilderColumnSelection, _
			ByVal workingSelection As SqlBuilderColumnSelection, ByVal distinctSelection As SqlBuilderColumnSelection, _
			ByVal join As BaseFilter, _
			ByVal filter As BaseFilter, _
			ByVal groupBy As GroupBy, ByVal sortOrder As OrderBy, _
			ByVal startIndex As Integer, ByVal count As Integer, _
			ByRef totalCount As Integer, ByVal fromDataSource As Boolean) As ArrayList

			If DisableStoredProcedures Then
				Return MyBase.GetRecordValues(table, requestedSelection, workingSelection, _
																		 distinctSelection, join, filter, groupBy, sortOrder, _
																		 startIndex, count, totalCount, fromDataSource)
			End If

			' See if this is a request for the primary key. In this case, simply return the primary
			' key without going out to the database.
			If startIndex = 0 AndAlso filter IsNot Nothing AndAlso TypeOf filter Is PrimaryKeyValueFilter Then
				Dim recordValueList As New ArrayList(1)
				Dim record As RecordValue = Me.GetRecordValue(table, CType(filter, PrimaryKeyValueFilter))
				If record IsNot Nothing Then
					recordValueList.Add(record)
					totalCount = 1
				End If
				Return recordValueList
			End If

			' Let's call get the records

			Dim storedProcName As String = (table.Owner & "." & table.TableStoredProcPrefix & ".GetList")
			Dim tRecords As IDataReader = Nothing
			Dim tConnection As IDbConnection = Nothing

			Try

				' The connection and transaction come from the current SqlTransaction. Reads ask
				' for the transaction with False and writes with True. Only the reader is closed
				' in this class; the connection is left open.
				tConnection = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(Me.ConnectionName)
				Dim tTransaction As IDbTransaction = SqlTransaction.GetExistingTransaction().GetADOTransaction(tConnection, False)
				Dim tCommand As IDbCommand = SqlProvider.GetCommand(storedProcName, tConnection)
				Dim resultList As ArrayList
				Dim sqlTrans As SqlTransaction

				tCommand.Transaction = tTransaction
				tCommand.CommandType = CommandType.StoredProcedure

				Dim whereStr As String = Nothing
				Dim sortStr As String = Nothing
				Dim joinStr As String = Nothing
				Dim pageNumber As Integer = 0
				Dim batchsize As Integer = 0

				GetParameters(Nothing, join, filter, GetFinalOrderBy(table, requestedSelection, sortOrder), Nothing, startIndex, count, Nothing, whereStr, sortStr, joinStr, pageNumber, batchsize)

				' Add the value of the joinStr as a parameter
				Dim selectStrParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_join_str", OracleType.NVarChar, tConnection)
				' IIf evaluates both branches. Len of Nothing is 0, so both Nothing and an empty
				' string reach the procedure as DBNull. Parameter names must match the GetList
				' arguments.
				selectStrParam.Value = IIf(Len(joinStr) = 0, DBNull.Value, joinStr)
				tCommand.Parameters.Add(selectStrParam)

				' Add the value of the whereStr as a parameter
				Dim whereStrParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_where_str", OracleType.NVarChar, tConnection)
				whereStrParam.Value = IIf(Len(whereStr) = 0, DBNull.Value, whereStr)
				tCommand.Parameters.Add(whereStrParam)

				' Add the value of the sortStr as a parameter
				Dim sortStrParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_sort_str", OracleType.NVarChar, tConnection)
				sortStrParam.Value = IIf(Len(sortStr) = 0, DBNull.Value, sortStr)
				tCommand.Parameters.Add(sortStrParam)

				' Add the value of the pageNumber as a parameter
				Dim pageNumberParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_page_number", OracleType.Int32, tConnection)
				pageNumberParam.Value = pageNumber
				tCommand.Parameters.Add(pageNumberParam)

				' Add the value of the batchsize as a parameter
				Dim batchsizeParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_batch_size", OracleType.Int32, tConnection)
				batchsizeParam.Value = batchsize
				tCommand.Parameters.Add(batchsizeParam)

				' Add the totalCount outvalue as a parameter 
				Dim totalCountParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_total_size", OracleType.Int32, tConnection)
				totalCountParam.Direction = ParameterDirection.Output
				tCommand.Parameters.Add(totalCountParam)

				' Add the cusror for the returned list as output parameter 
				Dim curParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_list", OracleType.Cursor, tConnection)
				curParam.Direction = ParameterDirection.Output
				tCommand.Parameters.Add(curParam)

				' paging:
				'  - SingleResult and SequentialAccess if batchsize <1
				'  - Default behavior for batchsize >=1
				If batchsize < 1 Then
					tRecords = SqlTransaction.ExecuteReader(tCommand, CommandBehavior.SingleResult Or CommandBehavior.SequentialAccess)
				Else
					tRecords = SqlTransaction.ExecuteReader(tCommand, CommandBehavior.Default)
				End If

				' This is read after ExecuteReader returns. CInt throws on a DBNull p_total_size,
				' and the Catch converts that exception.
				totalCount = CInt(totalCountParam.Value)

				' Capacity is the smaller of batch size and total, plus one. For example, batch 10
				' and total 3 gives 4. The +1 keeps the capacity at 1 for batch size 0 and at 0
				' for -1.
				resultList = New ArrayList(Math.Min(batchsize, totalCount) + 1)

				sqlTrans = SqlTransaction.GetExistingTransaction()

				If batchsize >= 0 Then
					RDbAdapterUtils.MakeObjects(requestedSelection, tRecords, resultList, totalCount)
				End If
				resultList.TrimToSize()

				Return CType(resultList.Clone(), ArrayList)

			Catch exp As Exception
				Throw RDbAdapterUtils.ConvertDBException(tConnection, exp, Resources.RU.GetErrMsg(Resources.RU.ErrRes.GetRecords), Me.AdapterMetaData.AdapterType)

			Finally
				If tRecords IsNot Nothing Then
					tRecords.Close()
				End If
			End Try

		End Function

		''' <summary>
		'''     Override GetColumnValues for dynamic SQL generation
		''' </summary>
		Public Overrides Function GetColumnValues(ByVal table As TableDefinition, _
			ByVal requestedSelection As SqlBuilderColumnSelection, _
			ByVal workingSelection As SqlBuilderColumnSelection, _
			ByVal distinctSelection As SqlBuilderColumnSelection, _
			ByVal join As BaseFilter, ByVal filter As BaseFilter, _
			ByVal groupBy As GroupBy, ByVal sortOrder As OrderBy, _
			ByVal startIndex As Integer, ByVal count As Integer, _
			ByRef totalCount As Integer) As ArrayList

			If DisableStoredProcedures Then
				Return MyBase.GetColumnValues(table, requestedSelection, workingSelection, distinctSelection, join, filter, groupBy, sortOrder, startIndex, count, totalCount)
			End If

			' Check the input
			If table Is Nothing Then Throw New System.ArgumentNullException("table")
			If requestedSelection Is Nothing Then Throw New System.ArgumentNullException("requestedSelection")
			If workingSelection Is Nothing Then Throw New System.ArgumentNullException("workingSelection")
			If distinctSelection Is Nothing Then Throw New System.ArgumentNullException("distinctSelection")

			Dim tableJoinList As New TableJoinList()
			Dim isDistinct As Boolean = distinctSelection.IsDistinct
			Dim modifiedSortOrder As OrderBy = Nothing

			' Don't add duplicate columns to the selection list
			Dim modifiedSelection As SqlBuilderColumnSelection = CType(requestedSelection.Clone(), SqlBuilderColumnSelection)
			modifiedSelection = CType(modifiedSelection.Resolve(GenArgs, tableJoinList), SqlBuilderColumnSelection)
			' Distinctness travels separately in p_is_distinct, captured above from
			' distinctSelection, so the rendered select list itself stays non-distinct.
			modifiedSelection.IsDistinct = False
			modifiedSelection.ExpandForeignKeyColums = False

			' get the parameters for the stored procedure
			Dim selectStr As String = modifiedSelection.ToSql(GenArgs, tableJoinList)
			Dim whereStr As String = Nothing
			Dim sortStr As String = Nothing
			Dim withClauseStr As String = Nothing
			Dim pageNumber As Integer = 0
			Dim batchsize As Integer = 0
			Dim joinStr As String = Nothing

			modifiedSortOrder = sortOrder

			If modifiedSortOrder IsNot Nothing Then
				' Read-only sort orders are used as given, without cloning or resolving.
				If Not modifiedSortOrder.IsReadOnly Then
					modifiedSortOrder = CType(sortOrder.Clone(), OrderBy)
					modifiedSortOrder = CType(modifiedSortOrder.Resolve(GenArgs, tableJoinList), OrderBy)
				End If

				' Add all the columns needed to the selectlist (because many database types, including Oracle, need the entire
				' order by phrase in the select list when doing the distinct select.)
				If isDistinct Then
					' If it is not already in the selection list, add it.
					' loop on all sort columns and add each of them to the select list
					Dim selectedItems As OrderByItem = Nothing
					For Each selectedItems In modifiedSortOrder.Items
						If modifiedSelection.GetColumn(selectedItems.Column) Is Nothing Then
							modifiedSelection.AddColumn(selectedItems.Column, selectedItems.AliasInfo, SqlBuilderColumnOperation.OperationType.None)
						End If
					Next
				End If
			End If

			' Now, calculate other parameters
			GetParameters(modifiedSelection, join, filter, modifiedSortOrder, tableJoinList, startIndex, count, _
				withClauseStr, whereStr, sortStr, joinStr, pageNumber, batchsize)

			' Our name
			Dim storedProcName As String = (table.Owner & "." & table.TableStoredProcPrefix & ".DrillDown")

			Dim tRecords As IDataReader = Nothing
			Dim tConnection As IDbConnection = Nothing

			Try
				tConnection = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(Me.ConnectionName)

				Dim tTransaction As IDbTransaction = SqlTransaction.GetExistingTransaction().GetADOTransaction(tConnection, False)
				Dim tCommand As IDbCommand = SqlProvider.GetCommand(storedProcName, tConnection)
				tCommand.Transaction = tTransaction
				tCommand.CommandType = CommandType.StoredProcedure

				' Add the value of the pruneSelectList as a parameter
				Dim pruneSelectParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_select_str", OracleType.NVarChar, tConnection)
				pruneSelectParam.Value = IIf(Len(selectStr) = 0, DBNull.Value, selectStr)
				tCommand.Parameters.Add(pruneSelectParam)

				' Add the isDistinct flag as a parameter
				Dim isDistinctParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_is_distinct", OracleType.Int16, tConnection)
				isDistinctParam.Value = IIf(isDistinct, 1, 0)
				tCommand.Parameters.Add(isDistinctParam)

				' Add the value of the withClauseStr as a parameter
				Dim withClauseParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_select_str_b", OracleType.NVarChar, tConnection)
				withClauseParam.Value = IIf(Len(withClauseStr) = 0, DBNull.Value, withClauseStr)
				tCommand.Parameters.Add(withClauseParam)

				' Add the value of the joinStr as a parameter
				Dim selectStrParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_join_str", OracleType.NVarChar, tConnection)
				selectStrParam.Value = IIf(Len(joinStr) = 0, DBNull.Value, joinStr)
				tCommand.Parameters.Add(selectStrParam)

				' Add the value of the whereStr as a parameter
				Dim whereStrParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_where_str", OracleType.NVarChar, tConnection)
				whereStrParam.Value = IIf(Len(whereStr) = 0, DBNull.Value, whereStr)
				tCommand.Parameters.Add(whereStrParam)

				' Add the value of the sortStr as a parameter
				Dim sortStrParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_sort_str", OracleType.NVarChar, tConnection)
				sortStrParam.Value = IIf(Len(sortStr) = 0, DBNull.Value, sortStr)
				tCommand.Parameters.Add(sortStrParam)

				' Add the value of the pageNumber as a parameter
				Dim pageNumberParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_page_number", OracleType.Int32, tConnection)
				pageNumberParam.Value = pageNumber
				tCommand.Parameters.Add(pageNumberParam)

				' Add the value of the batchsize as a parameter
				Dim batchsizeParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_batch_size", OracleType.Int32, tConnection)
				batchsizeParam.Value = batchsize
				tCommand.Parameters.Add(batchsizeParam)

				' Add the total size as output parameter 
				Dim totalSizeParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_total_size", OracleType.Int32, tConnection)
				totalSizeParam.Direction = ParameterDirection.Output
				tCommand.Parameters.Add(totalSizeParam)

				' Add the cusror for the returned list as output parameter 
				Dim curParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_list", OracleType.Cursor, tConnection)
				curParam.Direction = ParameterDirection.Output
				tCommand.Parameters.Add(curParam)

				' This path always reads with SequentialAccess, whatever the batch size.
				tRecords = SqlTransaction.ExecuteReader(tCommand, CommandBehavior.SequentialAccess)

				totalCount = CInt(totalSizeParam.Value)
				' There is no +1 here, unlike GetRecordValues. A batch size of 0 gives capacity 0,
				' and a negative count is held at capacity 0.
				Dim resultList As New ArrayList(Math.Max(0, Math.Min(batchsize, totalCount)))
				If batchsize >= 0 Then
					RDbAdapterUtils.MakeObjects(requestedSelection, tRecords, resultList, totalCount)
				End If
				resultList.TrimToSize()
				Return resultList

			Catch exp As Exception
				Throw RDbAdapterUtils.ConvertDBException(tConnection, exp, Resources.RU.GetErrMsg(Resources.RU.ErrRes.GetColumnValues), Me.AdapterMetaData.AdapterType)

			Finally
				If tRecords IsNot Nothing Then
					tRecords.Close()
				End If
			End Try

		End Function

		''' <summary>
		'''     Override GetStatistic for dynamic SQL generation
		''' </summary>
		Public Overrides Function GetStatistic(ByVal table As TableDefinition, _
						ByVal requestedSelection As SqlBuilderColumnSelection, _
						ByVal workingSelection As SqlBuilderColumnSelection, _
						ByVal distinctSelection As SqlBuilderColumnSelection, _
						ByVal join As BaseFilter, _
						ByVal filter As BaseFilter, _
						ByVal groupBy As GroupBy, _
						ByVal sortOrder As OrderBy, _
						ByVal startIndex As Integer, ByVal count As Integer, _
						ByRef totalCount As Integer) As RecordValue

			If DisableStoredProcedures Then
				Return MyBase.GetStatistic(table, requestedSelection, workingSelection, _
								distinctSelection, join, filter, groupBy, sortOrder, _
								startIndex, count, totalCount)
			End If

			Dim selectStr As String = Nothing
			Dim whereStr As String = Nothing
			Dim sortStr As String
			Dim joinStr As String
			Dim pageNumber As Integer
			Dim batchsize As Integer

			sortStr = Nothing
			joinStr = Nothing
			pageNumber = 0
			batchsize = 0

			' requestedSelection is rendered directly into p_select_str. Sort and paging arguments
			' are still sent to GetStats.
			GetParameters(requestedSelection, join, filter, GetFinalOrderBy(table, requestedSelection, sortOrder), Nothing, startIndex, count, _
				selectStr, whereStr, sortStr, joinStr, pageNumber, batchsize)

			Dim storedProcName As String = (table.Owner & "." & table.TableStoredProcPrefix & ".GetStats")

			Dim tRecords As IDataReader = Nothing
			Dim tConnection As IDbConnection = Nothing

			Try

				tConnection = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(Me.ConnectionName)

				Dim tTransaction As IDbTransaction = SqlTransaction.GetExistingTransaction().GetADOTransaction(tConnection, False)
				Dim tCommand As IDbCommand = SqlProvider.GetCommand(storedProcName, tConnection)

				tCommand.Transaction = tTransaction
				tCommand.CommandType = CommandType.StoredProcedure

				' Add the value of the selectStr as a parameter
				Dim selectStrParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_select_str", OracleType.NVarChar, tConnection)
				selectStrParam.Value = IIf(Len(selectStr) = 0, DBNull.Value, selectStr)
				tCommand.Parameters.Add(selectStrParam)

				' Add the value of the joinStr as a parameter
				Dim joinStrParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_join_str", OracleType.NVarChar, tConnection)
				joinStrParam.Value = IIf(Len(joinStr) = 0, DBNull.Value, joinStr)
				tCommand.Parameters.Add(joinStrParam)

				' Add the value of the whereStr as a parameter
				Dim whereStrParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_where_str", OracleType.NVarChar, tConnection)
				whereStrParam.Value = IIf(Len(whereStr) = 0, DBNull.Value, whereStr)
				tCommand.Parameters.Add(whereStrParam)

				' Add the value of the sortStr as a parameter
				Dim sortStrParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_sort_str", OracleType.NVarChar, tConnection)
				sortStrParam.Value = IIf(Len(sortStr) = 0, DBNull.Value, sortStr)
				tCommand.Parameters.Add(sortStrParam)

				' Add the value of the pageNumber as a parameter
				Dim pageNumberParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_page_number", OracleType.Int32, tConnection)
				pageNumberParam.Value = pageNumber
				tCommand.Parameters.Add(pageNumberParam)

				' Add the value of the batchsize as a parameter
				Dim batchsizeParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_batch_size", OracleType.Int32, tConnection)
				batchsizeParam.Value = batchsize
				tCommand.Parameters.Add(batchsizeParam)

				' Add the cusror for the returned list as output parameter 
				Dim curParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_list", OracleType.Cursor, tConnection)
				curParam.Direction = ParameterDirection.Output
				tCommand.Parameters.Add(curParam)

				' paging: batchsize=1 but no totalCount
				Dim cmdBehavior As CommandBehavior = (CommandBehavior.SingleResult Or CommandBehavior.SingleRow Or CommandBehavior.SequentialAccess)

				tRecords = SqlTransaction.ExecuteReader(tCommand, cmdBehavior)
				Dim resultList As New ArrayList(1)
				RDbAdapterUtils.MakeObjects(requestedSelection, tRecords, resultList, 1)
				' More than one record is rejected. The exception is converted by the Catch below
				' like a database error.
				If resultList.Count > 1 Then
					Throw New ArgumentOutOfRangeException("The GetStatistics function should not return more than one record.")
				ElseIf resultList.Count = 0 Then
					' No row yields a record holding a single null ColumnValue. Callers always get
					' a RecordValue, with one column whatever was requested.
					Dim colValuesNull(0) As ColumnValue
					colValuesNull(0) = New ColumnValue(Nothing)
					resultList.Add(New RecordValue(colValuesNull, Nothing))
				End If

				Return CType(resultList(0), RecordValue)

			Catch exp As Exception
				Throw RDbAdapterUtils.ConvertDBException(tConnection, exp, Resources.RU.GetErrMsg(Resources.RU.ErrRes.GetStatistics), Me.AdapterMetaData.AdapterType)

			Finally

				If tRecords IsNot Nothing Then
					tRecords.Close()
				End If

			End Try

		End Function

		''' <summary>
		'''     Override ExportRecordData for dynamic SQL generation
		''' </summary>
		Public Overrides Function ExportRecordData(ByVal table As TableDefinition, _
		   ByVal requestedSelection As SqlBuilderColumnSelection, ByVal workingSelection As SqlBuilderColumnSelection, _
		   ByVal distinctSelection As SqlBuilderColumnSelection, ByVal join As BaseFilter, ByVal filter As BaseFilter, _
		   ByVal groupBy As GroupBy, ByVal sortOrder As OrderBy, _
		   ByVal startIndex As Integer, ByVal count As Integer, ByRef totalCount As Integer, ByVal format As String) As String

			If DisableStoredProcedures Then
				Return MyBase.ExportRecordData(table, requestedSelection, workingSelection, _
										   distinctSelection, join, filter, groupBy, sortOrder, _
										   startIndex, count, totalCount, format)
			End If

			' Check the input
			If table Is Nothing Then Throw New System.ArgumentNullException("table")
			If requestedSelection Is Nothing Then Throw New System.ArgumentNullException("requestedSelection")

			' Sort order is meaningless for bulk insert
			If sortOrder IsNot Nothing Then
				Throw New System.NotImplementedException("Export does not currently support sorting.")
			End If

			' Check if paging is being used
			Dim pageStopIndex As Int32 = startIndex + 1
			Const MAX_LONG_EXPORT As Int32 = 1073741824
			' A startIndex of 0 is always accepted. A later start is accepted only with a count of
			' at least MAX_LONG_EXPORT (2^30). For example, startIndex 10 with count 50 throws.
			If pageStopIndex > 1 AndAlso count < MAX_LONG_EXPORT Then
				Throw New System.NotImplementedException("Export does not currently support paging.")
			End If

			' Our name
			Dim storedProcName As String = (table.Owner & "." & table.TableStoredProcPrefix & ".Export")

			Dim tRecords As IDataReader = Nothing
			Dim tConnection As IDbConnection = Nothing

			Try
				' First, calculate all the parameters we need for the stored procedure
				Dim selectStr As String = Nothing
				Dim selectBodyStr As String = Nothing
				Dim whereStr As String = Nothing
				Dim joinStr As String = Nothing
				Dim pageNumber As Integer = 0
				Dim batchsize As Integer = 0

				Dim tableJoinList As New TableJoinList()
				' The 'selectStr' list doesn't need to be distinct, partially because it doesn't make
				'	sense to select just the distinct title and partially because text or image
				' columns cannot be included in distinct lists anyway
				selectStr = ""
				selectBodyStr = RDbAdapterUtils.GenerateExportSelect(requestedSelection, tableJoinList, GenArgs)

				'  And generate the from/where parameters
				GetParameters(Nothing, join, filter, Nothing, tableJoinList, startIndex, count, _
				   Nothing, whereStr, Nothing, joinStr, pageNumber, batchsize)

				tConnection = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(Me.ConnectionName)

				Dim tTransaction As IDbTransaction = SqlTransaction.GetExistingTransaction().GetADOTransaction(tConnection, False)
				Dim tCommand As IDbCommand = SqlProvider.GetCommand(storedProcName, tConnection)
				tCommand.Transaction = tTransaction
				tCommand.CommandType = CommandType.StoredProcedure

				' Add the value of the separator as a parameter
				Dim separatorParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_separator_str", OracleType.NVarChar, tConnection)
				' The field separator follows the current thread culture, for example "," under
				' en-US and ";" under de-DE. The same data therefore exports differently per
				' request culture.
				separatorParam.Value = System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator
				tCommand.Parameters.Add(separatorParam)

				' Add the value of the selectStrTitle as a parameter
				Dim selectStrTitleParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_title_str", OracleType.NVarChar, tConnection)
				selectStrTitleParam.Value = IIf(Len(selectStr) = 0, DBNull.Value, selectStr)
				tCommand.Parameters.Add(selectStrTitleParam)

				' Add the value of the selectStrBody2 as a parameter
				Dim SelectStrBody2Param As System.Data.IDataParameter = SqlProvider.GetParameter("p_select_str", OracleType.NVarChar, tConnection)
				SelectStrBody2Param.Value = IIf(Len(selectBodyStr) = 0, DBNull.Value, selectBodyStr)
				tCommand.Parameters.Add(SelectStrBody2Param)

				' Add the value of the JoinStr as a parameter
				Dim JoinStrParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_join_str", OracleType.NVarChar, tConnection)
				JoinStrParam.Value = IIf(Len(joinStr) = 0, DBNull.Value, joinStr)
				tCommand.Parameters.Add(JoinStrParam)

				' Add the value of the whereStr as a parameter
				Dim whereStrParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_where_str", OracleType.NVarChar, tConnection)
				whereStrParam.Value = IIf(Len(whereStr) = 0, DBNull.Value, whereStr)
				tCommand.Parameters.Add(whereStrParam)

				' Add the totalCount outvalue as a parameter 
				Dim totalCountParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_num_exported", OracleType.Int32, tConnection)
				totalCountParam.Direction = ParameterDirection.Output
				tCommand.Parameters.Add(totalCountParam)

				' Add the cusror for the returned list as output parameter 
				Dim curParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_list", OracleType.Cursor, tConnection)
				curParam.Direction = ParameterDirection.Output
				tCommand.Parameters.Add(curParam)

				' paging: SingleResult for everything
				tRecords = SqlTransaction.ExecuteReader(tCommand, CommandBehavior.SingleResult Or CommandBehavior.SequentialAccess)

				Dim resultSB As New StringBuilder()
				Dim resultString As String

				' skip the first row
				tRecords.Read()
				While tRecords.Read()
					resultSB.Append(tRecords(0))
					resultSB.Append(vbNewLine)
				End While
				resultString = resultSB.ToString()
				Return resultString

			Catch exp As Exception
				Throw RDbAdapterUtils.ConvertDBException(tConnection, exp, Resources.RU.GetErrMsg(Resources.RU.ErrRes.ExportRecords), Me.AdapterMetaData.AdapterType)

			Finally
				If tRecords IsNot Nothing AndAlso Not tRecords.IsClosed Then
					tRecords.Close()
				End If
			End Try
		End Function

#End Region

#Region "INSERT"

		''' <summary>
		''' Inserts through the table's AddRecord procedure and returns the new key. It returns
		''' Nothing when no key element could be determined.
		''' </summary>
		Public Overrides Function InsertRecord(ByVal table As TableDefinition, ByVal recVal As RecordValue, ByVal columnsChanged As Boolean()) As KeyValue

			If DisableStoredProcedures Then
				Return MyBase.InsertRecord(table, recVal, columnsChanged)
			End If

			Const outParamPostfix As String = "_out"

			Dim tConnection As IDbConnection = Nothing
			Dim storedProcName As String = (table.Owner & "." & table.TableStoredProcPrefix & ".AddRecord")

			Try
				Dim column As BaseColumn

				' Get connection and transaction
				tConnection = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(Me.ConnectionName)
				' Writes ask GetADOTransaction with True; the read paths pass False.
				Dim tTransaction As IDbTransaction = SqlTransaction.GetExistingTransaction().GetADOTransaction(tConnection, True)
				Dim tCommand As IDbCommand = SqlProvider.GetCommand(storedProcName, tConnection)

				tCommand.Transaction = tTransaction
				tCommand.CommandType = CommandType.StoredProcedure

				Dim colValue As Object
				Dim parameter As IDataParameter

				Dim outParamList As New ArrayList
				Dim outParam As IDataParameter
				Dim parameterName As String
				Dim dbParamType As Object

				' Add all the arguments to the stored procedure
				For Each column In table.ColumnList

					' Read-only-value columns get no input parameter. The identity check below is
					' separate, so an identity key column still gets its _out parameter.
					If Not (column.IsValuesReadOnly) Then
						Dim colIndex As Integer = table.ColumnList.IndexOf(column)
						' Convert to a database value
						colValue = column.ToDatabaseValue(recVal.ColumnValues(colIndex))

						' columnsChanged and recVal.ColumnValues are indexed by ColumnList
						' position, so both need an entry for every column.
						Dim bColChanged As Boolean = columnsChanged(colIndex)

						' Create a database parameter for this value
						parameterName = "p_" & RDbAdapterUtils.GetSqlParameterName(column.InternalName, table.ColumnList.IndexOf(column), Me.AdapterMetaData.AdapterType)
						dbParamType = SqlProvider.GetParameterType(column.DbDataType, tConnection)
						parameter = SqlProvider.GetParameter(parameterName, dbParamType, tConnection)

						' If the column's format string says a value should have been entered, but none was
						' entered and the database column is not nullable, then set a default value.
						If Not bColChanged AndAlso IsNothing(colValue) Then

							' IsValuesReadOnly has to be checked before the check on IsReadOnly
							' The reason is because a readfunction column but we want to treat 
							' this column like a regular column

							Dim defaultColValue As New ColumnValue(Nothing)
							' FormatValue of a null ColumnValue decides the default. Empty text
							' leaves colValue as Nothing for SetParameterValue.
							If Len(column.FormatValue(defaultColValue)) > 0 Then
								colValue = column.ToDatabaseValue(defaultColValue)
							End If

						End If

						SqlProvider.SetParameterValue(parameter, dbParamType, colValue, tConnection)

						' Add this parameter to our command object
						tCommand.Parameters.Add(parameter)

					End If

					If column.IsIdentity AndAlso column.IsPrimaryKeyElement Then
						' The reason we do this separately is because we can put two or more identity columns in a table.
						' The reason for putting two or more identity column in a table is because the second column 
						' is the actual identity column and the first is populated normally by a stored proc that is 
						' mapped to the AdapterFunctionName property on the column.  We need the SelectIdentity clause
						' populated with the actual identity column and we need to match it to the right output parameter.

						' Create a database parameter for this value
						parameterName = "p_" & RDbAdapterUtils.GetSqlParameterName(column.InternalName, table.ColumnList.IndexOf(column), Me.AdapterMetaData.AdapterType) & outParamPostfix
						dbParamType = SqlProvider.GetParameterType(column.DbDataType, tConnection)
						outParam = SqlProvider.GetParameter(parameterName, dbParamType, tConnection)

						' Now set the parameter as an output parameter and add it to our command object
						outParam.Direction = ParameterDirection.Output
						outParamList.Add(outParam)
						tCommand.Parameters.Add(outParam)
					End If

				Next

				' The affected row count is not checked here, unlike UpdateRecord and
				' DeleteRecord.
				tCommand.ExecuteNonQuery()

				' Get the KeyValue
				Dim pk As KeyValue = Nothing
				' Output parameters were added in ColumnList order, so the nth identity key column
				' met here reads the nth output parameter. A DBNull output adds no element for
				' that column.
				If outParamList.Count > 0 Then
					pk = New KeyValue
					Dim loopCount As Integer = 0
					For Each column In table.ColumnList
						If column.IsIdentity AndAlso column.IsPrimaryKeyElement Then

							' Get the key value
							outParam = CType(outParamList(loopCount), IDataParameter)
							If outParam.Value IsNot DBNull.Value Then
								pk.AddElement(column, column.ParseDatabaseValue(outParam.Value))
							End If

							loopCount += 1
							If loopCount >= outParamList.Count Then
								Exit For
							End If

						End If
					Next
				End If

				' Key columns whose value the caller supplied are added after the identity
				' outputs. A table with no identity key gets its returned key from recVal alone.
				If table.IsHasPrimaryKey Then
					For Each column In table.PrimaryKey.Columns
						Dim index As Integer = table.ColumnList.IndexOf(column)
						If Not IsNothing(recVal.ColumnValues(index)) Then
							If pk Is Nothing Then
								pk = New KeyValue
							End If
							' Note, ColumnValue not ParsedValue.
							pk.AddElement(column, recVal.ColumnValues(index))
						End If
					Next column
				End If

				If pk Is Nothing OrElse pk.IsNull Then
					Return Nothing
				Else
					Return pk
				End If

			Catch exp As Exception
				Throw RDbAdapterUtils.ConvertDBException(tConnection, exp, "", Me.AdapterMetaData.AdapterType)
			End Try

		End Function

#End Region

#Region "UPDATE"

		''' <summary>
		'''  Override UpdateRecord for dynamic SQL generation
		''' </summary>
		Public Overrides Sub UpdateRecord(ByVal table As TableDefinition, ByVal recordId As KeyValue, _
				ByVal recValue As RecordValue, ByVal columnsChanged As Boolean())

			If DisableStoredProcedures Then
				MyBase.UpdateRecord(table, recordId, recValue, columnsChanged)
				Exit Sub
			End If
			Dim storedProcName As String = (table.Owner & "." & table.TableStoredProcPrefix & ".UpdateRecord")
			Dim tConnection As IDbConnection = Nothing

			Try
				Dim bDoCheckSum As Boolean
				Dim column As BaseColumn
				tConnection = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(Me.ConnectionName)
				Dim tTransaction As IDbTransaction = SqlTransaction.GetExistingTransaction().GetADOTransaction(tConnection, True)
				Dim tCommand As IDbCommand = SqlProvider.GetCommand(storedProcName, tConnection)

				tCommand.Transaction = tTransaction
				tCommand.CommandType = CommandType.StoredProcedure

				Dim colValue As Object
				Dim parameter As IDataParameter


				' Add the primary key argument to the stored procedure
				SetPrimaryKeyParameters(table, recordId, tCommand, tConnection, Me.AdapterMetaData.AdapterType)

				' Add all the arguments to the stored procedure
				For Each column In table.ColumnList

					' Identity columns and read-only-value columns are never sent for update. The
					' procedure must not expect arguments for them.
					If Not column.IsIdentity AndAlso Not (column.IsValuesReadOnly) Then

						Dim colIndex As Integer = table.ColumnList.IndexOf(column)
						Dim bColChanged As Boolean = columnsChanged(colIndex)

						' Convert to a database value
						If (bColChanged) Then
							colValue = column.ToDatabaseValue(recValue.ColumnValues(colIndex))
						Else
							colValue = recValue.ColumnValues(colIndex).Value
						End If

						' Create a database parameter for this value
						Dim parameterName As String = "p_" & RDbAdapterUtils.GetSqlParameterName(column.InternalName, table.ColumnList.IndexOf(column), Me.AdapterMetaData.AdapterType)
						Dim dbParamType As Object = SqlProvider.GetParameterType(column.DbDataType, tConnection)
						parameter = SqlProvider.GetParameter(parameterName, dbParamType, tConnection)

						SqlProvider.SetParameterValue(parameter, dbParamType, colValue, tConnection)

						' Add this parameter to our command object
						tCommand.Parameters.Add(parameter)

					End If

				Next

				' Add the arguments necessary for CheckSum checking.
				bDoCheckSum = Not IsNothing(table.CheckSum)

				' Checksum arguments are sent only when the table defines a CheckSum. Without a
				' previous checksum value, the procedure gets a null p_prevConValue and
				' p_force_update 'Y'. Otherwise it gets the old value and 'N'.
				If bDoCheckSum Then
					Dim prevCheckSum As CheckSumValue = recValue.CheckSumValue
					Dim previousConcurrencyValueParam As IDataParameter = SqlProvider.GetParameter("p_prevConValue", OracleType.NVarChar, tConnection)
					Dim forceUpdateParam As IDataParameter = SqlProvider.GetParameter("p_force_update", OracleType.Char, tConnection)

					If Not (IsNothing(prevCheckSum)) Then
						previousConcurrencyValueParam.Value = SqlProvider.GetParameterValue(OracleType.VarChar, prevCheckSum.Value, tConnection)
						forceUpdateParam.Value = "N"
					Else
						previousConcurrencyValueParam.Value = SqlProvider.GetParameterValue(OracleType.VarChar, DBNull.Value, tConnection)
						forceUpdateParam.Value = "Y"
					End If

					' Add these parameters to our command object
					tCommand.Parameters.Add(previousConcurrencyValueParam)
					tCommand.Parameters.Add(forceUpdateParam)
				End If

				Dim res As Integer = SqlTransaction.ExecuteNonQuery(tCommand)
				' Fewer than one affected row throws here. The Catch below then passes this
				' exception through ConvertDBException with the UpdateFailed message.
				If res < 1 Then
					' Check if record is unchanged or has been deleted
					Dim errMsg As String = Resources.RU.GetErrMsg(Resources.RU.ErrRes.UpdateRecord).Replace("{ID}", recordId.ToString())
					Throw New Exception(errMsg)
				End If

			Catch exp As Exception
				Throw RDbAdapterUtils.ConvertDBException(tConnection, exp, Resources.RU.GetErrMsg(Resources.RU.ErrRes.UpdateFailed), Me.AdapterMetaData.AdapterType)

			End Try

		End Sub

#End Region

#Region "DELETE"

		''' <summary>
		''' Deletes one record by key through the DeleteRecord procedure. It does not check
		''' DisableStoredProcedures; in this class it is reached only from DeleteRecords, after that
		''' check.
		''' </summary>
		Protected Sub DeleteRecord(ByVal table As TableDefinition, ByVal filter As PrimaryKeyValueFilter)

			Dim storedProcName As String = (table.Owner & "." & table.TableStoredProcPrefix & ".DeleteRecord")
			Dim tConnection As IDbConnection = Nothing
			Try
				tConnection = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(Me.ConnectionName)
				Dim tTransaction As IDbTransaction = SqlTransaction.GetExistingTransaction().GetADOTransaction(tConnection, True)
				Dim tCommand As IDbCommand = SqlProvider.GetCommand(storedProcName, tConnection)

				tCommand.Transaction = tTransaction
				tCommand.CommandType = CommandType.StoredProcedure

				SetPrimaryKeyParameters(table, filter.Value, tCommand, tConnection, Me.AdapterMetaData.AdapterType)

				Dim result As Integer = SqlTransaction.ExecuteNonQuery(tCommand)
				' The thrown exception is caught just below and converted again with the
				' DeleteRecord message.
				If result < 1 Then
					' Check if record is unchanged or has been deleted
					Dim errMsg As String = Resources.RU.GetErrMsg(Resources.RU.ErrRes.DeleteRecord).Replace("{ID}", filter.Value.ToString())
					Throw New Exception(errMsg)
				End If
			Catch exp As Exception
				Throw RDbAdapterUtils.ConvertDBException(tConnection, exp, Resources.RU.GetErrMsg(Resources.RU.ErrRes.DeleteRecord), Me.AdapterMetaData.AdapterType)
			End Try

		End Sub

#End Region

#Region "HELPER"

		''' <summary>
		''' Loads one record by primary key through the table's GetRecord procedure. Exactly one row
		''' is required; zero or several rows throw, converted with the GetRecord message carrying
		''' the key.
		''' </summary>
		Protected Function GetRecordValue(ByVal table As TableDefinition, ByVal filter As PrimaryKeyValueFilter) As RecordValue

			Dim column As BaseColumn
			Dim storedProcName As String = (table.Owner & "." & table.TableStoredProcPrefix & ".GetRecord")
			Dim tRecords As IDataReader = Nothing
			Dim tConnection As IDbConnection = Nothing

			Try
				tConnection = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(Me.ConnectionName)
				Dim tTransaction As IDbTransaction = SqlTransaction.GetExistingTransaction().GetADOTransaction(tConnection, False)
				Dim tCommand As IDbCommand = SqlProvider.GetCommand(storedProcName, tConnection)

				tCommand.Transaction = tTransaction
				tCommand.CommandType = CommandType.StoredProcedure

				SetPrimaryKeyParameters(table, filter.Value, tCommand, tConnection, Me.AdapterMetaData.AdapterType)

				' Add the cusror for the returned list as output parameter 
				Dim curParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_cur", OracleType.Cursor, tConnection)
				curParam.Direction = ParameterDirection.Output
				tCommand.Parameters.Add(curParam)

				tRecords = SqlTransaction.ExecuteReader(tCommand, CommandBehavior.SingleResult Or CommandBehavior.SingleRow Or CommandBehavior.SequentialAccess)

				' The cursor is read against a selection of every table column, in ColumnList
				' order.
				Dim selectList As New SqlBuilderColumnSelection(False, False)
				For Each column In table.ColumnList
					selectList.AddColumn(column, SqlBuilderColumnOperation.OperationType.None)
				Next

				Dim resultList As New ArrayList(1)
				RDbAdapterUtils.MakeObjects(selectList, tRecords, resultList, 1)

				If resultList.Count = 0 Then
					Throw New ArgumentOutOfRangeException("One record should have been returned.")
				ElseIf resultList.Count > 1 Then
					Throw New ArgumentOutOfRangeException("Multiple records got returned instead of one record returned.")
				End If

				Return CType(resultList(0), RecordValue)

			Catch exp As Exception
				Throw RDbAdapterUtils.ConvertDBException(tConnection, exp, Resources.RU.GetErrMsg(Resources.RU.ErrRes.GetRecord).Replace("{ID}", filter.Value.ToString()), Me.AdapterMetaData.AdapterType)

			Finally
				If tRecords IsNot Nothing Then
					tRecords.Close()
				End If
			End Try

		End Function

		''' <summary>
		'''  Override DeleteRecords for dynamic SQL generation
		''' </summary>
		Public Overrides Sub DeleteRecords(ByVal table As TableDefinition, ByVal filter As BaseFilter, _
							ByVal sortOrder As OrderBy, _
							ByVal startIndex As Integer, ByVal count As Integer, _
							ByRef totalCount As Integer)

			If DisableStoredProcedures Then
				MyBase.DeleteRecords(table, filter, sortOrder, startIndex, count, totalCount)
				Exit Sub
			End If

			' A single primary key filter is deleted through the DeleteRecord stored procedure.
			If filter IsNot Nothing AndAlso TypeOf filter Is PrimaryKeyValueFilter AndAlso startIndex = 1 Then
				DeleteRecord(table, CType(filter, PrimaryKeyValueFilter))
				totalCount = 1
				Exit Sub
			End If

			Dim storedProcName As String = (table.Owner & "." & table.TableStoredProcPrefix & ".DeleteRecords")
			Dim tConnection As IDbConnection = Nothing

			Try

				' Calculates the parameters for the stored procedure
				Dim filterExpr As FilterExpression = Nothing
				Dim whereStr As String = ""
				If (filter IsNot Nothing) Then
					' No join list is passed and no p_join_str is sent, so DeleteRecords receives
					' only the where text.
					filterExpr = filter.ToSql(GenArgs, Nothing)
					If (filterExpr IsNot Nothing) Then
						whereStr = filterExpr.Expression
					End If
				End If

				tConnection = SqlTransaction.GetExistingTransaction().GetADOConnectionByName(Me.ConnectionName)

				Dim tTransaction As IDbTransaction = SqlTransaction.GetExistingTransaction().GetADOTransaction(tConnection, True)
				Dim tCommand As IDbCommand = SqlProvider.GetCommand(storedProcName, tConnection)

				tCommand.Transaction = tTransaction
				tCommand.CommandType = CommandType.StoredProcedure

				' Add the value of the whereStr as a parameter
				Dim whereStrParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_where_str", OracleType.NVarChar, tConnection)
				whereStrParam.Value = IIf(IsNothing(whereStr) Or whereStr.Length = 0, DBNull.Value, whereStr)
				tCommand.Parameters.Add(whereStrParam)

				' Add the out value of 'totalCount' as a parameter 
				Dim totalCountParam As System.Data.IDataParameter = SqlProvider.GetParameter("p_num_deleted", OracleType.Int32, tConnection)
				totalCountParam.Direction = ParameterDirection.Output
				tCommand.Parameters.Add(totalCountParam)

				tCommand.ExecuteNonQuery()

				' The deleted count comes from p_num_deleted, not the ExecuteNonQuery result. CInt
				' throws on DBNull, and the Catch converts that exception.
				totalCount = CInt(totalCountParam.Value)

			Catch exp As Exception
				Throw RDbAdapterUtils.ConvertDBException(tConnection, exp, Resources.RU.GetErrMsg(Resources.RU.ErrRes.DeleteRecords), Me.AdapterMetaData.AdapterType)
			End Try
		End Sub

#End Region

#End Region

#Region " Implementation-specific Sql Builders"

		''' <summary>
		''' Calculates the parameters used by the stored procedures.
		''' </summary>
		Protected Sub GetParameters(ByVal selection As SqlBuilderColumnSelection, _
									ByVal join As BaseFilter, ByVal filter As BaseFilter, _
									ByVal sortOrder As OrderBy, ByVal joinList As TableJoinList, _
									ByVal startIndex As Integer, ByVal count As Integer, _
									ByRef selectStr As String, ByRef whereStr As String, ByRef sortStr As String, _
									ByRef joinStr As String, ByRef pageNumber As Integer, ByRef batchsize As Integer)

			' Selection, join, filter and sort all render against this one join list, and joinStr
			' is built from it last. Anything rendered after GenerateJoinedFromClause would have
			' its tables left out of the from clause.
			If joinList Is Nothing Then joinList = New TableJoinList()

			If (selection IsNot Nothing) Then selectStr = selection.ToSql(GenArgs, joinList)
			If (join IsNot Nothing) Then
				' The return value is discarded; joinStr below is generated from joinList.
				join.ToSql(GenArgs, joinList)
			End If

			If (filter IsNot Nothing) Then
				Dim filterExpr As FilterExpression = filter.ToSql(GenArgs, joinList)
				If (filterExpr IsNot Nothing) Then
					whereStr = filterExpr.Expression
				End If
			End If

			If (sortOrder IsNot Nothing) Then
				sortOrder = CType(sortOrder.Resolve(GenArgs, joinList), OrderBy)
				sortStr = sortOrder.ToSql(GenArgs, joinList)
			End If


			' Oracle has a string for all the joined together from clauses of all the tables we
			'  need to query.
			joinStr = RDbAdapterUtils.GenerateJoinedFromClause("", joinList, Me.AdapterMetaData.AdapterType)
			' A blank from clause becomes Nothing, which the callers send as DBNull.
			If (joinStr.Trim() = "") Then
				joinStr = Nothing
			End If

			' Paging parameters
			pageNumber = startIndex + 1
			If count > 0 Then
				' Oracle uses the base 1 page number as opposed to a start number.  This 
				'	code divides the start index by the page size to get the 1-based page number.
				pageNumber = CInt(Math.Floor(startIndex / count)) + 1
			End If

			' The GetList stored procedures return the entire list when the paging parameters
			' are less than or equal to 0.
			If count > Integer.MaxValue Then
				batchsize = Integer.MaxValue	' Return all records we could return
			Else
				batchsize = count
			End If

		End Sub

		''' <summary>
		''' Calculates the final sort order.
		''' </summary>
		Protected Function GetFinalOrderBy(ByVal table As TableDefinition, _
			ByVal requestedSelection As SqlBuilderColumnSelection, _
			ByVal sortOrder As OrderBy) As OrderBy

			' Read-only orders are returned as given. Neither the default sort nor the
			' fallback column is applied to them.
			If sortOrder IsNot Nothing AndAlso sortOrder.IsReadOnly Then
				Return sortOrder
			End If

			' Determine whether there is a sort column explicitly designated in the
			' user control which instantiated this Adapter.  If so, don't sort by
			' the default sort column.
			Dim hasUserSpecifiedSortColumn As Boolean = True
			' The flag turns False as soon as any requested item is sortable. Default sort columns
			' are therefore appended below only when none of the requested items is sortable.
			If sortOrder IsNot Nothing AndAlso sortOrder.Items.Length > 0 Then
				Dim item As OrderByItem
				For Each item In sortOrder.Items
					If item.Column.IsValuesSortable(_AdapterMetaData) Then
						hasUserSpecifiedSortColumn = False
						Exit For
					End If
				Next
			End If

			Dim finalOrderBy As OrderBy = Nothing

			' If no sort column was specified use the Table's default sort and
			' ensure that each of the column in the sort is in the column list
			'   Otherwise, ...
			If sortOrder Is Nothing OrElse sortOrder.Items.Length = 0 Then
				' With an empty sort, a clone of the table default is used. If that is empty too,
				' the first sortable requested column is used, ascending. If no requested column
				' is sortable, the clone is returned as it is.
				finalOrderBy = CType(table.DefaultSort.Clone(), OrderBy)
				If finalOrderBy Is Nothing OrElse finalOrderBy.Items.Length = 0 Then
					Dim selectItem As SqlBuilderColumnOperation
					For Each selectItem In requestedSelection.Items
						If selectItem.Column.IsValuesSortable(AdapterMetaData) Then
							finalOrderBy = New OrderBy(True, False)
							finalOrderBy.AddColumn(selectItem.Column, OrderByItem.OrderDir.Asc)
							Exit For
						End If
					Next
				End If
			Else
				finalOrderBy = CType(sortOrder.Clone(), OrderBy)
				If hasUserSpecifiedSortColumn AndAlso table.DefaultSort IsNot Nothing _
							AndAlso table.DefaultSort.Items.Length > 0 Then
					Dim tempOrderBy As OrderBy = CType(table.DefaultSort.Clone(), OrderBy)
					Dim defaultItem As OrderByItem
					For Each defaultItem In tempOrderBy.Items
						' Default columns already in the order are skipped. The rest are appended
						' after the requested ones, keeping their default direction.
						If finalOrderBy.GetColumn(defaultItem.Column) Is Nothing Then
							finalOrderBy.AddColumn(defaultItem.Column, defaultItem.AliasInfo, defaultItem.OrderDirection)
						End If
					Next
				End If
			End If

			Return finalOrderBy
		End Function

		''' <summary>
		''' Adds parameters for primary key fields to the SqlCommand passed in.
		''' </summary>
		Protected Sub SetPrimaryKeyParameters(ByVal table As TableDefinition, ByVal keyVal As KeyValue, ByVal myCommand As IDbCommand, _
			ByVal myConnection As IDbConnection, ByVal adapterType As AdapterMetaData.SQLAdapterType)

			Dim keyDef As PrimaryKey = table.PrimaryKey
			Dim primaryKeyParam As IDataParameter
			Dim parameterName As String
			Dim dbParamType As Object

			' Add the primary key argument to the stored procedure
			Dim pk As BaseColumn
			' Each key column is sent as pk_ plus its parameter name. Nothing entries in the key
			' definition are skipped.
			For Each pk In keyDef.Columns
				If Not (IsNothing(pk)) Then
					parameterName = "pk_" & RDbAdapterUtils.GetSqlParameterName(pk.InternalName, table.ColumnList.IndexOf(pk), adapterType)
					dbParamType = SqlProvider.GetParameterType(pk.DbDataType, myConnection)
					primaryKeyParam = SqlProvider.GetParameter(parameterName, dbParamType, myConnection)
					SqlProvider.SetParameterValue(primaryKeyParam, dbParamType, pk.ToDatabaseValue(keyVal.GetColumnValue(pk)), myConnection)
					myCommand.Parameters.Add(primaryKeyParam)
				End If
			Next

		End Sub

#End Region

	End Class

End Namespace

#End Region
