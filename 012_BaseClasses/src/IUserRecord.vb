' Adds a string user ID to IRecord; the other user record interfaces build on it.
Imports BaseClasses.Data

Public Interface IUserRecord
	Inherits IRecord

	Function GetUserId() As String
End Interface
