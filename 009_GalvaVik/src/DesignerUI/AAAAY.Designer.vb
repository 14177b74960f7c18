Namespace DesignerUI
Partial Class AAAAY
    Inherits Form

    Friend components As System.ComponentModel.IContainer
    Friend WithEvents lblPrompt As Label
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents txtNewQueryName As TextBox
End Class

End Namespace
