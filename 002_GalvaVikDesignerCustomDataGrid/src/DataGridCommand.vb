''' <summary>
''' Carries a command type and its arguments to whatever handles SendCommandEvent. SendCommand
''' raises that event with this object, so a handler reads Command and Args and may set ReturnObj,
''' which the caller can read once SendCommand returns. If no handler is attached, ReturnObj stays
''' Nothing.
''' </summary>
Public Class DataGridCommand

	Public Event SendCommandEvent(ByVal command As DataGridCommand)

	Private _command As CommandType
	Private _args() As Object
	Private _returnObj As Object

	Public Sub New(ByVal command As CommandType, ByVal ParamArray args() As Object)
		_command = command
		_args = args
	End Sub

	Public Sub SendCommand()
		RaiseEvent SendCommandEvent(Me)
	End Sub

	Public ReadOnly Property Args() As Object()
		Get
			Return _args
		End Get
	End Property

	Public ReadOnly Property Command() As CommandType
		Get
			Return _command
		End Get
	End Property

	Public Property ReturnObj() As Object
		Get
			Return _returnObj
		End Get
		set(ByVal Value As Object)
			_returnObj = Value
		End Set
	End Property

End Class
