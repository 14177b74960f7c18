' Declares a friend class in the dialogs namespace that has no members yet.
Namespace DesignerUI.Dialogs
Friend Class MultiLevelMenuEditorDialog

End Class
End Namespace
