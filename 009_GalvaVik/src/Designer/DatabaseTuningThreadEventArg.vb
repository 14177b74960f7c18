Namespace Designer
''' <summary>
''' This class is used by the ProcessingThread to send messages back to the
''' caller. The thread may be a ProcessingThreadEventHander (is DatabaseConfig) or
''' if threaded, a ProcessingThreadInvokeHandlerDelegate(GUI threads). ProcessingThreadInvokeHande is also
''' a ProcessingThreadEventHander.
''' </summary>
Friend Class DatabaseTuningThreadEventArg
    Inherits BaseProcessingThreadEventArgs


    Private _foundVPK As Boolean
    Private _foundVFK As Boolean
    Private _tableName As String

    Friend ReadOnly Property TableName() As String
        Get
            Return _tableName
        End Get
    End Property

    Friend ReadOnly Property FoundVirtualPrimaryKey() As Boolean
        Get
            Return _foundVPK
        End Get
    End Property

    Friend ReadOnly Property FoundVirtualForeignKey() As Boolean
        Get
            Return _foundVFK
        End Get
    End Property

    ''' <summary>
    ''' Each instance carries the tuning outcome for one table: success or exception plus whether
    ''' FoundVirtualPrimaryKey and FoundVirtualForeignKey hold. All values are fixed here, because
    ''' every property is read-only.
    ''' </summary>
    Friend Sub New(ByVal success As Boolean, ByVal processingException As Exception, ByVal foundVPK As Boolean, ByVal foundVFK As Boolean, ByVal tablename As String)
        MyBase.New(success, processingException)
        _foundVPK = foundVPK
        _foundVFK = foundVFK
        _tableName = tablename
    End Sub
End Class

End Namespace
