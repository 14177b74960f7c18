' Declares the security operations a BasePage works with: role validation, login, logout, status
' text, delegate setup and setting a user. SetLoginInfo returns a Boolean and can pass message
' text back through ByRef errorMessage.
Imports System.Web.Security
Imports BaseClasses.Utils.SecurityControls
Imports BaseClasses.Web.UI

Namespace Utils

	Public Interface ISecurity
		Function ValidateCurrentUser(appRoles As String) As ValidationResults
		Function SetLoginInfo(userName As String, userPassword As String, ByRef errorMessage As String) As Boolean
		Function Logout(page As BasePage) As Boolean
		Function GetUserStatus() As String
		Sub InitializeDelegate(LogEvent As BasePage.RaiseLogEventDelegate)
		Function SetUser(userName As String, Optional userID As String = "", Optional userRoles As String = "") As Boolean
	End Interface
End Namespace
