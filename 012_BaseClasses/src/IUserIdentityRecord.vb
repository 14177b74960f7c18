' Adds name, password, email and a string array of roles to a user record.
Imports BaseClasses.Data

Public Interface IUserIdentityRecord
	Inherits IUserRecord

	Function GetUserName() As String
	Function GetUserPassword() As String
	Function GetUserEmail() As String
	Function GetUserRoles() As String()

End Interface
