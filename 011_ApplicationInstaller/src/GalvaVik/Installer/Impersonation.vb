Imports System.Runtime.InteropServices
Imports System.Security.Principal
Namespace GalvaVik.Installer
Public Class Impersonation

	' Declare external routines
	Public Declare Auto Function LogonUser Lib "advapi32.dll" (ByVal lpszUsername As String, ByVal lpszDomain As String, ByVal lpszPassword As String, ByVal dwLogonType As Integer, ByVal dwLogonProvider As Integer, ByRef phToken As IntPtr) As Integer
	Public Declare Auto Function DuplicateToken Lib "advapi32.dll" (ByVal ExistingTokenHandle As IntPtr, ByVal ImpersonationLevel As Integer, ByRef DuplicateTokenHandle As IntPtr) As Integer
	Private Declare Auto Function CloseHandle Lib "kernel32.dll" (ByVal handle As IntPtr) As Boolean
	Private impersonationContext As WindowsImpersonationContext
	' External constants
	Const LOGON32_LOGON_INTERACTIVE As Integer = 2
	Const LOGON32_PROVIDER_DEFAULT As Integer = 0

	''' <summary>
	''' Returns False if logon or token duplication fails. On True the current thread runs as the
	''' given user until undoImpersonation is called.
	''' </summary>
	Public Function impersonateValidUser(ByVal userName As String, ByVal domain As String, ByVal password As String) As Boolean
		' initialize tokens
		Dim tokenHandle As New IntPtr(0)
		Dim dupeTokenHandle As New IntPtr(0)
		Dim newId As WindowsIdentity = Nothing

		' Call LogonUser to obtain a handle to an access token
		Try
		If LogonUser(userName, domain, password, LOGON32_LOGON_INTERACTIVE, LOGON32_PROVIDER_DEFAULT, tokenHandle) Then

			' Call DuplicateToken to create a primary token from the users token above
			If DuplicateToken(tokenHandle, 2, dupeTokenHandle) Then
				'2 = SecurityImpersonation
				' Build a WindowsIdentity object from the users primary token
				newId = New WindowsIdentity(dupeTokenHandle)
				' All code from this point on will run in the context of the authenticated user
				impersonationContext = newId.Impersonate
				' The context is kept in a field so undoImpersonation can restore the original
				' identity.
				If impersonationContext Is Nothing Then
					Return False
				Else
					Return True
				End If
			Else
				Return False
			End If
		Else
			Return False
		End If
		Finally
			If Not newId Is Nothing Then newId.Dispose()
			If Not tokenHandle.Equals(IntPtr.Zero) AndAlso Environment.OSVersion.Platform = PlatformID.Win32NT Then CloseHandle(tokenHandle)
			If Not dupeTokenHandle.Equals(IntPtr.Zero) AndAlso Environment.OSVersion.Platform = PlatformID.Win32NT Then CloseHandle(dupeTokenHandle)
		End Try
	End Function

	''' <summary>
	''' Valid only after impersonateValidUser returned True, since the context is set only on that
	''' path.
	''' </summary>
	Public Sub undoImpersonation()
		impersonationContext.Undo()

	End Sub
End Class
End Namespace
