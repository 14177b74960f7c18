Namespace Utils
''' <summary>
''' This holds helpers shared by callers that handle possibly-null collections.
''' </summary>
Public Module CollectionUtils

	''' <summary>
	''' Returns a count of the items in a collection, or zero if the collection
	''' is null. This is to allow replacing the following frequently-occurring lines
	''' of code:
	''' If collection Is Nothing Then
	'''   ' Handle zero count.
	''' Else
	'''   ... = collection.Count
	''' End If
	''' </summary>
	''' <param name="collection">The collection whose Count property will be returned
	''' if the collection is not null.</param>
	''' <returns>The count of items in the collection, or zero if it's null.</returns>
	''' <remarks>Exists to consolidate collection null-checking into one place.</remarks>
	Public Function GetCount(ByVal collection As ICollection) As Integer

		' A null collection counts as zero, so callers need no separate Nothing check.
		If IsNothing(collection) Then
			Return 0
		End If

		Return collection.Count

	End Function
End Module
End Namespace
