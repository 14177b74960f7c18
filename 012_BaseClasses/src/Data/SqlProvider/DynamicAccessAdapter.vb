Option Strict On
Option Explicit On

Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Resources
Imports System.Data

Namespace Data.SqlProvider

    ''' <summary>
    ''' DynamicAccessAdapter is a class derived from MicrosoftDynamicSQLAdapter with the following
    ''' overrides:  
    ''' DynamicAccessAdapter overrides IRelationalDataAdapter.ExportRecordData
    ''' </summary>
    Public Class DynamicAccessAdapter
        Inherits MicrosoftDynamicSQLAdapter


        ''' <summary>
        ''' Default constructor for DynamicAccessAdapter.
        ''' </summary>
        Sub New()
            MyBase.New()

            ' Access adapters build SQL inline.
            Me.AdapterMetaData.AdapterType = BaseClasses.Data.SqlProvider.AdapterMetaData.SQLAdapterType.Access
            Me.AdapterMetaData.SQLGeneration = BaseClasses.Data.SqlProvider.AdapterMetaData.SQLGenerationType.Inline
        End Sub

        ''' <summary>
        ''' Constructor for DynamicAccessAdapter.
        ''' </summary>
        Sub New(ByVal connectionName As String)
            Me.New()
            Me.ConnectionName = connectionName
        End Sub

        ''' <summary>
        ''' Overrides MicrosoftDynamicSQLAdapter's ExportRecordData function
        ''' </summary>
        ''' <param name="table"></param>
        ''' <param name="requestedSelection"></param>
        ''' <param name="workingSelection"></param>
        ''' <param name="distinctSelection"></param>
        ''' <param name="join"></param>
        ''' <param name="filter"></param>
        ''' <param name="groupBy"></param>
        ''' <param name="sortOrder"></param>
        ''' <param name="startIndex"></param>
        ''' <param name="count"></param>
        ''' <param name="totalCount"></param>
        ''' <param name="format"></param>
        ''' <returns>A string containing the formatted record values</returns>
        Public Overrides Function ExportRecordData(ByVal table As TableDefinition, ByVal requestedSelection As SqlBuilderColumnSelection, ByVal workingSelection As SqlBuilderColumnSelection, ByVal distinctSelection As SqlBuilderColumnSelection, ByVal join As Data.BaseFilter, ByVal filter As Data.BaseFilter, ByVal groupBy As Data.GroupBy, ByVal sortOrder As Data.OrderBy, ByVal startIndex As Integer, ByVal count As Integer, ByRef totalCount As Integer, ByVal format As String) As String

            '***
            '***  NOTE:  No paging logic is currently implemented in any of the ADO objects.
            '***
            ' Check input parameters
            If table Is Nothing Then
                Throw New ArgumentNullException("table")
            End If

            If requestedSelection Is Nothing Then
                Throw New ArgumentNullException("selection")
            End If

            ' export should not set sort order unless it supports a custom column sort.
            If Not sortOrder Is Nothing Then
                ' Any sort order is rejected, so callers must pass Nothing.
                Throw New ArgumentException("Export does not support sorting.")
            End If

            ' export should set start index and count
            ' Export can not support paging
            Dim iEndIndex As Integer = startIndex + 1
            ' Only start index 0 is allowed, unless count is at least 1073741824, the same row cap
            ' passed to MakeObjects. For example, startIndex 2 with count 10 gives iEndIndex 3 and
            ' throws.
            If iEndIndex > 1 And count < BaseTable.MAX_BATCH_SIZE Then
                Throw New Exception("Export does not support paging.")
            End If

            Dim SqlStr As String
            Dim ExportStr As String
            Dim distinctStr As String
            Dim finalSelection As SqlBuilderColumnSelection

            ' Don't need join/filter for export unless I have count and ordering is done
            ' locally. If I am creating a DataReader, I need to use all the joins and filters
            Dim whereClause As String = Nothing
            Dim filterClause As String = Nothing

            whereClause = Nothing
            filterClause = Nothing
            Dim fromClause As String = Nothing

            Dim joinTables As New TableJoinList

            Dim sortClause As String = ""

            ' Need to resolve the filter with respect to the connection
            If filter IsNot Nothing Then
                ' ToSql adds the tables the filter needs to joinTables. This must happen before
                ' the selection is resolved and the FROM clause is built from that list.
                Dim filterExp As FilterExpression = filter.ToSql(GenArgs, joinTables)
                If filterExp IsNot Nothing Then
                    filterClause = filterExp.Expression

                    If filterClause IsNot Nothing AndAlso filterClause.Trim() <> "" Then
                        ' sortClause carries the WHERE text into the fourth format argument below.
                        ' It stays empty when the filter yields no expression.
                        sortClause = "WHERE " & filterClause
                    End If
                End If
            End If

            'Need to resolve the selection with respect to the tableJoins so fields from other tableJoins can be added to the selection
            finalSelection = CType(requestedSelection.Resolve(Me.GenArgs, joinTables), SqlBuilderColumnSelection)

            ' Get the list of columns
            whereClause = finalSelection.ToSql(Me.GenArgs, joinTables)


            'Handle DISTINCT if required
            distinctStr = ""
            ' DISTINCT comes from distinctSelection, not from requestedSelection.
            If distinctSelection.IsDistinct Then distinctStr = "DISTINCT"

            ' Need to handle Join Tables
            fromClause = RDbAdapterUtils.EncodeFromClause(Me.GenArgs, table)

            ' Find all tables used in getting joined data
            fromClause = RDbAdapterUtils.GenerateJoinedFromClause(fromClause, joinTables, Me.AdapterMetaData.AdapterType)

            'Calculate SQL to get the record values
            SqlStr = String.Format(Me.SQLRecordValuesQuery, distinctStr, whereClause, fromClause, sortClause, "", "")

            Dim rdr As IDataReader = Nothing
            Dim connObject As IDbConnection = Nothing
            Try

                ' Connection and ADO transaction come from the current SqlTransaction, so the
                ' export reads inside it. With no current transaction the call fails and goes
                ' through the Catch below.
                connObject = SqlTransaction.GetExistingTransaction.GetADOConnectionByName(Me.ConnectionName)
                Dim trans As IDbTransaction = SqlTransaction.GetExistingTransaction.GetADOTransaction(connObject, True)
                Dim command As IDbCommand = SqlProvider.GetCommand(Nothing, connObject)
                command.Transaction = trans
                command.CommandText = SqlStr

                ' With SequentialAccess, columns must be read in ordinal order. SingleRow is added
                ' when count is 1.
                Dim cb As CommandBehavior = CommandBehavior.SingleResult Or _
                                            CommandBehavior.SequentialAccess
                If count = 1 Then
                    cb = cb Or CommandBehavior.SingleRow
                End If

                rdr = SqlTransaction.ExecuteReader(command, cb)

                Dim valueList As New ArrayList
                ' Up to 1073741824 rows are read into memory before any text is produced.
                RDbAdapterUtils.MakeObjects(finalSelection, rdr, valueList, BaseTable.MAX_BATCH_SIZE)

                Dim strSB As New System.Text.StringBuilder
                Dim rv As RecordValue
                For Each rv In valueList
                    ' Rows are separated by CRLF, with no trailing line break.
                    If strSB.Length > 0 Then
                        strSB.Append(vbCrLf)
                    End If
                    Dim lineSB As New System.Text.StringBuilder(100)
                    Dim columnValue As ColumnValue
                    For Each columnValue In rv.ColumnValues ' For each column
                        If lineSB.Length > 0 Then
                            ' The separator follows the current thread's culture, so output
                            ' differs by culture: a comma under en-US, a semicolon under de-DE.
                            lineSB.Append(Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator)
                        End If
                        ' A null column or null text gives an empty field, so each line keeps one
                        ' field per column.
                        If Not columnValue Is Nothing Then
                            Dim valueStr As String = columnValue.ToString()
                            If valueStr IsNot Nothing Then
                                ' Strings are quoted and inner quotes doubled: He said "hi"
                                ' becomes "He said ""hi""". Other values are written unquoted.
                                If columnValue.IsValueTypeString Then
                                    lineSB.Append("""")
                                    lineSB.Append(columnValue.ToString.Replace("""", """"""))
                                    lineSB.Append("""")
                                Else
                                    lineSB.Append(columnValue.ToString())
                                End If
                            End If
                        End If
                    Next
                    strSB.Append(lineSB.ToString())
                Next
                ExportStr = strSB.ToString()
            Catch ex As Exception
                ' The query text is logged with the original exception, which is then converted
                ' for this adapter type.
                Dim msg As String = "Error in {0}.ExportRecordValues()" & _
                                    vbCrLf & "Query: {1}"
                Dim exceptText As String = String.Format(msg, MyClass.GetType.ToString, SqlStr)
                BaseClasses.Utils.MiscUtils.LogApplicationEvent(exceptText & ControlChars.NewLine & ex.ToString, EventLogEntryType.Warning, False)
                Dim dbEx As Exception = RDbAdapterUtils.ConvertDBException(connObject, ex, RU.GetErrMsg(RU.ErrRes.ExportRecords), Me.AdapterMetaData.AdapterType)
                Throw dbEx
            Finally
                ' Only the reader is closed; the connection taken from the transaction stays open.
                If rdr IsNot Nothing AndAlso Not rdr.IsClosed Then
                    rdr.Close()
                End If

            End Try
            Return ExportStr
        End Function

    End Class

End Namespace
