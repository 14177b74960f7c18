Namespace DesignerUI
Partial Class AAAAO
    Inherits Form

    Friend components As System.ComponentModel.IContainer
End Class

End Namespace
