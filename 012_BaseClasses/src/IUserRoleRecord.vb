' A user record that also reports one role as a string.
Imports BaseClasses.Data

Public Interface IUserRoleRecord
	Inherits IUserRecord

	Function GetUserRole() As String
End Interface
