Namespace DesignerUI
Partial Class AAAAZ
    Inherits Form

    Friend components As System.ComponentModel.IContainer
    Friend WithEvents PageBuilderOrderedFieldSelector1 As AAAAU
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOK As Button
End Class

End Namespace
