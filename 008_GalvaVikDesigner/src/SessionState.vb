#Region "Imports statements"

Option Explicit On

Imports System.Collections.Specialized
Imports System.Web

Imports GalvaVik.Runtime

#End Region

''' <summary>
''' This class encapsulates the storage of information 
''' specific to a particular user. This encapsulates server-side
''' state. This class can be used to store information that is kept only
''' as long as the user is using the site.
''' </summary>
Public Class SessionState
	Inherits System.Collections.Specialized.NameObjectCollectionBase
	''' <summary>
	''' Only shared members are used, so no instance is created.
	''' </summary>
	Private Sub New()
	End Sub

	''' <summary>
	''' There is one table for the whole process, so outside a session every caller shares its
	''' values.
	''' </summary>
	Private Shared _collection As Collections.Hashtable = New Collections.Hashtable()

	''' <summary>
	''' This property is the indexer for the SessionState.
	''' It returns null or the object.  Use this to return value for the key
	''' </summary>
	Public Overloads Shared Property Item(ByVal key As String) As Object
		Get
			If (UseHttpContext()) Then
				Return HttpContext.Current.Session(key)
			End If
			Return _collection.Item(key)
		End Get
		Set(ByVal Value As Object)
			If (UseHttpContext()) Then
				HttpContext.Current.Session(key) = Value
				Return
			End If
			' The lock makes the remove and re-add run as one step against other setters,
			' because Hashtable.Add throws on an existing key and this setter must replace the
			' value.
			SyncLock (_collection.GetType())
				If (_collection.Contains(key)) Then
					_collection.Remove(key)
				End If
				_collection.Add(key, Value)
			End SyncLock
		End Set
	End Property

	''' <summary>
	''' This property is the indexer for the SessionState.
	''' It returns null or the object.  Use this to return value for the index key
	''' </summary>
	Public Overloads Shared ReadOnly Property Item(ByVal nIndex As Integer) As Object
		Get
			If (UseHttpContext()) Then
				Return HttpContext.Current.Session(nIndex)
			End If
			' Here the integer is used as a hashtable key, not as a position.
			Return _collection.Item(nIndex)
		End Get
	End Property

#Region "Convenience Methods for when you need the Objects as Strings and Booleans."
	''' <summary>
	'''  ItemAsString returns the value for the key as a String
	''' It returns null or the object.  Use this to return value for the key
	''' </summary>
	Public Shared ReadOnly Property ItemAsString(ByVal key As String) As String
		Get
			Return CType(Item(key), String)
		End Get
	End Property

	''' <summary>
	'''  ItemAsBoolean returns the value for the key as a boolean.
	''' </summary>
	Public Shared ReadOnly Property ItemAsBoolean(ByVal key As String) As Boolean
		Get
			Dim obj As Object = Item(key)
			If IsNothing(obj) Then
				' A missing key reads as False.
				Return False
			Else
				Return CType(obj, Boolean)
			End If
		End Get
	End Property

#End Region

	''' <summary>
	''' This method is used to add a value to the Session Collection.
	''' </summary>
	Public Shared Sub Add(ByVal name As String, ByVal value As Object)

		If (UseHttpContext()) Then
			HttpContext.Current.Session.Add(name, value)
		Else
			' A key already in the table makes this throw.
			SyncLock (_collection.GetType())
				_collection.Add(name, value)
			End SyncLock
		End If
	End Sub

	''' <summary>
	''' This method is used to remove a value from the Session Collection.
	''' </summary>
	Public Shared Sub Remove(ByVal name As String)
		If (UseHttpContext()) Then
			HttpContext.Current.Session.Remove(name)
		Else
			SyncLock (_collection.GetType())
				_collection.Remove(name)
			End SyncLock
		End If
	End Sub

	''' <summary>
	''' HttpContext.Current is Nothing outside a request, and Session is Nothing when the
	''' handler has no session state. Either case falls back to the shared table.
	''' </summary>
	Private Shared Function UseHttpContext() As Boolean
		If Not IsNothing(HttpContext.Current) AndAlso _
			Not IsNothing(HttpContext.Current.Session) Then
			Return True
		Else
			Return False
		End If
	End Function
End Class
