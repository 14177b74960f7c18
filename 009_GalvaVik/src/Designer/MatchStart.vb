' Treats one string as equal to another when the first starts with the second.
Namespace Designer
	Public Class MatchStart
		Inherits EqualityComparer(Of String)
		Public Overrides Overloads Function Equals(ByVal x As String, ByVal y As String) As Boolean
			' Order matters: "ab" equals "a", but "a" does not equal "ab".
			Return x.StartsWith(y)
		End Function

		Public Overrides Overloads Function GetHashCode(ByVal obj As String) As Integer
			Return obj.GetHashCode()
		End Function
	End Class
End Namespace
