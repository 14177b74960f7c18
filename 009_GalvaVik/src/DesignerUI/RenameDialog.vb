' Declares an untyped Hashtable field on the partial RenameDialog class; it stays Nothing until
' assigned.
Namespace DesignerUI
Partial Class RenameDialog

    Friend NameMappings As Hashtable

End Class
End Namespace
