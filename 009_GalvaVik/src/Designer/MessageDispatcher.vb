' Declares message event arguments carrying text, level and priority, a matching event handler
' delegate, and a dispatcher with a Shared instance field and one handler field.
Namespace Designer

	Friend Class MessageEventArgs
		Inherits System.EventArgs

		Friend _message As String
		Friend _level As MessageDispatcher.MessageLevel
		Friend _priority As MessageDispatcher.MessagePriority
	End Class

	Friend Delegate Sub MessageEventHandler(ByVal sender As Object, ByVal e As MessageEventArgs)

	Friend Class MessageDispatcher
		Friend Shared _instance As MessageDispatcher
		Friend _messageHandler As MessageEventHandler

		''' <summary>
		''' Numeric values rise from Information (0) to InternalError (3), so levels can be compared
		''' as integers.
		''' </summary>
		Friend Enum MessageLevel As Integer
			Information = 0
			Success = 1
			Warning = 2
			InternalError = 3
		End Enum

		Friend Enum MessagePriority As Integer
			Trace = 0
			Low = 1
			Normal = 2
			High = 3
		End Enum
	End Class

End Namespace
