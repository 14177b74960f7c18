' A user table that also names the column holding the role.
Imports BaseClasses.Data

Public Interface IUserRoleTable
	Inherits IUserTable

	ReadOnly Property UserRoleColumn() As BaseColumn

End Interface
