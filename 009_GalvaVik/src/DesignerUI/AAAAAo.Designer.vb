Namespace DesignerUI
Partial Class AAAAAo
    Inherits Form

    Friend components As System.ComponentModel.IContainer
End Class

End Namespace
