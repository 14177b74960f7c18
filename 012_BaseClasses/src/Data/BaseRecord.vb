Imports System.Text
Imports System.Xml
Imports System.ComponentModel
Imports System.Globalization

Imports BaseClasses.Utils
Imports BaseClasses.Data.SqlProvider

Namespace Data

    ''' <summary>
    ''' Represents a generic record in the database.
    ''' </summary>
    ''' <remarks>
    ''' BaseRecord is an abstract class that provides common record functionality for all objects.
    ''' </remarks>

    Partial Public MustInherit Class BaseRecord
        Implements IRecord
        Implements ICacheableRecord
        Implements ISavesData
        Implements IRecordWithTriggerEvents

#Region "Events and Triggers"

        Public Event ReadingRecord(sender As Object, e As System.ComponentModel.CancelEventArgs) Implements IRecordWithTriggerEvents.ReadingRecord
        Public Event ReadRecord(sender As Object, e As EventArgs) Implements IRecordWithTriggerEvents.ReadRecord
        Public Event InsertingRecord(sender As Object, e As System.ComponentModel.CancelEventArgs) Implements IRecordWithTriggerEvents.InsertingRecord
        Public Event InsertedRecord(sender As Object, e As EventArgs) Implements IRecordWithTriggerEvents.InsertedRecord
        Public Event UpdatingRecord(sender As Object, e As System.ComponentModel.CancelEventArgs) Implements IRecordWithTriggerEvents.UpdatingRecord
        Public Event UpdatedRecord(sender As Object, e As EventArgs) Implements IRecordWithTriggerEvents.UpdatedRecord
        Public Event DeletingRecord(sender As Object, e As System.ComponentModel.CancelEventArgs) Implements IRecordWithTriggerEvents.DeletingRecord
        Public Event DeletedRecord(sender As Object, e As EventArgs) Implements IRecordWithTriggerEvents.DeletedRecord
        ''' <summary>
        ''' Being private, these events can be handled only through the ISavesData interface.
        ''' </summary>
        Private Event SavingRecord(sender As Object, e As System.ComponentModel.CancelEventArgs) Implements ISavesData.SavingData
        Private Event SavedRecord(sender As Object, e As EventArgs) Implements ISavesData.SavedData

#Region "Insert Lifetime"

        Protected Overridable Sub OnInsertingRecord(e As System.ComponentModel.CancelEventArgs)
            RaiseEvent InsertingRecord(Me, e)
        End Sub

        Protected Overridable Sub OnInsertedRecord(e As EventArgs)
            RaiseEvent InsertedRecord(Me, e)
        End Sub

        ''' <summary>
        ''' Called by a DBVTable when reading this record from
        '''   the database. If you want to cancel the operation,
        '''   set e.Cancel to True.
        ''' </summary>
        Protected Overridable Sub OnReadingRecord(e As System.ComponentModel.CancelEventArgs)
            RaiseEvent ReadingRecord(Me, e)
        End Sub

        ''' <summary>
        ''' Called by a DBVTable after it has read this record
        '''   from the database.
        ''' </summary>
        Public Overridable Sub OnReadRecord(e As EventArgs) Implements ICacheableRecord.OnReadRecord
            RaiseEvent ReadRecord(Me, e)
        End Sub
#End Region

#Region "Update Lifetime"

        Protected Overridable Sub OnUpdatingRecord(e As System.ComponentModel.CancelEventArgs)
            RaiseEvent UpdatingRecord(Me, e)
        End Sub

        Protected Overridable Sub OnUpdatedRecord(e As EventArgs)
            RaiseEvent UpdatedRecord(Me, e)
        End Sub

#End Region

#Region "Delete Lifetime"

        Protected Overridable Sub OnDeletingRecord(e As System.ComponentModel.CancelEventArgs)
            RaiseEvent DeletingRecord(Me, e)
        End Sub

        Protected Overridable Sub OnDeletedRecord(e As EventArgs)
            RaiseEvent DeletedRecord(Me, e)
        End Sub

#End Region

#Region "Save Lifetime"

        ''' <summary>
        ''' Invoked when Save() has been called on the object.
        '''   If the object decides to cancel saving the object,
        '''   call e.Cancel() to prevent the object from continuing
        '''   its save operation.
        ''' </summary>
        Protected Overridable Sub OnSavingData(e As System.ComponentModel.CancelEventArgs)
            RaiseEvent SavingRecord(Me, e)
        End Sub

        ''' <summary>
        ''' Called by Save() when the data has been saved to the
        '''   database. You can override this method to save the
        '''   current state of the object to another data source such
        '''   as XML.
        ''' </summary>
        Protected Overridable Sub OnSave(e As EventArgs)
            ' An override that does not call MyBase.OnSave also skips the table permission checks
            ' and the insert or update.
            Me.OnSaveHelper()
        End Sub

        ''' <summary>
        ''' Called by Save() when it has finished saving all the
        '''   data. This method is invoked on all saved objects before
        '''   SavedData is invoked on given object.
        ''' </summary>
        Protected Overridable Sub OnSavedData(e As EventArgs)
            RaiseEvent SavedRecord(Me, e)
        End Sub

#End Region

#End Region

#Region "Table Access"

        ''' <summary>
        ''' Most members read TableAccess.TableDefinition and assume it is set.
        ''' </summary>
        Public Property TableAccess As BaseTable Implements IRecord.TableAccess

        Public Overridable ReadOnly Property IsReadOnly() As Boolean _
            Implements IRecord.IsReadOnly

            Get
                Return Not (Me.IsWritable)
            End Get
        End Property

        Public Overridable ReadOnly Property IsCreated() As Boolean _
            Implements IRecord.IsCreated

            Get
                Return Me.IsExistsInDatabase
            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Creates a BaseRecord with a given table access.
        ''' </summary>
        Public Sub New(ByVal ta As BaseTable)
            Me.New(ta, Nothing)
        End Sub

        ''' <summary>
        ''' Creates a record of the table; with rec, a copy of rec's values, change flags, key and
        ''' state, so the copy can be changed without touching rec. Without rec the record is new:
        ''' valid and writable (a data source fills its result records so), with an empty value for
        ''' each selected column.
        ''' </summary>
        Protected Sub New(ByVal ta As BaseTable, ByVal rec As BaseRecord)
            Me.TableAccess = ta
            If rec Is Nothing Then
                Dim count As Integer = 0
                If ta IsNot Nothing AndAlso ta.SelectedColumns IsNot Nothing Then count = ta.SelectedColumns.Count
                Me.RecordValue = New RecordValue(count)
                _IsValid = True
                _IsWritable = True
                Return
            End If
            Me.RecordValue = New RecordValue(CType(rec.RecordValue.ColumnValues.Clone(), ColumnValue()), rec.RecordValue.CheckSumValue)
            If rec._ColumnChanged IsNot Nothing Then _ColumnChanged = CType(rec._ColumnChanged.Clone(), Boolean())
            Me.PrimaryKeyValue = rec.PrimaryKeyValue
            _TemporaryId = rec._TemporaryId
            _IsValid = rec._IsValid
            _IsSaved = rec._IsSaved
            _IsExistsInDatabase = rec._IsExistsInDatabase
            _IsAutoSaveEnabled = rec._IsAutoSaveEnabled
        End Sub

#End Region

#Region "Save-related"

        ''' <summary>
        ''' Saves the state of this record to the database.
        ''' </summary>
        ''' <exception cref="InvalidOperationException">If this record is read-only.</exception>
        ''' <exception cref="InvalidOperationException">If this record has no surrounding 
        ''' transaction boundary.</exception>
        Public Overridable Sub Save() Implements IRecord.Save

            ' The web service branch posts the record as XML and reloads it from the reply. It
            ' needs no SqlTransaction and raises none of the save events. Quote characters are
            ' stripped from a non-empty reply before deserializing; an empty reply leaves the
            ' record unchanged.
            If Configuration.ApplicationSettings.Current.RestfulEnabled Then

                Dim xmlsave As XmlElement = Me.SerializeXML("rootnode")
                Dim result As String =
                                        Utils.NetUtils.PostRequest(xmlsave.OuterXml, "PostEditRecord", Me.TableAccess.TableDefinition.TableCodeName)

                If Not String.IsNullOrEmpty(result) Then
                    result = result.Replace("""", String.Empty)
                    Me.DeSerializeFromXml(result)
                End If
            Else
                ' This is the database path, which requires a surrounding SqlTransaction and
                ' raises the save events.
                Me.Save(EventArgs.Empty)
            End If
        End Sub

        Public Overridable Sub Save(e As EventArgs)

            ' An already-saved record returns without raising any event. IsSaved is False for any
            ' record not in the database, so inserts always continue.
            If Me.IsSaved Then
                Return
            End If

            ' Save should only be called with a surrounding SqlTransaction,
            ' for consistency reasons.
            Dim trans As SqlTransaction =
                Nothing
            trans = SqlTransaction.GetExistingTransaction
            ' This is checked before any event fires, so a missing transaction raises no Saving,
            ' Inserting or Updating event.
            If IsNothing(trans) Then
                Throw New InvalidOperationException("BaseRecord.Save() called with no surrounding SqlTransaction boundary.")
            End If

            ' keep track of whether this is an insert or an update
            Dim isInsert As Boolean =
                Not CType(Me, ICacheableRecord).IsExistsInDatabase

            ' Call OnSavingData event
            Dim cancelArgs As CancelEventArgs =
                New System.ComponentModel.CancelEventArgs
            ' isInsert was captured before OnSave runs, so the Inserted/Updated choice below
            ' reflects the state before this save even if saving changes IsExistsInDatabase. The
            ' same CancelEventArgs is passed along: a cancel set in SavingData skips the
            ' Inserting/Updating event, and a cancel set there skips OnSave and every after-event.
            Me.OnSavingData(cancelArgs)

            ' Check if we have to cancel the insert/update
            If Not cancelArgs.Cancel Then

                ' Call OnInsertingRecord/OnUpdatingRecord event
                If isInsert Then
                    Me.OnInsertingRecord(cancelArgs)
                Else
                    Me.OnUpdatingRecord(cancelArgs)
                End If
            End If

            ' Check if we still have to proceed with the insert/update
            If Not cancelArgs.Cancel Then

                ' Invoke the OnSave() method to perform the actual save (insert or update)
                Me.OnSave(e)
                Dim r As EventArgs =
                                        EventArgs.Empty

                ' Call OnInsertedRecord/OnUpdatedRecord event
                If isInsert Then
                    Me.OnInsertedRecord(r)
                Else
                    Me.OnUpdatedRecord(r)
                End If

                ' Call OnSavedData event
                Me.OnSavedData(r)
            End If
        End Sub

        Private Sub OnSaveHelper()

            Dim cr As ICacheableRecord =
                CType(Me, ICacheableRecord)

            If cr.IsExistsInDatabase Then

                ' If the record exists in the database and no values have been modified, we don't
                ' need to update the record in the database.
                If Not Me.TableAccess.TableDefinition.IsAllowsRecordModification Then

                    ' The modification permission is checked before IsAnyValueChanged, so saving
                    ' an unchanged record of a table that disallows modification still throws.
                    Throw New InvalidOperationException(Resources.RU.GetErrMsg_TableDoesNotAllowRecordUpdate(Me.TableAccess.TableDefinition))
                End If

                If cr.IsAnyValueChanged Then

                    Me.UpdateRecordData()
                End If
            Else

                If Not Me.TableAccess.TableDefinition.IsAllowsRecordCreation Then

                    Throw New InvalidOperationException(Resources.RU.GetErrMsg_TableDoesNotAllowNewRecords(Me.TableAccess.TableDefinition))
                End If

                ' The creation permission is checked on every save of a record not in the
                ' database.
                Me.InsertRecordData()
            End If
        End Sub

        ''' <summary>
        ''' Inserts the record's values through the table's adapter; the key the adapter returns
        ''' becomes the record's key.
        ''' </summary>
        Protected Overridable Sub InsertRecordData()
            Dim cr As ICacheableRecord = CType(Me, ICacheableRecord)
            Dim id As KeyValue = Me.TableAccess.DataAdapter.InsertRecord(Me.TableAccess.TableDefinition, cr.RecordValue, cr.ValuesChanged)
            If id IsNot Nothing Then
                Me.PrimaryKeyValue = id
            End If
            Me.IsSaved = True
        End Sub

        ''' <summary>
        ''' Updates the record in the given table with the given criteria.
        ''' </summary>
        ''' <exception cref="InvalidOperationException">If the record is read-only.</exception>
        Protected Overridable Sub UpdateRecordData()
            ' The base class performs no updates. A subclass must override this for Save to update
            ' existing records.
            Throw New InvalidOperationException(Resources.RU.GetErrMsg_TableDoesNotAllowRecordUpdate(Me.TableAccess.TableDefinition))
        End Sub

        ''' <summary>
        ''' Creates this record in the database. This method can only be called once.
        ''' </summary>
        ''' <exception cref="InvalidOperationException">If this record is read-only.</exception>
        ''' <exception cref="InvalidOperationException">If this record has no surrounding 
        ''' transaction boundary.</exception>
        <Obsolete("This member will be removed from future versions. Use the Save method instead.", False)>
        Public Sub Create() Implements IRecord.Create
            ' This forwards to Save(), so the same transaction and permission rules apply.
            Me.Save()
        End Sub

#End Region

#Region "REST serialization"

        ''' <summary>
        ''' The record as the web service takes it: an element named name holding the table name,
        ''' the record's key, state, change flags and values.
        ''' </summary>
        Public Function SerializeXML(ByVal name As String) As XmlElement
            Dim myElement As XmlElement = XmlDataObjectDefinition.MakeXmlElementNode(name)
            myElement.AppendChild(XmlDataObjectDefinition.MakeXmlElementNode(XmlDataObjectDefinition.IML_TAG_TABLEACCESS, Me.TableAccess.TableDefinition.TableCodeName))
            If Me.PrimaryKeyValue IsNot Nothing Then
                myElement.AppendChild(XmlDataObjectDefinition.MakeXmlElementNode(XmlDataObjectDefinition.IML_TAG_PRIMARY_KEY_VALUE, Me.PrimaryKeyValue.ToXmlString()))
            End If
            myElement.AppendChild(XmlDataObjectDefinition.MakeXmlElementNode(XmlDataObjectDefinition.IML_TAG_IS_EXISTING_IN_DATABASE, CStr(_IsExistsInDatabase)))
            If _ColumnChanged IsNot Nothing Then
                myElement.AppendChild(XmlDataObjectDefinition.SerializeBooleansToXmlElement(_ColumnChanged, XmlDataObjectDefinition.IML_TAG_COLUMNS_CHANGED, XmlDataObjectDefinition.IML_TAG_COLUMN_CHANGED))
            End If
            myElement.AppendChild(XmlDataObjectDefinition.SerializeRecordValueToXmlElement(Me.RecordValue))
            Return myElement
        End Function

        ''' <summary>
        ''' Reads the values, key and state written by SerializeXML back into this record.
        ''' </summary>
        Public Sub DeSerializeFromXml(ByVal myElementStr As String)
            Dim myElement As XmlElement = XmlDataObjectDefinition.MakeXmlElementFromString(myElementStr)
            Me.RecordValue = XmlDataObjectDefinition.DeserializeRecordValueFromXmlElement(myElement, XmlDataObjectDefinition.IML_TAG_RECORDVALUE)
            Dim key As String = XmlDataObjectDefinition.DeserializeElementNode(myElement, XmlDataObjectDefinition.IML_TAG_PRIMARY_KEY_VALUE)
            If Not String.IsNullOrEmpty(key) Then
                Me.PrimaryKeyValue = KeyValue.XmlToKey(key)
            End If
            Dim exists As String = XmlDataObjectDefinition.DeserializeElementNode(myElement, XmlDataObjectDefinition.IML_TAG_IS_EXISTING_IN_DATABASE)
            If Not String.IsNullOrEmpty(exists) Then
                _IsExistsInDatabase = CBool(exists)
            End If
            If myElement(XmlDataObjectDefinition.IML_TAG_COLUMNS_CHANGED) IsNot Nothing Then
                _ColumnChanged = XmlDataObjectDefinition.DeserializeBooleansFromXmlElement(myElement, XmlDataObjectDefinition.IML_TAG_COLUMNS_CHANGED, XmlDataObjectDefinition.IML_TAG_COLUMN_CHANGED)
            End If
            _IsValid = True
        End Sub

#End Region

#Region "Primary Record State"

        ''' <summary>
        ''' The primary key (recordId) used to access this record.
        ''' </summary>
        ''' <remarks>
        ''' If this record has a unique ID and is saved in the database,
        ''' then this value will be equivalent to GetID().
        ''' If the record is new and has no unique ID, then this value
        ''' is an auto-generated temporary ID that will be different
        ''' from the record's ID after it has been saved.
        ''' </remarks>
        Public Property PrimaryKeyValue As KeyValue

#End Region

#Region "BaseRecord ICacheableRecord Implementation"

        Private Property ICacheableRecord_VirtualID() As String Implements ICacheableRecord.VirtualID
            Get
                Return _TemporaryId
            End Get
            Set(value As String)
                _TemporaryId = value
            End Set
        End Property

        Private _TemporaryId As String

        Public Property RecordValue() As RecordValue Implements ICacheableRecord.RecordValue
            Get
                Return _RecordValue
            End Get
            Set(value As RecordValue)
                _RecordValue = value
            End Set
        End Property

        Private _RecordValue As RecordValue

        Private Property ICacheableRecord_ValuesChanged() As Boolean() Implements ICacheableRecord.ValuesChanged
            Get
                Return _ColumnChanged
            End Get
            Set(value As Boolean())
                _ColumnChanged = value
            End Set
        End Property

        Private _ColumnChanged As Boolean()

        ''' <summary>
        ''' The key under which the transaction caches this record: its primary key once it is in
        ''' the database, else its temporary id.
        ''' </summary>
        Public Function GetCacheHashKey() As RecordCacheHashKey Implements ICacheableRecord.GetCacheHashKey
            Dim recordId As KeyValue = Nothing
            If _IsExistsInDatabase Then
                recordId = If(TypeOf Me Is IPrimaryKeyRecord, DirectCast(Me, IPrimaryKeyRecord).GetID(), Me.PrimaryKeyValue)
            End If
            Dim hashKey As RecordCacheHashKey = CreateHashKey(Of KeyValue)(Me.TableAccess, recordId, _IsWritable)
            hashKey.VirtualId = _TemporaryId
            Return hashKey
        End Function

        ''' <summary>
        ''' Change flags follow TableAccess.SelectedColumns, like the values.
        ''' </summary>
        Public Function IsValueChanged(col As BaseColumn) As Boolean Implements ICacheableRecord.IsValueChanged
            Dim index As Integer = Me.GetColumnIndex(col)
            Return index >= 0 AndAlso _ColumnChanged IsNot Nothing AndAlso index < _ColumnChanged.Length AndAlso _ColumnChanged(index)
        End Function

        Public Sub SetIsValueChanged(col As BaseColumn, bIsChanged As Boolean) Implements ICacheableRecord.SetIsValueChanged
            Dim index As Integer = Me.GetColumnIndex(col)
            If index < 0 Then
                Return
            End If
            If _ColumnChanged Is Nothing OrElse _ColumnChanged.Length < Me.TableAccess.SelectedColumns.Count Then
                ReDim Preserve _ColumnChanged(Me.TableAccess.SelectedColumns.Count - 1)
            End If
            _ColumnChanged(index) = bIsChanged
        End Sub

        Public ReadOnly Property IsAnyValueChanged() As Boolean Implements ICacheableRecord.IsAnyValueChanged
            Get
                Return _ColumnChanged IsNot Nothing AndAlso Array.IndexOf(_ColumnChanged, True) >= 0
            End Get
        End Property

        Public Sub ClearValuesChanged() Implements ICacheableRecord.ClearValuesChanged
            If _ColumnChanged IsNot Nothing Then
                Array.Clear(_ColumnChanged, 0, _ColumnChanged.Length)
            End If
        End Sub

        Public Property IsValid() As Boolean Implements ICacheableRecord.IsValid
            Get
                Return _IsValid
            End Get
            Set(value As Boolean)
                If _IsValid <> value Then
                    _IsValid = value
                    ' The change hook runs only when the value actually changes.
                    OnIsValidChanged()
                End If
            End Set
        End Property

        Private _IsValid As Boolean

        Protected Overridable Sub OnIsValidChanged()

        End Sub

        ''' <summary>
        ''' If Save() has been called on this record or if the record could be immediately created
        '''   following a call to Save() on this record.
        ''' </summary>
        ''' <remarks>If the underlying database is no longer available when performing a Save(),
        ''' then a timeout will occur. If the user resolves the database issue and attempts to 
        ''' perform a Save() again, IsSaved could potentially be True again.</remarks>
        Protected Overridable Property IsSaved As Boolean Implements ICacheableRecord.IsSaved
            Get
                ' A record not yet in the database always reports unsaved, whatever _IsSaved
                ' holds. Save on a new record therefore never returns early.
                If Not CType(Me, ICacheableRecord).IsExistsInDatabase Then
                    Return False
                End If
                Return _IsSaved
            End Get
            Set(Value As Boolean)
                If _IsSaved <> Value Then
                    _IsSaved = Value
                    OnIsSavedChanged()
                End If
            End Set
        End Property

        Private _IsSaved As Boolean

        Protected Overridable Sub OnIsSavedChanged()
            ' When a record is saved, we assume for now that it exists in the database.
            ' This assumption implies that new ("empty") records must be explicitly saved
            ' by users.

            If _IsSaved Then

                ' Only the change to True marks the record as existing. Setting IsSaved back to
                ' False leaves IsExistsInDatabase as it was.
                Me.IsExistsInDatabase = True
            End If

        End Sub

        Public Property IsWritable() As Boolean Implements ICacheableRecord.IsWritable
            Get
                Return _IsWritable
            End Get
            Set(value As Boolean)
                If _IsWritable <> value Then
                    _IsWritable = value
                    OnIsWritableChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' If this record does not allow any field value changes.
        ''' </summary>
        ''' <remarks>For example, when this record is part of a report. In this case the
        ''' record object is retrieved as a raw reader with special columns specified in 
        ''' the Select clause.
        ''' </remarks>
        Private _IsWritable As Boolean

        Protected Overridable Sub OnIsWritableChanged()
        End Sub

        ''' <summary>
        ''' An 'in-memory' record is considered to be created when either
        ''' it was initialized too by the query result set, or its values
        ''' have been set and after that Save() has been called on it.
        ''' </summary>
        ''' <remarks>Once a record is set to be in database, it is considered
        ''' the 'ground state' of the record, and it won't change to 
        ''' IsExistsInDatabase = False unlike IsSaved.
        ''' </remarks>
        Public Overridable Property IsExistsInDatabase As Boolean _
            Implements ICacheableRecord.IsExistsInDatabase
            Get
                Return _IsExistsInDatabase
            End Get
            Set(value As Boolean)
                If _IsExistsInDatabase <> value Then
                    _IsExistsInDatabase = value
                    OnIsExistsInDatabaseChanged()
                End If
            End Set
        End Property
        Private _IsExistsInDatabase As Boolean

        Protected Overridable Sub OnIsExistsInDatabaseChanged()

        End Sub


        Public Property IsAutoSaveEnabled() As Boolean Implements ICacheableRecord.IsAutoSaveEnabled
            Get
                Return _IsAutoSaveEnabled
            End Get
            Set(value As Boolean)
                If _IsAutoSaveEnabled <> value Then
                    _IsAutoSaveEnabled = value
                    OnIsAutoSaveEnabledChanged()
                End If
            End Set
        End Property

        Private _IsAutoSaveEnabled As Boolean

        Protected Overridable Sub OnIsAutoSaveEnabledChanged()

        End Sub

        ''' <summary>
        ''' Gets the "internal" value. Namely, this does not go through the Table select pipeline.
        ''' </summary>
        Public Function GetInternalValue(col As BaseColumn) As ColumnValue Implements ICacheableRecord.GetInternalValue

            Dim index As Integer =
                    Me.GetColumnIndex(col)
            ' A column that is Nothing or not among SelectedColumns reads as Nothing rather than
            ' throwing.
            If index < 0 Then
                Return Nothing
            End If
            Dim cv As ColumnValue =
                Me.RecordValue.ColumnValues(index)

            Return cv
        End Function

        ''' <summary>
        ''' Sets the "internal", non-parsed value from the result set.
        ''' </summary>
        Public Sub SetInternalValue(col As BaseColumn, val As ColumnValue) Implements ICacheableRecord.SetInternalValue

            Dim index As Integer =
                    Me.GetColumnIndex(col)
            ' col must be in TableAccess.SelectedColumns. Otherwise the index is -1 and the array
            ' write throws IndexOutOfRangeException, whereas the getter returns Nothing.
            Me.RecordValue.ColumnValues(index) = val
        End Sub

        ''' <summary>
        ''' Sets the given parsed value for the named column.
        ''' </summary>
        ''' <param name="val">The object can be a String, DBColumnValue, or 
        ''' native type such as Date.</param>
        ''' <param name="col"></param>
        ''' <remarks>
        ''' The incoming object is parsed from the user's natural format for
        ''' the corresponding column data type into the native type
        ''' used by the framework as well as any type necessary
        ''' for the underlying database table.
        ''' </remarks>
        Public Overridable Sub Parse(val As Object,
                                     col As BaseColumn)

            ' Convert the value to an insert clause
            Dim cv As ColumnValue
            If Not IsNothing(col) Then

                ' The value is converted to a String first, so non-string input is parsed from its
                ' text form.
                cv = col.ParseValue(CStr(val))

            Else
                ' We sometimes want to pass a value through an arbitrary column.
                cv = New ColumnValue()
            End If

            ' Set the value
            Me.SetValue(cv, col)

        End Sub

        ''' <summary>
        ''' The value of a field's initialization or validation formula in the generated record, by
        ''' its table's rule (BaseTable.EvaluateFormula); the record and format are not used by it.
        ''' </summary>
        Public Overridable Function EvaluateFormula(ByVal formula As String, ByVal record As BaseRecord, Optional ByVal format As String = Nothing) As String
            Return Me.TableAccess.EvaluateFormula(formula)
        End Function

        ''' <summary>
        ''' Sets any object into the column.
        ''' </summary>
        ''' <param name="colName">The name of the column to set</param>
        ''' <param name="val">The object can be a String, DBColumnValue, or native type such as Date.</param>
        ''' <exception cref="ArgumentException">If the value cannot be parsed into the column's native format.</exception>
        ''' The incoming object must match the natural format for
        ''' the corresponding column data type exactly.
        Public Overridable Sub SetValue(val As Object, colName As String) Implements IRecord.SetValue

            ' The raw object is wrapped without parsing. Use Parse to convert user-formatted text.
            Dim cv As New ColumnValue(val)
            Dim columns As ColumnList =
                Me.TableAccess.TableDefinition.ColumnList
            Dim col As BaseColumn =
                Me.TableAccess.TableDefinition.ColumnList.GetByUniqueName(colName)

            ' An unknown column name is ignored without error.
            If Not IsNothing(col) Then
                Me.SetValue(cv, col)
            End If
        End Sub

#Region "ForeignKey Get/Set"

        ''' <summary>
        ''' Gets the "internal", non-parsed value from the result set.
        ''' </summary>
        Public Function GetInternalValue(key As ForeignKey) As KeyValue Implements ICacheableRecord.GetInternalValue

            If IsNothing(key) Then
                Throw New ArgumentNullException("key")
            End If

            ' We do not simply use _GetInternalValue(key.Element) because unless we iterate
            ' over the columns, we do not know whether we have a null key.
            Dim recordKey As New KeyValue
            Try
                ' An ArgumentException here and an all-null key both return Nothing, so callers
                ' cannot tell the two apart.
                recordKey.AddElements(key, Me, True)
            Catch ex As ArgumentException

                ' This exception was thrown because we are trying to add an element that has
                ' already been added.
                Return Nothing
            End Try

            If recordKey.IsNull Then

                Return Nothing
            Else

                Return recordKey
            End If
        End Function

        ''' <summary>
        ''' Sets the "internal", non-parsed value from the result set.
        ''' </summary>
        Public Sub SetInternalValue(key As ForeignKey, val As KeyValue) Implements ICacheableRecord.SetInternalValue

            If IsNothing(key) Then
                Throw New ArgumentNullException("key")
            End If

            ' We do not simply use _SetInternalValue(key.Element, val) because unless we 
            ' iterate over the columns, we do not know ALL the PrimaryKeyElements ...
            Dim c As BaseColumn
            Dim cv As ColumnValue
            Dim pc As BaseColumn
            For Each c In key.Columns

                ' Each child column takes the value of its matching parent column in val. val must
                ' not be Nothing.
                pc = key.GetParentColumn(c)
                cv = val.GetColumnValue(pc)
                Me.SetInternalValue(c, cv)
            Next c
        End Sub

#End Region

#Region "Key Get/Set"

        ''' <summary>
        ''' Gets the "internal", non-parsed value from the result set.
        ''' </summary>
        Public Function GetInternalValue(key As PrimaryKey) As KeyValue Implements ICacheableRecord.GetInternalValue

            If IsNothing(key) Then
                Throw New ArgumentNullException("key")
            End If

            ' We do not simply use _GetInternalValue(key.Element) because unless we iterate
            ' over the columns, we do not know whether we have a null key.
            Dim recordKey As New KeyValue
            Try
                ' As in the foreign key overload, a duplicate element and an all-null key both
                ' give Nothing.
                recordKey.AddElements(key, Me, True)
            Catch ex As ArgumentException

                ' This exception was thrown because we are trying to add an element that has
                ' already been added.
                Return Nothing
            End Try

            If recordKey.IsNull Then

                Return Nothing
            Else

                Return recordKey
            End If
        End Function

        ''' <summary>
        ''' Sets the "internal", non-parsed value from the result set.
        ''' </summary>
        Public Sub SetInternalValue(key As PrimaryKey, val As KeyValue) Implements ICacheableRecord.SetInternalValue

            If IsNothing(key) Then
                Throw New ArgumentNullException("key")
            End If

            ' We do not simply use _SetInternalValue(key.Element, val) because unless we 
            ' iterate over the columns, we do not know ALL the PrimaryKeyElements ...
            Dim c As BaseColumn
            Dim cv As ColumnValue
            For Each c In key.Columns

                ' Values are read by the same column, with no parent mapping as in the foreign key
                ' overload.
                cv = val.GetColumnValue(c)
                Me.SetInternalValue(c, cv)
            Next c

        End Sub

#End Region

#Region "CheckSum Get/Set"

        Public Sub SetInternalValue(val As CheckSumValue) Implements ICacheableRecord.SetInternalValue
            Me.RecordValue.CheckSumValue = val
        End Sub

#End Region
#End Region

#Region "BaseRecordGet/SetValue"

        ''' <summary>
        ''' Gets the given parsed value for the named column.
        ''' </summary>
        ''' <param name="col"></param>
        ''' <returns>The returned object will be a native type such as Date.</returns>
        ''' <remarks>
        ''' The object is parsed from the database's native format for
        ''' the corresponding column data type into the user's natural format
        ''' for the given column.
        ''' </remarks>
        Public Overridable Function GetValue(ByVal col As BaseColumn) As ColumnValue Implements IRecord.GetValue

            Dim cv As ColumnValue =
                Me.GetInternalValue(col)

            If IsNothing(cv) Then

                Return col.ParseDatabaseValue(cv)
            End If

            Return cv
        End Function

        ''' <summary>
        ''' Gets the given parsed value for the named column.
        ''' </summary>
        ''' <param name="columnIndex"></param>
        ''' <remarks>
        ''' The object is parsed from the database's native format for
        ''' the corresponding column data type into the user's natural format
        ''' for the given column.
        ''' </remarks>
        Public Overridable Function GetValue(ByVal columnIndex As Integer) As ColumnValue

            ' An out-of-range index gives Nothing instead of throwing.
            If (columnIndex >= 0 AndAlso columnIndex < Me.RecordValue.ColumnValues.Length) Then

                Return Me.RecordValue.ColumnValues(columnIndex)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Sets the "internal", parsed value.
        ''' </summary>
        ''' <param name="val"></param>
        ''' <param name="col"></param>
        Public Overridable Sub SetValue(val As ColumnValue,
                                        col As BaseColumn) Implements IRecord.SetValue

            ' The record-level check comes before the column check, so a read-only record throws
            ' InvalidOperationException even for a writable column.
            If Not Me.IsWritable Then

                Throw New InvalidOperationException("The object is ReadOnly and cannot be modified.")
            End If
            If col.IsValuesReadOnly Then

                Throw New ArgumentException("The " & col.InternalName & " column is ReadOnly and cannot be modified.", "col")
            End If

            ' Determine the internal value for the column so we can compare this
            ' against the incoming value.
            Dim cv1 As ColumnValue =
                Me.GetInternalValue(col)

            ' If both values are null, skip it. This prevents setting "IsSaved=False" when
            ' the field is set to null AND IsSaved had been determined to be False when setting
            ' the field a non-null to a null value with a different data type.
            If IsNothing(val) AndAlso IsNothing(cv1) Then

                Return
            End If

            ' Do not call SetString by doing the equality check here.
            If Not IsNothing(val) AndAlso
               Not IsNothing(cv1) Then

                ' Both sides are converted to the column's native format before comparing.
                ' Differently typed inputs carrying the same value then count as unchanged instead
                ' of marking the record modified.
                Dim newValue As ColumnValue = col.ConvertToNativeFormat(val)
                Dim currentValue As ColumnValue = col.ConvertToNativeFormat(cv1)

                ' Leave special treatment for NULL case
                If newValue.IsNull AndAlso (Not cv1.IsNull) Then

                    ' A null replacing a value whose native form is an empty string, or formats to
                    ' "", counts as no change. Clearing an already blank field therefore leaves
                    ' IsSaved and the column's changed flag alone.
                    If currentValue.IsEmptyString Then

                        Return
                    ElseIf currentValue.IsValueTypeString Then

                        Dim strCVal As String =
                                col.FormatValue(currentValue)
                        If strCVal = "" Then

                            Return
                        End If
                    End If
                End If

                ' When both values are strings, equal formatted text counts as equal even if the
                ' raw values differ.
                If newValue.IsValueTypeString AndAlso
                   currentValue.IsValueTypeString Then

                    If Object.Equals(col.FormatValue(newValue), col.FormatValue(currentValue)) Then

                        Return
                    End If
                End If

                ' Check for some equality before we set the value
                If newValue.Equals(currentValue) Then

                    Return
                End If
            End If

            ' Modified.
            Me.SetInternalValue(col, val)
            ' This is reached on every real change, and also whenever exactly one of val and the
            ' current value is Nothing, because those cases skip all comparisons. Clearing IsSaved
            ' lets the next Save run instead of returning early.
            Me.IsSaved = False
            Me.SetIsValueChanged(col, True)

        End Sub

        ''' <summary>
        ''' Returns the 'Primary Key Value' for given Foreign Key.
        ''' </summary>
        ''' <param name="key"></param>
        ''' <returns></returns>
        ''' <remarks>Takes Default Value into account.</remarks>
        Public Overridable Function GetValue(key As ForeignKey) As KeyValue Implements IRecord.GetValue

            If IsNothing(key) Then
                Throw New ArgumentNullException("key")
            End If

            ' Paranoid check on the table.
            If Not Me.TableAccess.TableDefinition.Equals(key.TableDefinition) Then

                ' Keys defined on another table are rejected before any column is read.
                Throw New ArgumentOutOfRangeException("key", key, Resources.RU.GetErrMsg(Resources.RU.ErrRes.InvalidRecordFK_WrongTable))
            End If

            ' We do not simply use _GetInternalValue(key.Element) because unless we iterate
            ' over the columns, we do not know whether we have a null key.
            Dim recordKey As New KeyValue
            Try
                recordKey.AddElements(key, Me)
            Catch ex As ArgumentException

                ' This exception was thrown because we are trying to add an element that has
                ' already been added.
                Return Nothing
            End Try

            If recordKey.IsNull Then

                Return Nothing
            Else

                Return recordKey
            End If
        End Function

        ''' <summary>
        ''' Sets the given Primary Key into the given Foreign Key.
        ''' </summary>
        ''' <param name="val"></param>
        ''' <param name="key"></param>
        ''' <remarks>Takes Default Value into account.</remarks>
        Public Overridable Sub SetValue(val As KeyValue, key As ForeignKey) Implements IRecord.SetValue

            If IsNothing(key) Then
                Throw New ArgumentNullException("key")
            End If

            ' Paranoid check on the table.
            If Not Me.TableAccess.TableDefinition.Equals(key.TableDefinition) Then

                Throw New ArgumentOutOfRangeException("key", key, Resources.RU.GetErrMsg(Resources.RU.ErrRes.InvalidRecordFK_WrongTable))
            End If

            ' Now let's do some paranoid type-checking
            If Not key.IsValidValue(val) Then

                ' val is validated as a whole before any column is written. A later SetValue can
                ' still throw for a read-only column, leaving the earlier columns of the key
                ' already set.
                Throw New ArgumentOutOfRangeException("val", val, Resources.RU.GetErrMsg_InvalidFKValue(key))
            End If

            Dim cv As ColumnValue
            Dim col As BaseColumn
            Dim pkcName As String
            For Each col In key.Columns

                pkcName = key.GetPrimaryKeyColumnName(col)
                ' Each value is looked up by the parent key's column name and goes through
                ' SetValue. The read-only checks and change tracking therefore apply per column.
                cv = col.ParseDatabaseValue(val.ColumnValueByName(pkcName))
                Me.SetValue(cv, col)
            Next col
        End Sub

#End Region

#Region "BaseRecordGet/SetString"

        ''' <summary>
        ''' Gets the given formatted string for the named column.
        ''' </summary>
        ''' <remarks>
        ''' Note that the object is parsed from the 
        ''' database's native format for the corresponding column 
        ''' data type into the user's natural format for the given column 
        ''' after it is formatted into a string.
        ''' </remarks>
        Public Overridable Function GetString(col As BaseColumn) As String Implements IRecord.GetString

            Dim cv As ColumnValue =
                Me.GetValue(col)

            Return col.FormatValue(cv)
        End Function

        ''' <summary>
        ''' Sets any formatted string into the given column.
        ''' </summary>
        ''' <remarks>
        ''' The incoming string is parsed from the user's natural format 
        ''' for the corresponding column data type into the native type
        ''' used by the framework as well as any type necessary
        ''' for the underlying database table.
        ''' </remarks>
        Public Overridable Sub SetString(val As String,
                                         col As BaseColumn) Implements IRecord.SetString

            Dim cv As ColumnValue = col.ParseValue(val)
            Me.SetValue(cv, col)
        End Sub

#End Region

#Region "BaseRecord Column Formatting Methods"

        Public Function GetDisplayString(col As BaseColumn) As String
            Return col.ToDisplayString(Me.GetValue(col))
        End Function

        Public Function FormatImageUrl(col As BaseColumn, tblname As String, fldname As String, recid As String) As String
            Dim url As String
            ' String columns hold the image address itself. Other types get a link to the export
            ' page; for example, table "Orders", field "Photo" and record "7" give
            ' "../Shared/ExportFieldValue.aspx?Table=Orders&Field=Photo&Record=7".
            If col.ColumnValueType = TypeCode.String Then
                url = col.ToDisplayString(Me.GetValue(col))
            Else
                url = "../Shared/ExportFieldValue.aspx?Table=" & tblname & "&Field=" & fldname & "&Record=" & recid
            End If
            Return url
        End Function

        Public Function FormatImageUrl(col As BaseColumn, tblname As String, fldname As String, recid As String, ImageHeight As Integer, ImageWidth As Integer, ImagePercentSize As Double) As String
            Dim url As String
            If col.ColumnValueType = TypeCode.String Then
                url = col.ToDisplayString(Me.GetValue(col))
            Else
                ' Numbers are turned into text with the current culture, so an ImagePercentSize of
                ' 0.5 can appear as "0,5".
                url = "../Shared/ExportFieldValue.aspx?Table=" & tblname & "&Field=" & fldname & "&Record=" & recid &
                      "&ImageHeight=" & ImageHeight & "&ImageWidth=" & ImageWidth & "&ImagePercentSize=" & ImagePercentSize
            End If
            Return url
        End Function

        Public Function FormatImageUrl(col As BaseColumn, tblname As String, fldname As String, recid As String, ImagePercentSize As Double) As String
            Dim url As String
            If col.ColumnValueType = TypeCode.String Then
                url = col.ToDisplayString(Me.GetValue(col))
            Else
                ' ImagePercentSize gets the same current-culture text conversion as in the
                ' overload above.
                url = "../Shared/ExportFieldValue.aspx?Table=" & tblname & "&Field=" & fldname & "&Record=" & recid &
                      "&ImagePercentSize=" & ImagePercentSize
            End If
            Return url
        End Function

        Public Function FormatImageUrl(col As BaseColumn, tblname As String, fldname As String, recid As String, ImageHeight As Integer, ImageWidth As Integer) As String
            Dim url As String
            If col.ColumnValueType = TypeCode.String Then
                url = col.ToDisplayString(Me.GetValue(col))
            Else
                url = "../Shared/ExportFieldValue.aspx?Table=" & tblname & "&Field=" & fldname & "&Record=" & recid &
                      "&ImageHeight=" & ImageHeight & "&ImageWidth=" & ImageWidth
            End If
            Return url
        End Function

        Public Overridable Function Format(col As BaseColumn) As String
            Return col.ToDisplayString(Me.GetValue(col))
        End Function

        Public Function Format(col As BaseColumn, formatPattern As String) As String
            Return col.ToDisplayString(Me.GetValue(col), formatPattern)
        End Function

#End Region

#Region "BaseRecord Default/Last/New/NoneID"

        ''' <summary>
        ''' Returns the default ID, if possible.
        ''' </summary>
        ''' <returns>The default ID or Nothing if the table has no default key or if the record has not been created yet.</returns>
        Public Overridable Function GetDefaultID() As KeyValue Implements IRecord.GetDefaultID

            ' Any failure is logged as an application event and yields Nothing. That is the same
            ' result as having no default key or a record not yet created.
            Try
                If Me.IsCreated AndAlso
                   Me.TableAccess.TableDefinition.IsHasDefaultKey Then

                    Dim key As KeyValue =
                        New KeyValue

                    key.AddElements(Me.TableAccess.TableDefinition.DefaultKey, Me)

                    If key.IsNull Then

                        Return Nothing
                    Else

                        Return key
                    End If
                Else
                    Return Nothing
                End If
            Catch ex As Exception

                Dim messageFormat As String =
                    "Error in {0}.GetDefaultID()."
                Dim message As String =
                    String.Format(messageFormat, Me.GetType().ToString())
                MiscUtils.LogApplicationEvent(message & vbCrLf & ex.ToString(), System.Diagnostics.EventLogEntryType.Error, False)

                Return Nothing
            End Try
        End Function

#End Region

#Region "BaseRecord Transaction Event Registration"

        ''' <summary>
        ''' Registers for several events on the current transaction in
        ''' order to determine when to auto save the record, rollback its
        ''' cached state, etc.
        ''' </summary>
        Protected Overridable Sub RegisterTransactionEventHandlers(trans As SqlTransaction)

            ' Do not register to receive WriteData events for read-only record instances.
            If Not Me.IsReadOnly Then
                ' Read-only records skip WriteData and Released, so they are never auto-saved.
                ' Commit and rollback still reach them below.
                AddHandler trans.WriteData, AddressOf Me.TransactionWriteData
                AddHandler trans.Released, AddressOf Me.TransactionReleased
            End If

            ' Commit and rollback are handled for every record, read-only or not, so cached
            ' contents are invalidated either way.
            AddHandler trans.PostCommit, AddressOf Me.TransactionPostCommit
            AddHandler trans.PostRollback, AddressOf Me.TransactionPostRollback
        End Sub

        Private Sub ICacheableRecord_RegisterTransactionEventHandlers(trans As SqlTransaction) Implements ICacheableRecord.RegisterTransactionEventHandlers
            Me.RegisterTransactionEventHandlers(trans)
        End Sub

        ''' <summary>
        ''' Unregisters events registered with RegisterTransactionEventHandlers from 
        ''' the current transaction.
        ''' </summary>
        Protected Overridable Sub UnregisterTransactionEventHandlers(trans As SqlTransaction)

            ' Do not unregister WriteData event for read-only record instances,
            ' since such instances are only added to the WriteData event in the 
            ' Add method when Not IsReadOnly
            If Not Me.IsReadOnly Then
                ' This mirrors registration, so IsReadOnly must not change between the two calls.
                ' Otherwise the WriteData and Released handlers stay attached.
                RemoveHandler trans.WriteData, AddressOf Me.TransactionWriteData
                RemoveHandler trans.Released, AddressOf Me.TransactionReleased
            End If

            RemoveHandler trans.PostCommit, AddressOf Me.TransactionPostCommit
            RemoveHandler trans.PostRollback, AddressOf Me.TransactionPostRollback
        End Sub

        Private Sub ICacheableRecord_UnregisterTransactionEventHandlers(trans As SqlTransaction) Implements ICacheableRecord.UnregisterTransactionEventHandlers
            Me.UnregisterTransactionEventHandlers(trans)
        End Sub

        ''' <summary>
        ''' Registers for several events on the current transaction in
        ''' order to determine when to auto save the record, rollback its
        ''' cached state, etc.
        ''' </summary>
        Protected Sub RegisterTransactionEventHandlers()
            ' Does nothing when no transaction is open.
            Dim trans As SqlTransaction = SqlTransaction.GetExistingTransaction
            If Not IsNothing(trans) Then
                Me.RegisterTransactionEventHandlers(trans)
            End If
        End Sub

        ''' <summary>
        ''' Removes all registered event handlers added in 
        ''' AddTransactionEventHandlers from the current transaction.
        ''' </summary>
        Protected Sub UnregisterTransactionEventHandlers()
            Dim trans As SqlTransaction = SqlTransaction.GetExistingTransaction
            If Not IsNothing(trans) Then
                Me.UnregisterTransactionEventHandlers(trans)
            End If
        End Sub

#End Region

#Region "BaseRecord Transaction Event Handlers"

        Protected Overridable Sub TransactionWriteData(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
            If Not IsNothing(e) Then
                ' An earlier handler may already have cancelled the write; then no save is
                ' attempted.
                If e.Cancel Then
                    Exit Sub
                End If

                ' Auto-save happens only for a record that is valid, has auto-save enabled and is
                ' unsaved. It goes through the public Save, so the web service setting applies
                ' here too.
                If Me.IsValid AndAlso
                   Me.IsAutoSaveEnabled AndAlso
                   Not (Me.IsSaved) Then
                    Try
                        Me.Save()
                    Catch ex As Exception
                        ' Cancel is set before the exception leaves, so e also reports the failed
                        ' write to whoever raised the event.
                        e.Cancel = True
                        Throw ex
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' When the transaction is committed, the record contents are invalidated if the
        ''' record exists in the database.
        ''' </summary>
        Protected Overridable Sub TransactionPostCommit(ByVal sender As Object, ByVal e As EventArgs)

            ' Invalidate record contents (so that any subsequent selects of this record will reload it
            ' from the database) only if the record exists in the database.

            InvalidateContentsIfExistsInDatabase()
        End Sub

        Protected Overridable Sub TransactionPostRollback(ByVal sender As Object, ByVal e As EventArgs)

            ' If the transaction is rolled back, then the record should be invalidated or reread 
            ' from the database, since the Insert SQL statement was not actually executed.
            InvalidateContentsIfExistsInDatabase()
        End Sub

        ''' <summary>
        ''' Does nothing.
        ''' </summary>
        Protected Overridable Sub TransactionReleased(ByVal sender As Object, ByVal e As EventArgs)

        End Sub

        Private Sub InvalidateContentsIfExistsInDatabase()

            ' Only records that exist in the database are invalidated, so a new record stays valid
            ' after a rollback. Once invalid, a record is no longer auto-saved by
            ' TransactionWriteData.
            If Me.IsValid AndAlso
               Me.IsExistsInDatabase Then

                Me.IsValid = False

            End If
        End Sub

#End Region

#Region "BaseRecord Helper Methods HasForeignKey..."

        ''' <summary>
        ''' Determines if the current record has foreign keys to the given record.
        ''' </summary>
        ''' <returns></returns>
        Public Function HasForeignKeysToRecord(rec As BaseRecord) As Boolean

            If IsNothing(rec) OrElse
               IsNothing(rec.TableAccess) OrElse
               IsNothing(rec.TableAccess.TableDefinition) Then

                Return False
            End If

            Dim fk As ForeignKey
            Dim result As Boolean =
                False

            For Each fk In Me.TableAccess.TableDefinition.ForeignKeys

                ' Null entries in ForeignKeys are skipped. A self-referencing key makes a record
                ' report keys to records of its own table.
                If Not IsNothing(fk) AndAlso
                   fk.PrimaryKeyTableDefinition.Equals(rec.TableAccess.TableDefinition) Then

                    result = True
                    Exit For
                End If
            Next fk

            Return result
        End Function

#End Region

#Region "BaseRecord Helper Methods GetConnection..."

        ''' <summary>
        ''' Returns the connection used by this object.
        ''' </summary>
        Public Function GetConnection() As IDbConnection

            Return Me.TableAccess.GetConnection()
        End Function

#End Region

#Region "BaseRecord Helper Methods GetColumnIndex..."

        Protected Function GetColumnIndex(column As BaseColumn) As Integer

            If Not IsNothing(column) Then

                ' Indexes follow TableAccess.SelectedColumns, so RecordValue.ColumnValues must
                ' hold values in that same order. A column that was not selected gives -1.
                Return Me.TableAccess.SelectedColumns.IndexOf(column)
            End If

            Return -1
        End Function

#End Region


#Region "Navigation Related Methods"

#Region "Hash Key Generator Method"

        Protected Friend Shared Function CreateHashKey(Of TKey As KeyValue)(t As BaseTable,
                                                         recordID As TKey,
                                                         bIsWritable As Boolean) As RecordCacheHashKey

            Dim hashKey As RecordCacheHashKey
            Dim myt As Type =
                Type.GetType(t.RecordClassName, False, True)

            ' Type.GetType is called without throwing and ignoring case, so an unknown
            ' RecordClassName gives a Nothing type rather than an exception. The second argument
            ' is True when the table does not implement IPrimaryKeyTable.
            hashKey = New RecordCacheHashKey(bIsWritable, Not (TypeOf t Is IPrimaryKeyTable), myt, recordID, Nothing)
            Return hashKey

        End Function

#End Region


#End Region

#Region "Expression Parsing"

        Public Function EvaluateExpression(expression As String) As Object _
            Implements IRecord.EvaluateExpression

            Return BaseRecord.EvaluateExpression(Me, expression)
        End Function

        Public Shared Function IsKnownExpressionPrefix(prefix As String) As Boolean
            If IsNothing(prefix) Then Return False

            ' This is an exact match against the upper-cased prefix, so "fv" is known but "FV:" is
            ' not.
            Return (Array.IndexOf(KnownPrefixes, StringUtils.InvariantUCase(prefix)) >= 0)
        End Function

        Private Shared KnownPrefixes() As String _
          = {DK_CONST, PK_CONST, PK_CONST2, PREFIX_FK, PREFIX_FV, PREFIX_FV2, PREFIX_FVS, PREFIX_FVS2, PREFIX_FDV, PREFIX_FDV2}

        Public Shared Function ContainsKnownExpressionPrefix(value As String) As Boolean
            If IsNothing(value) Then Return False

            For i = 0 To KnownPrefixes.Length - 1
                ' A match counts only after the first character, and the search is a plain
                ' substring search. "FV:Name" gives False, while "PAID" gives True because "ID"
                ' starts at index 2.
                If value.IndexOf(KnownPrefixes(i)) > 0 Then
                    Return True
                End If
            Next
            Return False
        End Function

        Public Const DK_CONST As String = "DK"

        Public Const PK_CONST As String = "ID"
        Public Const PK_CONST2 As String = "PK"
        Public Const PREFIX_FK As String = "FK"
        Public Const PREFIX_FV As String = "FV"
        Public Const PREFIX_FV2 As String = "CV"
        Public Const PREFIX_FVS As String = "FVS"
        Public Const PREFIX_FVS2 As String = "CVS"
        Public Const PREFIX_FDV As String = "FDV"
        Public Const PREFIX_FDV2 As String = "CDV"

        Public Shared Function EvaluateExpression(r As IRecord,
                                                    expression As String) As Object

            If IsNothing(r) Then
                Throw New ArgumentNullException("r")
            End If
            If IsNothing(expression) Then
                Throw New ArgumentNullException("expression")
            End If

            ' This is upper-cased only for the whole-expression match against DK, ID and PK. The
            ' prefix switch below uses the original text.
            Dim u As String = expression.ToUpper(CultureInfo.InvariantCulture)

            ' Check for DefaultKey (DK)
            Select Case u

                ' DK, ID and PK must be the whole expression. With a suffix such as "ID:x" they
                ' fall through to the prefix parsing below.
                Case DK_CONST

                    ' Default Record
                    Return r.GetDefaultID()

                Case PK_CONST, PK_CONST2

                    ' Primary Key
                    If TypeOf r Is IPrimaryKeyRecord Then

                        ' The record has an ID 
                        Return CType(r, IPrimaryKeyRecord).GetID()
                    Else

                        ' The record is missing an ID 
                        Throw New InvalidOperationException(Resources.RU.GetErrMsg(Resources.RU.ErrRes.RecordMissingPK))
                    End If

                Case Else

                    ' Not DK or PK --- check for prefixes

            End Select


            ' The prefix is the text before the first colon, and it is matched case-sensitively,
            ' unlike DK, ID and PK above. "FV:OrderDate" gives prefix "FV" and name "OrderDate",
            ' while "fv:OrderDate" falls to Case Else and throws. An expression with no colon
            ' makes IndexOf return -1, so Substring throws ArgumentOutOfRangeException.
            Dim prefix As String =
                expression.Substring(0, expression.IndexOf(":"c))

            Select Case prefix

                Case PREFIX_FK

                    ' Foreign Key
                    Dim keyName As String =
                        expression.Substring(prefix.Length + 1)
                    ' An FK expression returns the key value, or Nothing for an all-null key. An
                    ' unknown key name throws InvalidOperationException.
                    Dim fk As ForeignKey =
                        r.TableAccess.TableDefinition.GetForeignKeyByKeyName(keyName, True)

                    If IsNothing(fk) Then

                        Throw New InvalidOperationException(Resources.RU.GetErrMsg_RecordMissingFK(keyName))
                    Else

                        Return r.GetValue(fk)
                    End If

                Case PREFIX_FV,
                     PREFIX_FV2,
                     PREFIX_FVS,
                     PREFIX_FVS2,
                     PREFIX_FDV,
                     PREFIX_FDV2

                    Dim colName As String =
                        expression.Substring(prefix.Length + 1)
                    ' GetByAnyName accepts any of the column's names. An unknown name throws
                    ' InvalidOperationException below.
                    Dim col As BaseColumn =
                        r.TableAccess.TableDefinition.ColumnList.GetByAnyName(colName)

                    If IsNothing(col) Then

                        Throw New InvalidOperationException(Resources.RU.GetErrMsg_RecordMissingColumn(colName))
                    End If

                    Select Case prefix

                        Case PREFIX_FVS,
                             PREFIX_FVS2

                            ' FVS and CVS return the formatted string, FDV and CDV return the
                            ' display string, and FV and CV return the ColumnValue itself.
                            Return r.GetString(col)

                        Case PREFIX_FDV,
                             PREFIX_FDV2

                            ' Warning: This loses access_mode and raw-string information...
                            Return col.ToDisplayString(r.GetValue(col))

                        Case Else

                            Return r.GetValue(col)

                    End Select

                Case Else

                    Throw New ArgumentOutOfRangeException("expression", expression, Resources.RU.GetErrMsg_InvalidRecordExpression(expression))
            End Select

        End Function

        Public Shared Function EvaluateExpressions(r As IRecord,
                                                     expressions() As String) As Object()
            ' This is for when we know the expresions are not DK.
            Dim exp As String
            Dim al As ArrayList =
                New ArrayList(expressions.Length)

            ' Results keep the order of the expressions. Each call goes through r's instance
            ' method, so overrides apply. expressions must not be Nothing.
            For Each exp In expressions
                al.Add(r.EvaluateExpression(exp))
            Next

            Return al.ToArray()
        End Function

#End Region

#Region "Record Copy Method"

        Public Shared Function Copy(r As IRecord,
                                      bCreateImmediately As Boolean) As IRecord

            If IsNothing(r) Then
                Throw New ArgumentNullException("r")
            End If

            ' This is checked first, so no copy is built for a table that would refuse the insert.
            If Not (r.TableAccess.TableDefinition.IsAllowsRecordCreation) Then

                Throw New ArgumentException("The record's table does not allow record creation.", "r")
            End If

            Dim tn As ITable =
                r.TableAccess

            ' Create the copy
            Dim r2 As IRecord =
                tn.CreateRecord(Nothing)
            Dim col As BaseColumn
            ' Read-only and primary key columns are left unset, so the copy does not take the
            ' source's key.
            For Each col In tn.TableDefinition.ColumnList

                If Not col.IsValuesReadOnly AndAlso
                   Not col.IsPrimaryKeyElement Then

                    r2.SetValue(r.GetValue(col), col)
                End If
            Next

            If bCreateImmediately Then
                ' Create calls Save, so immediate creation needs a surrounding SqlTransaction
                ' unless the web service setting is on.
                r2.Create()
            End If

            Return r2
        End Function

#End Region

        Public Function GetValue(fieldName As String) As ColumnValue
            For Each col In TableAccess.TableDefinition.Columns
                ' Only CodeName is compared. The first match is returned, or Nothing when no
                ' column matches.
                If col.CodeName = fieldName Then

                    Return Me.GetValue(col)

                End If
            Next

            Return Nothing
        End Function
    End Class

End Namespace
