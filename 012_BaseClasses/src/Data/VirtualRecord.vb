Imports System.Collections.Generic
Imports System.ComponentModel
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider


Namespace Data

    Public Class VirtualRecord
        Inherits PrimaryKeyRecord

#Region "InnerRecords"

        Private _InnerRecordCollectionLoaded As Boolean = False
        Private _InnerRecordsCollection As Hashtable = Nothing

        Private ReadOnly Property InnerRecordCollectionLoaded() As Boolean
            Get
                Return Me._InnerRecordCollectionLoaded
            End Get
        End Property

        Private ReadOnly Property InnerRecordsCollection() As Hashtable
            Get
                Return Me._InnerRecordsCollection
            End Get
        End Property
#End Region

#Region "Constructors"

        Public Property BaseTable() As VirtualTable
            Get
                Return DirectCast(Me.TableAccess, VirtualTable)
            End Get
            Set(ByVal value As VirtualTable)
                Me.TableAccess = value
            End Set
        End Property

        Protected Friend Sub New(ByVal BaseTable As VirtualTable)
            MyBase.New(BaseTable)
        End Sub

        Protected Friend Sub New(ByVal rec As VirtualRecord, ByVal BaseTable As VirtualTable)
            MyBase.New(rec, BaseTable)
        End Sub

#End Region

#Region "ICacheableRecord and BaseRecord members and overrides"

        Public Overrides Property IsExistsInDatabase() As Boolean
            Get
                ' If IsReadOnly then the base implementation of IsExistsInDatabase will do.

                If Me.IsReadOnly Then
                    Return MyBase.IsExistsInDatabase
                End If

                ' Loop the inner records that make up this record, and check their IsExistsInDatabase property.
                ' If any of the inner records have IsExistsInDatabase set to False, the base implementation decides.

                For Each innerRecord As IRecord In Me.GetInnerRecords(Me.IsReadOnly)
                    ' The first inner record not yet in the database decides the result, through
                    ' the base flag. The result is True only when every inner record exists.
                    If Not DirectCast(innerRecord, ICacheableRecord).IsExistsInDatabase Then
                        If Not MyBase.IsExistsInDatabase Then
                            Return False
                        Else
                            Return True
                        End If
                    End If
                Next

                Return True
            End Get
            Set(ByVal value As Boolean)
                MyBase.IsExistsInDatabase = value
            End Set
        End Property

        Protected Overrides Property IsSaved() As Boolean
            Get
                ' If IsReadOnly then the base implementation of IsSaved is valid.

                If Me.IsReadOnly Then
                    Return MyBase.IsSaved
                End If

                ' Loop the inner records that make up this record, and check their IsSaved property.
                ' If any of the inner records have IsSaved set to False return False.

                For Each innerRecord As IRecord In Me.GetInnerRecords(Me.IsReadOnly)
                    ' SaveInnerRecords keeps looping until this returns True, so one unsaved inner
                    ' record is enough to force another pass.
                    If Not DirectCast(innerRecord, ICacheableRecord).IsSaved Then
                        Return False
                    End If
                Next

                Return True
            End Get
            Set(ByVal value As Boolean)
                MyBase.IsSaved = value
            End Set
        End Property

        Public Overrides Function GetValue(ByVal column As BaseColumn) As ColumnValue
            ' Values come from the inner record only on a writable record whose inner records have
            ' been loaded. Otherwise the base value is used, and so is a column with
            ' no matching inner record.
            If (Not Me.IsReadOnly) AndAlso Me.InnerRecordCollectionLoaded Then
                Dim innerRecord As IRecord = Me.GetInnerRecord(column, True)

                If (Not IsNothing(innerRecord)) Then
                    Return innerRecord.GetValue(column.InnerColumn)
                End If
            End If

            Return MyBase.GetValue(column)
        End Function

        Public Overrides Sub SetValue(ByVal val As ColumnValue, ByVal col As BaseColumn)
            If Me.IsReadOnly OrElse col.IsValuesReadOnly Then
                MyBase.SetValue(val, col)
                Return
            End If

            ' An existing record must have its inner records loaded before a write, or the value
            ' would land in a new, empty inner record.
            If Me.IsExistsInDatabase AndAlso Not Me.InnerRecordCollectionLoaded Then
                Me.LoadInnerRecords()
            End If

            Dim innerRecord As IRecord = Me.GetInnerRecord(col, True)

            If IsNothing(innerRecord) Then
                Throw New InvalidOperationException("Unable to get the InnerRecord for the specified column because the named query is invalid.")
            End If

            innerRecord.SetValue(val, col.InnerColumn)

            ' This record is only marked changed when the inner record reports a change, so
            ' writing an identical value leaves it clean.
            If DirectCast(innerRecord, BaseRecord).IsValueChanged(col.InnerColumn) Then
                Me.SetIsValueChanged(col, True)
            End If
        End Sub

        Protected Overrides Sub InsertRecordData()
            Me.SaveInnerRecords()
        End Sub

        Protected Overrides Sub UpdateRecordData()
            Me.SaveInnerRecords()
        End Sub

#End Region

#Region "Saving Inner Records"

        Protected Overridable Sub SaveInnerRecords()
            Try
                Dim keysToInnerTables() As ForeignKey = Me.BaseTable.GetKeysToInnerTables()
                Dim i As Integer = 0

                ' An inner record may not save until another one has given it its key, so passes
                ' repeat. With i starting at 0, passes 0 to 100 run (101 in all), and the
                ' exception is thrown at i = 101.
                While Not DirectCast(Me, ICacheableRecord).IsSaved
                    If (i > 100) Then
                        Throw New Exception("Unable to save inner records.")
                    End If

                    Dim keyToInnerTable As ForeignKey
                    For Each keyToInnerTable In keysToInnerTables
                        Me.SaveInnerRecord(keyToInnerTable)
                    Next

                    i += 1
                End While

                Dim trans As SqlTransaction = SqlTransaction.GetExistingTransaction()
                trans.CacheRecord(DirectCast(Me, ICacheableRecord), False)
            Finally
                ' Runs whether or not the save succeeded.
                DirectCast(Me, ICacheableRecord).IsValid = False
            End Try
        End Sub

        Private Sub SaveInnerRecord(ByVal keyToInnerTable As ForeignKey)
            Dim innerRecord As IRecord = Me.GetInnerRecord(keyToInnerTable, Me.IsReadOnly)
            Dim innerPrimaryKey As PrimaryKey = keyToInnerTable.PrimaryKeyTableDefinition.PrimaryKey

            ' Inner records already saved are skipped on later passes.
            If Not DirectCast(innerRecord, ICacheableRecord).IsSaved Then
                innerRecord.Save()

                Dim isSaved As Boolean = DirectCast(innerRecord, ICacheableRecord).IsSaved

                If isSaved Then
                    ' The new primary key is copied into this record's foreign-key columns, so
                    ' CreateInnerRecordID finds the same inner record later.
                    Dim id As KeyValue = DirectCast(innerRecord, ICacheableRecord).GetInternalValue(innerPrimaryKey)

                    DirectCast(Me, ICacheableRecord).SetInternalValue(keyToInnerTable, id)
                End If
            End If
        End Sub

#End Region

#Region "Inner Record-related Methods"

        Friend Overridable Sub DeleteInnerRecords()
            Try
                Dim innerRecords As IRecord() = Me.GetInnerRecords(Me.IsReadOnly)

                Dim dependentRecordsMap As New Hashtable(25, 0.75F)
                Dim independentRecordsMap As New Hashtable(25, 0.75F)
                ' False: the maps are only filled to decide the order here, and no dependencies
                ' are registered with the transaction.
                Me.CreateInnerRecordDependencies(Me.BaseTable.InnerFilter, dependentRecordsMap, independentRecordsMap, False)

                ' The steps done here are to ensure that we do not end up with processing loop.  For
                ' example, we do not want to end up with an infinite loop caused by base record A trying
                ' to delete base record B first, and deleting base record B trying to delete base record A first.
                ' The concern was that without the following steps, if this situation did occur, a dead lock
                ' in sql database may hit since A record may still be trying to delete record B while record
                ' B trying to delete A record.  If we properly logged and executed these steps in the correct
                ' order, then there should never be any dead lock unless circular dependencies are configured
                ' in the which case developer error.
                Dim deletedAnyRecord As Boolean = False

                For Each innerRecord As IPrimaryKeyRecord In innerRecords
                    If innerRecord.IsCreated Then

                        ' Check if the innerRecord being deleted has any other inner records
                        ' configured on its child columns as a required record.  If so, do not
                        ' delete the inner record and let it be deleted with the required record
                        ' instead.

                        Dim foundDependentRecordInfo As Boolean = False
                        Dim independentRecordsCollection As System.Collections.Hashtable
                        For Each independentRecordsCollection In independentRecordsMap.Values
                            ' An inner record that another inner record depends on is skipped.
                            If independentRecordsCollection.Contains(DirectCast(innerRecord, BaseRecord).GetCacheHashKey()) Then
                                foundDependentRecordInfo = True
                                Exit For
                            End If
                        Next

                        If foundDependentRecordInfo Then
                            Continue For
                        End If
                        innerRecord.DeleteRecord()
                        deletedAnyRecord = True
                    End If
                Next

                ' If the structure of inner records is weird in atleast not being able to do anything above,
                ' then just force a regular delete on each inner record.
                If Not deletedAnyRecord Then
                    For Each innerRecord As IPrimaryKeyRecord In innerRecords
                        If innerRecord.IsCreated Then
                            innerRecord.DeleteRecord()
                        End If
                    Next
                End If

                DirectCast(Me, ICacheableRecord).IsSaved = False
                DirectCast(Me, ICacheableRecord).IsExistsInDatabase = False
            Finally
                DirectCast(Me, ICacheableRecord).IsValid = False
            End Try
        End Sub

        Protected Overrides Sub LoadDataFromDatabase()
            MyBase.LoadDataFromDatabase()

            Me.LoadInnerRecords()
        End Sub

        ''' <summary>
        ''' Make sure that we register dependency information for the inner records in the cascade delete order that is 
        ''' required. That is basically the reverse order of the bindings of the filter of the virtual table.
        ''' Except in the case of an optional relationship between inner records. In that case, we strive to do the
        ''' correct thing by adding an update column value dependency between the corresponding inner records.
        ''' </summary>
        Private Sub CreateInnerRecordDependencies()
            ' Dependencies are only registered for records not yet in the database, whose inner
            ' records still have to be inserted.
            If Me.IsExistsInDatabase Then Return
            If IsNothing(Me.BaseTable.InnerFilter) Then Return

            Dim dependentRecordsMap As New Hashtable(25, 0.75F)
            Dim independentRecordsMap As New Hashtable(25, 0.75F)

            Me.CreateInnerRecordDependencies(Me.BaseTable.InnerFilter, dependentRecordsMap, independentRecordsMap, True)
        End Sub

        Private Sub CreateInnerRecordDependencies(ByVal filter As BaseFilter, ByVal dependentRecordsMap As Hashtable, ByVal independentRecordsMap As Hashtable, ByVal addToDependencyMgr As Boolean)
            If filter IsNot Nothing Then
                If dependentRecordsMap Is Nothing Then Return

                If TypeOf filter Is ColumnJoinFilter Then
                    ' The join filter can be on FKs to the base table.  Otherwise we just ignore the filter.
                    ' For example, we can ignore optional joins between inner records of the virtual table.
                    Dim joinFilter As ColumnJoinFilter = DirectCast(filter, ColumnJoinFilter)

                    ' Gets the inner records on both sides of the join. If either side has none,
                    ' the filter is ignored.
                    Dim newInnerRecord1 As BaseRecord = DirectCast(Me.GetInnerRecord(DirectCast(joinFilter.Column, BaseColumn), Me.IsReadOnly), BaseRecord)
                    Dim newInnerRecord2 As BaseRecord = DirectCast(Me.GetInnerRecord(DirectCast(joinFilter.Column2, BaseColumn), Me.IsReadOnly), BaseRecord)
                    If newInnerRecord1 Is Nothing OrElse newInnerRecord2 Is Nothing Then
                        Return
                    End If

                    ' Columns are matched by internal name on the inner tables. If either is
                    ' missing, the join adds no dependency.
                    Dim newInnerRecordColumn1 As BaseColumn = newInnerRecord1.TableAccess.TableDefinition.ColumnList.GetByAnyName(joinFilter.Column.InternalName)
                    Dim newInnerRecordColumn2 As BaseColumn = newInnerRecord2.TableAccess.TableDefinition.ColumnList.GetByAnyName(joinFilter.Column2.InternalName)
                    If newInnerRecordColumn1 Is Nothing OrElse newInnerRecordColumn2 Is Nothing Then
                        Return
                    End If

                    Dim doInvertRecords As Boolean = False

                    ' If record 1 was already recorded as depending on record 2, the pair is
                    ' inverted so that the direction stays the same.
                    If dependentRecordsMap.Contains(newInnerRecord1.GetCacheHashKey()) Then
                        Dim independentRecords As System.Collections.Hashtable = DirectCast(independentRecordsMap.Item(newInnerRecord1.GetCacheHashKey()), System.Collections.Hashtable)
                        If independentRecords.Contains(newInnerRecord2.GetCacheHashKey()) Then
                            doInvertRecords = True
                        End If
                    End If

                    ' After this block, record 2 is the dependent side and record 1 is the one
                    ' saved first. With no foreign key either way, the filter order is kept.
                    If newInnerRecord2.HasForeignKeysToRecord(newInnerRecord1) AndAlso Not doInvertRecords Then
                    ElseIf newInnerRecord1.HasForeignKeysToRecord(newInnerRecord2) OrElse doInvertRecords Then
                        Dim tempRecord As BaseRecord = newInnerRecord1
                        Dim tempColumn As BaseColumn = newInnerRecordColumn1

                        newInnerRecord1 = newInnerRecord2
                        newInnerRecordColumn1 = newInnerRecordColumn2

                        newInnerRecord2 = tempRecord
                        newInnerRecordColumn2 = tempColumn
                    End If

                    Dim transaction As SqlProvider.SqlTransaction = SqlProvider.SqlTransaction.GetExistingTransaction

                    ' Without an active transaction, the maps stay unchanged. In the delete path,
                    ' no inner record is then skipped.
                    If transaction Is Nothing Then Return

                    Dim recDependencyMgr As RecordDependencyManager = transaction.GetRecordDependencyManager()

                    If addToDependencyMgr Then
                        recDependencyMgr.CreateUpdateColumnValueDependency(newInnerRecord2, newInnerRecordColumn2, newInnerRecord1, newInnerRecordColumn1, True)
                    End If

                    ' Each dependent record has one set of records it depends on. Duplicates are
                    ' not added, and a dependency is only registered the first time a pair is
                    ' seen.
                    If dependentRecordsMap.Contains(newInnerRecord2.GetCacheHashKey()) Then
                        Dim independentRecords As System.Collections.Hashtable = DirectCast(independentRecordsMap.Item(newInnerRecord2.GetCacheHashKey()), System.Collections.Hashtable)

                        If independentRecords.Contains(newInnerRecord1.GetCacheHashKey()) = False Then
                            independentRecords.Add(newInnerRecord1.GetCacheHashKey(), newInnerRecord1)

                            If addToDependencyMgr Then
                                recDependencyMgr.CreateSaveOtherRecordFirstDependency(newInnerRecord2, newInnerRecord1, True)
                            End If
                        End If
                    Else
                        Dim independentRecords As New System.Collections.Hashtable
                        independentRecords.Add(newInnerRecord1.GetCacheHashKey(), newInnerRecord1)
                        independentRecordsMap.Add(newInnerRecord2.GetCacheHashKey(), independentRecords)
                        dependentRecordsMap.Add(newInnerRecord2.GetCacheHashKey(), newInnerRecord2)

                        If addToDependencyMgr Then
                            recDependencyMgr.CreateSaveOtherRecordFirstDependency(newInnerRecord2, newInnerRecord1, True)
                        End If
                    End If

                    Dim fk As ForeignKey
                    ' Every foreign-key column of record 2 that both references record 1's table
                    ' and is the join column gets its value from the matching parent column of
                    ' record 1.
                    For Each fk In newInnerRecord2.TableAccess.TableDefinition.ForeignKeys
                        If fk.PrimaryKeyTableDefinition.Equals(newInnerRecordColumn1.TableDefinition) = True Then
                            Dim fkColumn As BaseColumn
                            For Each fkColumn In fk.Columns
                                If fkColumn.Equals(newInnerRecordColumn2) = True Then
                                    If addToDependencyMgr Then
                                        recDependencyMgr.CreateUpdateColumnValueDependency(newInnerRecord2, fkColumn, newInnerRecord1, fk.GetParentColumn(fkColumn), False)
                                    End If
                                End If
                            Next
                        End If
                    Next
                ElseIf TypeOf filter Is CompoundFilter Then
                    Dim compoundFilter As CompoundFilter = DirectCast(filter, CompoundFilter)

                    Dim id As String
                    ' Child filters share the same maps, so pairs recorded in one branch affect
                    ' the direction chosen in later ones.
                    For Each id In compoundFilter.GetFilterIDs()
                        Me.CreateInnerRecordDependencies(compoundFilter.GetFilter(id), dependentRecordsMap, independentRecordsMap, addToDependencyMgr)
                    Next
                End If
            End If
        End Sub

        Private Sub RegisterInnerRecordEventHandlers()
            ' Nothing to do at present.
        End Sub

        Private Sub EnsureInnerRecordsLoaded()
            If IsNothing(Me.InnerRecordsCollection) OrElse (Not Me._InnerRecordCollectionLoaded) Then
                Me.LoadInnerRecords()
            End If
        End Sub

        Protected Overridable Sub LoadInnerRecords()
            ' If this is a read-only record, the code in the Get accessors will lazy-load the appropriate inner record
            ' so there is no need to load all of them.
            If Me.IsReadOnly Then Return

            Dim keyToInnerTable As ForeignKey
            Dim keysToInnerTables() As ForeignKey = Me.BaseTable.GetKeysToInnerTables()

            If IsNothing(Me._InnerRecordsCollection) Then
                ' Hashtable capacity is twice the key count, to leave room for the entries.
                Me._InnerRecordsCollection = New Hashtable(2 * keysToInnerTables.Length)
            End If

            Dim transaction As SqlTransaction = SqlTransaction.GetExistingTransaction()

            For Each keyToInnerTable In keysToInnerTables
                Dim innerRecord As IRecord = Nothing
                ' A key whose values are missing or invalid gets a new, unsaved inner record. A
                ' valid key reuses the record cached in the transaction when there is one.
                Dim innerRecordId As KeyValue = Me.CreateInnerRecordID(keyToInnerTable)
                Dim primaryKey As PrimaryKey = keyToInnerTable.PrimaryKeyTableDefinition.PrimaryKey

                If primaryKey.IsValidValue(innerRecordId) Then
                    Dim innerRecordHashKey As SqlProvider.RecordCacheHashKey = Me.CreateInnerRecordHashKey(keyToInnerTable, innerRecordId)

                    innerRecord = transaction.GetCachedRecord(innerRecordHashKey)

                    If IsNothing(innerRecord) Then
                        innerRecord = Me.CreateInnerRecordInstance(keyToInnerTable, innerRecordHashKey.RecordId)
                    End If
                Else
                    innerRecord = Me.CreateInnerRecordInstance(keyToInnerTable, Nothing)
                End If

                ' Replaces any earlier entry, so reloading picks up changed foreign-key values.
                If Me.InnerRecordsCollection.Contains(keyToInnerTable) Then
                    Me.InnerRecordsCollection.Remove(keyToInnerTable)
                End If
                Me.InnerRecordsCollection.Add(keyToInnerTable, innerRecord)
            Next

            Me._InnerRecordCollectionLoaded = True

            Me.CreateInnerRecordDependencies()
        End Sub

        Private Function CreateInnerRecordID(ByVal keyToInnerTable As ForeignKey) As KeyValue
            If IsNothing(keyToInnerTable) Then Throw New ArgumentNullException("keyToInnerTable")
            If Not Me.BaseTable.TableDefinition.Equals(keyToInnerTable.TableDefinition) Then
                Throw New ArgumentOutOfRangeException("keyToInnerTable", keyToInnerTable, Resources.RU.GetErrMsg(Resources.RU.ErrRes.InvalidRecordFK_WrongTable))
            End If

            Dim keyValue As New KeyValue

            Dim parentColumn As BaseColumn
            For Each parentColumn In keyToInnerTable.Columns
                Dim childColumn As BaseColumn = keyToInnerTable.GetParentColumn(parentColumn)
                ' MyBase.GetValue reads this record's own stored foreign-key values. The override
                ' would try to route the read to the inner record that is being built here.
                Dim parentColumnValue As ColumnValue = MyBase.GetValue(parentColumn)
                Try
                    keyValue.AddElement(childColumn, parentColumnValue)
                Catch ex As ArgumentException
                    Return Nothing
                End Try
            Next

            If (keyValue.IsNull) Then
                Return Nothing
            Else
                Return keyValue
            End If
        End Function

        Private Function CreateInnerRecordHashKey(ByVal keyToInnerTable As ForeignKey, ByVal innerRecordId As KeyValue) As SqlProvider.RecordCacheHashKey
            Dim innerRecordHashKey As New SqlProvider.RecordCacheHashKey()

            innerRecordHashKey.IsKeyless = False
            ' Writable only when this record is writable. RecordType comes from the inner table,
            ' so the lookup matches the inner table's cache entries.
            innerRecordHashKey.IsWritable = Not Me.IsReadOnly


            Dim innerTable As BaseTable = keyToInnerTable.PrimaryKeyTableDefinition.CreateBaseTable()

            innerRecordHashKey.RecordType = innerTable.RecordClassType
            innerRecordHashKey.RecordId = innerRecordId

            Return innerRecordHashKey
        End Function

        Private Function CreateInnerRecordInstance(ByVal keyToInnerTable As ForeignKey, ByVal innerRecordId As KeyValue) As IRecord
            Dim innerRecord As IRecord = Nothing
            Dim innerTable As BaseTable = keyToInnerTable.PrimaryKeyTableDefinition.CreateBaseTable()

            ' With no id, the inner record is new and unsaved.
            If IsNothing(innerRecordId) Then
                innerRecord = innerTable.CreateRecord(CStr(Nothing))
            Else
                innerRecord = innerTable.CreateRecord()

                ' The record is flagged as existing, saved and valid before caching. IsValid is
                ' cleared straight after CacheRecord.
                DirectCast(innerRecord, ICacheableRecord).IsWritable = True
                DirectCast(innerRecord, ICacheableRecord).IsSaved = True
                DirectCast(innerRecord, ICacheableRecord).IsExistsInDatabase = True
                DirectCast(innerRecord, ICacheableRecord).IsValid = True

                DirectCast(innerRecord, ICacheableRecord).SetInternalValue(innerTable.TableDefinition.PrimaryKey, innerRecordId)

                DirectCast(innerRecord, ICacheableRecord).IsSaved = True

                Dim transaction As SqlTransaction = SqlTransaction.GetExistingTransaction()

                transaction.CacheRecord(DirectCast(innerRecord, ICacheableRecord), False)

                DirectCast(innerRecord, ICacheableRecord).IsValid = False

                ' The loaded flag is set here and again by LoadInnerRecords once every inner
                ' record has been built.
                Me._InnerRecordCollectionLoaded = True
            End If

            Return innerRecord
        End Function

        Private Function GetInnerRecord(ByVal col As BaseColumn, ByVal bReadOnly As Boolean) As IRecord
            Dim innerRecord As IRecord

            Dim foreignKeyToInnerTable As ForeignKey = Me.BaseTable.GetKeyToInnerTable(col)

            innerRecord = Me.GetInnerRecord(foreignKeyToInnerTable, bReadOnly)
            Return innerRecord
        End Function

        <EditorBrowsable(ComponentModel.EditorBrowsableState.Advanced)> _
        Public Overridable Function GetInnerRecord(ByVal keyToInnerTable As ForeignKey, ByVal bReadOnly As Boolean) As IRecord
            ' The collection is only created by LoadInnerRecords. Before that, any non-null key
            ' fails here.
            If IsNothing(keyToInnerTable) Then Return Nothing
            Return DirectCast(Me.InnerRecordsCollection.Item(keyToInnerTable), IRecord)
        End Function

        Protected Overridable Function GetInnerRecords(ByVal bReadOnly As Boolean) As IRecord()
            Dim innerRecords As Hashtable = Me.InnerRecordsCollection
            Dim recordList As IRecord() = Nothing

            ' Returns an empty array when nothing has been loaded. Otherwise records come in
            ' Hashtable order, which is not defined, so delete and check order does not follow the
            ' key order.
            If IsNothing(innerRecords) OrElse innerRecords.Count < 1 Then
                recordList = New IRecord() {}
            Else
                Dim resultArray As New ArrayList(innerRecords.Values)
                recordList = DirectCast(resultArray.ToArray(GetType(IRecord)), IRecord())
            End If

            Return recordList
        End Function

#End Region

#Region "Event Handlers"

        Protected Overrides Sub RegisterTransactionEventHandlers(ByVal trans As SqlTransaction)
            MyBase.RegisterTransactionEventHandlers(trans)
            ' Makes sure inner records are loaded once the record is tied to a transaction.
            Me.EnsureInnerRecordsLoaded()
        End Sub

#End Region

    End Class

End Namespace
