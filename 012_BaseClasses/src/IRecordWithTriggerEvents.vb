' Adds events around insert, update, delete and read of an IRecord. Each -ing event carries
' CancelEventArgs with a Cancel flag a handler can set; each -ed event carries plain EventArgs.
Imports BaseClasses.Data

Public Interface IRecordWithTriggerEvents
	Inherits IRecord

	Event InsertingRecord(sender As Object, e As System.ComponentModel.CancelEventArgs)
	Event InsertedRecord(sender As Object, e As EventArgs)
	Event UpdatingRecord(sender As Object, e As System.ComponentModel.CancelEventArgs)
	Event UpdatedRecord(sender As Object, e As EventArgs)
	Event DeletingRecord(sender As Object, e As System.ComponentModel.CancelEventArgs)
	Event DeletedRecord(sender As Object, e As EventArgs)
	Event ReadRecord(sender As Object, e As EventArgs)
	Event ReadingRecord(sender As Object, e As System.ComponentModel.CancelEventArgs)

End Interface
