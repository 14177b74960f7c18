' A builder class whose private nested type pairs a string key with a string value.
Namespace DesignerUI

	Friend Class ResourceListBuilder

		Private Class ResourceEntry
			Friend _key As String
			Friend _value As String
		End Class

	End Class

End Namespace
