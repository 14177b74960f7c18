Imports System.Collections
Imports System.Web

Namespace Data
	''' <summary>
	''' A class which holds various settings for the data access logic with respect to the current thread.
	''' </summary>
	Public Class DataAccessSettings
		Inherits Hashtable
	
		Public Enum Settings
			SignedInUserId
			SignedInUserName
		End Enum
	
		Protected Sub New()
			MyBase.New()
		End Sub
		
		''' <summary>
		''' Each thread has its own instance, kept for the thread's lifetime, so values remain until
		''' overwritten.
		''' </summary>
		<ThreadStatic()> _
		Private Shared ThreadInstance As DataAccessSettings
		
		''' <summary>
		''' Returns the settings object for the current thread.
		''' </summary>
		Public Shared ReadOnly Property Current() As DataAccessSettings
			Get
				' Created lazily because a ThreadStatic initializer runs on one thread only.
				If IsNothing(ThreadInstance) Then
					ThreadInstance = New DataAccessSettings()
				End If
				Return ThreadInstance
			End Get
		End Property
	
		Public Property SignedInUserId() As String
			Get
				' Returns Nothing until a value is set.
				Return DirectCast(Me(Settings.SignedInUserId), String)
			End Get
			Set(ByVal value As String)
				Me(Settings.SignedInUserId) = value
			End Set
		End Property
	
		Public Property SignedInUserName() As String
			Get
				Return DirectCast(Me(Settings.SignedInUserName), String)
			End Get
			Set(ByVal value As String)
				Me(Settings.SignedInUserName) = value
			End Set
		End Property
	End Class
End Namespace
