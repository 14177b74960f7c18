' Carries one status message with its level and priority as event data; the values are set once in
' the constructor and only exposed read-only, so a handler sees exactly what the raiser passed.
Namespace Designer

    Friend Class StatusMessageEventArgs
        Inherits EventArgs

        Private _message As String
        Private _level As StatusMessage.MessageLevel
        Private _priority As StatusMessage.MessagePriority

        Friend ReadOnly Property Message() As String
            Get
                Return _message
            End Get
        End Property

        Friend ReadOnly Property Level() As StatusMessage.MessageLevel
            Get
                Return _level
            End Get
        End Property

        Friend ReadOnly Property Priority() As StatusMessage.MessagePriority
            Get
                Return _priority
            End Get
        End Property

        ''' <summary>
        ''' Stores the arguments as given without any check, so a Nothing message passes straight
        ''' through to handlers.
        ''' </summary>
        Friend Sub New(ByVal message As String, ByVal level As StatusMessage.MessageLevel, ByVal priority As StatusMessage.MessagePriority)
            _message = message
            _level = level
            _priority = priority
        End Sub
    End Class

End Namespace
