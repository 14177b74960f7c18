Namespace Designer.SchemaManagement

    ''' <summary>
    ''' A status line reported while tables are scanned, linked or migrated: its text and kind.
    ''' Shown in the message window through the designer's StatusMessage.Show.
    ''' </summary>
    Friend Class StatusMessage
        Inherits GalvaVik.Designer.StatusMessage

        Friend Delegate Sub ReportStatusCallBack(ByVal status As StatusMessage)

        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum MessageType
            Information
            Success
            Warning
            InternalError
        End Enum

        Private _Message As String
        Private _Type As MessageType

        Friend Sub New(ByVal message As String, ByVal type As MessageType)
            _Message = message
            _Type = type
        End Sub

        Friend ReadOnly Property Message() As String
            Get
                Return _Message
            End Get
        End Property

        Friend ReadOnly Property Type() As MessageType
            Get
                Return _Type
            End Get
        End Property

    End Class

End Namespace
