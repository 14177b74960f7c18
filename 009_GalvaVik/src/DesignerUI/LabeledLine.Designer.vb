Namespace DesignerUI
Partial Class LabeledLine
    Inherits System.Windows.Forms.UserControl

End Class
End Namespace
