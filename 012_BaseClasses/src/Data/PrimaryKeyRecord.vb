' Gives a database record a primary-key identity and adds deletion, writable-copy lookup, checksum
' access and lazy reloading. The key is built on first use from the key columns' internal values
' and kept in PrimaryKeyValue; Equals and GetHashCode compare its XML string. GetValue, SetValue,
' SetID and both checksum methods first call EnsureIsValid, which reloads the row by key whenever
' the record is marked invalid. UpdateRecordData always leaves the record invalid, so the first
' access after a save reads fresh data. Delete and the counterpart lookup use the current
' SqlTransaction, whose record cache is keyed by writability, so a read-only and a writable
' instance of one row can both be cached.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Diagnostics
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Resources
Imports BaseClasses.Utils

Namespace Data
    Partial Public Class PrimaryKeyRecord
        Inherits BaseRecord
        Implements IPrimaryKeyRecord, ICheckSumRecord

        ''' <summary>
        ''' Narrows the base TableAccess to PrimaryKeyTable; the getter casts, so a base table
        ''' access of another type fails here.
        ''' </summary>
        Shadows Property TableAccess() As PrimaryKeyTable
            Get
                Return CType(MyBase.TableAccess, PrimaryKeyTable)
            End Get
            Set(ByVal value As PrimaryKeyTable)
                MyBase.TableAccess = value
            End Set
        End Property

        Public Sub New(ByVal ta As PrimaryKeyTable)
            MyBase.New(ta)
        End Sub

        Protected Sub New(ByVal rec As PrimaryKeyRecord, ByVal ta As PrimaryKeyTable)
            MyBase.New(ta, rec)
        End Sub

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Try
                If IsNothing(obj) Then
                    Return False
                End If
                If Not GetType(PrimaryKeyRecord).IsInstanceOfType(obj) Then
                    Return False
                End If

                Dim r As PrimaryKeyRecord
                r = CType(obj, PrimaryKeyRecord)

                ' Keys are compared by their XML strings. A record that is not created has a
                ' Nothing ID, so the ToString call throws and the Catch returns False.
                If GetID().ToString <> r.GetID().ToString Then
                    Return False
                End If

                If Not TableAccess.TableDefinition.Equals(r.TableAccess.TableDefinition) Then
                    Return False
                End If

                Return True
            Catch
                Return False
            End Try
        End Function

        Public Overrides Function GetHashCode() As Integer
            Try
                Dim id As Object = GetID()
                ' Uses the same ID string as Equals, so equal records hash alike; -1 stands for no
                ' ID or a failure.
                If IsNothing(id) Then
                    Return -1
                End If
                Return CInt(id.ToString.GetHashCode())
            Catch
                Return -1
            End Try
        End Function

        Protected Overrides Sub OnIsExistsInDatabaseChanged()
            MyBase.OnIsExistsInDatabaseChanged()
            ' Keeps IsAutoSaveEnabled equal to IsExistsInDatabase on every change, so
            ' OnDeleteHelper2 setting existence to False also turns auto-save off.
            DirectCast(Me, ICacheableRecord).IsAutoSaveEnabled = DirectCast(Me, ICacheableRecord).IsExistsInDatabase
        End Sub

#Region "Delete Record Support"
        Public Sub DeleteRecord() Implements IPrimaryKeyRecord.DeleteRecord
            Delete(EventArgs.Empty)
        End Sub

        Public Sub Delete(ByVal e As System.EventArgs)
            ' Both checks run before any event fires. Deletion must be allowed on the table, and a
            ' SqlTransaction must already be open, which the cache lookup below relies on.
            If TableAccess.TableDefinition.IsAllowsRecordDeletion = False Then
                Throw New InvalidOperationException(RU.GetErrMsg_TableDoesNotAllowRecordDeletion(Me.TableAccess.TableDefinition))
            End If

            Dim t As SqlTransaction
            t = SqlTransaction.GetExistingTransaction()

            If IsNothing(t) Then
                Throw New InvalidOperationException("PrimaryKeyRecord.Delete(EventArgs) called with no surrounding SqlTransaction boundary.")
            End If

            Dim other As PrimaryKeyRecord
            ' Only a counterpart already in the transaction cache is found and none is loaded;
            ' Nothing means there is no other instance to notify.
            other = CType(GetRecordWithOppositeWritability(True), PrimaryKeyRecord)

            Dim cancelEventArgs As New CancelEventArgs()

            ' Both instances share one CancelEventArgs, so a cancel from either record stops the
            ' whole deletion, and a cancel here skips the counterpart's handler.
            OnDeletingRecord(cancelEventArgs)

            If cancelEventArgs.Cancel = False AndAlso IsNothing(other) = False Then
                other.OnDeletingRecord(cancelEventArgs)
            End If

            If cancelEventArgs.Cancel = False Then
                ' OnDelete removes the row once through TableAccess.DeleteRecordHelper; the
                ' counterpart is only marked as no longer in the database, with no second delete.
                OnDelete(e)

                If Not IsNothing(other) Then
                    ' We just pass on whatever happened.  If one was canceled, then the other was too.
                    other.OnDeleteHelper2()
                End If

                ' Deleted events fire on this record and then on the counterpart, after both are
                ' already marked as gone.
                OnDeletedRecord(EventArgs.Empty)
                If IsNothing(other) = False Then
                    other.OnDeletedRecord(EventArgs.Empty)
                End If
            End If
        End Sub

        Protected Overridable Sub OnDelete(ByVal e As System.EventArgs)
            OnDeleteHelper()
        End Sub

        Private Sub OnDeleteHelper()
            TableAccess.DeleteRecordHelper(GetID())
            OnDeleteHelper2()
        End Sub

        Private Sub OnDeleteHelper2()
            DirectCast(Me, ICacheableRecord).IsExistsInDatabase = False
        End Sub

#End Region


#Region "GetWritableRecord Support"
        Public Function CopyRecord() As IRecord Implements IPrimaryKeyRecord.CopyRecord
            Dim result As PrimaryKeyRecord
            ' The copy is a new record from CreateRecord. Only columns whose values are not
            ' read-only are copied, each through SetValue; the rest keep what CreateRecord gave
            ' them.
            result = CType(TableAccess.CreateRecord(Nothing), PrimaryKeyRecord)

            Dim c As BaseColumn
            ' For complex tables, this checks to see if the value already exists, so we shouldn't just call SetValue in all cases
            Dim v As ColumnValue
            Dim i As Short
            i = CShort(TableAccess.TableDefinition.Columns.Length - 1)
            For Each c In TableAccess.TableDefinition.Columns
                If Not c.IsValuesReadOnly Then
                    v = Me.GetValue(c)
                    result.SetValue(v, c)
                End If
            Next

            Return result
        End Function


        Public Function GetWritableRecord() As BaseClasses.IRecord
            ' A writable record returns itself. A read-only record must be created, and then its
            ' writable instance is fetched by key.
            If IsReadOnly = False Then
                Return Me
            ElseIf IsCreated = False Then
                Throw New InvalidOperationException(RU.GetErrMsg(RU.ErrRes.GetRecord).Replace("{ID}", Convert.ToString(GetID())))
            Else
                Return GetRecordWithOppositeWritability(False)
            End If
        End Function

        Private Function GetRecordWithOppositeWritability(ByVal bOnlyIfAlreadyCached As Boolean) As IRecord
            If bOnlyIfAlreadyCached Then
                Dim other As PrimaryKeyRecord
                Dim otherKey As RecordCacheHashKey
                otherKey = GetCacheHashKey()
                ' IsWritable takes this record's IsReadOnly, so a read-only record (IsReadOnly
                ' True) looks up its writable twin, and the reverse.
                otherKey.IsWritable = IsReadOnly ' opposite writability
                Dim t As SqlTransaction
                ' Needs an open transaction; Delete checks for one before it reaches this branch.
                t = SqlTransaction.GetExistingTransaction()

                other = CType(t.GetCachedRecord(otherKey), PrimaryKeyRecord)
                Return other
            End If

            If IsCreated = False Then
                Throw New InvalidOperationException(RU.GetErrMsg(RU.ErrRes.GetRecord).Replace(PK_CONST, Convert.ToString(GetID())))
            End If

            Dim pk As KeyValue
            pk = GetID()

            If IsNothing(pk) Then
                Throw New InvalidOperationException("The record does not have an ID.")
            Else
                ' Loads by key through the table access, passing this record's IsReadOnly flag,
                ' which is True when called from GetWritableRecord.
                Return TableAccess.GetRecordData(pk, IsReadOnly)
            End If
        End Function
#End Region

#Region "ID Accessors"
        ''' <summary>
        ''' Returns the ID if it asked for.  Implemented here to help clarify inheritance.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetDefaultID() As Data.KeyValue
            Return Me.GetID
        End Function

        Public Function GetID() As KeyValue Implements IPrimaryKeyRecord.GetID
            ' Records that are not created have no key and return Nothing; otherwise the key is
            ' built on the first call and then reused.
            If IsCreated Then
                Try
                    If PrimaryKeyValue Is Nothing Then
                        InitializeId()
                    End If
                    Return PrimaryKeyValue
                Catch ex As Exception
                    Dim msg As String = String.Format("Error in {0}.GetID().", Me.GetType.ToString)
                    ' Failures are logged as application events and rethrown.
                    MiscUtils.LogApplicationEvent(msg + vbCrLf + ex.ToString, EventLogEntryType.Error, False)
                    Throw ex
                End Try
            Else
                Return Nothing
            End If
        End Function

        Public Overridable Sub SetID(ByVal val As KeyValue) Implements IPrimaryKeyRecord.SetID
            ' The row is loaded first if needed. Nothing, or any value the table's
            ' PrimaryKey.IsValidValue refuses, is rejected before any column changes.
            EnsureIsValid()
            If IsNothing(val) Then
                Throw New ArgumentNullException("val")
            ElseIf Not TableAccess.TableDefinition.PrimaryKey.IsValidValue(val) Then
                Throw New ArgumentOutOfRangeException("val", val, Nothing)
            Else
                Dim c As BaseColumn
                Dim pk As Data.PrimaryKey = TableAccess.TableDefinition.PrimaryKey
                For Each c In pk.Columns
                    Dim cv As Data.ColumnValue
                    ' Each key column takes the element named by its UniqueName (virtual tables)
                    ' or InternalName, parsed into a ColumnValue.
                    cv = val.GetColumnValue(c)
                    SetValue(cv, c)
                Next
            End If
        End Sub

#End Region

        Public Overridable Function GetCheckSumValue() As CheckSumValue Implements ICheckSumRecord.GetCheckSumValue
            EnsureIsValid()
            ' Returns Nothing when the record has no key or the table defines no checksum column;
            ' otherwise the value comes from the loaded RecordValue.
            If IsNothing(GetID()) OrElse IsNothing(TableAccess.TableDefinition.CheckSum) Then
                Return Nothing
            End If
            Try
                Return CType(Me, ICacheableRecord).RecordValue.CheckSumValue
            Catch ex As Exception
                Dim msg As String = String.Format("Error in {0}.GetCheckSumValue().", Me.GetType.ToString)
                MiscUtils.LogApplicationEvent(msg + vbCrLf + ex.ToString, EventLogEntryType.Error, False)
                Throw ex
            End Try
        End Function

        Public Overridable Sub SetCheckSumValue(ByVal val As CheckSumValue) Implements ICheckSumRecord.SetCheckSumValue
            EnsureIsValid()
            ' Nothing is stored as it is; other values must pass the checksum column's
            ' IsValidValue.
            If IsNothing(val) _
                    OrElse TableAccess.TableDefinition.CheckSum.IsValidValue(val) Then
                DirectCast(Me, ICacheableRecord).SetInternalValue(val)
            Else
                Throw New ArgumentOutOfRangeException("val", val, Nothing)
            End If

        End Sub

        Public Overrides Function GetValue(ByVal column As BaseColumn) As ColumnValue
            ' Reads and writes both go through EnsureIsValid, so after a save or a failed load the
            ' values come from a fresh database read.
            EnsureIsValid()
            Return MyBase.GetValue(column)
        End Function

        Public Overrides Sub SetValue(ByVal val As ColumnValue, ByVal col As BaseColumn)
            EnsureIsValid()
            MyBase.SetValue(val, col)
        End Sub

        Protected Overrides Sub UpdateRecordData()
            Try
                ' The key is fixed before the update; the adapter receives it together with the
                ' whole RecordValue and the ValuesChanged set.
                If PrimaryKeyValue Is Nothing Then
                    InitializeId()
                End If

                TableAccess.DataAdapter.UpdateRecord(TableAccess.TableDefinition, PrimaryKeyValue, DirectCast(Me, ICacheableRecord).RecordValue, DirectCast(Me, ICacheableRecord).ValuesChanged)

                IsSaved = True

                ' Assumes an open transaction, unlike LoadDataFromDatabase, and caches the saved
                ' record in it.
                Dim l_Transaction As SqlTransaction = SqlTransaction.GetExistingTransaction
                l_Transaction.CacheRecord(Me, False)
            Finally
                ' Runs on success or failure, so the next access through EnsureIsValid reloads the
                ' row.
                DirectCast(Me, ICacheableRecord).IsValid = False
            End Try
        End Sub

#Region "Data Access and Manipulation"
        ''' <summary>
        ''' Takes the record's key from its primary key columns (their internal values, so no
        ''' reload is triggered).
        ''' </summary>
        Protected Overridable Sub InitializeId()
            Dim id As New KeyValue()
            id.AddElements(TableAccess.TableDefinition.PrimaryKey, Me, True)
            PrimaryKeyValue = id
        End Sub

        Protected Overridable Sub EnsureIsValid()
            If DirectCast(Me, ICacheableRecord).IsValid = False Then
                LoadDataFromDatabase()
            End If
        End Sub

        Protected Overridable Sub LoadDataFromDatabase()
            ' The key must exist before the filter is built. InitializeId reads internal values,
            ' so it does not re-enter EnsureIsValid through GetValue.
            If PrimaryKeyValue Is Nothing Then
                InitializeId()
            End If

            Try
                Dim c As BaseColumn
                Dim l_Transaction As SqlTransaction
                Dim l_bAreColumnsAllSortable As Boolean = True
                Dim l_fsSelectTable As SqlBuilderColumnSelection = New SqlBuilderColumnSelection(False, False)

                ' Selects every column. The sortable flag becomes False at the first column the
                ' adapter cannot sort and is not rechecked after that.
                For Each c In TableAccess.TableDefinition.ColumnList
                    l_fsSelectTable.AddColumn(c, SqlBuilderColumnOperation.OperationType.None)

                    If l_bAreColumnsAllSortable = True Then
                        l_bAreColumnsAllSortable = c.IsValuesSortable(TableAccess.DataAdapter.AdapterMetaData)
                    End If
                Next

                Dim l_fsFullUpdateTable As SqlBuilderColumnSelection = DirectCast(l_fsSelectTable.Clone(), SqlBuilderColumnSelection)
                Dim l_fsTotalRowCount As SqlBuilderColumnSelection = DirectCast(l_fsSelectTable.Clone(), SqlBuilderColumnSelection)

                ' Only the row-count selection depends on the flag: it is made distinct when all
                ' columns are sortable.
                l_fsTotalRowCount.IsDistinct = l_bAreColumnsAllSortable

                Dim formSpecificFilter As BaseFilter = New PrimaryKeyValueFilter(TableAccess.TableDefinition.PrimaryKey, PrimaryKeyValue)
                Dim rowCount As Integer = 1

                Dim l_Array As ArrayList

                ' The RESTful setting chooses a remote call through NetUtils.PostGetList instead
                ' of the local data adapter, with the same selections and key filter.
                If Configuration.ApplicationSettings.Current.RestfulEnabled Then
                    l_Array = NetUtils.PostGetList(TableAccess.TableDefinition, l_fsSelectTable, l_fsFullUpdateTable, l_fsTotalRowCount, Nothing _
                                                          , formSpecificFilter, Nothing, Nothing, 0, 1, rowCount, False, TableAccess.DataAdapter.DisableStoredProcedures, "", False)
                Else
                    l_Array = TableAccess.DataAdapter.GetRecordValues(TableAccess.TableDefinition, l_fsSelectTable, l_fsFullUpdateTable, l_fsTotalRowCount _
                                                                      , Nothing, formSpecificFilter, Nothing, Nothing, 0, 1, rowCount, False)
                End If

                ' No row means nothing exists under this key, which is reported with the
                ' update-record error message.
                If l_Array Is Nothing OrElse l_Array.Count = 0 Then
                    Throw New Exception(RU.GetErrMsg(RU.ErrRes.UpdateRecord).Replace("{ID}", GetID.ToString))
                End If

                ' The first row replaces the record's values and pending changes are cleared. The
                ' record is then marked saved, existing and valid, and the last flag stops
                ' EnsureIsValid from reloading.
                DirectCast(Me, ICacheableRecord).RecordValue = CType(l_Array(0), RecordValue)
                DirectCast(Me, ICacheableRecord).ClearValuesChanged()

                IsSaved = True
                DirectCast(Me, ICacheableRecord).IsExistsInDatabase = True
                DirectCast(Me, ICacheableRecord).IsValid = True

                l_Transaction = SqlTransaction.GetExistingTransaction()

                ' Caches only when a transaction is open.
                If l_Transaction IsNot Nothing Then
                    l_Transaction.CacheRecord(Me, False)
                End If
            Catch ex As Exception
                ' A failed load leaves the record invalid, so the next access tries again.
                DirectCast(Me, ICacheableRecord).IsValid = False
                Throw ex
            End Try
        End Sub
#End Region

    End Class
End Namespace
