' Adds the user ID column to ITable; both of the other user table interfaces inherit it.
Imports BaseClasses.Data

Public Interface IUserTable
	Inherits ITable

	ReadOnly Property UserIdColumn() As BaseColumn
End Interface
