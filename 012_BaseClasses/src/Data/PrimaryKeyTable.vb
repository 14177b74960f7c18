Option Strict On
Option Explicit On


Imports System.ComponentModel
Imports BaseClasses.Utils
Imports BaseClasses.Resources
Imports BaseClasses.Data.SqlProvider

Namespace Data

    ''' <summary>
    ''' PrimaryKeyTable represents a table in the database. By default, it adds the notion of a PrimaryKey
    ''' to the BaseTable and provides a default implementation for the ITable interface.
    ''' </summary>
    ''' <remarks>
    ''' Complete the implementation of this class by adding business logic specific to your needs.
    ''' </remarks>
    <Serializable()> _
    Public Class PrimaryKeyTable
        Inherits BaseTable
        Implements IPrimaryKeyTable

#Region "Constructors"

        ''' <summary>
        ''' Create a PrimaryKeyTable object.
        ''' </summary>
        Protected Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Create a PrimaryKeyTable object.
        ''' </summary>
        ''' <param name="definition">table definition</param>
        ''' <param name="dataAdapter">data adapter associated with this table</param>
        Public Sub New(ByVal definition As TableDefinition, ByVal dataAdapter As IRelationalDataAdapter)

            ' Chains to the protected constructor first, so base initialization runs before the
            ' definition and adapter are assigned.
            Me.New()
            Me.TableDefinition = definition
            Me.DataAdapter = dataAdapter
        End Sub

#End Region

#Region "IPrimaryKeyTable"

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        '''   Deletes the Record specified by the given ID.
        ''' </summary>
        ''' <param name="id">ID of the record to delete.</param>
        ''' <remarks>
        ''' </remarks>
        Public Sub DeleteRecordData(ByVal id As KeyValue) Implements IPrimaryKeyTable.DeleteRecordData

            ' RESTful logic
            If BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled Then
                ' With RESTful access on, the delete goes to the remote service. None of the local
                ' checks below run in that case: deletion permission, transaction and record
                ' cache.
                PostDeleteOneRecord(id)
                Return
            End If

            'Check if the record is allowed to be deleted
            If Not Me.TableDefinition.IsAllowsRecordDeletion Then
                ' Tables that disallow deletion fail here, before any transaction or cache lookup
                ' is made.
                Throw New InvalidOperationException(RU.GetErrMsg_TableDoesNotAllowRecordDeletion(Me.TableDefinition))
            End If

            Dim readonlyRecord, writableRecord As ICacheableRecord
            Dim trans As SqlTransaction
            trans = SqlTransaction.GetExistingTransaction()

            ' Unlike a read-only GetRecordData, a delete never creates its own transaction. The
            ' caller must already hold one, because cached records and queued deletes live in it.
            If IsNothing(trans) Then
                Throw New InvalidOperationException( _
                    "PrimaryKeyTable.DeleteRecordData(KeyValue) called with no " & _
                    "surrounding SqlTransaction boundary.")
            End If

            'We need to check the record cache for queued up operations against this record
            readonlyRecord = trans.GetCachedRecord(BaseRecord.CreateHashKey( _
                Of KeyValue)(Me, id, False))
            ' Read-only and writable copies are cached under different hash keys, set by the last
            ' CreateHashKey argument, so both are looked up.
            writableRecord = trans.GetCachedRecord(BaseRecord.CreateHashKey( _
                Of KeyValue)(Me, id, True))

            'If it's in the record cache, delete it from there, otherwise delete it from the database
            If Not IsNothing(readonlyRecord) Then
                ' The read-only cached copy wins when both exist; only one of the two is deleted.
                CType(readonlyRecord, IPrimaryKeyRecord).DeleteRecord()
            ElseIf Not IsNothing(writableRecord) Then
                CType(writableRecord, IPrimaryKeyRecord).DeleteRecord()
            Else
                ' If the object isn't in the cache, load and delete it, or fall back to
                ' DeleteRecordHelper to delete the object from the database directly.

                Try
                    ' Loading the record writable puts it in the transaction cache, so the delete
                    ' is queued like any other cached change.
                    Dim rec As IPrimaryKeyRecord = _
                        CType(GetRecordData(id, True), IPrimaryKeyRecord)
                    rec.DeleteRecord()
                Catch ex As Exception
                    ' Any failure while loading or deleting, including record not found, falls
                    ' back to a direct delete by primary key. DeleteRecordHelper throws if no row
                    ' was removed.
                    DeleteRecordHelper(id)
                End Try
            End If
        End Sub

        Public Sub PostDeleteOneRecord(ByVal id As KeyValue) Implements IPrimaryKeyTable.PostDeleteOneRecord

            ' prepare posting parameters
            Dim Params As New List(Of KeyValuePair(Of String, String))
            ' The key is sent in its XML string form under the "id" parameter.
            Params.Add(New KeyValuePair(Of String, String)("id", id.ToXmlString()))

            ' post request
            Dim responseData As String = NetUtils.PostRequest(Params, "PostDeleteOneRecord", TableDefinition.TableCodeName)
            ' A non-empty error message in the response is raised as an exception. An empty or
            ' missing message counts as success.
            Dim ErrorMessage As String = NetUtils.ConstructResponseErrorUsingData(responseData)
            If ErrorMessage IsNot Nothing AndAlso ErrorMessage.Length > 0 Then
                Throw New Exception(ErrorMessage)
            End If

        End Sub

        Protected Friend Overridable Sub DeleteRecordHelper(ByVal id As KeyValue)
            Dim filter As PrimaryKeyValueFilter
            filter = New PrimaryKeyValueFilter(TableDefinition.PrimaryKey, id)

            Dim delCount As Integer = 0
            ' RESTful logic
            If BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled Then
            Else
                ' delCount receives the number of rows the primary key filter removed.
                DataAdapter.DeleteRecords(TableDefinition, filter, Nothing, 0, MAX_BATCH_SIZE, delCount)
            End If
            ' Zero rows deleted means the key matched nothing, and this is reported as an error.
            If delCount < 1 Then
                Throw New Exception(RU.GetErrMsg(RU.ErrRes.DeleteRecord).Replace("{ID}", id.ToString))
            End If
        End Sub

        ''' <summary>
        ''' Returns a record with the given id out of the table.
        ''' </summary>
        ''' <param name="id">id value of record to return</param>
        ''' <param name="isWritable">true if record is being opened with the intention of modifying its data</param>
        ''' <returns>IRecord</returns>
        ''' <remarks>Accepts any value as a string and converts it to the internal data type.</remarks>
        Public Function GetRecordData(ByVal id As String, ByVal isWritable As Boolean) As IRecord Implements IPrimaryKeyTable.GetRecordData
            ' Converts the string to a KeyValue for this table's primary key, then reads exactly
            ' as the KeyValue overload does.
            Return GetRecordData(PrimaryKey.ToPrimaryKey(id, TableDefinition), isWritable)
        End Function

        ''' <summary>
        ''' Returns a record with the given id out of the table.
        ''' </summary>
        ''' <param name="id">id value of record to return</param>
        ''' <param name="isWritable">true if record is being opened with the intention of modifying its data</param>
        ''' <returns>IRecord</returns>
        ''' <remarks></remarks>
        Public Function GetRecordData(ByVal id As KeyValue, ByVal isWritable As Boolean) As IRecord Implements IPrimaryKeyTable.GetRecordData

            Dim record As ICacheableRecord
            Dim transaction As SqlTransaction = Nothing

            Try
                transaction = SqlTransaction.GetExistingTransaction
                ' Captured before GetOrCreateTransaction below. The cache lookup is skipped when
                ' this read had to obtain the transaction itself.
                Dim hasTransaction As Boolean = Not IsNothing(transaction)

                ' Writable reads must join the caller's transaction so the record can be saved in
                ' it later. Read-only reads obtain one and release it in Finally.
                If isWritable Then
                    If IsNothing(transaction) Then
                        Throw New InvalidOperationException( _
                            "PrimaryKeyTable.GetRecordData(KeyValue, Boolean) " & _
                            "with isWritable=True called with no surrounding " & _
                            "SqlTransaction boundary.")
                    End If
                Else
                    transaction = SqlTransaction.GetOrCreateTransaction( _
                        "PrimaryKeyTable.GetRecordData(KeyValue, Boolean)")
                End If

                If hasTransaction AndAlso Not IsNothing(transaction) Then

                    'We need to check the record cache for queued up operations against this record
                    Dim cachedRecord As ICacheableRecord = _
                        transaction.GetCachedRecord(BaseRecord.CreateHashKey( _
                             Of KeyValue)(Me, id, isWritable))

                    If Not IsNothing(cachedRecord) Then
                        If TraceUtils.IsTraceEnabled Then
                            TraceUtils.Trace_TransactionCacheAccess(True, _
                                "PrimaryKeyTable.GetRecordData(KeyValue, " & _
                                isWritable & ") on " & Me.TableDefinition.Name)
                        End If
                        Return cachedRecord
                    Else
                        If TraceUtils.IsTraceEnabled Then
                            TraceUtils.Trace_TransactionCacheAccess(False, _
                                "PrimaryKeyTable.GetRecordData(KeyValue, " & _
                                isWritable & ") on " & Me.TableDefinition.Name)
                        End If
                    End If
                End If

                Dim Table As TableDefinition = Me.TableDefinition

                'Find out whether the values of all columns can be sorted
                Dim columnOps As SqlBuilderColumnSelection
                columnOps = New SqlBuilderColumnSelection(False, False)

                ' Distinct is requested only if every column is sortable for this adapter. A
                ' single unsortable column turns it off for the whole query.
                Dim isQuerySortable As Boolean = True
                Dim curColumn As BaseColumn
                For Each curColumn In Table.ColumnList
                    columnOps.AddColumn(curColumn, SqlBuilderColumnOperation.OperationType.None)

                    If isQuerySortable Then
                        isQuerySortable = curColumn.IsValuesSortable(DataAdapter.AdapterMetaData)
                    End If
                Next


                ' set up what you want to get back, which in the case of the table object is everything
                Dim getColumns As SqlBuilderColumnSelection = _
                    CType(columnOps.Clone, SqlBuilderColumnSelection)

                'Set up for the normal query processing
                Dim requestedColumns As SqlBuilderColumnSelection = _
                    CType(columnOps.Clone, SqlBuilderColumnSelection)
                requestedColumns.IsDistinct = isQuerySortable

                ' set up the filter
                Dim filter As BaseFilter = New BaseClasses.Data.PrimaryKeyValueFilter(Table.PrimaryKey, id)
                filter = PrepareFinalFilter(filter)

                ' you will need to pass in an integer value for the
                ' count parameter of GetRecordData to get a count of pages returned.
                Dim totalCount As Integer = 1
                Dim valueList As ArrayList

                ' RESTful logic
                If BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled Then
                    ' Start index 0 and count 1 fetch at most one row; the rows read tell whether
                    ' the record was found (totalCount is passed as 1, so no count is run).
                    valueList = NetUtils.PostGetList(Table, columnOps, getColumns, requestedColumns, Nothing, filter, Nothing, Nothing, 0, 1, totalCount, False, DataAdapter.DisableStoredProcedures, "", False)
                Else
                    valueList = DataAdapter.GetRecordValues(Table, columnOps, getColumns, requestedColumns, Nothing, filter, Nothing, Nothing, 0, 1, totalCount, False)
                End If

                'Validate number of records in resultset
                If valueList.Count < 1 Then
                    'If record is not found, throw an exception
                    Dim msg As String = RU.GetErrMsg(RU.ErrRes.GetRecord).Replace("{ID}", id.ToString)
                    ' Both zero matches and more than one match are logged as warnings and thrown,
                    ' so a primary key read succeeds only on exactly one row.
                    MiscUtils.LogApplicationEvent(msg, EventLogEntryType.Warning, False)
                    Throw New Exception(msg)
                ElseIf totalCount > 1 Then
                    Dim msg As String = RU.GetErrMsg(RU.ErrRes.GetNonUniqueRecord).Replace("{ID}", id.ToString)
                    MiscUtils.LogApplicationEvent(msg, EventLogEntryType.Warning, False)
                    Throw New Exception(msg)
                End If

                'Create a record object and initialize it from the data in recordValues
                record = CType(CreateRecord(), PrimaryKeyRecord)
                ' The record comes from the single fetched row and is marked saved, existing and
                ' unchanged, so it is not written back unless modified.
                record.RecordValue = CType(valueList(0), RecordValue)
                'Notify the record that we just read it, before it is marked read-only (as
                'GetRecordList does), so that handlers can set its values
                Dim e As CancelEventArgs = New CancelEventArgs
                ' A new CancelEventArgs starts with Cancel False, so OnReadRecord always runs
                ' here.
                If Not e.Cancel Then
                    record.OnReadRecord(e)
                End If

                record.ClearValuesChanged()
                record.IsSaved = True
                record.IsExistsInDatabase = True
                record.IsWritable = isWritable
                record.IsValid = True

                If Not IsNothing(transaction) Then
                    ' Cached so later lookups of this key in the same transaction return this
                    ' instance.
                    transaction.CacheRecord(record, False)
                End If

                Return record

            Finally
                ' Only read-only calls release, because only they went through
                ' GetOrCreateTransaction. A writable read leaves the caller's transaction as it
                ' was.
                If Not isWritable AndAlso _
                        Not IsNothing(transaction) Then
                    'Remember to release the transaction
                    transaction.Release()
                End If
            End Try
        End Function

#End Region

    End Class

End Namespace
