' Extends IRecord with the state a record cache needs: validity, writability, saved and
' exists-in-database flags, a hash key, and internal values kept apart from the public
' GetValue/SetValue pair. Change tracking is held per column in the ValuesChanged Boolean array,
' read through IsValueChanged and IsAnyValueChanged, and reset by ClearValuesChanged.
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider

Public Interface ICacheableRecord
	Inherits IRecord
	Property IsValid() As Boolean
	Property IsWritable() As Boolean
	Property IsExistsInDatabase() As Boolean
	Property IsAutoSaveEnabled() As Boolean
	Property IsSaved() As Boolean
	Property VirtualID() As String
	Property RecordValue() As RecordValue
	Property ValuesChanged() As Boolean()

	Sub RegisterTransactionEventHandlers(trans As SqlTransaction)
	Sub UnregisterTransactionEventHandlers(trans As SqlTransaction)

	Function GetCacheHashKey() As RecordCacheHashKey

	Function GetInternalValue(col As BaseColumn) As ColumnValue
	Sub SetInternalValue(col As BaseColumn, val As ColumnValue)

	Function GetInternalValue(key As ForeignKey) As KeyValue
	Sub SetInternalValue(key As ForeignKey, val As KeyValue)

	Function GetInternalValue(key As PrimaryKey) As KeyValue
	Sub SetInternalValue(key As PrimaryKey, val As KeyValue)

	Sub SetInternalValue(val As CheckSumValue)

	Function IsValueChanged(col As BaseColumn) As Boolean
	Sub SetIsValueChanged(col As BaseColumn, bIsChanged As Boolean)

	ReadOnly Property IsAnyValueChanged() As Boolean
	Sub ClearValuesChanged()
	Sub OnReadRecord(e As EventArgs)
End Interface
