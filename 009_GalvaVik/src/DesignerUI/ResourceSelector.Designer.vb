Namespace DesignerUI
Partial Class ResourceSelector
    Inherits System.Windows.Forms.UserControl

End Class
End Namespace
