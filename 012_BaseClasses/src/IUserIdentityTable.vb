' Adds user name, password and email columns, plus access to the user role table.
Imports BaseClasses.Data

Public Interface IUserIdentityTable
	Inherits IUserTable

	ReadOnly Property UserNameColumn() As BaseColumn
	ReadOnly Property UserPasswordColumn() As BaseColumn
	ReadOnly Property UserEmailColumn() As BaseColumn

	Function GetUserRoleTable() As IUserRoleTable
End Interface
