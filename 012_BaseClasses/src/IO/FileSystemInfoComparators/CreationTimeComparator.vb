' Orders FileSystemInfo objects by creation time, ascending or descending, for any sort that takes
' an IComparer, and hands ties to an optional inner comparer so a second sort key can be chained.
Namespace IO.FileSystemInfoComparators
Public Class CreationTimeComparator
	Implements IComparer

	Public Property IsAscending() As Boolean = True
	Public Property InnerComparer() As IComparer = Nothing

	Public Sub New(ByVal bAscending As Boolean, ByVal subComparer As IComparer)
		IsAscending = bAscending
		InnerComparer = subComparer
	End Sub

	Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare


		' Nothing sorts before any object in both directions, because these returns are never
		' negated.
		If IsNothing(x) AndAlso IsNothing(y)=True Then
			Return 0
		ElseIf IsNothing(x)=True
			Return -1
		ElseIf IsNothing(y)=True
			Return 1
		End If

		Dim dx As System.IO.FileSystemInfo = CType(x, System.IO.FileSystemInfo)
		Dim dy As System.IO.FileSystemInfo = CType(y, System.IO.FileSystemInfo)

		Dim iResult As Integer
		If isAscending Then
			iResult = dx.CreationTime.CompareTo(dy.CreationTime)
		Else
			iResult = -(dx.CreationTime.CompareTo(dy.CreationTime))
		End If

		' The inner comparer gets the original x and y, and its result is used as is, not flipped
		' by IsAscending.
		If iResult = 0 AndAlso IsNothing(InnerComparer) = False Then
			iResult = InnerComparer.Compare(x, y)
		End If

		Return iResult

	End Function

End Class
End Namespace
