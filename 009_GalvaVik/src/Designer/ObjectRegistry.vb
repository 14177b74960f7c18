' Wraps a single Hashtable, whose keys cannot be Nothing and whose enumeration order is not
' defined.
Namespace Designer

	Friend Class ObjectRegistry
		Friend _items As Hashtable
	End Class

End Namespace
