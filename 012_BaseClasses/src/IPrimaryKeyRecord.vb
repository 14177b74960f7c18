' Adds delete, copy, and get/set of a KeyValue ID to IRecord.
Imports BaseClasses.Data

Public Interface IPrimaryKeyRecord
	Inherits IRecord

	Sub DeleteRecord()
	Function CopyRecord() As IRecord
	Function GetID() As KeyValue
	Sub SetID(val As KeyValue)
End Interface
