' Holds fixed strings for the database deployment code generator. They cover stored procedure base
' names, the .sql script file names, four option values and one marker column name.
Namespace Designer.CodeGenerator
Friend Class DBDeploymentConstants
    ''' <summary>
    ''' These are bare procedure words with no table or schema part. Related names come in pairs,
    ''' such as Get/GetRecord and Delete/DeleteRecord.
    ''' </summary>
    Friend Const ADD_PROC_NAME As String = "Add"
    Friend Const GET_PROC_NAME As String = "Get"
    Friend Const UPDATE_PROC_NAME As String = "Update"
    Friend Const DELETE_PROC_NAME As String = "Delete"
    Friend Const ADDRECORD_PROC_NAME As String = "AddRecord"
    Friend Const GETRECORD_PROC_NAME As String = "GetRecord"
    Friend Const UPDATERECORD_PROC_NAME As String = "UpdateRecord"
    Friend Const DELETERECORD_PROC_NAME As String = "DeleteRecord"
    Friend Const GET_CON_PROC_NAME As String = "GetCon"
    Friend Const DELETE_ALL_PROC_NAME As String = "DeleteRecords"
    Friend Const DRILL_DOWN_PROC_NAME As String = "DrillDown"
    Friend Const EXPORT_PROC_NAME As String = "Export"
    Friend Const GET_LIST_PROC_NAME As String = "GetList"
    Friend Const GET_STATS_PROC_NAME As String = "GetStats"


    ''' <summary>
    ''' A short type label, "ID", for identity columns.
    ''' </summary>
    Friend Const IDENTITY_COLUMN_TYPE As String = "ID"

    ''' <summary>
    ''' Every script file name uses the sp_ prefix and the .sql extension. Several share a base word
    ''' with a procedure above, such as sp_get_list.sql with GetList.
    ''' </summary>
    Friend Const LOG_FILE_NAME As String = "sp_log.sql"
    Friend Const ADD_FILE_NAME As String = "sp_add.sql"
    Friend Const DELETE_FILE_NAME As String = "sp_delete.sql"
    Friend Const GET_FILE_NAME As String = "sp_get.sql"
    Friend Const DELETE_ALL_FILE_NAME As String = "sp_delete_records.sql"
    Friend Const UPDATE_FILE_NAME As String = "sp_update.sql"
    Friend Const DRILL_DOWN_FILE_NAME As String = "sp_drill_down.sql"
    Friend Const EXPORT_FILE_NAME As String = "sp_export.sql"
    Friend Const GET_LIST_FILE_NAME As String = "sp_get_list.sql"
    Friend Const GET_STATS_FILE_NAME As String = "sp_get_stats.sql"

    ''' <summary>
    ''' Four option values. NONE is the word None, not an empty string.
    ''' </summary>
    Friend Const BIN_CHECKSUM As String = "BinaryChecksum"
    Friend Const TIMESTAMP As String = "Timestamp"
    Friend Const CUSTOM As String = "Custom"
    Friend Const NONE As String = "None"

    ''' <summary>
    ''' A column name given as one literal. It is a Const, so every place that uses it gets this
    ''' exact text.
    ''' </summary>
    Friend Const CHECKSUM_COLUMN As String = "IS_CHECKSUM_COLUMN_12345"

End Class
End Namespace
