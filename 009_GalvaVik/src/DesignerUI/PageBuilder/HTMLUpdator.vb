' Contract whose one method takes a RecordInfo and returns a RecordInfo.
Namespace DesignerUI.PageBuilder
Interface HTMLUpdator
    Function RestoreRecordInfo(ByVal [record] As RecordInfo) As RecordInfo

End Interface
End Namespace
