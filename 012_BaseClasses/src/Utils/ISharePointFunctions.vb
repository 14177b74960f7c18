' Declares role lookup, user-name output through ByRef arguments, and a context-presence check.
Namespace Utils
	Public Interface ISharePointFunctions
		Function GetUserRoles() As String
		Sub SetUserInfo(ByRef username As String, ByRef userLoginName As String)
		Function IsSPContextPresent() As Boolean
	End Interface
End Namespace
