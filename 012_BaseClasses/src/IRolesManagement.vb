' Declares role lookup from credentials, a provider string and domains, role matching, and role
' validation that returns ValidationResults.
Imports BaseClasses.Utils.SecurityControls

Public Interface IRolesManagement
	Function GetUserRoles(user As String, password As String, providerCS As String, domains As String()) As String
	Function GetMatchingRoles(requiredRoles As String) As String
	Function ValidateUserRoles(roles As String) As ValidationResults
End Interface
