''' <summary>
''' Holds one name string and one value string, both set by the constructor.
''' </summary>
Public Structure AttributeSet
	Public AttributeName As String
	Public AttributeValue As String
	Public Sub New(ByVal name As String, ByVal value As String)
		AttributeName = name
		AttributeValue = value
	End Sub
End Structure
