' Adds delete and fetch by KeyValue to ITable; fetch also accepts the ID as a string.
Imports BaseClasses.Data

Public Interface IPrimaryKeyTable
	Inherits ITable

	Sub DeleteRecordData(id As KeyValue)

	Sub PostDeleteOneRecord(id As KeyValue)

	Function GetRecordData(id As String, isWritable As Boolean) As IRecord
	Function GetRecordData(id As KeyValue, isWritable As Boolean) As IRecord
End Interface
