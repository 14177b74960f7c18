' Looks up strings from the resource table embedded in the System.Web assembly and can fill in
' their format placeholders. Every shared FormatResourceString overload goes through
' GetResourceString to one private shared instance. That instance creates its ResourceManager on
' first use, under a lock on itself. The overloads that take arguments return Nothing when the key
' has no string, rather than passing Nothing on to String.Format.
Option Strict On
Option Explicit On 

Imports System.Web
Imports System.Resources

Namespace Web

Friend NotInheritable Class HttpRuntimeUtils

	Private Sub New()
	End Sub

	Private _resourceManager As ResourceManager
	''' <summary>
	''' The null check is repeated inside the lock so that threads racing past the outer check still
	''' create only one ResourceManager. The outer check skips locking once it exists.
	''' </summary>
	Private Function GetResourceStringFromResourceManager(key As String) As String
		' Credit:  reflector, of course.
		If (_resourceManager Is Nothing) Then
			System.Threading.Monitor.Enter(Me)
			Try
				If (_resourceManager Is Nothing) Then
					_resourceManager = New ResourceManager("System.Web", GetType(System.Web.HttpRuntime).Module.Assembly)
				End If
			Finally
				Threading.Monitor.Exit(Me)
			End Try
		End If
		Return _resourceManager.GetString(key, Nothing)
	End Function
	''' <summary>
	''' The constructor is private, so this is the only instance, and every lookup shares its one
	''' ResourceManager.
	''' </summary>
	Private Shared Instance As New HttpRuntimeUtils

	Friend Shared Function FormatResourceString(key As String) As String
		Return HttpRuntimeUtils.GetResourceString(key)
	End Function

	Friend Shared Function FormatResourceString(key As String, arg0 As String) As String
		Dim sRv As String = HttpRuntimeUtils.GetResourceString(key)
		If sRv Is Nothing Then
			Return Nothing
		End If
		Return String.Format(sRv, arg0)
	End Function

	Friend Shared Function FormatResourceString(key As String, arg0 As String, arg1 As String) As String
		Dim sRv As String = HttpRuntimeUtils.GetResourceString(key)
		If sRv Is Nothing Then
			Return Nothing
		End If
		Return String.Format(sRv, arg0, arg1)
	End Function


	Friend Shared Function FormatResourceString(key As String, arg0 As String, arg1 As String, arg2 As String) As String
		Dim sRv As String = HttpRuntimeUtils.GetResourceString(key)
		If sRv Is Nothing Then
			Return Nothing
		End If
		Return String.Format(sRv, arg0, arg1, arg2)
	End Function

	Friend Shared Function FormatResourceString(key As String, args As String()) As String
		Dim sRv As String = HttpRuntimeUtils.GetResourceString(key)
		If sRv Is Nothing Then
			Return Nothing
		End If
		Return String.Format(sRv, args)
	End Function

	Private Shared Function GetResourceString(key As String) As String

		Return Instance.GetResourceStringFromResourceManager(key)
	End Function

End Class
End Namespace
